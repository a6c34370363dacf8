Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''SP_PreisermittlungInfo_UC_ReparaturJahr Name field
    '''</summary>
    Friend WithEvents SP_PreisermittlungInfo_UC_ReparaturJahr As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''btnPreisermittlung Name field
    '''</summary>
    Friend WithEvents btnPreisermittlung As System.Windows.Controls.Button
    
    '''<summary>
    '''Preisinfo Name field
    '''</summary>
    Friend WithEvents Preisinfo As ValtaRel.UC_InfoLabel
    
    '''<summary>
    '''SP_Spezial1 Name field
    '''</summary>
    Friend WithEvents SP_Spezial1 As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''SP_PreisIntern Name field
    '''</summary>
    Friend WithEvents SP_PreisIntern As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''TeBlo_PreisIntern Name field
    '''</summary>
    Friend WithEvents TeBlo_PreisIntern As ValtaRel.UC_TextblockTitle
    
    '''<summary>
    '''UC_Preis Name field
    '''</summary>
    Friend WithEvents UC_Preis As ValtaRel.UC_TextboxNumbers
    
    '''<summary>
    '''Img_PlausiIntern Name field
    '''</summary>
    Friend WithEvents Img_PlausiIntern As System.Windows.Controls.Image
    
    '''<summary>
    '''UC_txtProzente Name field
    '''</summary>
    Friend WithEvents UC_txtProzente As ValtaRel.UC_TextboxNumbers
    
    '''<summary>
    '''UC_Extern Name field
    '''</summary>
    Friend WithEvents UC_Extern As ValtaRel.UC_TextboxNumbers
    
    '''<summary>
    '''btnCalcExtern Name field
    '''</summary>
    Friend WithEvents btnCalcExtern As System.Windows.Controls.Button
    
    '''<summary>
    '''Img_PlausiExtern Name field
    '''</summary>
    Friend WithEvents Img_PlausiExtern As System.Windows.Controls.Image
    
    '''<summary>
    '''btnNew Name field
    '''</summary>
    Friend WithEvents btnNew As System.Windows.Controls.Button
    
    '''<summary>
    '''btnAbort Name field
    '''</summary>
    Friend WithEvents btnAbort As System.Windows.Controls.Button
    
    '''<summary>
    '''btnSave Name field
    '''</summary>
    Friend WithEvents btnSave As System.Windows.Controls.Button
    
    '''<summary>
    '''btnSaveAndNext Name field
    '''</summary>
    Friend WithEvents btnSaveAndNext As System.Windows.Controls.Button
    
    '''<summary>
    '''UC_Search Name field
    '''</summary>
    Friend WithEvents UC_Search As ValtaRel.UC_TextboxSearch
    
    '''<summary>
    '''GrZusatz Name field
    '''</summary>
    Friend WithEvents GrZusatz As System.Windows.Controls.Grid
    
    '''<summary>
    '''UC_Preishinweis Name field
    '''</summary>
    Friend WithEvents UC_Preishinweis As ValtaRel.UC_InfoLabel
    
    '''<summary>
    '''UC_Flexi Name field
    '''</summary>
    Friend WithEvents UC_Flexi As ValtaRel.UC_Flexi
    
    '''<summary>
    '''TabControl_More Name field
    '''</summary>
    Friend WithEvents TabControl_More As MahApps.Metro.Controls.MetroAnimatedSingleRowTabControl
    
    '''<summary>
    '''mti_Prüftermine Name field
    '''</summary>
    Friend WithEvents mti_Prüftermine As MahApps.Metro.Controls.MetroTabItem
    
    '''<summary>
    '''btnVerwPrueftermine Name field
    '''</summary>
    Friend WithEvents btnVerwPrueftermine As System.Windows.Controls.Button
    
    '''<summary>
    '''UC_Search_Prüftermine Name field
    '''</summary>
    Friend WithEvents UC_Search_Prüftermine As ValtaRel.UC_TextboxSearch
    
    '''<summary>
    '''SP_Prüftermine Name field
    '''</summary>
    Friend WithEvents SP_Prüftermine As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''UC_NoData_Prüftermine Name field
    '''</summary>
    Friend WithEvents UC_NoData_Prüftermine As ValtaRel.UC_ElementNotAssigned
    
    '''<summary>
    '''mti_Reparaturen Name field
    '''</summary>
    Friend WithEvents mti_Reparaturen As MahApps.Metro.Controls.MetroTabItem
    
    '''<summary>
    '''TeBloGK Name field
    '''</summary>
    Friend WithEvents TeBloGK As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Gesamtkosten Name field
    '''</summary>
    Friend WithEvents Gesamtkosten As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''UC_Search_Reparaturen Name field
    '''</summary>
    Friend WithEvents UC_Search_Reparaturen As ValtaRel.UC_TextboxSearch
    
    '''<summary>
    '''SP_Reparaturen Name field
    '''</summary>
    Friend WithEvents SP_Reparaturen As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''UC_NoData_Reparaturen Name field
    '''</summary>
    Friend WithEvents UC_NoData_Reparaturen As ValtaRel.UC_ElementNotAssigned
    
    '''<summary>
    '''DDB_Jahre_Reparaturen Name field
    '''</summary>
    Friend WithEvents DDB_Jahre_Reparaturen As MahApps.Metro.Controls.DropDownButton
    
    '''<summary>
    '''mti_Ersatzteile Name field
    '''</summary>
    Friend WithEvents mti_Ersatzteile As MahApps.Metro.Controls.MetroTabItem
    
    '''<summary>
    '''btnVerwErsatzteile Name field
    '''</summary>
    Friend WithEvents btnVerwErsatzteile As System.Windows.Controls.Button
    
    '''<summary>
    '''UC_Search_Ersatzteile Name field
    '''</summary>
    Friend WithEvents UC_Search_Ersatzteile As ValtaRel.UC_TextboxSearch
    
    '''<summary>
    '''SP_Ersatzteile Name field
    '''</summary>
    Friend WithEvents SP_Ersatzteile As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''UC_NoData_Ersatzteile Name field
    '''</summary>
    Friend WithEvents UC_NoData_Ersatzteile As ValtaRel.UC_ElementNotAssigned
    
    '''<summary>
    '''mti_Anbaugeräte Name field
    '''</summary>
    Friend WithEvents mti_Anbaugeräte As MahApps.Metro.Controls.MetroTabItem
    
    '''<summary>
    '''btnAddAnbaugeräte Name field
    '''</summary>
    Friend WithEvents btnAddAnbaugeräte As System.Windows.Controls.Button
    
    '''<summary>
    '''UC_Search_Anbaugeräte Name field
    '''</summary>
    Friend WithEvents UC_Search_Anbaugeräte As ValtaRel.UC_TextboxSearch
    
    '''<summary>
    '''SP_Anbaugeräte Name field
    '''</summary>
    Friend WithEvents SP_Anbaugeräte As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''UC_NoData_Anbaugeräte Name field
    '''</summary>
    Friend WithEvents UC_NoData_Anbaugeräte As ValtaRel.UC_ElementNotAssigned
    
    '''<summary>
    '''mti_Tankungen Name field
    '''</summary>
    Friend WithEvents mti_Tankungen As MahApps.Metro.Controls.MetroTabItem
    
    '''<summary>
    '''SP_Changings_Tanken Name field
    '''</summary>
    Friend WithEvents SP_Changings_Tanken As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''SP_Changing_Tankungen Name field
    '''</summary>
    Friend WithEvents SP_Changing_Tankungen As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''ImgChangingArrow_Tankungen Name field
    '''</summary>
    Friend WithEvents ImgChangingArrow_Tankungen As System.Windows.Controls.Image
    
    '''<summary>
    '''TeBloChaningPercent_Tankungen Name field
    '''</summary>
    Friend WithEvents TeBloChaningPercent_Tankungen As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TeBloGK_Tankungen Name field
    '''</summary>
    Friend WithEvents TeBloGK_Tankungen As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Gesamtkosten_Tankungen Name field
    '''</summary>
    Friend WithEvents Gesamtkosten_Tankungen As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''UC_Search_Tankungen Name field
    '''</summary>
    Friend WithEvents UC_Search_Tankungen As ValtaRel.UC_TextboxSearch
    
    '''<summary>
    '''SP_Tankungen Name field
    '''</summary>
    Friend WithEvents SP_Tankungen As System.Windows.Controls.VirtualizingStackPanel
    
    '''<summary>
    '''DGMini Name field
    '''</summary>
    Friend WithEvents DGMini As ValtaRel.UC_FlexiMini
    
    '''<summary>
    '''UC_NoData_Tankungen Name field
    '''</summary>
    Friend WithEvents UC_NoData_Tankungen As ValtaRel.UC_ElementNotAssigned
    
    '''<summary>
    '''DDB_Jahre_Tankungen Name field
    '''</summary>
    Friend WithEvents DDB_Jahre_Tankungen As MahApps.Metro.Controls.DropDownButton
    
    '''<summary>
    '''mti_Analyse Name field
    '''</summary>
    Friend WithEvents mti_Analyse As MahApps.Metro.Controls.MetroTabItem
    
    '''<summary>
    '''TeBlo_Statistik_Buchungsstunden Name field
    '''</summary>
    Friend WithEvents TeBlo_Statistik_Buchungsstunden As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Chart_Analyse_Stunden Name field
    '''</summary>
    Friend WithEvents Chart_Analyse_Stunden As ValtaRel.UC_Statistik_Series
    
    '''<summary>
    '''TeBlo_Statistik_Reparaturen Name field
    '''</summary>
    Friend WithEvents TeBlo_Statistik_Reparaturen As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Chart_Analyse_Reparaturen Name field
    '''</summary>
    Friend WithEvents Chart_Analyse_Reparaturen As ValtaRel.UC_Statistik_Series
    
    '''<summary>
    '''TeBlo_Statistik_Tankungen Name field
    '''</summary>
    Friend WithEvents TeBlo_Statistik_Tankungen As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Chart_Analyse_Tankungen Name field
    '''</summary>
    Friend WithEvents Chart_Analyse_Tankungen As ValtaRel.UC_Statistik_Series
    
    '''<summary>
    '''mti_Media Name field
    '''</summary>
    Friend WithEvents mti_Media As MahApps.Metro.Controls.MetroTabItem
    
    '''<summary>
    '''UC_Media Name field
    '''</summary>
    Friend WithEvents UC_Media As ValtaRel.UC_Media
    
    '''<summary>
    '''GrSplit_Horizontal Name field
    '''</summary>
    Friend WithEvents GrSplit_Horizontal As System.Windows.Controls.GridSplitter
    
    '''<summary>
    '''GrSplit_Vertical Name field
    '''</summary>
    Friend WithEvents GrSplit_Vertical As System.Windows.Controls.GridSplitter
    
    '''<summary>
    '''brdDeletePanel Name field
    '''</summary>
    Friend WithEvents brdDeletePanel As System.Windows.Controls.Border
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/ValtaRel;component/module/stammdaten/fahrzeugeundgeraete/mainpage_fahrzeugeundgeraete.x"& _ 
                "aml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.[Delegate]
        Return System.[Delegate].CreateDelegate(delegateType, Me, handler)
    End Function
End Class
