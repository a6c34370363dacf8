' The named elements of the pages Leistungsbereiche, Material, Lohnzuschläge, Sachbearbeiter, Orte, Kreditorenrechnungen,
' Spezialitäten, Notizen and Eigene POIs that their code and the tests use, as WPF generates them from each page's .xaml
' (011's obj/*.g.vb), typed with the stand-ins; the constructor builds the page's element tree from its own .xaml
' (XamlStandIn). Below, the stand-ins for the further names their code touches.
Imports MahApps.Metro.Controls

Partial Public Class MainPage_Leistungsbereiche
    Inherits Page
    ''' <summary>
    ''' Passes the page itself and the name of its markup file, so the tree is built onto this
    ''' instance; if the .xaml file is renamed, this literal has to change with it.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Leistungsbereiche.xaml")
    End Sub
    ''' <summary>
    ''' Each comma list declares one Friend field per name, all of the stated type, so the page's
    ''' code and the tests in this assembly can reach the named elements directly.
    ''' </summary>
    Friend Grid_Page As Grid
    Friend txtStartmenuUser As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    ''' <summary>
    ''' MetroAnimatedTabControl, MetroTabItem and DropDownButton come from MahApps.Metro.Controls
    ''' through the Imports at the top; the plain panels, buttons and text blocks are WPF types.
    ''' </summary>
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    ''' <summary>
    ''' UC_IsDeleted is typed as a text box rather than a check box, so code that sets or reads it
    ''' goes through UC_TextboxText.
    ''' </summary>
    Friend UC_User, UC_IsDeleted, UC_ProbNr, UC_LE, UC_Leistungsbereich, UC_Nr As UC_TextboxText
    Friend UC_GrobNr, UC_ProdID, UC_Abschnitt, UC_Besonderheiten, UC_VerwHauhsID, UC_LohnzuschlID, UC_RaeumStreu As UC_Combobox
    Friend UC_Tätigkeit As UC_TextboxTextAutosize
    Friend UC_Flexi As UC_Flexi
    Friend UC_Media As UC_Media
    ''' <summary>
    ''' DDB_Jahre is a drop-down button, so a year choice on this page arrives through its items
    ''' rather than through a combo box.
    ''' </summary>
    Friend DDB_Jahre As DropDownButton
    Friend Chart_Analyse As UC_Statistik_Series
    Friend UCChart_Line As UC_Statistik
End Class

Partial Public Class MainPage_Material
    Inherits Page
    ''' <summary>
    ''' The same construction pattern as the Leistungsbereiche page, with its own markup file name.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Material.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend txtStartmenuUser As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    Friend DDB_Help As DropDownButton
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend UC_Search As UC_TextboxSearch
    Friend UC_FavPic As UC_FavoritePicture
    Friend UC_Material, UC_Artikelnummer, UC_Einheit As UC_TextboxText
    Friend UC_MatGruppID, UC_KraftstoffID As UC_Combobox
    Friend UC_Euro As UC_TextboxNumbers
    Friend brd_Blocked As Border
    Friend UC_Flexi As UC_Flexi
    Friend mti_Materiallager, mti_MaterialZugänge As MetroTabItem
    ''' <summary>
    ''' Both lists are VirtualizingStackPanel, while the Orte page uses a plain StackPanel for
    ''' SP_Touren, so code that fills these panels must work against the declared type of each one.
    ''' </summary>
    Friend SP_Materiallager, SP_MaterialZugänge As VirtualizingStackPanel
    ''' <summary>
    ''' Each list on the page has its own empty-state element, UC_NoData for the stock list and
    ''' UC_NoData_Zugänge for the additions list.
    ''' </summary>
    Friend UC_NoData, UC_NoData_Zugänge As UC_ElementNotAssigned
    Friend UC_Preishistorie As UC_Preishistorie
    Friend UC_Media As UC_Media
End Class

Partial Public Class MainPage_Lohnzuschläge
    Inherits Page
    Public Sub New()
        ' The file name has an underscore where the class name has ä, so the literal does not
        ' match the class name and has to be kept as it stands.
        XamlStandIn.Load(Me, "MainPage_Lohnzuschl_ge.xaml")
    End Sub
    Friend Grid_Page As Grid
    ''' <summary>
    ''' Four text blocks share one declaration; TeBloGK, Gesamtkosten and TeBloChaningPercent hold
    ''' the totals and percentage display next to SP_Euro, SP_Changing and ImgChangingArrow.
    ''' </summary>
    Friend txtStartmenuUser, TeBloGK, Gesamtkosten, TeBloChaningPercent As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    Friend DDB_Help As DropDownButton
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend brd_Blocked As Border
    Friend UC_Flexi As UC_Flexi
    Friend UC_Search As UC_TextboxSearch
    Friend UC_Lohnzuschlag As UC_TextboxTextAutosize
    Friend UC_ZuschlagsArtID, UC_LohnBesonderheiten, UC_Verarbeitung, UC_Personengruppe As UC_Combobox
    Friend UC_Schlüssel, UC_Lohngruppe, UC_ZuschlagsNr As UC_TextboxText
    Friend SP_Euro, SP_Changing As StackPanel
    Friend mti_Buchungen As MetroTabItem
    Friend ImgChangingArrow As Image
    Friend SP_Buchungen As VirtualizingStackPanel
    Friend UC_NoData_Buchungen As UC_ElementNotAssigned
    Friend UC_Media As UC_Media
End Class

Partial Public Class MainPage_Sachbearbeiter
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Sachbearbeiter.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend txtStartmenuUser As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    Friend DDB_Help As DropDownButton
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend UC_ClientID, UC_isdeleted, UC_Anrede, UC_Name, UC_ZimmerNr, UC_Telefon As UC_TextboxText
    Friend UC_FavPic As UC_FavoritePicture
    Friend UC_UserID As UC_Combobox
    Friend UC_Search As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    Friend UC_Media As UC_Media
End Class

Partial Public Class MainPage_Orte
    Private Sub InitializeComponent()
        XamlStandIn.Load(Me, "MainPage_Orte.xaml")
    End Sub
    ''' <summary>
    ''' This part of MainPage_Orte declares no base class and no constructor, and its markup is
    ''' loaded from the private InitializeComponent above instead of from New.
    ''' </summary>
    Friend Grid_Page As Grid
    Friend txtStartmenuUser As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    Friend DDB_Help As DropDownButton
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend UC_IsDeleted, UC_Zwischen, UC_NKAbschnitt, UC_Abschnitt, UC_Straße As UC_TextboxText
    Friend UC_Klasse, UC_BetriebsID, UC_VerwKostStellID, UC_Kunde As UC_Combobox
    Friend UC_Search As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    Friend UC_Map As UC_Map
    Friend mti_Bestand, mti_Touren As MetroTabItem
    ''' <summary>
    ''' SP_Bauobjekte is virtualizing while SP_Touren below is a plain StackPanel, which matters to
    ''' any code that casts or fills them.
    ''' </summary>
    Friend SP_Bauobjekte As VirtualizingStackPanel
    Friend UC_NoData, UC_NoData_Touren As UC_ElementNotAssigned
    Friend SP_Touren As StackPanel
    Friend UC_Media As UC_Media
    Friend UC_Statistik As UC_Statistik
End Class

Partial Public Class MainPage_Kreditorenrechnungen
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Kreditorenrechnungen.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend txtStartmenuUser As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    Friend DDB_Help As DropDownButton
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend UC_Datum As UC_DatePicker
    Friend UC_LieferantJD, UC_Kennzeichen, UC_FremdID As UC_Combobox
    Friend UC_Artikel As UC_TextboxText
    Friend UC_Preis As UC_TextboxNumbers
    Friend UC_Search As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    Friend UC_Media As UC_Media
End Class

Partial Public Class MainPage_Spezialitäten
    Inherits Page
    Public Sub New()
        ' As with the Lohnzuschläge page, the file name uses an underscore where the class name
        ' has ä.
        XamlStandIn.Load(Me, "MainPage_Spezialit_ten.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend txtStartmenuUser As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    Friend DDB_Help, DDB_Jahre As DropDownButton
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend UC_Datum As UC_DatePicker
    Friend UC_ID As UC_TextboxNumbers
    Friend UC_Ersatzteil, UC_Pers As UC_Combobox
    Friend UC_Besonderheit As UC_TextboxTextAutosize
    Friend UC_Search As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    Friend mti_Termine As MetroTabItem
    Friend UC_NoData As UC_ElementNotAssigned
    Friend SP_Termine As StackPanel
    Friend UC_Media As UC_Media
End Class

Partial Public Class MainPage_Notizen
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Notizen.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend txtStartmenuUser As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    Friend UC_Search As UC_TextboxSearch
    ''' <summary>
    ''' Notizen has no TabControl_More and no DDB_Help, so shared page code must not expect those
    ''' two fields here.
    ''' </summary>
    Friend MTC As MetroAnimatedTabControl
    Friend UC_KategorieID As UC_Combobox
    Friend UC_Notiz As UC_TextboxTextAutosize
    Friend UC_Flexi As UC_Flexi
End Class

Partial Public Class MainPage_Admin_POI
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Admin_POI.xaml")
    End Sub
    Friend Grid_Page As Grid
    Friend txtStartmenuUser As TextBlock
    Friend btnFavorite, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, btnSaveAndNext As Button
    Friend DDB_Help As DropDownButton
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend UC_POIName, UC_StrassenKlasse, UC_Abschnitt As UC_TextboxText
    Friend UC_PufferMeter As UC_TextboxNumbers
    Friend UC_Search As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    Friend UC_Map As UC_Map
End Class

Partial Public Class UC_Flexi
    ''' <summary>
    ''' The body is empty, so the filter string is accepted and dropped, and the flexible grid shows
    ''' no change whatever is passed, including Nothing.
    ''' </summary>
    Public Sub SetOpenArgsFilter(Filter As String)
    End Sub
End Class
Partial Public Class UC_ElementAssigned
    ''' <summary>
    ''' These are plain auto-properties: they store what is assigned and raise no change
    ''' notification, so tests can assign and read them back directly.
    ''' </summary>
    Public Property UC_SubTitleRight As String
    Public Property UC_SubTitleRightForeground As Object
    Public Property UC_EditTag_Value As String
End Class
Partial Public Class clsThememanager
    ''' <summary>
    ''' Shared and typed Object, it stays Nothing until something assigns it, and one value is seen
    ''' by every caller in the process.
    ''' </summary>
    Public Shared Property Color_Default_Green As Object
End Class

Namespace Global.System.Windows.Controls
    Partial Public Class MenuItem
        ''' <summary>
        ''' An auto-property that only keeps the assigned value; setting it has no effect on layout
        ''' or rendering.
        ''' </summary>
        Public Property FontWeight As FontWeights
    End Class
    Partial Public Class Expander
        ''' <summary>
        ''' Like FontWeight above, Padding only stores the Thickness it is given.
        ''' </summary>
        Public Property Padding As Thickness
    End Class
End Namespace

Partial Public Module Mod_Funktionen
    ''' <summary>The price-history prompt of Mod_Funktionen.Preishistorie.vb (a date input dialog) when a price field changed.</summary>
    Public Function CheckEPreisHistory(strIDValue As String, strInternValue As String, strExternValue As String, Kategorie As String, boolnew As Boolean, lstCheckChanges As List(Of Object), ColIDIntern As Long, ColIDExtern As Long, SQLConn As SqlClient.SqlConnection) As Task
        ' Returns an already finished task, so an Await on this call continues at once; no dialog
        ' opens, none of the arguments are read, and nothing is written through SQLConn.
        Return Task.CompletedTask
    End Function
End Module

Namespace Global.cyneren.base
    ''' <summary>Stand-in for 003's SetValues where it fills WPF combo boxes: SetComboSource runs the statement and gives
    ''' its rows to the (stand-in) combo box; the named fillers fill nothing.</summary>
    Public Class SetValues
        ''' <summary>
        ''' cbo is typed Object, so DisplayMemberPath, SelectedValuePath and ItemsSource are bound
        ''' late at run time, and any object lacking those members fails only when this runs.
        ''' </summary>
        Public Shared Sub SetComboSource(cbo As Object, strSQL As String, Tag As String, strDisplayMemberPath As String, strSelectedValuePath As String, Conn_SQL As SqlClient.SqlConnection)
            Dim dt As New DataTable
            ' Fill opens the connection itself if it is closed and closes it again afterwards; a
            ' failing statement throws here, before the combo box is touched, so its previous
            ' items stay.
            Using da As New SqlClient.SqlDataAdapter(strSQL, Conn_SQL)
                da.Fill(dt)
            End Using
            ' Both paths are set before ItemsSource, so the rows are displayed and valued by the
            ' named columns as soon as they arrive; a column name missing from the result is not
            ' checked here.
            cbo.DisplayMemberPath = strDisplayMemberPath
            cbo.SelectedValuePath = strSelectedValuePath
            ' The view wraps the filled table, so a query with no rows gives an empty but non-null
            ' source.
            cbo.ItemsSource = dt.DefaultView
        End Sub
        ''' <summary>
        ''' Each named filler takes any number of arguments of any type through ParamArray and does
        ''' nothing, so calls compile unchanged whatever they pass and the combo box keeps no items
        ''' from them.
        ''' </summary>
        Public Shared Sub SetComboSource_Grobeinteilung(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Materialgruppe(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Kraftstoffe(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Zuschlagsarten(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Personengruppe(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Lohnbesonderheiten(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Lohnverarbeitung(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Users(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Klasse(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Kostenstellen(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Betriebszweige(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Kunden(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Lieferanten(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_FahrzeugeUndGeräte(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Fremdgeräte(ParamArray a() As Object) : End Sub
        Public Shared Sub SetComboSource_Personaldaten(ParamArray a() As Object) : End Sub
    End Class
End Namespace
