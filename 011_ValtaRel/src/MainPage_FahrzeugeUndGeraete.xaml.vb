Imports System.Data.SqlClient
Imports System
Imports Syncfusion.Data.Extensions
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows.Controls
Imports ValtaRel.ClsTreeView

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents txtStartmenuUser As System.Windows.Controls.TextBlock
    Friend WithEvents SPPageNotch As System.Windows.Controls.StackPanel
    Friend WithEvents btnFavorite As System.Windows.Controls.Button
    Friend WithEvents DDB_Help As MahApps.Metro.Controls.DropDownButton
    Friend WithEvents MI_Help_Notes As System.Windows.Controls.MenuItem
    Friend WithEvents MI_Helpcenter As System.Windows.Controls.MenuItem
    Friend WithEvents MI_CreateAsStandAlone As System.Windows.Controls.MenuItem
    Friend WithEvents MI_ChangeLog As System.Windows.Controls.MenuItem
    Friend WithEvents btnPageSettings As System.Windows.Controls.Button
    Friend WithEvents btnRefresh As System.Windows.Controls.Button
    Friend WithEvents btnNotchOut As System.Windows.Controls.Button
    Friend WithEvents btnNotchIn As System.Windows.Controls.Button
    Friend WithEvents btnClosePage As System.Windows.Controls.Button
    Friend WithEvents AdminInfos As System.Windows.Controls.Label
    Friend WithEvents MTC As MahApps.Metro.Controls.MetroAnimatedTabControl
    Friend WithEvents MTI_Fahrzeugdetails As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents WP_Basisdaten As System.Windows.Controls.WrapPanel
    Friend WithEvents UC_User As UC_TextboxText
    Friend WithEvents UC_Timestamp As UC_TextboxText
    Friend WithEvents UC_FavPic As UC_FavoritePicture
    Friend WithEvents UC_Kennzeichen As UC_TextboxText
    Friend WithEvents UC_Fahrzeugbeschreibung As UC_TextboxText
    Friend WithEvents UC_Hersteller As UC_TextboxText
    Friend WithEvents UC_GeräteGrID As UC_Combobox
    Friend WithEvents UC_Zulassung As UC_DatePicker
    Friend WithEvents UC_Fahrgestellnummer As UC_TextboxText
    Friend WithEvents UC_KENummer As UC_TextboxText
    Friend WithEvents UC_JAP As UC_Combobox
    Friend WithEvents UC_Sonstiges As UC_TextboxTextAutosize
    Friend WithEvents UC_Kommentar As UC_TextboxTextAutosize
    Friend WithEvents UC_FuGID As UC_TextboxText
    Friend WithEvents UC_Löschen As UC_TextboxText
    Friend WithEvents MTI_Details As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents Gr_Details As System.Windows.Controls.Grid
    Friend WithEvents SP_WeitereDetails As System.Windows.Controls.StackPanel
    Friend WithEvents UC_BetriebsID As UC_Combobox
    Friend WithEvents UC_für As UC_TextboxTextAutosize
    Friend WithEvents UC_VerwKostenstID As UC_Combobox
    Friend WithEvents SP_Schnittstellen As System.Windows.Controls.StackPanel
    Friend WithEvents UC_SchnittID As UC_TextboxText
    Friend WithEvents UC_TankID As UC_TextboxText
    Friend WithEvents UC_TBID As UC_TextboxNumbers
    Friend WithEvents UC_RessourceGruppe As UC_TextboxText
    Friend WithEvents UC_RessourceNr As UC_TextboxText
    Friend WithEvents btnAutoHochzählen As System.Windows.Controls.Button
    Friend WithEvents UC_Breite As UC_TextboxText
    Friend WithEvents UC_heimTanker As UC_ToggleSwitch
    Friend WithEvents UC_FuerReporter As UC_ToggleSwitch
    Friend WithEvents MTI_Preisermittlung As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents Gr_Preisermittlung As System.Windows.Controls.Grid
    Friend WithEvents SP_Spezial2 As System.Windows.Controls.StackPanel
    Friend WithEvents UC_Anschaffungsdatum As UC_DatePicker
    Friend WithEvents SP_PreisermittlungInfo_UC_Anschaffungsdatum As System.Windows.Controls.StackPanel
    Friend WithEvents UC_Anschaffungspreis As UC_TextboxNumbers
    Friend WithEvents SP_PreisermittlungInfo_UC_Anschaffungspreis As System.Windows.Controls.StackPanel
    Friend WithEvents UC_NutzungsdauerJahre As UC_TextboxNumbers
    Friend WithEvents SP_PreisermittlungInfo_UC_Nutzungsdauer As System.Windows.Controls.StackPanel
    Friend WithEvents GrAbschreibung As System.Windows.Controls.Grid
    Friend WithEvents SP_Abschreibung As System.Windows.Controls.StackPanel
    Friend WithEvents TeBloAbschreibung As System.Windows.Controls.TextBlock
    Friend WithEvents SP_Restwert As System.Windows.Controls.StackPanel
    Friend WithEvents TeBloRestwert As System.Windows.Controls.TextBlock
    Friend WithEvents PBABschreibung As MahApps.Metro.Controls.MetroProgressBar
    Friend WithEvents TeBloHinweis As System.Windows.Controls.TextBlock
    Friend WithEvents TeBloPercent As System.Windows.Controls.TextBlock
    Friend WithEvents SP_Spezial3 As System.Windows.Controls.StackPanel
    Friend WithEvents UC_BetriebsstdJahr As UC_TextboxNumbers
    Friend WithEvents SP_PreisermittlungInfo_UC_BetriebsstdJahr As System.Windows.Controls.StackPanel
    Friend WithEvents UC_BetriebsstoffeStd As UC_TextboxNumbers
    Friend WithEvents SP_PreisermittlungInfo_UC_BetriebsstoffeStd As System.Windows.Controls.StackPanel
    Friend WithEvents UC_ReparaturJahr As UC_TextboxNumbers

    ''' <summary>
    ''' Flag used by the WPF component-loading pattern so the XAML content is loaded only once per
    ''' instance, even if InitializeComponent is called again.
    ''' </summary>
    Private _contentLoaded As Boolean
End Class
