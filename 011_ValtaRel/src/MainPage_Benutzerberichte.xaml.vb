' Lists the reports the current user has access to and opens a chosen one for a selected month and
' year. On initialization the month and year default to today. The shared page setup runs, and
' SetBerichte builds the list; RefreshPage rebuilds it the same way. Access is checked on SQL
' Server for a fixed set of object IDs, and each entry's title and description come from the local
' SQLite database. The selected month and year live in two page fields that the calendar button
' changes and that MI_Edit_Click passes on through the shared strActOpenArgs. Option Strict Off
' permits the late-bound sender.tag call and the implicit string-to-Long assignments.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports cyneren.base

Public Class MainPage_Benutzerberichte
    '#############################################################################################################################
    'Deklarationen
    '#############################################################################################################################
    Public MainPagePropertys As New clsMainPagePropertys(146) With {
        .lngSourceID = 0,
        .lngAreaID = 0,
        .strTableIDField = "FUGID",
        .ObjPage = Me}

    ''' <summary>
    ''' The timer is passed to PageLoadStartParameter, which receives it together with this Tag.
    ''' </summary>
    Dim TimerSetData As New Windows.Threading.DispatcherTimer With {.Tag = "Start"}

    'ROUTINEN
    Dim lngSelectedYear As Long
    Dim lngSelectedMonth As Long

    '#############################################################################################################################
    'Events
    '#############################################################################################################################

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        lngSelectedYear = Year(Now())
        lngSelectedMonth = Month(Now())
        TeBloSelectedMonth.Text = MonthName(lngSelectedMonth) & " " & lngSelectedYear
        ExecStartUpProcedures()

        'Seiteneinstellungen
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)
        ' The list is built before the loading overlay is switched off, so the page appears
        ' already filled.
        SetBerichte()
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    Private Sub ExecStartUpProcedures()
    End Sub

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

    Public Sub SetComboboxen(ByVal SQLConn As SqlConnection)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Work is done only when the page becomes visible, not when it is hidden.
        If CBool(e.NewValue) = True Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Private Sub SetBerichte()
        ' Clearing first keeps RefreshPage from adding duplicate entries.
        SP_Elements.Children.Clear()
        ' Only these two object IDs are checked, and each can contribute zero or more entries.
        Dim lstObjectsToCheck As New List(Of Long) From {143, 144}
        ' One SQL Server connection serves every access query and is disposed after the loop.
        Using SQLConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            For i = 0 To lstObjectsToCheck.Count - 1
                'Abfragen ob Zuordnungen vorhanden sind
                Dim SQL As String = "SELECT DBObjectID
                FROM tblUserObjectAccess INNER JOIN tblSQLObject ON tblUserObjectAccess.ObjectID = tblSQLObject.DinobObjectID
                WHERE (((tblSQLObject.DBObjectID)=@DBObjectID) AND ((tblUserObjectAccess.UserID)=@UserID))"

                ' One row comes back per matching access row for the current user, and each row
                ' becomes its own list entry.
                Using CMD As New SqlCommand(SQL, SQLConn)
                    CMD.Parameters.AddWithValue("@DBObjectID", lstObjectsToCheck(i))
                    CMD.Parameters.AddWithValue("@UserID", lngActUserID)
                    Using RD As SqlDataReader = CMD.ExecuteReader()
                        Do While RD.Read
                            Dim lngBenutzeberichtsID As Long = CLng(RD("DBObjectID"))
                            Dim strTitle As String = ""
                            Dim strSubTitle As String = ""
                            ' A separate SQLite connection is opened per row, only to read the
                            ' title and menu description.
                            Using SQLiteConn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
                                strTitle = GetObjectTitle(lngBenutzeberichtsID, SQLiteConn)
                                strSubTitle = GetObjectMenuDescription(lngBenutzeberichtsID, SQLiteConn)
                            End Using

                            ' The Tag combines title and ID, so a title "Umsatz" with ID 143 gives
                            ' "Umsatz|143". OpenReport later receives exactly this string.
                            Dim UC_Element As New UC_ElementAssigned With {.UC_Title = strTitle, .UC_SubTitle = strSubTitle,
                            .Tag = strTitle & "|" & lngBenutzeberichtsID,
                            .Margin = New Thickness(0.0, 2.5, 0.0, 2.5),
                            .UC_IsEditDDBVisibility = Visibility.Visible,
                     .UC_ShowMouseOverEffect = True,
                     .UC_IsBorderVisibility = Visibility.Collapsed,
                     .UC_IsImageVisibility = Visibility.Visible,
                     .UC_ImageHeight = 24,
                     .UC_ImageSource = "/Medien/Icons/report_single_24px.png",
                     .UC_BorderThickness = New Thickness(0)}

                            Dim DDB As MahApps.Metro.Controls.DropDownButton = UC_Element.ObjDDB
                            ' The menu item copies the element's Tag, so both click paths hand the
                            ' same value to MI_Edit_Click.
                            Dim MI As New MenuItem With {.Header = "Öffnen", .Tag = UC_Element.Tag, .Template = FindResource("Template_DDBMenuItem")}
                            DDB.Items.Add(MI)
                            AddHandler MI.Click, AddressOf MI_Edit_Click
                            ' A mouse press anywhere on the element also opens the report, not
                            ' only the menu entry.
                            AddHandler UC_Element.MouseDown, AddressOf MI_Edit_Click

                            SP_Elements.Children.Add(UC_Element)
                        Loop
                    End Using
                End Using
            Next
        End Using


        ' The heading shows the entry count: two entries give "Berichte (2)".
        TeBloTitle.Text = "Berichte (" & SP_Elements.Children.Count & ")"
        ' With no entries, the no-data placeholder is shown instead of an empty list.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Hidden

        End If
    End Sub

    '#############################################################################################################################
    'Methoden
    '#############################################################################################################################
    Public Sub RefreshPage()
        SetBerichte()
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    Private Sub DDB_Help_Click(sender As Object, e As RoutedEventArgs)
        SetDDB_OwnNotes(sender)
    End Sub

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' The result is not used, because the dialog only informs the user.
        Dim resResult As Boolean = Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub

    Private Sub btnOpenCalendar_Click(sender As Object, e As RoutedEventArgs)
        ' The current selection is passed to the calendar page through the shared open arguments.
        strActOpenArgs = MonthName(lngSelectedMonth) & " " & lngSelectedYear
        Dim lstOutput As List(Of String) = LoadInputWindow(New Page_MonthCalendar, False)
        If IsNothing(lstOutput) = False Then
            ' The first output item is taken as the month and the second as the year, converted
            ' implicitly to Long.
            lngSelectedMonth = lstOutput(0)
            lngSelectedYear = lstOutput(1)
            TeBloSelectedMonth.Text = MonthName(lngSelectedMonth) & " " & lngSelectedYear
        End If
    End Sub


    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        Dim ClsDynFunctions As New ClsDynamicFunctions
        ' The open arguments read "0;month;year", so month 3 of 2025 gives "0;3;2025".
        strActOpenArgs = "0" & ";" & lngSelectedMonth & ";" & lngSelectedYear
        ' sender.tag is resolved at run time and works for both the menu item and the list
        ' element.
        ClsDynFunctions.OpenReport(sender.tag)
    End Sub
End Class
