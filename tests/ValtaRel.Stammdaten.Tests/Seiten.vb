' The pages' named elements as WPF generates them from each page's .xaml (011's obj/*.g.vb), typed with the stand-ins;
' the constructor builds the page's element tree from its own .xaml (XamlStandIn), as InitializeComponent does.
Imports MahApps.Metro.Controls

Partial Public Class MainPage_Lieferanten
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Lieferanten.xaml")
    End Sub
    Friend Grid_Page, GrZusatz As Grid
    Friend Row_Title, Row_Page, Row_Flexi As RowDefinition
    Friend Col_1, Col_2 As ColumnDefinition
    Friend brdUeberschrift, brdLoadData, brdDeletePanel As Border
    Friend ImgPage As Image
    Friend txtStartmenuUser, TeBloLoadData As TextBlock
    Friend SPPageNotch, WP_Details As StackPanel
    Friend btnFavorite, btnPageSettings, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage, btnNew, btnAbort, btnSave, _
        btnSaveAndNext, btnAddAnsprechpartner As Button
    Friend DDB_Help As DropDownButton
    Friend MI_Help_Notes, MI_Helpcenter, MI_CreateAsStandAlone As MenuItem
    Friend AdminInfos As Label
    Friend MTC, TabControl_More As MetroAnimatedTabControl
    Friend MTI_Basis, MTI_Details, mti_Ansprechpartner, mti_Karte, mti_Media As MetroTabItem
    Friend WP_Basis As WrapPanel
    Friend UC_User, UC_ClientID, UC_isdeleted, UC_Timestamp, UC_LieferantJD, UC_Anrede, UC_NameVorname, UC_Straße, _
        UC_PLZ, UC_Ort, UC_Kreditor, UC_KDNummer, UC_Tel, UC_TelKurzwahl, UC_Tel2, UC_Fax, UC_LieferantUnterscheidID, _
        UC_BankName, UC_BankKonto, UC_IBAN, UC_BIC As UC_TextboxText
    Friend UC_FavPic As UC_FavoritePicture
    Friend UC_Mail As UC_TextboxMail
    Friend UC_Sonstiges As UC_TextboxTextAutosize
    Friend UC_Search, UC_Search_Ansprechpartner As UC_TextboxSearch
    Friend UC_Flexi As UC_Flexi
    Friend SP_Ansprechpartner As VirtualizingStackPanel
    Friend UC_NoData As UC_ElementNotAssigned
    Friend UC_Map As UC_Map
    Friend UC_Media As UC_Media
    Friend GrSplit_Horizontal, GrSplit_Vertical As GridSplitter
End Class

''' <summary>The members of the Kunden page's other partial files (XAML, startup) that its database part calls.</summary>
Partial Public Class MainPage_Kunden
    Public UC_Flexi As New UC_Flexi
    Private Sub FillAndUpdateAnrede()
    End Sub
    Private Sub FillBTsFirstTime()
    End Sub
End Class
