' The XAML-named fields of the compiled pages, generated from each page's .xaml (element names, and a Tag the XAML
' sets); late-bound (Object) where the code allows, typed where it handles an event or casts. A page with a constructor
' here is built from its own .xaml by XamlStandIn, as WPF's InitializeComponent builds it.
Imports System.Windows.Controls

Partial Public Class MainPage_Auftragsmanager
    Inherits Page
    ''' <summary>
    ''' Loading the XAML is this constructor's only step. VB field initializers run before the
    ''' constructor body, so the New UC_Flexi and New UC_Map further down already exist when the
    ''' load starts. Every plain Object field is Nothing until something assigns it.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Auftragsmanager.xaml")
    End Sub
    ''' <summary>
    ''' Every field typed Object is late-bound. Member uses such as the tests' Content.Children(0)
    ''' compile only with Option Strict Off. At run time they throw NullReferenceException while the
    ''' field is Nothing, and MissingMemberException if the object held lacks the member.
    ''' </summary>
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Row_Flexi As Object
    Friend Col_1 As Object
    Friend Col_2 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend MI_Auftragsberechtigung As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend AdminInfos As Object
    Friend MTC As Object
    Friend MTI_Auftrag As Object
    Friend WP_Auftrag As Object
    Friend UC_Auftragsstatus As Object
    Friend UC_X As Object
    Friend UC_Y As Object
    Friend UC_User As Object
    Friend chkErledigt As Object
    Friend UC_TeleEinsatzID As Object
    Friend UC_TimeStamp As Object
    Friend UC_AuftragsErinnID As Object
    Friend UC_Datum As Object
    Friend UC_Name As Object
    Friend UC_Auftragsbeschreibung As Object
    Friend UC_AuftragsDatum As Object
    Friend UC_FreiAuftNr As Object
    Friend UC_Kategorie As Object
    Friend UC_AuftragsUnterscheid As Object
    Friend MTI_Details As Object
    Friend GrDetails As Object
    Friend UC_Ortsbeschr As Object
    Friend UC_ProbNr As Object
    Friend UC_AusfuehrDurch As Object
    Friend UC_BuchPers As Object
    Friend UC_Termin As Object
    Friend UC_ErledigtAm As Object
    Friend UC_Priorität As Object
    Friend UC_Tiefe As Object
    Friend UC_BearbeiterID As Object
    Friend UC_KundenAnsprechID As Object
    Friend SP_What3Words As Object
    Friend btnRefreshWhat3Words As Object
    Friend UC_What3Words As Object
    Friend UC_AntwortSonstiges As Object
    Friend UC_MWSt As Object
    Friend UC_Vorkkosten As Object
    Friend UC_AuftragFür As Object
    Friend UC_Kundennummer As Object
    Friend btnKundenVersandMails As Object
    Friend UC_VerwHauhsID As Object
    Friend UC_SachkontoID As Object
    Friend UC_VerwKostenstID As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend btnSaveAndNext As Object
    Friend brdAuftragsstatus As Object
    Friend DDB As Object
    Friend UC_Search As Object
    Friend GrZusatz As Object
    Friend TeBloInfo_Neu As Object
    ''' <summary>
    ''' Typed and created at construction, so early-bound calls on the grid control (BuildGrid,
    ''' GetDT, GetDGMain in the tests of the sibling page) find an instance from the start rather
    ''' than waiting on a late-bound assignment.
    ''' </summary>
    Friend UC_Flexi As New UC_Flexi
    Friend TabControl_More As Object
    Friend mti_Karte As Object
    ''' <summary>
    ''' Created with the page like UC_Flexi, so map calls bind at compile time and never meet
    ''' Nothing right after New.
    ''' </summary>
    Friend UC_Map As New UC_Map
    Friend mti_Buchungen As Object
    Friend UC_Search_Buchungen As Object
    Friend SP_Buchungen As Object
    Friend UC_NoData_Buchungen As Object
    Friend mti_Media As Object
    Friend UC_Media As Object
    Friend mti_Ansprechpartner As Object
    Friend btnAddAnsprechpartner As Object
    Friend UC_Search_Ansprechpartner As Object
    Friend SP_Ansprechpartner As Object
    Friend UC_NoData_Ansprechpartner As Object
    Friend mti_Rabatte As Object
    Friend DDB_EditRabatte As Object
    Friend MI_EditRabatte As Object
    Friend SP_Rabatte As Object
    Friend UC_NoData As Object
    Friend mti_Statistik As Object
    Friend TeBloChartTitle As Object
    Friend UCChart_Kuchen As Object
    Friend mti_Statistik2 As Object
    Friend mti_Historie As Object
    Friend mti_Genehmigung As Object
    Friend TeBlo_Zurückgereicht As Object
    Friend SP_Zurückgereicht As Object
    Friend TeBlo_Weitergereicht As Object
    Friend SP_Weitergereicht As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
    Friend brdLoadData As Object
    Friend TeBloLoadData As Object
    Friend brdDeletePanel As Object
End Class

Partial Public Class MainPage_Ressourcenmanager2
    Inherits Page
    ''' <summary>
    ''' The tests build this page with New and at once read SP_Material's Visibility and the text of
    ''' UC_Material, UC_Datum and UC_Menge. Whatever those fields hold must therefore be in place by
    ''' the end of this constructor. This class declares no initializers of its own for them.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Ressourcenmanager2.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Row_Flexi As Object
    Friend Col_1 As Object
    Friend Col_2 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend MTC As Object
    Friend MTI_Basis As Object
    Friend WP_Basis As Object
    Friend UC_Datum As Object
    Friend SP_Kennzeichen As Object
    Friend UC_Kennzeichen As Object
    Friend SP_Material As Object
    Friend UC_Material As Object
    Friend SP_Artikel As Object
    Friend UC_Artikel As Object
    Friend SP_ChooseRessource As Object
    ''' <summary>
    ''' Declared as UC_Combobox, unlike its neighbours, so uses of it bind at compile time. Under
    ''' Option Strict Off, assigning an Object of another type to it fails with InvalidCastException
    ''' at the assignment instead of at first use.
    ''' </summary>
    Friend UC_ChooseRessource As UC_Combobox
    Friend DDB_Help2 As Object
    ''' <summary>
    ''' The tests switch a new issue's type by calling DDB_Fahrzeuge_Click and DDB_Material_Click
    ''' with Nothing for sender and event args. The choice works without these buttons being the
    ''' sender.
    ''' </summary>
    Friend DDB_Fahrzeuge As Object
    Friend DDB_Material As Object
    Friend DDB_Artikel As Object
    Friend UC_Einheit As Object
    ''' <summary>
    ''' Worked case from the tests: a new material issue for a material priced 10 with unit t, typed
    ''' quantity "3", shows Einheit t, EPreis 10 and Gesamt 30, i.e. 3 × 10. A quantity like 2.5 is
    ''' read under the German culture.
    ''' </summary>
    Friend UC_Menge As Object
    ''' <summary>
    ''' If this field's text is emptied before "Speichern", the save's price check throws on the
    ''' empty text. The page then reports "Datensatz nicht gespeichert!" instead of writing the
    ''' record.
    ''' </summary>
    Friend UC_EPreis As Object
    Friend UC_Gesamt As Object
    Friend UC_RueckstellMenge_Title As Object
    Friend UC_RueckstellMenge As Object
    Friend UC_Herausgeber As Object
    Friend UC_Empfänger As Object
    Friend UC_SollZurück As Object
    Friend UC_geplRückgabeDatum As Object
    ''' <summary>
    ''' On save, the date picked here goes to the issue's Rückgabe column; 20.02.2026 picked comes
    ''' back as that date.
    ''' </summary>
    Friend UC_Rückgabe As Object
    ''' <summary>
    ''' Order choice drives the vehicle price in the tests. With an order row whose AuftragFür is 1
    ''' chosen before vehicle B-RM 2 (Preis 40, Extern 55), UC_EPreis shows 55, even though
    ''' strIntExt was left at "intern".
    ''' </summary>
    Friend UC_AuftragserinnID As Object
    ''' <summary>
    ''' The text typed here, e.g. "Montag", is stored unchanged in the issue's geplRückgabeTermin
    ''' column on save.
    ''' </summary>
    Friend UC_geplRückgabeTermin As Object
    ''' <summary>
    ''' A newly saved material issue carries the LagerArtID of the store holding its material. In
    ''' the tests this is store 1, on which Splitt was placed.
    ''' </summary>
    Friend UC_LagerArtID As Object
    Friend UC_isChecked As Object
    Friend UC_Auftrag As Object
    Friend UC_RechnID As Object
    Friend UC_FreieLagerID As Object
    Friend UC_Timestamp As Object
    Friend UC_Zweck As Object
    Friend UC_Abschnitt As Object
    Friend UC_DeleteTimeStampArtikel As Object
    Friend UC_ClientID As Object
    Friend UC_Year As Object
    Friend UC_DeleteUserIDArtikel As Object
    Friend UC_User As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend btnSaveAndNext As Object
    Friend UC_Search As Object
    Friend brd_Blocked As Object
    Friend GrZusatz As Object
    Friend TeBloInfo_1 As Object
    Friend TeBloInfo_2 As Object
    Friend TeBloInfo_3 As Object
    Friend TeBloInfo_4 As Object
    Friend TeBloInfo_5 As Object
    ''' <summary>
    ''' Late-bound like the rest. The tests call SetFocusonID, GetDGMain and SelectedItems through
    ''' it. Deleting one open issue recalculates later issues (a later Splitt issue keeps EPreis
    ''' 10). A selection that also contains a settled issue deletes neither row.
    ''' </summary>
    Friend UC_Flexi As Object
    Friend TabControl_More As Object
    Friend mti_Media As Object
    Friend UC_Media As Object
    Friend mti_Materiallager As Object
    Friend SP_Materiallager As Object
    Friend UC_NoData As Object
    Friend mti_Statistik As Object
    Friend TeBloChartTitle As Object
    Friend UCChart As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
    Friend brdLoadData As Object
    Friend TeBloLoadData As Object
End Class

Partial Public Class MainPage_Ressourcenmanager
    Inherits Page
    ''' <summary>
    ''' WithEvents lets Handles clauses in the page's own code attach to this grid. New gives it a
    ''' real object, because this class loads no XAML and would otherwise leave the field Nothing.
    ''' </summary>
    Friend WithEvents Grid_Page As New Grid
    Friend Row_Flexi As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnNotchOut As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend btnRefresh As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend MTC As Object
    Friend mti_Fakturierung As Object
    Friend SP_Größe As Object
    Friend SP_Größen_Buttons1 As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend Grid_Main As Object
    Friend UC_Date As Object
    ''' <summary>
    ''' WithEvents so the page's Handles clauses fire when IsChecked changes; setting RB_M.IsChecked
    ''' = True in the tests is what reloads the resource list. The Tag holds a one-letter type code
    ''' as the XAML sets it.
    ''' </summary>
    Friend WithEvents RB_M As New RadioButton With {.Tag = "M"}
    ''' <summary>
    ''' Same wiring as RB_M. In the tests checking this one loads the vehicle list, e.g. a single
    ''' entry B-RM 1 in the Bezeichnung column.
    ''' </summary>
    Friend WithEvents RB_F As New RadioButton With {.Tag = "F"}
    ''' <summary>
    ''' Third type button, wired the same way, so a Handles clause listing all three covers every
    ''' type change.
    ''' </summary>
    Friend WithEvents RB_A As New RadioButton With {.Tag = "A"}
    ''' <summary>The type choice in one panel, as the page's XAML holds it: one radio button checked at a time.</summary>
    Public Sub New()
        ' g is never attached to the page; it only serves as the buttons' shared parent. WPF
        ' groups RadioButtons without a GroupName by parent, so checking RB_M after RB_F unchecks
        ' RB_F. Without a common parent both would stay checked.
        Dim g As New Grid
        ' Each RadioButton can have only one logical parent. Adding these buttons to another panel
        ' later throws InvalidOperationException unless they are first removed from g.
        For Each rb In {RB_M, RB_F, RB_A} : g.Children.Add(rb) : Next
    End Sub
    ''' <summary>
    ''' Stays Nothing after New; the tests assign it through an object initializer, which runs after
    ''' the constructor. The reload then puts a DataView with a Bezeichnung column into the
    ''' ItemsSource of the ComboBox at Content.Children(0).
    ''' </summary>
    Friend cb_Ressource As Object
    Friend tb_Einheit As Object
    Friend tb_Menge As Object
    Friend tb_EPreis As Object
    Friend btnEditAuftrag As Object
    Friend cb_Auftrag As Object
    Friend cb_Empfänger As Object
    Friend cb_Herausgeber As Object
    Friend Grid_Rückgabe As Object
    Friend check_SollZurück As Object
    Friend tb_geplRückgabeDatum As Object
    ''' <summary>
    ''' WithEvents and created up front, so a Handles clause on the return-date picker binds to a
    ''' real control even though no XAML is loaded for this page.
    ''' </summary>
    Friend WithEvents cb_RückgabeAm As New UC_DatePicker
    Friend tb_geplRückgabe As Object
    Friend tb_rMenge As Object
    Friend UC_Search As Object
    ''' <summary>
    ''' Typed and created here, because this page loads no XAML. The tests call
    ''' BuildGrid(strActModul, lngSourceID, lngDBObjectID) on it directly and then read GetDT, where
    ''' settled issues show "✔" and cost unit and centre read as "code | name".
    ''' </summary>
    Friend UC_Flexi As New UC_Flexi
    Friend TabControl_More As Object
    Friend mti_Media As Object
    Friend UC_Media As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
End Class

Partial Public Class MainPage_Leistungserfassung
    Inherits Page
    ''' <summary>
    ''' The load is the only step here, so all late-bound fields of this page take their values from
    ''' it or from later assignments. None has an initializer.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Leistungserfassung.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Row_Flexi As Object
    Friend Col_1 As Object
    Friend Col_2 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend btnSaveAndNext As Object
    Friend MTC As Object
    Friend MTI_Basis As Object
    Friend WP_Basis As Object
    Friend UC_Datum As Object
    Friend UC_Verantwortlicher As Object
    Friend UC_Tätigkeit As Object
    Friend UC_Auftrag As Object
    Friend UC_Ort As Object
    Friend TebloTÜTitle As Object
    Friend SP_TÜ_01 As Object
    Friend SP_TÜ_02 As Object
    Friend SP_TÜ_03 As Object
    Friend SP_TÜ_04 As Object
    Friend MTI_Details As Object
    Friend WP_Details As Object
    Friend UC_Kolonne As Object
    Friend UC_Pflegestufe As Object
    Friend UC_Wetter As Object
    Friend UC_Search As Object
    Friend GrZusatz As Object
    Friend TeBloInfo_1 As Object
    Friend TeBloInfo_2 As Object
    Friend TeBloInfo_3 As Object
    Friend TeBloInfo_4 As Object
    Friend TeBloInfo_5 As Object
    Friend UC_Flexi As Object
    Friend TabControl_More As Object
    Friend mti_DetAll As Object
    Friend TeBlo_Personal As Object
    Friend brd_DetPersonal As Object
    Friend SP_DetPersonal As Object
    Friend TeBlo_Personal_Summe As Object
    Friend UC_NoData_Personal As Object
    Friend FlyoutAdd_Personal As Object
    Friend TeBlo_Fahrzeuge As Object
    Friend brd_DetFahrzeuge As Object
    Friend SP_DetFahrzeuge As Object
    Friend TeBlo_Fahrzeuge_Summe As Object
    Friend UC_NoData_Fahrzeuge As Object
    Friend FlyoutAdd_Fahrzeuge As Object
    Friend TeBlo_Fremdgeräte As Object
    Friend brd_DetFremdgeräte As Object
    Friend SP_DetFremdgeräte As Object
    Friend TeBlo_Fremdgeräte_Summe As Object
    Friend UC_NoData_Fremdgeräte As Object
    Friend FlyoutAdd_Fremdgeräte As Object
    Friend TeBlo_Material As Object
    Friend brd_DetMaterial As Object
    Friend SP_DetMaterial As Object
    Friend TeBlo_Material_Summe As Object
    Friend UC_NoData_Material As Object
    Friend FlyoutAdd_Material As Object
    Friend TeBloGesamt As Object
    Friend TebloGesamtSumme As Object
    Friend mti_Aufträge As Object
    Friend UC_Aufträge As Object
    Friend mti_Media As Object
    Friend UC_Media As Object
    Friend mti_Map As Object
    Friend UC_Map As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
    Friend brdLoadData As Object
    Friend TeBloLoadData As Object
End Class

Partial Public Class MainPage_Prueftermine
    Inherits Page
    ''' <summary>
    ''' No constructor in this part, so VB supplies a parameterless one. Every Object field is
    ''' Nothing after New, and only UC_Flexi is created through its initializer.
    ''' </summary>
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Row_Flexi As Object
    Friend Col_1 As Object
    Friend Col_2 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend brdAuftragsstatus As Object
    Friend DDB As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend AdminInfos As Object
    Friend DDB_Offen As Object
    Friend DDB_Erledigt As Object
    Friend MTC As Object
    Friend MTI_Basis As Object
    Friend WP_Basis As Object
    Friend TeBloErledigtInfos As Object
    Friend UC_WarningInfos As Object
    Friend SP_Changes_01 As Object
    Friend UC_PrüfterminID As Object
    Friend UC_AuftragsErinnID As Object
    Friend SP_KFZ As Object
    Friend UC_Kennzeichen As Object
    Friend UC_Prüfart As Object
    Friend UC_Auftragsstatus As Object
    Friend SP_Changes_02 As Object
    Friend UC_NextDate As Object
    Friend btnOpenCalendar As Object
    Friend TeBloSelectedMonth As Object
    Friend btnDeleteCalendar As Object
    Friend UC_NextKM As Object
    Friend UC_NextStd As Object
    Friend SP_Changes_03 As Object
    Friend UC_Kurznotiz As Object
    Friend SP_Hinweis As Object
    Friend ImgHinweis As Object
    Friend TeBloHinweis As Object
    Friend UC_Info As Object
    Friend UC_InfoHasFolgeTermin As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend btnSaveAndNext As Object
    Friend ConGradStop1 As Object
    Friend ConGradStop2 As Object
    Friend ForBorder As Object
    Friend BeginGradStagger As Object
    Friend BeginGradStagger_Copy As Object
    Friend GrZusatz As Object
    Friend TeBloInfo_1 As Object
    Friend TeBloInfo_2 As Object
    Friend TeBloInfo_3 As Object
    Friend TeBloInfo_4 As Object
    Friend TeBloInfo_5 As Object
    ''' <summary>
    ''' The one field created with the page, so early-bound grid calls work on a freshly constructed
    ''' instance while all other fields are still Nothing.
    ''' </summary>
    Friend UC_Flexi As New UC_Flexi
    Friend UC_Search As Object
    Friend TabControl_More As Object
    Friend mti_Jahresübersicht As Object
    Friend UC_Search_Jahresübersicht As Object
    Friend DDB_Jahre As Object
    Friend DDB_Betriebszweig As Object
    Friend UC_NoData As Object
    Friend SP_Elements As Object
    Friend mti_Service As Object
    Friend DDB_BetriebszweigService As Object
    Friend chkNoMaintenenceEntries As Object
    Friend UC_NoData_KM As Object
    Friend SP_Elements_KM As Object
    Friend UC_NoData_Std As Object
    Friend SP_Elements_Std As Object
    Friend mti_Media As Object
    Friend UC_Media As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
    Friend brdDeletePanel As Object
End Class

Partial Public Class MainPage_Schadkatalog
    Inherits Page
    ''' <summary>
    ''' No constructor and no initializers here: after New every field is Nothing. Code touching any
    ''' of them first needs them assigned.
    ''' </summary>
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend AdminInfos As Object
    Friend UC_Gruppe0 As Object
    Friend CB_ShowDeleted As Object
    Friend TeBloGruppe_1 As Object
    Friend btnAddEintrag_1 As Object
    Friend TeBloGruppe_2 As Object
    Friend btnAddEintrag_2 As Object
    Friend TeBloGruppe_3 As Object
    Friend btnAddEintrag_3 As Object
    Friend TeBloGruppe_4 As Object
    Friend btnAddEintrag_4 As Object
    Friend TeBloGruppe_5 As Object
    Friend btnAddEintrag_5 As Object
    Friend SP_Gruppe1 As Object
    Friend SP_Gruppe2 As Object
    Friend SP_Gruppe3 As Object
    Friend SP_Gruppe4 As Object
    Friend SP_Gruppe5 As Object
    Friend Anzahl_1 As Object
    Friend Anzahl_2 As Object
    Friend Anzahl_3 As Object
    Friend Anzahl_4 As Object
    Friend Anzahl_5 As Object
    Friend UC_infoBorder As Object
    Friend brdLoadData As Object
    Friend TeBloLoadData As Object
End Class
Partial Public Class MainPage_Aufmassübersicht
    Inherits Page
    ''' <summary>
    ''' Default constructor only. Of this part's fields, only btnRefresh holds an object right after
    ''' New.
    ''' </summary>
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Col_1 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend btnPageSettings As Object
    ''' <summary>
    ''' Typed as Button and created at construction, so code that treats the refresh button as a
    ''' Button, or hooks its Click, finds an instance without any XAML load.
    ''' </summary>
    Friend btnRefresh As New Button
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend UC_Flexi As Object
    Friend brdLoadData As Object
    Friend TeBloLoadData As Object
    Friend btnRestore As Object
    Friend brdDeletePanel As Object
End Class

' MainPage_Kataster: only its register's short name (MainPage_Kataster.Seite.xaml.vb) for CreateFlexiEinträge, and
' its register and own-number setting (MainPage_Kataster.xaml.vb) for ModExcel's template import; for Save_Data
' (MainPage_Kataster.Speichern.xaml.vb) the pending check changes, the header flag and what the save touches
Partial Public Class MainPage_Kataster
    Inherits Page
    ''' <summary>
    ''' The register's short name read when creating flexi entries; Nothing until assigned.
    ''' </summary>
    Public strActKatasterShortName As String
    ''' <summary>
    ''' Both names share the As Long clause, so both are Long and start at 0.
    ''' </summary>
    Public ActObjectKatasterID, ActObjectKatasterStandardID As Long
    Public boolUseOwnObjectID As Boolean
    ''' <summary>
    ''' Created empty with the page. Add with a key already present throws ArgumentException, while
    ''' assigning through the indexer replaces the string for that key.
    ''' </summary>
    Public DicCheckChanges As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Both are Boolean and start False until the save path or the page sets them.
    ''' </summary>
    Public boolChangeKopfdaten, boolSaveWithoutFeststellung As Boolean
    ''' <summary>
    ''' One As clause covers every name in the list, so all fourteen are Object and Nothing until
    ''' assigned. Any use of them is late-bound.
    ''' </summary>
    Public MainPagePropertys, ObjOwnObjectID, SP_GPSString, txtGPSString, txtExternObjectID, txtLaengengrad, txtBreitengrad,
        txtKM, txtE, txtN, cboObjektart, cboAbschnitt, datLetztesKontrolldatum, datNaechstesKontrolldatum As Object
    ''' <summary>
    ''' Starts at 0 with each new page instance.
    ''' </summary>
    Public lngActGeneration As Long
    ''' <summary>
    ''' Created with the page, so map calls during a save reach a real UC_Map rather than Nothing.
    ''' </summary>
    Public UC_Map As New UC_Map
    ''' <summary>
    ''' Has no body: a call returns at once, whatever Show is.
    ''' </summary>
    Public Sub ShowSaveButton(Show As Boolean)
    End Sub
    ''' <summary>
    ''' Empty body, so toggling the loading state of the Kataster fields changes nothing in this
    ''' class.
    ''' </summary>
    Private Sub SetLoadingKatasterFields(Show As Boolean)
    End Sub
    ''' <summary>
    ''' The (Object, EventArgs) signature matches EventHandler, so it can be attached with
    ''' AddHandler. The empty body makes the call return without effect.
    ''' </summary>
    Public Sub ReloadKataster(sender As Object, e As EventArgs)
    End Sub
    ''' <summary>
    ''' Returns 0 on every call, so any caller comparing the old marker type always sees 0.
    ''' </summary>
    Private Function GetOldMarkerArt() As Long
        Return 0
    End Function
End Class

Partial Public Class MainPage_Unfaelle
    Inherits Page
    ''' <summary>
    ''' The load is the constructor's only step; all fields of this page are Object with no
    ''' initializer, so each holds Nothing unless the load or later code sets it.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Unfaelle.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Row_Flexi As Object
    Friend Col_1 As Object
    Friend Col_2 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend txtStartmenuUser As Object
    Friend MTC As Object
    Friend MTI_Auftrag As Object
    Friend WP_Auftrag As Object
    Friend UC_Datum As Object
    Friend UC_AuftragsDatum As Object
    Friend UC_Name As Object
    Friend UC_KDBestellNr As Object
    Friend UC_Kategorie As Object
    Friend UC_AuftrUnterscheid As Object
    Friend UC_Auftragsstatus As Object
    Friend UC_Auftragsbeschreibung As Object
    Friend UC_Ortsbeschr As Object
    Friend UC_AntwortSonstiges As Object
    Friend MTI_Auftragsdetails As Object
    Friend WP_Auftragsdetails As Object
    Friend UC_Terminwunsch As Object
    Friend UC_Termin As Object
    Friend chkErledigt As Object
    Friend UC_ErledigtAm As Object
    Friend UC_Kunde As Object
    Friend UC_SollKosten As Object
    Friend UC_Ort As Object
    Friend UC_Arbeit As Object
    Friend UC_Verantwortlicher As Object
    Friend UC_ProbNr As Object
    Friend UC_Fahrzeug As Object
    Friend UC_Ausführer As Object
    Friend UC_Ortsbezeichnung As Object
    Friend MTI_Fakturierung As Object
    Friend WP_Fakturierung As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend btnSaveAndNext As Object
    Friend brdAuftragsstatus As Object
    Friend DDB As Object
    Friend UC_Search As Object
    Friend GrZusatz As Object
    Friend TeBloInfo_1 As Object
    Friend TeBloInfo_2 As Object
    Friend TeBloInfo_3 As Object
    Friend TeBloInfo_4 As Object
    Friend TeBloInfo_5 As Object
    Friend UC_Flexi As Object
    Friend TabControl_More As Object
    Friend mti_Karte As Object
    Friend UC_Map As Object
    Friend mti_Media As Object
    Friend UC_Media As Object
    Friend mti_Statistik As Object
    Friend TeBloChartTitle As Object
    Friend UCChart_Kuchen As Object
    Friend UCChart_Line As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
    Friend brdLoadData As Object
    Friend TeBloLoadData As Object
End Class

Partial Public Class SubPage_Unfaelle_Neu
    Inherits Page
    ''' <summary>
    ''' Built from its own XAML like the main pages; its save, back and add buttons are plain Object
    ''' fields, so any event hookup to them goes through late-bound or AddHandler code rather than
    ''' Handles clauses.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Unfaelle_Neu.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend TeBloTitle As Object
    Friend TabControl_More As Object
    Friend mti_Pflichtangaben As Object
    Friend UC_Pflichtangaben_Name As Object
    Friend UC_Pflichtangaben_Datum As Object
    Friend UC_Pflichtangaben_Auftragsdatum As Object
    Friend UC_Pflichtangaben_Auftrag As Object
    Friend btnAddObject As Object
    Friend mti_Speichern As Object
    Friend WP_CheckChangesParent As Object
    Friend WP_CheckChanges As Object
    Friend SP_SaveAbort As Object
    Friend btnBack_Speichern As Object
    Friend btnSave As Object
    Friend brdLoading As Object
    Friend TeBloSpeichern As Object
End Class

Partial Public Class MainPage_Bestandszuweisung
    Inherits Page
    ''' <summary>
    ''' The load is the only work in the constructor; fields such as UC_Bauwerk and UC_Größe stay
    ''' Nothing unless assigned by then.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Bestandszuweisung.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Row_Flexi As Object
    Friend Col_1 As Object
    Friend Col_2 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend AdminInfos As Object
    Friend MTC As Object
    Friend MTI_1 As Object
    Friend svScrollDetails As Object
    Friend WP_1 As Object
    Friend UC_Bauwerk As Object
    Friend UC_Größe As Object
    Friend UC_Einheit As Object
    Friend UC_Abschnitt As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend btnSaveAndNext As Object
    Friend UC_Search As Object
    Friend GrZusatz As Object
    Friend TeBloInfo_1 As Object
    Friend TeBloInfo_2 As Object
    Friend TeBloInfo_3 As Object
    Friend TeBloInfo_4 As Object
    Friend TeBloInfo_5 As Object
    Friend UC_Flexi As Object
    Friend TabControl_More As Object
    Friend mti_Karte As Object
    Friend UC_Map As Object
    Friend mti_Media As Object
    Friend UC_Media As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
    Friend brdLoadData As Object
    Friend TeBloLoadData As Object
End Class

Partial Public Class MainPage_Strassenzuweisung
    Inherits Page
    ''' <summary>
    ''' Same single-step construction. This page has no WithEvents fields, so none of its controls
    ''' can be the target of a Handles clause.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Strassenzuweisung.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Row_Flexi As Object
    Friend Col_1 As Object
    Friend Col_2 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend AdminInfos As Object
    Friend MTC As Object
    Friend MTI_1 As Object
    Friend WP_Stammdaten As Object
    Friend UC_User As Object
    Friend UC_Timestamp As Object
    Friend UC_NKAbschnittID As Object
    Friend UC_SchnittID As Object
    Friend SP_Klasse As Object
    Friend UC_Klasse As Object
    Friend SP_Zwischen As Object
    Friend UC_Zwischen As Object
    Friend UC_NKAbschnitt As Object
    Friend SP_ZugewiesenerOrt As Object
    Friend UC_ZugewiesenerOrt As Object
    Friend SP_Kunde As Object
    Friend UC_Kunde As Object
    Friend UC_InfoKunde As Object
    Friend SP_Puffermeter As Object
    Friend UC_Puffermeter As Object
    Friend UC_Gueltig As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend btnSaveAndNext As Object
    Friend DDB As Object
    Friend brdLoadingGeography As Object
    Friend TeBloLoading As Object
    Friend UC_Search As Object
    Friend SP_CheckPuffermeter As Object
    Friend chk_ShowPuffermeter As Object
    Friend GrZusatz As Object
    Friend SP_Info_1 As Object
    Friend TeBloInfo_1 As Object
    Friend UC_Flexi As Object
    Friend TabControl_More As Object
    Friend mti_Karte As Object
    Friend UC_Map As Object
    Friend mti_DownloaderSettings As Object
    ''' <summary>
    ''' The road-class fields from here down to UC_via_ferrata are separate Object fields with no
    ''' collection behind them. Code that walks all of them must name each one.
    ''' </summary>
    Friend UC_motorway As Object
    Friend UC_motorway_link As Object
    Friend UC_trunk As Object
    Friend UC_trunk_link As Object
    Friend UC_primary As Object
    Friend UC_primary_link As Object
    Friend UC_secondary As Object
    Friend UC_secondary_link As Object
    Friend UC_tertiary As Object
    Friend UC_tertiary_link As Object
    Friend UC_unclassified As Object
    Friend UC_residential As Object
    Friend UC_living_street As Object
    Friend UC_service As Object
    Friend UC_road As Object
    Friend UC_track As Object
    Friend UC_path As Object
    Friend UC_footway As Object
    Friend UC_cycleway As Object
    Friend UC_bridleway As Object
    Friend UC_pedestrian As Object
    Friend UC_steps As Object
    Friend UC_corridor As Object
    Friend UC_busway As Object
    Friend UC_construction As Object
    Friend UC_proposed As Object
    Friend UC_raceway As Object
    Friend UC_escape As Object
    Friend UC_rest_area As Object
    Friend UC_services As Object
    Friend UC_via_ferrata As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
    Friend brdDeletePanel As Object
End Class

Partial Public Class SubPage_Strassenzuweisung_Neu
    Inherits Page
    ''' <summary>
    ''' Note the file name passed here begins with "Subpage", spelled as written, while the class is
    ''' SubPage_Strassenzuweisung_Neu; the string is passed to the load exactly as is.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "Subpage_Strassenzuweisung_Neu.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend TeBloTitle As Object
    Friend TabControl_More As Object
    Friend mti_Pflichtangaben As Object
    Friend UC_Kopfdaten_ObjectID As Object
    Friend UC_Kopfdaten_Objectart As Object
    Friend UC_Kopfdaten_Kontrolleur As Object
    Friend UC_Kopfdaten_Ortsdetails As Object
    Friend btnAddObject As Object
    Friend mti_Speichern As Object
    Friend SP_CheckChangesParent As Object
    Friend WP_CheckChanges As Object
    Friend SP_SaveAbort As Object
    Friend btnBack_Speichern As Object
    Friend btnSave As Object
    Friend brdLoading As Object
    Friend TeBloSpeichern As Object
End Class
Partial Public Class MainPage_Unfalldokumentation
    Inherits Page
    ''' <summary>
    ''' The load is the constructor's only step; all of the page's many fields are Object and hold
    ''' Nothing unless the load or later code assigns them.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Unfalldokumentation.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend Row_Title As Object
    Friend Row_Page As Object
    Friend Row_Flexi As Object
    Friend Col_1 As Object
    Friend Col_2 As Object
    Friend brdUeberschrift As Object
    Friend ImgPage As Object
    Friend txtStartmenuUser As Object
    Friend SPPageNotch As Object
    Friend btnFavorite As Object
    Friend DDB_Help As Object
    Friend MI_Help_Notes As Object
    Friend MI_Helpcenter As Object
    Friend MI_CreateAsStandAlone As Object
    Friend btnPageSettings As Object
    Friend btnRefresh As Object
    Friend btnNotchOut As Object
    Friend btnNotchIn As Object
    Friend btnClosePage As Object
    Friend AdminInfos As Object
    Friend MTC As Object
    Friend MTI_Basis As Object
    Friend WP_Basis As Object
    Friend UC_Datum As Object
    Friend UC_UnfallschadenNr As Object
    Friend UC_Unfallschadenort As Object
    Friend UC_Betriebskilometer As Object
    Friend UC_Richtungsfahrbahn As Object
    Friend UC_Schadenaufnehmender As Object
    Friend UC_Temperatur As Object
    Friend UC_Witterungsverhältnis As Object
    Friend UC_Fahrbahnverhältnisse As Object
    Friend UC_Sonstiges As Object
    Friend MTI_Zeitdokumentation As Object
    Friend WP_0 As Object
    Friend UC_Zeitdoku1 As Object
    Friend UC_ZeitdokuVon1 As Object
    Friend UC_ZeitdokuBis1 As Object
    Friend UC_ZeitdokuStd1 As Object
    Friend UC_Zeitdoku2 As Object
    Friend UC_ZeitdokuVon2 As Object
    Friend UC_ZeitdokuBis2 As Object
    Friend UC_ZeitdokuStd2 As Object
    Friend UC_Zeitdoku3 As Object
    Friend UC_ZeitdokuVon3 As Object
    Friend UC_ZeitdokuBis3 As Object
    Friend UC_ZeitdokuStd3 As Object
    Friend MTI_2 As Object
    Friend WP_4 As Object
    Friend UC_Schäden As Object
    Friend UC_Unfallhergang As Object
    Friend UC_Tätigkeiten As Object
    Friend UC_Tätigkeiten2 As Object
    Friend MTI_3 As Object
    Friend WP_2 As Object
    Friend UC_Pers1 As Object
    Friend UC_PersVon1 As Object
    Friend UC_PersBis1 As Object
    Friend UC_PersStd1 As Object
    Friend UC_Pers2 As Object
    Friend UC_PersVon2 As Object
    Friend UC_PersBis2 As Object
    Friend UC_PersStd2 As Object
    Friend UC_Pers3 As Object
    Friend UC_PersVon3 As Object
    Friend UC_PersBis3 As Object
    Friend UC_PersStd3 As Object
    Friend MTI_4 As Object
    Friend WP_3 As Object
    Friend UC_KFZ1 As Object
    Friend UC_KFZVon1 As Object
    Friend UC_KFZBis1 As Object
    Friend UC_KFZStd1 As Object
    Friend UC_KFZ2 As Object
    Friend UC_KFZVon2 As Object
    Friend UC_KFZBis2 As Object
    Friend UC_KFZStd2 As Object
    Friend UC_KFZ3 As Object
    Friend UC_KFZVon3 As Object
    Friend UC_KFZBis3 As Object
    Friend UC_KFZStd3 As Object
    Friend MTI_5 As Object
    Friend WP_5 As Object
    Friend UC_Mat1 As Object
    Friend UC_MatVon1 As Object
    Friend UC_MatBis1 As Object
    Friend UC_MatStd1 As Object
    Friend UC_Mat2 As Object
    Friend UC_MatVon2 As Object
    Friend UC_MatBis2 As Object
    Friend UC_MatStd2 As Object
    Friend UC_Mat3 As Object
    Friend UC_MatVon3 As Object
    Friend UC_MatBis3 As Object
    Friend UC_MatStd3 As Object
    Friend MTI_6 As Object
    Friend WP_ToDo As Object
    Friend UC_ToDo1 As Object
    Friend UC_ToDoVon1 As Object
    Friend UC_ToDo2 As Object
    Friend UC_ToDoVon2 As Object
    Friend UC_ToDo3 As Object
    Friend UC_ToDoVon3 As Object
    Friend btnNew As Object
    Friend btnAbort As Object
    Friend btnSave As Object
    Friend btnSaveAndNext As Object
    Friend UC_Search As Object
    Friend GrZusatz As Object
    Friend TeBloInfo_1 As Object
    Friend TeBloInfo_2 As Object
    Friend TeBloInfo_3 As Object
    Friend TeBloInfo_4 As Object
    Friend TeBloInfo_5 As Object
    Friend UC_Flexi As Object
    Friend TabControl_More As Object
    Friend mti_Media As Object
    Friend UC_Media As Object
    Friend mti_Karte As Object
    Friend UC_Map As Object
    Friend GrSplit_Horizontal As Object
    Friend GrSplit_Vertical As Object
    Friend brdLoadData As Object
    Friend TeBloLoadData As Object
End Class

Partial Public Class Page_RenameMedia
    Inherits Page
    ''' <summary>
    ''' Only four fields, all Object; the load in this constructor is what can give them values
    ''' right after New.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "Page_RenameMedia.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend TeBloTitle As Object
    Friend UC_Dateiname As Object
    Friend btnSave As Object
End Class

Partial Public Class Page_Memo
    Inherits Page
    ''' <summary>
    ''' The XAML file name is passed in lower case, unlike the class name; the string goes to the
    ''' load unchanged.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "page_memo.xaml")
    End Sub
    Friend Grid_Page As Object
    Friend TeBloTitle As Object
    Friend UC_Textbox As Object
    Friend btnSave As Object
End Class
