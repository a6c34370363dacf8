' The pages' named elements as WPF generates them from each page's .xaml (011's obj/*.g.vb), typed with the stand-ins;
' the constructor builds the page's element tree from its own .xaml (XamlStandIn), as InitializeComponent does.
Imports MahApps.Metro.Controls
Imports LiveCharts.Wpf

Partial Public Class MainPage_Lieferanten
    Inherits Page
    ''' <summary>
    ''' Each constructor here passes the instance and its .xaml file name to XamlStandIn.Load. The
    ''' field names are the element names of that .xaml, umlauts and case included, so an element
    ''' renamed there needs the same name here.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Lieferanten.xaml")
    End Sub
    ''' <summary>
    ''' Grid_Page, the three rows, the two columns and the two splitters at the end recur under the
    ''' same names and types on every MainPage class in this file, so code shared by the pages can
    ''' address them alike.
    ''' </summary>
    Friend Grid_Page, GrZusatz As Grid
    Friend Row_Title, Row_Page, Row_Flexi As RowDefinition
    Friend Col_1, Col_2 As ColumnDefinition
    Friend brdUeberschrift, brdLoadData, brdDeletePanel As Border
    Friend ImgPage As Image
    Friend txtStartmenuUser, TeBloLoadData As TextBlock
    Friend SPPageNotch, WP_Details As StackPanel
    Friend btnFavorite, btnPageSettings, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, _
        btnSaveAndNext, btnAddAnsprechpartner As Button
    ''' <summary>
    ''' DropDownButton and the Metro tab types come from MahApps.Metro.Controls through the Imports
    ''' at the top.
    ''' </summary>
    Friend DDB_Help As DropDownButton
    Friend MI_Help_Notes, MI_Helpcenter, MI_CreateAsStandAlone As MenuItem
    Friend AdminInfos As Label
    ''' <summary>
    ''' TabControl_More is a MetroAnimatedTabControl here but a MetroAnimatedSingleRowTabControl on
    ''' MainPage_Personaldaten and MainPage_FahrzeugeUndGeraete. Code that reaches it on several
    ''' pages cannot assume one type.
    ''' </summary>
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend MTI_Basis, MTI_Details, mti_Ansprechpartner, mti_Karte, mti_Media As MetroTabItem
    Friend WP_Basis As WrapPanel
    ''' <summary>
    ''' The list continues across lines with _, and the single As clause at its end types every name
    ''' before it.
    ''' </summary>
    Friend UC_User, UC_ClientID, UC_isdeleted, UC_Timestamp, UC_LieferantJD, UC_Anrede, UC_NameVorname, UC_Straße, _
        UC_PLZ, UC_Ort, UC_Kreditor, UC_KDNummer, UC_Tel, UC_TelKurzwahl, UC_Tel2, UC_Fax, UC_LieferantUnterscheidID, _
        UC_BankName, UC_BankKonto, UC_IBAN, UC_BIC As UC_TextboxText
    Friend UC_FavPic As UC_FavoritePicture
    Friend UC_Mail As UC_TextboxMail
    Friend UC_Sonstiges As UC_TextboxTextAutosize
    Friend UC_Search, UC_Search_Ansprechpartner As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    ''' <summary>
    ''' SP_Ansprechpartner is a VirtualizingStackPanel, unlike the plain StackPanels above.
    ''' </summary>
    Friend SP_Ansprechpartner As VirtualizingStackPanel
    Friend UC_NoData As UC_ElementNotAssigned
    Friend UC_Map As UC_Map
    Friend UC_Media As UC_Media
    Friend GrSplit_Horizontal, GrSplit_Vertical As GridSplitter
End Class

Partial Public Class MainPage_Fremdgeraete
    Inherits Page
    ''' <summary>
    ''' The class name drops the umlaut, while MTI_Fremdgeräte and WP_Fremdgeräte keep it, as their
    ''' element names in the .xaml do.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Fremdgeraete.xaml")
    End Sub
    Friend Grid_Page, GrZusatz As Grid
    Friend Row_Title, Row_Page, Row_Flexi As RowDefinition
    Friend Col_1, Col_2 As ColumnDefinition
    Friend brdUeberschrift, brdLoadData, brdDeletePanel As Border
    Friend ImgPage As Image
    Friend txtStartmenuUser, TeBlo_Statistik_Stunden, TeBlo_Statistik_Kosten, TeBloLoadData As TextBlock
    Friend SPPageNotch As StackPanel
    Friend btnFavorite, btnPageSettings, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, _
        btnSaveAndNext As Button
    Friend DDB_Help As DropDownButton
    Friend MI_Help_Notes, MI_Helpcenter, MI_CreateAsStandAlone As MenuItem
    Friend AdminInfos As Label
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend MTI_Fremdgeräte, mti_Media, mti_Analyse As MetroTabItem
    Friend WP_Fremdgeräte As WrapPanel
    Friend UC_FavPic As UC_FavoritePicture
    ''' <summary>
    ''' UC_ClientID is a numbers box here but a text box on Lieferanten, Personaldaten and Kunden.
    ''' The same name carries a different type per page.
    ''' </summary>
    Friend UC_ClientID, UC_Preis As UC_TextboxNumbers
    Friend UC_User, UC_Timestamp, UC_isdeleted, UC_Kennzeichen, UC_Fahrzeugbeschreibung, UC_von As UC_TextboxText
    Friend UC_JAP As UC_Combobox
    Friend UC_Search As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    Friend UC_Media As UC_Media
    ''' <summary>
    ''' Both charts are UC_Statistik_Series, a type distinct from UC_Statistik and
    ''' UC_Statistik_LineChart below.
    ''' </summary>
    Friend Chart_Analyse_Stunden, Chart_Analyse_Euro As UC_Statistik_Series
    Friend GrSplit_Horizontal, GrSplit_Vertical As GridSplitter
End Class

Partial Public Class SubPage_FahrzeugeUndGeraete_Aendern
    Inherits Page
    Public Sub New()
        ' The class is named _Aendern, but its tree comes from
        ' SubPage_FahrzeugeUndGeraete_Preiseaendern.xaml. It is the file name passed here, not the
        ' class name, that has to match the .xaml.
        XamlStandIn.Load(Me, "SubPage_FahrzeugeUndGeraete_Preiseaendern.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend TeBloTitle, TeBlo_TitleElements, TeBloSpeichern As TextBlock
    Friend SP_Elements, SP_Spezial1 As StackPanel
    Friend UC_Preis, UC_txtProzente, UC_Extern As UC_TextboxNumbers
    Friend btnCalcExtern, btnAbort, btnSave As Button
    ''' <summary>
    ''' CBInfo is typed Object, so whatever element bears that name can be assigned. Callers must
    ''' cast it before using its members.
    ''' </summary>
    Friend CBInfo As Object
    Friend brdLoading As Border
End Class

Partial Public Class SubPage_Personaldaten_PreiseAendern
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Personaldaten_PreiseAendern.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend TeBloTitle, TeBlo_TitleElements, TeBloSpeichern As TextBlock
    Friend SP_Elements, SP_Spezial1 As StackPanel
    ''' <summary>
    ''' These fields are those of SubPage_FahrzeugeUndGeraete_Aendern minus UC_txtProzente and
    ''' btnCalcExtern.
    ''' </summary>
    Friend UC_Preis, UC_Extern As UC_TextboxNumbers
    Friend btnAbort, btnSave As Button
    Friend CBInfo As Object
    Friend brdLoading As Border
End Class

Partial Public Class UC_EditTableValues
    Inherits UserControl
    ''' <summary>
    ''' This is a UserControl rather than a Page, and its .xaml name is passed in lower case. Its
    ''' fields mostly match Page_EditTables below, which adds UC_Tables but lacks btnAddNew,
    ''' btnBack, btnSaveNew and SP_NewFields.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "uc_edittablevalues.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend Col As ColumnDefinition
    Friend TeBloTitle, TeBloCounter As TextBlock
    Friend MATC As MetroAnimatedTabControl
    Friend MTI_List, MTI_AddNew As MetroTabItem
    Friend brdList As Border
    Friend DG As DataGrid
    Friend SP_Search, SP_NewFields As StackPanel
    Friend btnAddNew, btnSave, btnBack, btnSaveNew As Button
    Friend UC_AddNew As UC_TextboxText
End Class

Partial Public Class SubPage_Lieferanten_Ansprechpartner
    Inherits Page
    ''' <summary>
    ''' The fields are the same, name for name and type for type, as SubPage_Kunden_Ansprechpartner
    ''' further down; only the .xaml loaded differs.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Lieferanten_Ansprechpartner.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend TeBloTitle As TextBlock
    Friend MATC As MetroAnimatedTabControl
    Friend UC_ID As UC_TextboxNumbers
    Friend UC_Anrede As UC_Combobox
    Friend UC_Ansprechpartner, UC_Abteilung, UC_Durchwahl, UC_Telefon, UC_Fax As UC_TextboxText
    Friend UC_Mail As UC_TextboxMail
    Friend btnAbort, btnSave As Button
End Class

Partial Public Class SubPage_Fremdgeraete_Neu
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Fremdgeraete_Neu.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend TeBloTitle, TeBloSpeichern As TextBlock
    Friend TabControl_More As MetroAnimatedTabControl
    Friend mti_Pflichtangaben, mti_Speichern As MetroTabItem
    Friend UC_Kopfdaten_Kennzeichen As UC_TextboxText
    Friend btnAddObject, btnBack_Speichern, btnSave As Button
    Friend SP_CheckChangesParent, SP_SaveAbort As StackPanel
    Friend WP_CheckChanges As WrapPanel
    Friend brdLoading As Border
End Class

Partial Public Class SubPage_Personaldaten_LohnSpecials
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Personaldaten_LohnSpecials.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend TeBloTitle, TeBloSpeichern As TextBlock
    Friend UC_ReiseK, UC_SchwerbehindertenUrlaub, UC_RAZMax, UC_RAZMin, UC_WochenAZ, UC_Lohngruppe As UC_TextboxText
    ''' <summary>
    ''' UC_UrlaubsAnspruch is a numbers box, and the shared text fields are text boxes, matching the
    ''' types the same names carry on MainPage_Personaldaten.
    ''' </summary>
    Friend UC_UrlaubsAnspruch As UC_TextboxNumbers
    Friend UC_Rufbereitschaftsperson As UC_ToggleSwitch
    Friend btnAbort, btnSave As Button
    Friend brdLoading As Border
End Class

' the leave and overtime charts of Personaldaten, which run their statements (SetStatistik)
Partial Public Class UC_Statistik_LineChart
    Inherits UserControl
    Private Sub InitializeComponent()
        XamlStandIn.Load(Me, "UC_Statistik_LineChart.xaml")
    End Sub
    ''' <summary>
    ''' No constructor is declared in this class, and InitializeComponent is private. Only the
    ''' class's own code can run Load, and it must do so before LineChart, AxisX or AxisY are read.
    ''' </summary>
    Friend TeBloChartTitle As TextBlock
    ''' <summary>
    ''' CartesianChart and Axis come from LiveCharts.Wpf through the Imports at the top.
    ''' </summary>
    Friend LineChart As CartesianChart
    Friend AxisX, AxisY As Axis
    Friend brdNoData As Border
End Class

' the statistics chart of the pages (Leistungsbereiche, Material, Lieferanten), which runs its statement (SetStatistik)
Partial Public Class UC_Statistik
    Inherits UserControl
    Private Sub InitializeComponent()
        XamlStandIn.Load(Me, "UC_Statistik.xaml")
    End Sub
    ''' <summary>
    ''' The chart test reads CartesianChart.Series and CartesianAxisX.Labels of a fresh New
    ''' UC_Statistik. The tree that the private InitializeComponent loads from UC_Statistik.xaml
    ''' therefore has to be in place once the instance is built.
    ''' </summary>
    Friend TeBloChartTitle As TextBlock
    Friend CartesianChart As CartesianChart
    ''' <summary>
    ''' PieChart is declared with its own pair of axes next to the cartesian chart. The test checks
    ''' only the cartesian side.
    ''' </summary>
    Friend PieChart As PieChart
    Friend CartesianAxisX, CartesianAxisY, PieAxisX, PieAxisY As Axis
    ''' <summary>
    ''' DropDownButton is written fully qualified here, although the Imports already brings in
    ''' MahApps.Metro.Controls; both forms name the same type.
    ''' </summary>
    Friend DDB_EditSeries As MahApps.Metro.Controls.DropDownButton
    Friend MI_SeriesLine, MI_SeriesPie As MenuItem
    Friend brdNoData, brdLoading As Border
End Class

Partial Public Class MainPage_Personaldaten
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        XamlStandIn.Load(Me, "MainPage_Personaldaten.xaml")
    End Sub
    ''' <summary>
    ''' InitializeComponent is Public and implements IComponentConnector.InitializeComponent, so it
    ''' can be called by name or through that interface. No constructor in this class calls it.
    ''' </summary>
    Friend Grid_Page, GrZusatz As Grid
    Friend Row_Title, Row_Page, Row_Flexi As RowDefinition
    Friend Col_1, Col_2 As ColumnDefinition
    Friend brdUeberschrift, Hallo, brdZuAbgang, brdLoadData, brdDeletePanel As Border
    Friend ImgPage As Image
    Friend txtStartmenuUser, TeBlo_UrlaubVorjahr, TeBlo_Anspruch, TeBlo_Genommen, TeBlo_Rest, TeBlo_ÜberstundenVorjahr, _
        TeBlo_ÜberstundenGeleistet, TeBlo_ÜberstundenAbgefeiert, TeBlo_ÜberstundenRestÜStd, TeBlo_Ältester, _
        TeBlo_Jüngster, TeBlo_AlterDurchschnitt, TeBlo_Ältester1, TeBloLoadData As TextBlock
    Friend SPPageNotch, SP_Wegegeld As StackPanel
    Friend btnFavorite, btnPageSettings, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnUrlaubÜberstunden, _
        btnPersonalplaner, btnVerwSpezialitäten, btnAddAnbaugeräte, btnEditWegegeld, btnNew, btnAbort, btnSave, _
        btnSaveAndNext, btn_AdminEditModellID, btnAutoHochzählen As Button
    Friend DDB_Help, DDB_ÜStd, DDB_More As DropDownButton
    Friend MI_Help_Notes, MI_Helpcenter, MI_CreateAsStandAlone, MI_Zugang, MI_Abgang, MI_Rest, MI_Arbeitszeiten, _
        MI_Rahmenarbeitszeiten As MenuItem
    Friend AdminInfos As Label
    Friend TabControl_More As MetroAnimatedSingleRowTabControl
    Friend mti_Urlaub, mti_Spezialitäten, mti_Wegegeld, mti_Alter, mti_Preishistorie, mti_Media, MTI_Personaldaten, _
        MTI_1, MTI_Lohn, MTI_2, MTI_3, MTI_4 As MetroTabItem
    ''' <summary>
    ''' The two line charts are UC_Statistik_LineChart instances, whose own named elements are
    ''' declared above.
    ''' </summary>
    Friend UC_Statistik_Urlaub, UC_Statistik_Überstunden As UC_Statistik_LineChart
    Friend UC_Search_Spezialitäten, UC_Search_Anbaugeräte, UC_Search As UC_TextboxSearch
    Friend SP_Spezialitäten As VirtualizingStackPanel
    Friend UC_NoData_Spezialitäten, UC_NoData_Wegegeld As UC_ElementNotAssigned
    Friend IB_Jüngster1, IB_AlterDurchschnitt1, IB_Ältester1 As UC_InfoBorder
    ''' <summary>
    ''' Chart with AxisX and AxisY is a plain LiveCharts CartesianChart on the page itself, separate
    ''' from the two line-chart controls.
    ''' </summary>
    Friend Chart As CartesianChart
    Friend AxisX, AxisY As Axis
    Friend UC_Preishistorie As UC_Preishistorie
    Friend UC_Media As UC_Media
    Friend MTC As MetroAnimatedTabControl
    Friend WP_Personaldaten As WrapPanel
    ''' <summary>
    ''' This page and MainPage_FahrzeugeUndGeraete have UC_Löschen where Lieferanten, Fremdgeraete
    ''' and Kunden have UC_isdeleted or UC_isDeleted. Code picking fields by name must handle both.
    ''' </summary>
    Friend UC_User, UC_Timestamp, UC_PersID, UC_Löschen, UC_ClientID, UC_Vorname, UC_Name, UC_PersNr, UC_Tätigkeit, _
        UC_SchwerbehindertenUrlaub, UC_Kostenstelle, UC_Mobiltelefongeschäftlich, UC_Straße, UC_Wohnort, _
        UC_Telefonprivat, UC_Mobiltelefonprivat, UC_Familienstand, UC_Kinder, UC_BeginnATZ, UC_Freisetzung, UC_RAZMin, _
        UC_RAZMax, UC_Lohngruppe, UC_WochenAZ, UC_SchnittID, UC_TBID, UC_RessourceGruppe, UC_RessourceNr, UC_RepPin, _
        UC_Transponder As UC_TextboxText
    Friend UC_FavPic As UC_FavoritePicture
    Friend UC_Personengruppe, UC_BetriebsID, UC_NTUser, UC_VerwKostenstID, UC_KolID, UC_VerwFachberID, UC_Kennzeichen, _
        UC_ModellID, UC_LohngruppeZuschlagsrelevant, UC_Lohnverarbeitung, UC_PZELogik, UC_KommtRundung, UC_GehtRundung, _
        UC_KommtPuffer, UC_GehtPuffer, UC_PZEVerarbeitung, UC_Pausenregel As UC_Combobox
    Friend UC_Euro, UC_PersExtern, UC_UrlaubsAnspruch, UC_PLZ, UC_07 As UC_TextboxNumbers
    Friend UC_Kommentar As UC_TextboxTextAutosize
    Friend UC_Mail, UC_Mailgeschaeftlich As UC_TextboxMail
    Friend UC_TitleGeburtstag As UC_TextblockTitle
    Friend UC_Geburtstag, UC_SaisonVon, UC_SaisonBis, UC_beschäftigtseit, UC_Dienstzeitseit, UC_13 As UC_DatePicker
    Friend UC_IsReisekostenfähig, UC_IsTagegeld As UC_ToggleSwitch
    Friend GrPZE As GroupBox
    Friend Info_KeineArbeitszeit, Info_ArbeitszeitVorhanden, Info_KeineRahmenArbeitszeit, _
        Info_RahmenArbeitszeitVorhanden As UC_InfoLabel
    Friend UC_Flexi As UC_Flexi
    Friend GrSplit_Horizontal, GrSplit_Vertical As GridSplitter
End Class

Partial Public Class MainPage_FahrzeugeUndGeraete
    ''' <summary>
    ''' The constructor only calls InitializeComponent, so creating the page and calling the
    ''' interface method load the same file. A further call after construction runs Load a second
    ''' time.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        XamlStandIn.Load(Me, "MainPage_FahrzeugeUndGeraete.xaml")
    End Sub
    Friend Grid_Page, Gr_Details, Gr_Preisermittlung, GrAbschreibung, GrZusatz As Grid
    Friend Row_Title, Row_Page, Row_Flexi As RowDefinition
    Friend Col_1, Col_2 As ColumnDefinition
    ''' <summary>
    ''' Unlike the other main pages, this one names no brdLoadData and no TeBloLoadData.
    ''' </summary>
    Friend brdUeberschrift, brdDeletePanel As Border
    Friend ImgPage, ImgChangingArrow_Tankungen, Img_PlausiIntern, Img_PlausiExtern As Image
    Friend txtStartmenuUser, TeBloGK, Gesamtkosten, TeBloChaningPercent_Tankungen, TeBloGK_Tankungen, _
        Gesamtkosten_Tankungen, TeBlo_Statistik_Buchungsstunden, TeBlo_Statistik_Reparaturen, TeBlo_Statistik_Tankungen, _
        TeBloAbschreibung, TeBloRestwert, TeBloHinweis, TeBloPercent As TextBlock
    Friend SPPageNotch, SP_Prüftermine, SP_Reparaturen, SP_Ersatzteile, SP_Anbaugeräte, SP_Changings_Tanken, _
        SP_Changing_Tankungen, SP_WeitereDetails, SP_Schnittstellen, SP_Spezial2, _
        SP_PreisermittlungInfo_UC_Anschaffungsdatum, SP_PreisermittlungInfo_UC_Anschaffungspreis, _
        SP_PreisermittlungInfo_UC_Nutzungsdauer, SP_Abschreibung, SP_Restwert, SP_Spezial3, _
        SP_PreisermittlungInfo_UC_BetriebsstdJahr, SP_PreisermittlungInfo_UC_BetriebsstoffeStd, _
        SP_PreisermittlungInfo_UC_ReparaturJahr, SP_Spezial1, SP_PreisIntern As StackPanel
    Friend btnFavorite, btnPageSettings, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnVerwPrueftermine, _
        btnVerwErsatzteile, btnAddAnbaugeräte, btnNew, btnAbort, btnSave, btnSaveAndNext, btnAutoHochzählen, _
        btnPreisermittlung, btnCalcExtern As Button
    Friend DDB_Help, DDB_Jahre_Reparaturen, DDB_Jahre_Tankungen As DropDownButton
    Friend MI_Help_Notes, MI_Helpcenter, MI_CreateAsStandAlone, MI_ChangeLog As MenuItem
    Friend AdminInfos As Label
    Friend TabControl_More As MetroAnimatedSingleRowTabControl
    Friend mti_Prüftermine, mti_Reparaturen, mti_Ersatzteile, mti_Anbaugeräte, mti_Tankungen, mti_Analyse, mti_Media, _
        MTI_Fahrzeugdetails, MTI_Details, MTI_Preisermittlung As MetroTabItem
    Friend UC_Search_Prüftermine, UC_Search_Reparaturen, UC_Search_Ersatzteile, UC_Search_Anbaugeräte, _
        UC_Search_Tankungen, UC_Search As UC_TextboxSearch
    Friend UC_NoData_Prüftermine, UC_NoData_Reparaturen, UC_NoData_Ersatzteile, UC_NoData_Anbaugeräte, _
        UC_NoData_Tankungen As UC_ElementNotAssigned
    Friend SP_Tankungen As VirtualizingStackPanel
    ''' <summary>
    ''' DGMini is a UC_FlexiMini, declared next to the full UC_Flexi at the end.
    ''' </summary>
    Friend DGMini As UC_FlexiMini
    Friend Chart_Analyse_Stunden, Chart_Analyse_Reparaturen, Chart_Analyse_Tankungen As UC_Statistik_Series
    Friend UC_Media As UC_Media
    Friend MTC As MetroAnimatedTabControl
    Friend WP_Basisdaten As WrapPanel
    Friend UC_User, UC_Timestamp, UC_Kennzeichen, UC_Fahrzeugbeschreibung, UC_Hersteller, UC_Fahrgestellnummer, _
        UC_KENummer, UC_FuGID, UC_Löschen, UC_SchnittID, UC_TankID, UC_RessourceGruppe, UC_RessourceNr, UC_Breite As _
        UC_TextboxText
    Friend UC_FavPic As UC_FavoritePicture
    Friend UC_GeräteGrID, UC_JAP, UC_BetriebsID, UC_VerwKostenstID As UC_Combobox
    Friend UC_Zulassung, UC_Anschaffungsdatum As UC_DatePicker
    Friend UC_Sonstiges, UC_Kommentar, UC_für As UC_TextboxTextAutosize
    ''' <summary>
    ''' UC_TBID is a numbers box here but a text box on MainPage_Personaldaten.
    ''' </summary>
    Friend UC_TBID, UC_Anschaffungspreis, UC_NutzungsdauerJahre, UC_BetriebsstdJahr, UC_BetriebsstoffeStd, _
        UC_ReparaturJahr, UC_Preis, UC_txtProzente, UC_Extern As UC_TextboxNumbers
    Friend UC_heimTanker, UC_FuerReporter As UC_ToggleSwitch
    Friend PBABschreibung As MetroProgressBar
    Friend Preisinfo, UC_Preishinweis As UC_InfoLabel
    Friend TeBlo_PreisIntern As UC_TextblockTitle
    Friend UC_Flexi As UC_Flexi
    Friend GrSplit_Horizontal, GrSplit_Vertical As GridSplitter
End Class

Partial Public Class SubPage_Kunden_Ansprechpartner
    Inherits Page
    ''' <summary>
    ''' UC_Anrede is a combo here, while MainPage_Kunden and MainPage_Lieferanten type UC_Anrede as
    ''' a text box.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Kunden_Ansprechpartner.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend TeBloTitle As TextBlock
    Friend MATC As MetroAnimatedTabControl
    Friend UC_ID As UC_TextboxNumbers
    Friend UC_Anrede As UC_Combobox
    Friend UC_Ansprechpartner, UC_Abteilung, UC_Durchwahl, UC_Telefon, UC_Fax As UC_TextboxText
    Friend UC_Mail As UC_TextboxMail
    Friend btnAbort, btnSave As Button
End Class

''' <summary>Kunden (the page the menu opens: class MainPage_Kunden of VorlageZReO_MainPage_Kunden.xaml).</summary>
Partial Public Class MainPage_Kunden
    Public Sub New()
        XamlStandIn.Load(Me, "VorlageZReO_MainPage_Kunden.xaml")
    End Sub
    Friend Grid_Page, GrVornameNachname, Gr_Details, Gr_Businessterms, GrZusatz As Grid
    Friend Row_Title, Row_Page, Row_Flexi As RowDefinition
    Friend Col_1, Col_2 As ColumnDefinition
    Friend brdUeberschrift, brdColorVorschau, brdLoadData, brdDeletePanel As Border
    Friend ImgPage, Img_Anrede, Img_RG As Image
    Friend txtStartmenuUser, TeBlo_Anrede, TeBlo_Statistik_Buchungsstunden, TeBloLoadData As TextBlock
    Friend SPPageNotch, SP_Adresszusatz, SP_Name, SP_Private, SP_Organisation, WP_Details, SP_BTs_01, SP_BTs_02 As _
        StackPanel
    Friend btnFavorite, btnPageSettings, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnGetNameRG, btnGetPLZ, _
        btnGetStadt, btnNew, btnAbort, btnSave, btnSaveAndNext, btnAddAnsprechpartner, btnAddLieferanschriften As Button
    Friend DDB_Help, DDB_Anrede, DDB_Jahre As DropDownButton
    Friend MI_Help_Notes, MI_Helpcenter, MI_CreateAsStandAlone, MI_NewMask, MI_ResetBTFieldValue As MenuItem
    Friend AdminInfos As Label
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend MTI_Basis, MTI_Details, MTI_Businessterms, mti_Ansprechpartner, mti_Aufträge, mti_Rechnungen, _
        mti_Lieferanschriften, mti_Karte, mti_Media, mti_Analyse As MetroTabItem
    Friend UCTitle_Vorname, UCTitle_NachName, UCTitle_Adresszusatz, UCTitle_Name, UC_TeBlo_Mail, UC_BT_Teblo_Name, _
        UC_BT_Teblo_Postleitzahl, UC_BT_Teblo_Stadt, UC_BT_Teblo_Land, UC_BT_Teblo_StraßeUndHausnummer, _
        UC_BT_Teblo_Mail, UC_BT_Teblo_LeitwegID As UC_TextblockTitle
    Friend UC_Vorname, UC_NachName, UC_Straße, UC_PLZundOrt, UC_Telefon, UC_Fax, UC_User, UC_Timestamp, UC_isDeleted, _
        UC_ClientID, UC_Kundennummer, UC_Anrede, UC_Debitor, UC_IBAN, UC_BIC, UC_BT_Name, UC_BT_Postleitzahl, _
        UC_BT_Stadt, UC_BT_StraßeUndHausnummer, UC_BT_Telefon, UC_BT_Mail, UC_BT_Bundesland As UC_TextboxText
    Friend UC_Adresszusatz, UC_Name, UC_Bemerkungen As UC_TextboxTextAutosize
    ''' <summary>
    ''' ColorGradientStop is a GradientStop, not a control, yet it is reached by name like the
    ''' elements.
    ''' </summary>
    Friend ColorGradientStop As GradientStop
    Friend SV_Privat, SV_Organisation As ScrollViewer
    Friend UC_Mail As UC_TextboxMail
    Friend WP_Basis As WrapPanel
    ''' <summary>
    ''' The picture field is UC_FavPic2 here but UC_FavPic on the other main pages.
    ''' </summary>
    Friend UC_FavPic2 As UC_FavoritePicture
    Friend UC_BT_Ansprechpartner, UC_BT_Land As UC_Combobox
    Friend UC_BT_LeitwegID As UC_TextboxNumbers
    Friend UC_Search, UC_Search_Ansprechpartner, UC_Search_Rechnungen, UC_Search_Lieferanschriften As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    Friend SP_Ansprechpartner, SP_Rechnungen, SP_Lieferanschriften As VirtualizingStackPanel
    Friend UC_NoData, UC_NoData_Rechnungen, UC_NoData_Lieferanschriften As UC_ElementNotAssigned
    Friend UC_Aufträge As UC_Aufträge
    Friend UC_Map As UC_Map
    Friend UC_Media As UC_Media
    ''' <summary>
    ''' Chart_Analyse is a UC_Statistik, the chart class the test drives with SetStatistik.
    ''' </summary>
    Friend Chart_Analyse As UC_Statistik
    Friend GrSplit_Horizontal, GrSplit_Vertical As GridSplitter
End Class

Partial Public Class UC_UrlaubUeberstunden
    Inherits UserControl
    ''' <summary>
    ''' In UC_UrlaubUeberstunden.xaml only the grid, the search box, the scroll viewer and two stack
    ''' panels are reached by name.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "UC_UrlaubUeberstunden.xaml")
    End Sub
    Friend GrUrlaubUeberstunden As Grid
    Friend UC_Search As UC_TextboxSearch
    Friend SV_UrlaubUeberstunden As ScrollViewer
    Friend SP_Main_Urlaub, SP_Hinweis As StackPanel
End Class

Partial Public Class Page_EditTables
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "Page_EditTables.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend Col As ColumnDefinition
    Friend TeBloTitle, TeBloCounter As TextBlock
    Friend MATC As MetroAnimatedTabControl
    Friend MTI_List, MTI_AddNew As MetroTabItem
    Friend brdList As Border
    Friend DG As DataGrid
    Friend SP_Search As StackPanel
    Friend btnSave As Button
    Friend UC_Tables As UC_Combobox
    Friend UC_AddNew As UC_TextboxText
End Class

Partial Public Class SubPage_Vorlage_ElementsWithGrid
    Inherits Page
    ''' <summary>
    ''' This page shares MATC, the three buttons, UC_Search, UC_NoData, SP_Elements and the four
    ''' fields with the page below. The page below drops Grid_Page, TeBloTitle, TeBloAnzahl and the
    ''' two named tabs.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Vorlage_ElementsWithGrid.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend TeBloTitle, TeBloAnzahl As TextBlock
    Friend MATC As MetroAnimatedTabControl
    Friend Ansicht_Verwaltung, Ansicht_AnlegenEditieren As MetroTabItem
    Friend btnNew, btnAbort, btnSave As Button
    Friend UC_Search As UC_TextboxSearch
    Friend UC_NoData As UC_ElementNotAssigned
    Friend SP_Elements As StackPanel
    Friend UC_ID, UC_Verschiebung As UC_TextboxNumbers
    Friend UC_Von, UC_Bis As UC_DatePicker
End Class

Partial Public Class SubPage_Vorlage_ElementsWithoutHeaderAndFooter
    Inherits Page
    Public Sub New()
        ' Code written for both template pages can use only the shared names; Grid_Page in
        ' particular has no field on this one.
        XamlStandIn.Load(Me, "SubPage_Vorlage_ElementsWithoutHeaderAndFooter.xaml")
    End Sub
    Friend MATC As MetroAnimatedTabControl
    Friend btnNew, btnAbort, btnSave As Button
    Friend UC_Search As UC_TextboxSearch
    Friend UC_NoData As UC_ElementNotAssigned
    Friend SP_Elements As StackPanel
    Friend UC_ID, UC_Verschiebung As UC_TextboxNumbers
    Friend UC_Von, UC_Bis As UC_DatePicker
End Class
