' Code-behind for a settings page that fills dropdown menus, filters a list of admin commands by
' typed text and shows the user's autostart modules. The title and mail-sender setup methods each
' rebuild a dropdown with one menu item whose click handler reacts to it. Search toggles
' visibility of the elements held in AdminCommandSearchItems and reports the match count in a
' heading. LoadAutostart reads autostart records over SQL Server and resolves each module's name
' through SQLite, adding one removable entry per record.
Imports System.Reflection

Imports Esri.ArcGISRuntime.Mapping.Popups
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports NetTopologySuite.Geometries

Partial Public Class MainPage_MainSettings
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Page-wide property object, created with ObjPage pointing back to this page.
    ''' </summary>
    Public MainPagePropertys As clsMainPagePropertys = New clsMainPagePropertys(81) With {.lngSourceID = 5, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}
    Private boolAbortProcedure As Boolean
    Private boolRestart As Boolean = False
    Private CPUItem As Object
    Private boolBackendStatsLoaded As Boolean
    Private boolBackendStatsLoading As Boolean
    Private boolSQLServerLoaded As Boolean
    Private boolSQLServerLoading As Boolean
    Private ReadOnly AdminCommandSearchItems As New List(Of AdminCommandSearchItem)

    Public Function GetMATC()
        Return MATC
    End Function

    Public Sub SetApplicationTitle()

        Dim objDDB As System.Windows.Controls.ItemsControl = DirectCast(UC_ApplicationTitle.ObjDDB, System.Windows.Controls.ItemsControl)

        ' Clearing first keeps repeated calls from stacking duplicate menu items.
        objDDB.Items.Clear()

        Dim objMenuItem As New System.Windows.Controls.MenuItem With {.Header = "Anpassen", .Icon = "Medien\Icons\settings_32px.png", .Template = FindResource("Template_DDBMenuItem")}
        AddHandler objMenuItem.Click, AddressOf MI_SetApplicationTitle_Click
        objDDB.Items.Add(objMenuItem)

    End Sub
    Public Sub SetMailAbsender()

        Dim objDDB As System.Windows.Controls.ItemsControl = DirectCast(UC_Mailabsender.ObjDDB, System.Windows.Controls.ItemsControl)

        ' Cleared for the same reason, so only one "Verwalten" entry exists.
        objDDB.Items.Clear()

        Dim objMenuItem As New System.Windows.Controls.MenuItem With {.Header = "Verwalten", .Icon = "Medien\Icons\settings_32px.png", .Template = FindResource("Template_DDBMenuItem")}
        AddHandler objMenuItem.Click, AddressOf MI_SetMailAbsender_Click
        objDDB.Items.Add(objMenuItem)

    End Sub
    Private Sub MI_SetMailAbsender_Click(sender As Object, e As RoutedEventArgs)

        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Settings/SubPage_Settings_Mailtest.xaml", True)

    End Sub
    ''' <summary>
    ''' The typed text is lowercased and matched with Contains, which is case-sensitive, so
    ''' SearchText must already be lowercase to match. Empty text matches every item.
    ''' </summary>
    Private Sub Search(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        Dim strSearchText As String = sender.text.tolower

        Dim lngCount As Long

        ' Example: with three items and one match, one element stays visible, two collapse and the
        ' heading reads "Admin-Befehle (1)".
        For Each objItem In AdminCommandSearchItems
            If objItem.SearchText.Contains(strSearchText) Then
                objItem.Element.Visibility = Visibility.Visible
                lngCount += 1
            Else
                objItem.Element.Visibility = Visibility.Collapsed
            End If
        Next

        TeBlo_AdminBefehle.Text = "Admin-Befehle (" & lngCount & ")"

    End Sub
    ''' <summary>
    ''' All parameter loading runs once the page has loaded.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        LoadParameter()

    End Sub
    Private Sub LoadAutostart()
        ' Die Autostart-Module des Benutzers (tblFieldValue, Gruppe BaseAutostart, FieldValue = DBObjectID),
        ' je Eintrag mit "Entfernen" (MI_Delete_Click liest die ID aus Tag(0)).
        SP_Autostart.Children.Clear()
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            ' GetFieldValue liefert neun Werte je Zeile, der erste ist FieldValue.
            Dim lstAutostart As List(Of String) = Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "BaseAutostart", "", "", SQLConn)
            ' One SQLite connection serves every module-name lookup in the loop.
            Using SQLiteConn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                ' Stepping by nine lands on each record's first value. A list of 18 entries gives
                ' i = 0 and 9, so two modules.
                For i = 0 To lstAutostart.Count - 1 Step 9
                    Dim UC As New UC_ElementAssigned With {.UC_Title = SQLite.GetModulName(CLng(lstAutostart(i)), SQLiteConn), .UC_SubTitle = "ID: " & lstAutostart(i), .UC_IsEditDDBVisibility = Visibility.Visible}
                    ' Tag is a one-element string array holding the module ID.
                    Dim MI As New System.Windows.Controls.MenuItem With {.Header = "Entfernen", .Tag = New String() {lstAutostart(i)}, .Template = FindResource("Template_DDBMenuItem")}
                    AddHandler MI.Click, AddressOf MI_Delete_Click
                    UC.ObjDDB.Items.Add(MI)
                    SP_Autostart.Children.Add(UC)
                Next
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Settings are loaded for whichever module is currently active.
    ''' </summary>
    Public Sub SetPageSettings()

        LoadPageSettings(strActModul)

    End Sub

End Class
