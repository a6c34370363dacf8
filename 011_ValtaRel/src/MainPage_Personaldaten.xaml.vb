Imports MahApps.Metro
Imports System.Net.Mail
Imports LiveCharts
Imports System.Security.Principal
Imports System.Windows.Markup

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainPage_Personaldaten
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector

    #Region "Deklarationen"

    #End Region

    ''' <summary>
    ''' These fields are filled from the XAML when the markup is connected to the page, matched by
    ''' x:Name, so renaming a field here means renaming the element in the XAML as well. They are
    ''' Nothing until InitializeComponent has run, so a constructor must not use them before that
    ''' call. Because they are declared WithEvents, assigning another object to one of them moves
    ''' its Handles handlers to the new object and detaches them from the old one.
    ''' </summary>
    Friend WithEvents Grid_Page As System.Windows.Controls.Grid
    Friend WithEvents Row_Title As System.Windows.Controls.RowDefinition
    Friend WithEvents Row_Page As System.Windows.Controls.RowDefinition
    Friend WithEvents Row_Flexi As System.Windows.Controls.RowDefinition
    Friend WithEvents Col_1 As System.Windows.Controls.ColumnDefinition
    Friend WithEvents Col_2 As System.Windows.Controls.ColumnDefinition
    Friend WithEvents brdUeberschrift As System.Windows.Controls.Border
    Friend WithEvents ImgPage As System.Windows.Controls.Image
    Friend WithEvents txtStartmenuUser As System.Windows.Controls.TextBlock
    Friend WithEvents SPPageNotch As System.Windows.Controls.StackPanel
    Friend WithEvents btnFavorite As System.Windows.Controls.Button
    Friend WithEvents DDB_Help As MahApps.Metro.Controls.DropDownButton
    Friend WithEvents MI_Help_Notes As System.Windows.Controls.MenuItem
    Friend WithEvents MI_Helpcenter As System.Windows.Controls.MenuItem
    Friend WithEvents MI_CreateAsStandAlone As System.Windows.Controls.MenuItem
    Friend WithEvents btnPageSettings As System.Windows.Controls.Button
    Friend WithEvents btnRefresh As System.Windows.Controls.Button
    Friend WithEvents btnNotchOut As System.Windows.Controls.Button
    Friend WithEvents btnNotchIn As System.Windows.Controls.Button
    Friend WithEvents btnClosePage As System.Windows.Controls.Button
    Friend WithEvents AdminInfos As System.Windows.Controls.Label
    Friend WithEvents MTC As MahApps.Metro.Controls.MetroAnimatedTabControl
    Friend WithEvents MTI_Personaldaten As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents WP_Personaldaten As System.Windows.Controls.WrapPanel
    Friend WithEvents UC_User As UC_TextboxText
    Friend WithEvents UC_Timestamp As UC_TextboxText
    Friend WithEvents UC_FavPic As UC_FavoritePicture
    Friend WithEvents UC_PersID As UC_TextboxText
    Friend WithEvents UC_Löschen As UC_TextboxText
    Friend WithEvents UC_ClientID As UC_TextboxText
    Friend WithEvents UC_Vorname As UC_TextboxText
    Friend WithEvents UC_Name As UC_TextboxText
    Friend WithEvents UC_PersNr As UC_TextboxText
    Friend WithEvents UC_Personengruppe As UC_Combobox
    Friend WithEvents UC_BetriebsID As UC_Combobox
    Friend WithEvents UC_Tätigkeit As UC_TextboxText
    Friend WithEvents UC_NTUser As UC_Combobox
    Friend WithEvents UC_Euro As UC_TextboxNumbers
    Friend WithEvents UC_PersExtern As UC_TextboxNumbers
    Friend WithEvents UC_UrlaubsAnspruch As UC_TextboxNumbers
    Friend WithEvents UC_SchwerbehindertenUrlaub As UC_TextboxText
    Friend WithEvents UC_Kommentar As UC_TextboxTextAutosize
    Friend WithEvents MTI_1 As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_VerwKostenstID As UC_Combobox
    Friend WithEvents UC_Kostenstelle As UC_TextboxText
    Friend WithEvents UC_KolID As UC_Combobox
    Friend WithEvents UC_VerwFachberID As UC_Combobox
    Friend WithEvents UC_Kennzeichen As UC_Combobox
    Friend WithEvents UC_Mail As UC_TextboxMail
    Friend WithEvents UC_Mobiltelefongeschäftlich As UC_TextboxText
    Friend WithEvents UC_Straße As UC_TextboxText
    Friend WithEvents UC_PLZ As UC_TextboxNumbers
    Friend WithEvents UC_Wohnort As UC_TextboxText
    Friend WithEvents UC_Telefonprivat As UC_TextboxText
    Friend WithEvents UC_Mobiltelefonprivat As UC_TextboxText
    Friend WithEvents UC_Mailgeschaeftlich As UC_TextboxMail
    Friend WithEvents UC_TitleGeburtstag As UC_TextblockTitle
    Friend WithEvents UC_Geburtstag As UC_DatePicker
    Friend WithEvents UC_Familienstand As UC_TextboxText
    Friend WithEvents UC_Kinder As UC_TextboxText
    Friend WithEvents MTI_Lohn As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_SaisonVon As UC_DatePicker
    Friend WithEvents UC_SaisonBis As UC_DatePicker
    Friend WithEvents UC_beschäftigtseit As UC_DatePicker
    Friend WithEvents UC_Dienstzeitseit As UC_DatePicker
    Friend WithEvents UC_BeginnATZ As UC_TextboxText
    Friend WithEvents UC_Freisetzung As UC_TextboxText
    Friend WithEvents UC_ModellID As UC_Combobox
    Friend WithEvents btn_AdminEditModellID As System.Windows.Controls.Button
    Friend WithEvents UC_RAZMin As UC_TextboxText
    Friend WithEvents UC_RAZMax As UC_TextboxText
    Friend WithEvents UC_Lohngruppe As UC_TextboxText
    Friend WithEvents UC_LohngruppeZuschlagsrelevant As UC_Combobox
    Friend WithEvents UC_13 As UC_DatePicker
    Friend WithEvents UC_WochenAZ As UC_TextboxText
    Friend WithEvents UC_Lohnverarbeitung As UC_Combobox
    Friend WithEvents UC_IsReisekostenfähig As UC_ToggleSwitch
    Friend WithEvents UC_IsTagegeld As UC_ToggleSwitch
    Friend WithEvents MTI_2 As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_SchnittID As UC_TextboxText
    Friend WithEvents UC_TBID As UC_TextboxText
    Friend WithEvents UC_RessourceGruppe As UC_TextboxText
    Friend WithEvents UC_RessourceNr As UC_TextboxText
    Friend WithEvents btnAutoHochzählen As System.Windows.Controls.Button
    Friend WithEvents UC_RepPin As UC_TextboxText
    Friend WithEvents MTI_3 As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents GrPZE As System.Windows.Controls.GroupBox
    Friend WithEvents UC_Transponder As UC_TextboxText
    Friend WithEvents UC_PZELogik As UC_Combobox
    Friend WithEvents UC_KommtRundung As UC_Combobox
    Friend WithEvents UC_GehtRundung As UC_Combobox
    Friend WithEvents UC_KommtPuffer As UC_Combobox
    Friend WithEvents UC_GehtPuffer As UC_Combobox
    Friend WithEvents UC_PZEVerarbeitung As UC_Combobox
    Friend WithEvents UC_Pausenregel As UC_Combobox
    Friend WithEvents MTI_4 As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_07 As UC_TextboxNumbers
    Friend WithEvents btnNew As System.Windows.Controls.Button
    Friend WithEvents btnAbort As System.Windows.Controls.Button
    Friend WithEvents btnSave As System.Windows.Controls.Button
    Friend WithEvents btnSaveAndNext As System.Windows.Controls.Button
    Friend WithEvents DDB_More As MahApps.Metro.Controls.DropDownButton
    Friend WithEvents MI_Arbeitszeiten As System.Windows.Controls.MenuItem

End Class
