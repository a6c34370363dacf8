Imports System.Reflection

Imports Esri.ArcGISRuntime.Mapping.Popups
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports NetTopologySuite.Geometries

Partial Public Class MainPage_MainSettings
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Field initialisers run in the constructor after the base Page constructor, so Me already
    ''' refers to this page when it is stored in ObjPage.
    ''' </summary>
    Public MainPagePropertys As clsMainPagePropertys = New clsMainPagePropertys(81) With {.lngSourceID = 5, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}
    Private boolAbortProcedure As Boolean
    Private boolRestart As Boolean = False
    Private CPUItem As Object
    Private boolBackendStatsLoaded As Boolean
    Private boolBackendStatsLoading As Boolean
    Private boolSQLServerLoaded As Boolean
    Private boolSQLServerLoading As Boolean
    ''' <summary>
    ''' ReadOnly fixes only the reference; entries can still be added. Search walks this list,
    ''' so an element missing from it is never shown or hidden by the filter.
    ''' </summary>
    Private ReadOnly AdminCommandSearchItems As New List(Of AdminCommandSearchItem)

    Friend WithEvents MTI_Festplatte As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SP_Datenträger As Global.System.Windows.Controls.StackPanel
    Friend WithEvents MTI_Ram As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_RAM_Auslastung As UC_ElementAssigned
    Friend WithEvents UC_RAM_Gesamt As UC_ElementAssigned
    Friend WithEvents UC_RAM_InVerwendung As UC_ElementAssigned
    Friend WithEvents UC_RAM_Verfügbar As UC_ElementAssigned
    Friend WithEvents MTI_CPU As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_CPU_Auslastung As UC_ElementAssigned
    Friend WithEvents UC_CPU_Kerne As UC_ElementAssigned
    Friend WithEvents UC_CPU_GHz As UC_ElementAssigned
    Friend WithEvents MTI_SQLServer As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents Grid_SQL As Global.System.Windows.Controls.Grid
    Friend WithEvents SP_SQLServer2 As Global.System.Windows.Controls.StackPanel
    Friend WithEvents UC_SQLServer As UC_ElementAssigned
    Friend WithEvents UC_Database As UC_ElementAssigned
    Friend WithEvents UC_Logfile As UC_ElementAssigned
    Friend WithEvents UC_TempDBs As UC_ElementAssigned
    Friend WithEvents UC_CompatibilityLevel As UC_ElementAssigned
    Friend WithEvents UC_RecoveryModel As UC_ElementAssigned
    Friend WithEvents UC_DBOwner As UC_ElementAssigned
    Friend WithEvents UC_ServerRole As UC_ElementAssigned
    Friend WithEvents SP_SQLServer3 As Global.System.Windows.Controls.StackPanel
    Friend WithEvents UC_SQL_CheckDB As UC_ElementAssigned
    Friend WithEvents UC_SQL_Performancetest As UC_ElementAssigned
    Friend WithEvents UC_SQL_Sessions_Active As UC_ElementAssigned
    Friend WithEvents UC_SQL_Sessions_Blocking As UC_ElementAssigned
    Friend WithEvents UC_SQL_CPU As UC_ElementAssigned
    Friend WithEvents UC_SQL_RAM As UC_ElementAssigned
    Friend WithEvents brdLoadingSQL As Global.System.Windows.Controls.Border
    Friend WithEvents MTI_Netzwerk As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SP_Netzwerk As Global.System.Windows.Controls.StackPanel
    Friend WithEvents TeBlo_Domäne As Global.System.Windows.Controls.TextBlock
    Friend WithEvents SP_Adapter As Global.System.Windows.Controls.StackPanel
    Friend WithEvents btnNetworkPerformane As Global.System.Windows.Controls.Button
    Friend WithEvents MTI_Dienste As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SP_Dienste As Global.System.Windows.Controls.StackPanel
    Friend WithEvents SP_Dienste_Status As Global.System.Windows.Controls.StackPanel
    Friend WithEvents SP_Dienste_InstallServer As Global.System.Windows.Controls.StackPanel
    Friend WithEvents SP_Dienste_InstallPath As Global.System.Windows.Controls.StackPanel
    Friend WithEvents MTI_Backendpfad As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SP_Backendpfad_Path As Global.System.Windows.Controls.StackPanel
    Friend WithEvents SP_Backendpfad_Files As Global.System.Windows.Controls.StackPanel
    Friend WithEvents SP_Backendpfad_Folders As Global.System.Windows.Controls.StackPanel
    Friend WithEvents SP_Backendpfad_Size As Global.System.Windows.Controls.StackPanel
    Friend WithEvents SP_Backendpfad_MostFiles As Global.System.Windows.Controls.StackPanel
    Friend WithEvents brdLoadingBackend As Global.System.Windows.Controls.Border
    Friend WithEvents MTI_License As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents TeBloLicenses As Global.System.Windows.Controls.TextBlock
    Friend WithEvents SPLicenses As Global.System.Windows.Controls.StackPanel
    Friend WithEvents TeBloRegisteredDevices As Global.System.Windows.Controls.TextBlock
    Friend WithEvents SPRegisteredDevices As Global.System.Windows.Controls.StackPanel
    Friend WithEvents MTI_Anpassen As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SPSettings_Anpassen As Global.System.Windows.Controls.StackPanel
    Friend WithEvents UC_Tabletmode As UC_SettingsToggleSwitch
    Friend WithEvents UC_OpenMaximized As UC_SettingsToggleSwitch
    Friend WithEvents UC_ShowNotifications As UC_SettingsToggleSwitch
    Friend WithEvents UC_ShrinkPics As UC_SettingsToggleSwitch
    Friend WithEvents SPSettings_Anpassen2 As Global.System.Windows.Controls.StackPanel
    Friend WithEvents UC_Zoom As UC_SettingsSlider
    Friend WithEvents UC_SaveGridSplitters As UC_SettingsToggleSwitch
    Friend WithEvents UC_Mailtest As UC_ElementAssigned
    Friend WithEvents UC_Mailabsender As UC_ElementAssigned
    Friend WithEvents TSB_Proxy As UC_SettingsToggleSwitch
    Friend WithEvents UC_Proxy As UC_TextboxText
    Friend WithEvents btnSaveProxy As Global.System.Windows.Controls.Button
    Friend WithEvents MTI_Update As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SP_ReleaseNotes As Global.System.Windows.Controls.VirtualizingStackPanel
    Friend WithEvents TeBloTitle2 As Global.System.Windows.Controls.TextBlock
    Friend WithEvents TeBloSubTitle As Global.System.Windows.Controls.TextBlock
    Friend WithEvents MTI_Datenschutz As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SV_Datenschutz As Global.System.Windows.Controls.ScrollViewer
    Friend WithEvents SPDatenschutz As Global.System.Windows.Controls.StackPanel
    Friend WithEvents MI_DSH As Global.System.Windows.Controls.MenuItem
    Friend WithEvents MI_WB As Global.System.Windows.Controls.MenuItem
    Friend WithEvents MTI_Entwicklung As Global.MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents SVAdmin As Global.System.Windows.Controls.ScrollViewer
    Friend WithEvents LoginEffect As Global.System.Windows.Media.Effects.BlurEffect
    Friend WithEvents TeBlo_AdminBefehle As Global.System.Windows.Controls.TextBlock
    Friend WithEvents UC_SearchAdminCommands As UC_TextboxSearch
    Friend WithEvents SP_AdminCommands As Global.System.Windows.Controls.StackPanel
    Friend WithEvents TSB_AdminMode As UC_SettingsToggleSwitch
    Friend WithEvents TSB_DarkMode As UC_SettingsToggleSwitch
    Friend WithEvents UC_ApplicationTitle As UC_ElementAssigned
    Friend WithEvents UC_ExportErrorlog As UC_SettingsButton
    Friend WithEvents UC_ExportChangelog As UC_SettingsButton
    Friend WithEvents UC_Search As UC_TextboxSearch
    Friend WithEvents brdLoadData As Global.System.Windows.Controls.Border
    Friend WithEvents TeBloLoadData As Global.System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Without an As clause this returns Object, so callers must cast it to
    ''' MetroAnimatedTabControl before using its members.
    ''' </summary>
    Public Function GetMATC()
        Return MATC
    End Function

    ''' <summary>
    ''' Rebuilds the title drop-down from scratch. Clearing first keeps repeated calls from
    ''' stacking several "Anpassen" entries, each with its own Click handler.
    ''' </summary>
    Public Sub SetApplicationTitle()

        ' DirectCast throws InvalidCastException if ObjDDB is not an ItemsControl; no check is
        ' made before the cast.
        Dim objDDB As System.Windows.Controls.ItemsControl = DirectCast(UC_ApplicationTitle.ObjDDB, System.Windows.Controls.ItemsControl)

        objDDB.Items.Clear()

        ' FindResource throws if "Template_DDBMenuItem" is not found from this page upward, so
        ' the template must be reachable before this runs.
        Dim objMenuItem As New System.Windows.Controls.MenuItem With {.Header = "Anpassen", .Icon = "Medien\Icons\settings_32px.png", .Template = FindResource("Template_DDBMenuItem")}
        AddHandler objMenuItem.Click, AddressOf MI_SetApplicationTitle_Click
        objDDB.Items.Add(objMenuItem)

    End Sub
    ''' <summary>
    ''' Same pattern as SetApplicationTitle. The clear keeps one "Verwalten" entry no matter how
    ''' often this is called.
    ''' </summary>
    Public Sub SetMailAbsender()

        Dim objDDB As System.Windows.Controls.ItemsControl = DirectCast(UC_Mailabsender.ObjDDB, System.Windows.Controls.ItemsControl)

        objDDB.Items.Clear()

        Dim objMenuItem As New System.Windows.Controls.MenuItem With {.Header = "Verwalten", .Icon = "Medien\Icons\settings_32px.png", .Template = FindResource("Template_DDBMenuItem")}
        AddHandler objMenuItem.Click, AddressOf MI_SetMailAbsender_Click
        objDDB.Items.Add(objMenuItem)

    End Sub
    Private Sub MI_SetMailAbsender_Click(sender As Object, e As RoutedEventArgs)

        ' Opens the mail sender sub-page by its pack URI inside the active module. The path
        ' must match where the XAML is compiled, or the page cannot be loaded.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Settings/SubPage_Settings_Mailtest.xaml", True)

    End Sub
    ''' <summary>
    ''' The sender is late-bound. It must expose a Text property, or a MissingMemberException is
    ''' thrown at run time.
    ''' </summary>
    Private Sub Search(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        ' Only the query is lower-cased, and String.Contains compares case-sensitively.
        ' SearchText must already be stored in lower case for matching to ignore case.
        Dim strSearchText As String = sender.text.tolower

        Dim lngCount As Long

        For Each objItem In AdminCommandSearchItems
            ' An empty query matches every entry, because Contains("") is always True.
            ' Clearing the box therefore shows all commands again.
            If objItem.SearchText.Contains(strSearchText) Then
                objItem.Element.Visibility = Visibility.Visible
                ' Counts only the entries left visible. With 12 commands and 3 matches, the
                ' heading reads "Admin-Befehle (3)".
                lngCount += 1
            Else
                objItem.Element.Visibility = Visibility.Collapsed
            End If
        Next

        ' Rewritten on every keystroke, so the heading always shows the visible count for the
        ' current filter, not the total.
        TeBlo_AdminBefehle.Text = "Admin-Befehle (" & lngCount & ")"

    End Sub
    ''' <summary>
    ''' WPF can raise Loaded more than once, for example when the page is taken out of the
    ''' visual tree and added again. LoadParameter then runs again each time.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        LoadParameter()

    End Sub
    Private Sub LoadAutostart()

    End Sub
    ''' <summary>
    ''' Reads the stored page settings for whichever module strActModul names at the moment of
    ''' the call.
    ''' </summary>
    Public Sub SetPageSettings()

        LoadPageSettings(strActModul)

    End Sub

End Class
