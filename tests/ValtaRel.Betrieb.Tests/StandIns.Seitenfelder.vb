' The XAML-named fields of the pages compiled here (Tourenzuweisung, Prüftermine, the Infocenter's and the
' Ressourcenmanager's new-entry pages), from each page's .xaml as in StandIns.Fields.vb; a page with a constructor here
' is built from its own .xaml.
Imports System.Windows.Controls

Partial Public Class MainPage_Tourenzuweisung
    Inherits Page
    ''' <summary>
    ''' Hands the page itself and the name of its XAML file to XamlStandIn.Load. The fields below
    ''' are declared as Object, so page code reaches their members late-bound.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Tourenzuweisung.xaml")
    End Sub
    Friend Grid_Page, Row_Title, Row_Page, Row_Flexi, Col_1, Col_2, brdUeberschrift, ImgPage, txtStartmenuUser, SPPageNotch, btnFavorite As Object
    Friend DDB_Help, MI_Help_Notes, MI_Helpcenter, MI_CreateAsStandAlone, btnPageSettings, btnRefresh, btnNotchOut, btnNotchIn, btnClosePage As Object
    Friend AdminInfos, MTC, MTI_1, WP_1, UC_TourIDTitle, UC_TourID, UC_Abschnitt, UC_Menge, UC_Einheit, UC_Sorting, btnTourOrder, UC_Bemerkungen As Object
    Friend btnNew, btnAbort, btnSave, btnSaveAndNext, UC_Search, GrZusatz, TeBloInfo_1, TeBloInfo_2, TeBloInfo_3, TeBloInfo_4, TeBloInfo_5 As Object
    ''' <summary>
    ''' UC_Flexi and UC_Map are typed, unlike their neighbours, so the page calls members such as
    ''' BuildGrid and the map fields early-bound.
    ''' </summary>
    Friend UC_Flexi As UC_Flexi, TabControl_More, mti_Karte As Object, UC_Map As UC_Map, mti_Media, UC_Media, GrSplit_Horizontal, GrSplit_Vertical, brdLoadData, TeBloLoadData As Object
End Class

' What these pages and the code they reach (Mod_Funktionen.Suchfelder.vb, UC_Flexi.Kontextmenue/.KontextmenueAlt, ClsDynamicContextMenu.vb) use beyond
' the other stand-ins: plain holders.
Partial Public Class UC_TextblockTitle
    ''' <summary>
    ''' Empty by default rather than Nothing, so string comparisons on it work before any column is
    ''' set.
    ''' </summary>
    Public Property UC_EditColorColumnID As String = ""
    Public Property UC_EditColorBackground As Object
End Class
Partial Public Class UC_Flexi
    ''' <summary>
    ''' Satisfies INotifyPropertyChanged's event; no code here raises it.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Empty, like SetFlexiLabelAnzahl below: a call returns at once.
    ''' </summary>
    Public Sub WorkWithOpenArgs(ParamArray a() As Object)
    End Sub
    Public Sub SetFlexiLabelAnzahl(v As Object, t As Object)
    End Sub
End Class
Partial Public Class UC_TabItemHaeder
    Public Property UC_ShowWarning As System.Windows.Visibility
End Class
Partial Public Class clsThememanager
    ''' <summary>
    ''' A brush whose Farbe holds the colour's name, built the same way as clsThememanager's B
    ''' helper; Color_BorderLine_Gray below is a plain name, not a brush.
    ''' </summary>
    Public Shared Property Default_WhiteSmoke As Object = New System.Windows.Media.SolidColorBrush With {.Farbe = "WhiteSmoke"}
    Public Shared Property Color_BorderLine_Gray As Object = "Gray"
End Class
Partial Public Module Mod_Funktionen
    Public lngActSourceZusatzID As Long
    Public Page_Portal_Global As Object
    ''' <summary>A page setting (Mod_Funktionen.Einstellungen.vb): its default here.</summary>
    Public Function SetSettings(Title As String, SubTitle As String, Typ As String, Value As String, DBObjectID As Long, SQLConn As Object) As String
        Return Value
    End Function
End Module

Namespace Global.System.Windows.Controls
    Partial Public Class TextBlock
        Public Property VerticalAlignment As Object
        Public Property TextWrapping As Object
        Public Property MaxWidth As Double
        Public Property FontFamily As Object
    End Class
    Partial Public Class StackPanel
        Public Property MaxWidth As Double
    End Class
    Partial Public Class Border
        Public Property Effect As Object
    End Class
    Partial Public Class ComboBox
        Public Event GotFocus(sender As Object, e As RoutedEventArgs)
    End Class
End Namespace
Namespace Global.System.Windows.Media.Effects
    ''' <summary>
    ''' Performance is 0 and Quality is 1, so a new DropShadowEffect starts with Performance.
    ''' </summary>
    Public Enum RenderingBias
        Performance
        Quality
    End Enum
    Public Class DropShadowEffect
        Public Property BlurRadius As Double
        Public Property ShadowDepth As Double
        Public Property Color As Object
        Public Property RenderingBias As RenderingBias
    End Class
End Namespace
Namespace Global.System.Windows.Navigation
    Public Class NavigationService
        ''' <summary>
        ''' Every NavigationService starts with this relative Uri as Source, so code reading the
        ''' current page's address gets a value without any navigation.
        ''' </summary>
        Public Property Source As New Uri("/ValtaRel;component/Seite.xaml", UriKind.Relative)
    End Class
End Namespace
Namespace Global.System.Windows.Media
    Partial Public Class SolidColorBrush
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The colour passed in is not stored, so the brush keeps its default Color.
        ''' </summary>
        Public Sub New(c As Color)
        End Sub
    End Class
    Public Class FontFamily
        Public Sub New(Name As String)
        End Sub
    End Class
    Partial Public Structure Color
        ''' <summary>
        ''' Returns a default Color whatever the arguments: FromRgb(255, 0, 0) gives R, G and B all
        ''' zero.
        ''' </summary>
        Public Shared Function FromRgb(r As Byte, g As Byte, b As Byte) As Color
            Return New Color
        End Function
    End Structure
End Namespace
Namespace Global.MahApps.Metro.Controls
    Public Class Badged
        Inherits System.Windows.FrameworkElement
        Public Property Badge As Object
        Public Property BadgeBackground As Object
        Public Property BadgeFontSize As Double
        Public Property BadgeFontWeight As Object
    End Class
    ''' <summary>The first ancestor of a type (the stand-ins keep one tree).</summary>
    Public Class TreeHelper
        ''' <summary>
        ''' Begins with o's logical parent, not o itself, and climbs until a parent is of type T;
        ''' when the walk passes the root without a match, the result is Nothing. For a TextBox in a
        ''' StackPanel in a Border, TryFindParent(Of Border) passes over the StackPanel and returns
        ''' the Border.
        ''' </summary>
        Public Shared Function TryFindParent(Of T As Class)(o As Object) As T
            Dim p = System.Windows.LogicalTreeHelper.GetParent(o)
            Do Until p Is Nothing OrElse TypeOf p Is T
                p = System.Windows.LogicalTreeHelper.GetParent(p)
            Loop
            Return TryCast(p, T)
        End Function
    End Class
End Namespace

Partial Public Class MainPage_Prueftermine
    Public Sub New()
        XamlStandIn.Load(Me, "MainPage_Prueftermine.xaml")
    End Sub
End Class

Partial Public Class SubPage_Infocenter_Neu
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Infocenter_Neu.xaml")
    End Sub
    Friend Grid_Page, TeBloTitle, TabControl_More, mti_Pflichtangaben, UC_Kopfdaten_Datum, UC_Kopfdaten_Beschreibung, btnDeleteObject, btnAddObject As Object
    Friend mti_Speichern, SP_CheckChangesParent, WP_CheckChanges, SP_SaveAbort, btnBack_Speichern, btnSave, brdLoading, TeBloSpeichern As Object
End Class
''' <summary>The Infocenter page (76, not compiled here) as its new-entry dialog reads it: the marked day and entry,
''' the page's state, and the month it shows again after a save.</summary>
Public Class MainPage_Infocenter
    ''' <summary>
    ''' Built with 76, and its initializer points ObjPage back at this page, so the properties
    ''' object knows its page as soon as the page exists.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(76) With {.ObjPage = Me}
    Public ActMarkDate As Date
    Public ActTermin As String
    Public strActMonth As String = "März"
    ''' <summary>
    ''' ReadOnly fixes the list, not its contents: SetMonthComplete appends to it.
    ''' </summary>
    Public ReadOnly lstMonate As New List(Of String)
    ''' <summary>
    ''' Only records the name. Each call appends in call order with duplicates kept, so after two
    ''' saves in the same month the list holds that name twice.
    ''' </summary>
    Public Sub SetMonthComplete(Monthname As String)
        lstMonate.Add(Monthname)
    End Sub
End Class

Partial Public Class SubPage_Ressourcenmanager_Neu
    Inherits Page
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Ressourcenmanager_Neu.xaml")
    End Sub
    Friend Grid_Page, TeBloTitle, MTC, MTI_Grunddaten, UC_Date, cb_Herausgeber, cb_Empfänger, btnWeiter, btnWeiter_AuftragDirect, MTI_Vergabe As Object
    ''' <summary>
    ''' Declared WithEvents, and typed RadioButton, so the page's Handles clauses on these radio
    ''' buttons can bind to their events.
    ''' </summary>
    Friend WithEvents RB_VK, RB_Leih, RB_M, RB_F, RB_A As RadioButton
    Friend btnWeiter_Vergabe, MTI_Auftrag, Tab_Auftraege, NEU, cb_IntExt, cb_Kostenträger, cb_Kostenstelle, tb_MWST, tb_Text, vorhanden, cb_Auftrag As Object
    Friend StepBackAufträge, btnWeiter_Auftraege, btnSave_AuftragDirect, MTI_Ressource, btnBack_Ressource, btnWeiter_Ressource As Object
End Class
