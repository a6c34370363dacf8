' Test-only stand-in for what WPF's generated InitializeComponent does with a page's own XAML file (copied beside the
' tests): every element whose type the test project holds (a stand-in of the same name, or the type of the page's field
' of that x:Name) becomes an object of that type, added to its nearest such ancestor as WPF nests them (Children, Items,
' Content or Child); elements of types the project lacks (ScrollViewer, tab items ...) pass their children on. Named
' elements set the page's field; plain attributes set the object's property (text, enum, number, {Binding P} read from the
' root's DataContext); property elements (<X.DataContext>, <SfDataGrid.StackedHeaderRows>) set or fill that property;
' the root's Initialized handler runs at the end, as WPF raises it.
Imports System.Reflection
Imports System.Xml.Linq

Public Module XamlStandIn
    Private ReadOnly X As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Sub Load(owner As Object, file As String)
        Dim root = XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)).Root
        Dim made As New Dictionary(Of XElement, Object) From {{root, owner}}
        Build(owner, root, owner, made)
        For Each e In root.DescendantsAndSelf().Where(Function(d) d.Name.LocalName.Contains("."))
            Dim target As Object = Nothing
            If Not made.TryGetValue(e.Parent, target) Then Continue For
            Dim p = target.GetType().GetProperty(e.Name.LocalName.Split("."c)(1))
            If p Is Nothing Then Continue For
            For Each c In e.Elements().Where(Function(d) made.ContainsKey(d))
                If TypeOf p.GetValue(target) Is IList Then
                    CType(p.GetValue(target), IList).Add(made(c))
                ElseIf TypeOf p.GetValue(target) Is IDictionary AndAlso Not p.PropertyType.IsInstanceOfType(made(c)) Then
                    ' a resource (<UserControl.Resources><Style .../>) under its x:Key, else its TargetType as WPF keys it
                    CType(p.GetValue(target), IDictionary)(If(c.Attribute(X + "Key"), c.Attribute("TargetType"))?.Value) = made(c)
                Else
                    p.SetValue(target, made(c))
                End If
            Next
        Next
        For Each kv In made.Where(Function(n) n.Key IsNot root)
            For Each a In kv.Key.Attributes().Where(Function(t) t.Name.Namespace = XNamespace.None)
                Dim p = kv.Value.GetType().GetProperty(a.Name.LocalName)
                If p Is Nothing OrElse Not p.CanWrite Then Continue For
                If a.Value.StartsWith("{Binding ") Then
                    ' a binding to a property the root's DataContext lacks (or with Mode=, ElementName= ...) is left out
                    Dim src = owner.DataContext?.GetType().GetProperty(a.Value.Substring(9).TrimEnd("}"c).Trim())
                    If src IsNot Nothing Then p.SetValue(kv.Value, src.GetValue(owner.DataContext))
                ElseIf p.PropertyType.IsEnum Then
                    ' a value the stand-in enum lacks (FontWeight="Medium") is left unset
                    If [Enum].GetNames(p.PropertyType).Contains(a.Value) Then p.SetValue(kv.Value, [Enum].Parse(p.PropertyType, a.Value))
                ElseIf p.PropertyType Is GetType(String) OrElse (p.PropertyType Is GetType(Object) AndAlso p.Name <> "Content") Then
                    p.SetValue(kv.Value, a.Value)
                ElseIf p.PropertyType.IsPrimitive AndAlso Not a.Value.StartsWith("{") Then
                    Dim v As Double
                    If p.PropertyType Is GetType(Boolean) Then
                        p.SetValue(kv.Value, Boolean.Parse(a.Value))
                    ElseIf Double.TryParse(a.Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then
                        p.SetValue(kv.Value, Convert.ChangeType(v, p.PropertyType))
                    End If
                End If
            Next
        Next
        Raise(owner, file, "Initialized")
    End Sub

    ''' <summary>Makes the objects of e's child elements and nests them into parent (Nothing: inside a property element).</summary>
    Private Sub Build(owner As Object, e As XElement, parent As Object, made As Dictionary(Of XElement, Object))
        For Each c In e.Elements()
            If c.Name.LocalName.Contains(".") Then Build(owner, c, Nothing, made) : Continue For
            Dim n = If(c.Attribute(X + "Name"), c.Attribute("Name"))?.Value
            Dim f = owner.GetType().GetField(If(n, "-"), Flags)
            ' a field declared As Object takes the type of its element's name
            Dim t = If(If(f?.FieldType Is GetType(Object), Nothing, f?.FieldType), owner.GetType().Assembly.GetTypes().FirstOrDefault(Function(s) s.Name = c.Name.LocalName AndAlso
                Not s.IsAbstract AndAlso s.GetConstructor(Type.EmptyTypes) IsNot Nothing))
            If t Is Nothing Then Build(owner, c, parent, made) : Continue For
            Dim o = Activator.CreateInstance(t)
            made(c) = o
            ' x:Name is the element's Name, as WPF sets it
            Dim np = If(n Is Nothing, Nothing, t.GetProperty("Name"))
            If np IsNot Nothing AndAlso np.CanWrite Then np.SetValue(o, n)
            f?.SetValue(owner, o)
            If parent IsNot Nothing Then Nest(parent, o)
            Build(owner, c, o, made)
        Next
    End Sub

    Private Sub Nest(parent As Object, child As Object)
        For Each name In {"Children", "Items"}
            Dim list = TryCast(parent.GetType().GetProperty(name)?.GetValue(parent), IList)
            If list IsNot Nothing Then list.Add(child) : Exit Sub
        Next
        For Each name In {"Content", "Child"}
            Dim p = parent.GetType().GetProperty(name)
            If p IsNot Nothing AndAlso p.CanWrite AndAlso p.GetValue(parent) Is Nothing Then p.SetValue(parent, child) : Exit Sub
        Next
    End Sub

    ''' <summary>Runs the handler that the XAML file's root names for the event (Initialized, Loaded).</summary>
    Public Sub Raise(owner As Object, file As String, eventName As String)
        Dim handler = XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)).Root.Attribute(eventName)?.Value
        If handler IsNot Nothing Then owner.GetType().GetMethod(handler, Flags).Invoke(owner, {owner, New RoutedEventArgs})
    End Sub
End Module
