Option Strict On
Option Explicit On


Partial Public Class MainPage_Personaldaten
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/ValtaRel;component/module/stammdaten/personaldaten/mainpage_personaldaten.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.[Delegate]
        Return System.[Delegate].CreateDelegate(delegateType, Me, handler)
    End Function
    
    Friend WithEvents MI_Rahmenarbeitszeiten As System.Windows.Controls.MenuItem
    
    Friend WithEvents UC_Search As ValtaRel.UC_TextboxSearch
    
    Friend WithEvents GrZusatz As System.Windows.Controls.Grid
    
    Friend WithEvents Info_KeineArbeitszeit As ValtaRel.UC_InfoLabel
    
    Friend WithEvents Info_ArbeitszeitVorhanden As ValtaRel.UC_InfoLabel
    
    Friend WithEvents Info_KeineRahmenArbeitszeit As ValtaRel.UC_InfoLabel
    
    Friend WithEvents Info_RahmenArbeitszeitVorhanden As ValtaRel.UC_InfoLabel
    
    Friend WithEvents UC_Flexi As ValtaRel.UC_Flexi
    
    Friend WithEvents TabControl_More As MahApps.Metro.Controls.MetroAnimatedSingleRowTabControl
    
    Friend WithEvents mti_Urlaub As MahApps.Metro.Controls.MetroTabItem
    
    Friend WithEvents btnUrlaubÜberstunden As System.Windows.Controls.Button
    
    Friend WithEvents btnPersonalplaner As System.Windows.Controls.Button
    
    Friend WithEvents TeBlo_UrlaubVorjahr As System.Windows.Controls.TextBlock
    
    Friend WithEvents TeBlo_Anspruch As System.Windows.Controls.TextBlock
    
    Friend WithEvents TeBlo_Genommen As System.Windows.Controls.TextBlock
    
    Friend WithEvents TeBlo_Rest As System.Windows.Controls.TextBlock
    
    Friend WithEvents Hallo As System.Windows.Controls.Border
    
    Friend WithEvents UC_Statistik_Urlaub As ValtaRel.UC_Statistik_LineChart
    
    Friend WithEvents brdZuAbgang As System.Windows.Controls.Border
    
    Friend WithEvents DDB_ÜStd As MahApps.Metro.Controls.DropDownButton
    
    Friend WithEvents MI_Zugang As System.Windows.Controls.MenuItem
    
    Friend WithEvents MI_Abgang As System.Windows.Controls.MenuItem
    
    Friend WithEvents MI_Rest As System.Windows.Controls.MenuItem
    
    Friend WithEvents TeBlo_ÜberstundenVorjahr As System.Windows.Controls.TextBlock
    
    Friend WithEvents TeBlo_ÜberstundenGeleistet As System.Windows.Controls.TextBlock
    
    Friend WithEvents TeBlo_ÜberstundenAbgefeiert As System.Windows.Controls.TextBlock
    
    Friend WithEvents TeBlo_ÜberstundenRestÜStd As System.Windows.Controls.TextBlock
    
    Friend WithEvents UC_Statistik_Überstunden As ValtaRel.UC_Statistik_LineChart
    
    Friend WithEvents mti_Spezialitäten As MahApps.Metro.Controls.MetroTabItem
    
    Friend WithEvents btnVerwSpezialitäten As System.Windows.Controls.Button
    
    Friend WithEvents UC_Search_Spezialitäten As ValtaRel.UC_TextboxSearch
    
    Friend WithEvents SP_Spezialitäten As System.Windows.Controls.VirtualizingStackPanel
    
    Friend WithEvents UC_NoData_Spezialitäten As ValtaRel.UC_ElementNotAssigned
    
    Friend WithEvents mti_Wegegeld As MahApps.Metro.Controls.MetroTabItem
    
    Friend WithEvents btnAddAnbaugeräte As System.Windows.Controls.Button
    
    Friend WithEvents btnEditWegegeld As System.Windows.Controls.Button
    
    Friend WithEvents UC_Search_Anbaugeräte As ValtaRel.UC_TextboxSearch
    
    Friend WithEvents SP_Wegegeld As System.Windows.Controls.StackPanel
    
    Friend WithEvents UC_NoData_Wegegeld As ValtaRel.UC_ElementNotAssigned
    
    Friend WithEvents mti_Alter As MahApps.Metro.Controls.MetroTabItem
    
    Friend WithEvents TeBlo_Ältester As System.Windows.Controls.TextBlock
    
    Friend WithEvents TeBlo_Jüngster As System.Windows.Controls.TextBlock
    
    Friend WithEvents TeBlo_AlterDurchschnitt As System.Windows.Controls.TextBlock
    
    Friend WithEvents IB_Jüngster1 As ValtaRel.UC_InfoBorder
    
    Friend WithEvents IB_AlterDurchschnitt1 As ValtaRel.UC_InfoBorder
    
    Friend WithEvents TeBlo_Ältester1 As System.Windows.Controls.TextBlock
    
    Friend WithEvents IB_Ältester1 As ValtaRel.UC_InfoBorder
    
    Friend WithEvents Chart As LiveCharts.Wpf.CartesianChart
    
    Friend WithEvents AxisX As LiveCharts.Wpf.Axis
    
    Friend WithEvents AxisY As LiveCharts.Wpf.Axis
    
    Friend WithEvents mti_Preishistorie As MahApps.Metro.Controls.MetroTabItem
    
    Friend WithEvents UC_Preishistorie As ValtaRel.UC_Preishistorie
    
    Friend WithEvents mti_Media As MahApps.Metro.Controls.MetroTabItem
    
    Friend WithEvents UC_Media As ValtaRel.UC_Media
    
    Friend WithEvents GrSplit_Horizontal As System.Windows.Controls.GridSplitter
    
    Friend WithEvents GrSplit_Vertical As System.Windows.Controls.GridSplitter
    
    Friend WithEvents brdLoadData As System.Windows.Controls.Border
    
    Friend WithEvents TeBloLoadData As System.Windows.Controls.TextBlock
    
    Friend WithEvents brdDeletePanel As System.Windows.Controls.Border
    
    Private _contentLoaded As Boolean
    
End Class
