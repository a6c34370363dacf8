' Test-only stand-in for what WPF's generated InitializeComponent does with a page's own XAML file (copied beside the
' tests): every named element becomes an object of its field's stand-in type, with its plain attributes set; property
' elements (<X.DataContext>, <SfDataGrid.StackedHeaderRows>) set or fill that property; {Binding P} attributes read P
' from the root's DataContext; the root's Initialized handler runs at the end, as WPF raises it.
Imports System.Reflection
Imports System.Xml.Linq

Public Module XamlStandIn
    Private ReadOnly X As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Sub Load(owner As FrameworkElement, file As String)
        Dim root = XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)).Root
        Dim named As New Dictionary(Of XElement, Object) From {{root, owner}}
        For Each e In root.Descendants()
            Dim f = owner.GetType().GetField(If(If(e.Attribute(X + "Name"), e.Attribute("Name"))?.Value, "-"), Flags)
            If f IsNot Nothing Then named(e) = Activator.CreateInstance(f.FieldType) : f.SetValue(owner, named(e))
        Next
        For Each e In root.DescendantsAndSelf().Where(Function(d) d.Name.LocalName.Contains("."))
            Dim target As Object = Nothing
            If Not named.TryGetValue(e.Parent, target) Then Continue For
            Dim p = target.GetType().GetProperty(e.Name.LocalName.Split("."c)(1))
            If p Is Nothing Then Continue For
            For Each c In e.Elements()
                Dim v = If(named.ContainsKey(c), named(c), Activator.CreateInstance(GetType(XamlStandIn).Assembly.GetTypes().First(Function(t) t.Name = c.Name.LocalName)))
                If TypeOf p.GetValue(target) Is IList Then CType(p.GetValue(target), IList).Add(v) Else p.SetValue(target, v)
            Next
        Next
        For Each kv In named.Where(Function(n) n.Key IsNot root)
            For Each a In kv.Key.Attributes().Where(Function(t) t.Name.Namespace = XNamespace.None)
                Dim p = kv.Value.GetType().GetProperty(a.Name.LocalName)
                If p Is Nothing OrElse Not p.CanWrite Then Continue For
                If a.Value.StartsWith("{Binding ") Then
                    p.SetValue(kv.Value, owner.DataContext.GetType().GetProperty(a.Value.Substring(9).TrimEnd("}"c).Trim()).GetValue(owner.DataContext))
                ElseIf p.PropertyType.IsEnum Then
                    p.SetValue(kv.Value, [Enum].Parse(p.PropertyType, a.Value))
                ElseIf p.PropertyType Is GetType(String) OrElse p.PropertyType Is GetType(Object) Then
                    p.SetValue(kv.Value, a.Value)
                End If
            Next
        Next
        Raise(owner, file, "Initialized")
    End Sub

    ''' <summary>Runs the handler that the XAML file's root names for the event (Initialized, Loaded).</summary>
    Public Sub Raise(owner As Object, file As String, eventName As String)
        Dim handler = XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)).Root.Attribute(eventName)?.Value
        If handler IsNot Nothing Then owner.GetType().GetMethod(handler, Flags).Invoke(owner, {owner, New RoutedEventArgs})
    End Sub
End Module
