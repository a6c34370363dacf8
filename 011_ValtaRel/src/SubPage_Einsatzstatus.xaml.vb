' Lets the user choose one deployment status type and apply it to the deployments selected in the
' grid of the current main page. On initialization it fills a stack panel with one clickable
' element per row of the static status-type table, except "manuell erfasst", and shows a notice
' when several grid rows are selected. Clicking an element stores its ID and enables saving.
' Typing in the search box filters the elements after a short delay. Saving hands the stored ID to
' the main page and then leaves through the lock-screen switch.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports MahApps.Metro.Controls
Imports System.Windows.Threading

Public Class SubPage_Einsatzstatus
    Dim TxtSearch As TextBox
    ''' <summary>
    ''' Holds the current search delay timer, which is replaced on every keystroke.
    ''' </summary>
    Dim TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Stays 0 until an element is clicked, and saving is disabled until then.
    ''' </summary>
    Dim lngSelectedType As Long

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        btnSave.IsEnabled = False
        SetHandler()
        LoadElements()

        ' The count of selected rows picks the notice, so three selected rows show "Die Änderung
        ' wird bei 3 Einsätzen angewendet".
        Dim DGVehicle As DataGrid = DicMainPages(lngActDBObjectID).GetDGFlexi

        If DGVehicle.SelectedItems.Count > 1 Then
            UC_infoBorder.UC_Title = "Die Änderung wird bei " & DGVehicle.SelectedItems.Count & " Einsätzen angewendet"
            UC_infoBorder.Visibility = Visibility.Visible
        Else
            UC_infoBorder.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub SetHandler()
        ' Expects the first child of the search control's content to be the TextBox.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

    End Sub

    Private Sub LoadElements()
        SP_Elements.Children.Clear()
        ' The handler is already attached, so clearing non-empty text here also triggers a search
        ' pass.
        UC_Search.Content.children(0).text = ""

        strSQL = "select * from tblTeleEinsatzStatusTypStatic"
        Using mySQLConnection As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True)
            Using sqlcommand As New SqlCommand(strSQL, mySQLConnection)
                Using myReader As SqlDataReader = sqlcommand.ExecuteReader
                    While myReader.Read
                        Dim strName As String = myReader("EinsatzstatusTyp")
                        ' Lower-casing makes the exclusion ignore letter case.
                        If strName.ToLower = "manuell erfasst" Then Continue While

                        Dim newElement As New UC_ElementAssigned With {
                            .UC_Title = strName,
                            .UC_TitleMargin = New Thickness(0, 2.5, 0, 2.5),
                        .Margin = New Thickness(5, 2.5, 5, 2.5),
                        .UC_ShowMouseOverEffect = True,
                        .Tag = myReader("TeleEinsatzStatusTypID"),
                        .UC_IsBorderVisibility = Visibility.Visible
                    }
                        newElement.UC_ElementBackground = clsThememanager.Default_Transparent

                        AddHandler newElement.MouseUp, AddressOf MI_Edit_Click
                        SP_Elements.Children.Add(newElement)
                    End While
                End Using
            End Using
        End Using

        ' Zero elements remain when the table is empty or holds only the excluded type.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed
        End If

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        SaveData()
        ' Leaves the page the same way cancelling does, after the change has been handed on.
        Abort(sender, Nothing)
    End Sub

    Private Sub SaveData()
        DicMainPages(lngActDBObjectID).fctChangeTeleEinsatzstatus(lngSelectedType)
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the previous timer means only the last keystroke of a burst triggers a search.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        ' Empty text uses a zero interval so the full list returns at once, and other text waits
        ' one second.
        If Len(TxtSearch.Text) = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        ' Attaching after Start still catches the first tick, because ticks run on this same
        ' dispatcher thread once the handler returns.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping makes each timer search exactly once.
        If Not TimerSearchFlexiFields Is Nothing Then TimerSearchFlexiFields.Stop()

        Search()
    End Sub

    Private Sub Search()

        If Not IsNothing(TxtSearch) Then
            For Each child As UC_ElementAssigned In SP_Elements.Children

                ' InStr returns the 1-based position or 0, so title "Abc" with search "b" gives 2
                ' and stays visible, and empty search text shows every element.
                If InStr(child.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(child.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    child.Visibility = Visibility.Visible

                Else
                    child.Visibility = Visibility.Collapsed

                End If
            Next
        End If
    End Sub

    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        lngSelectedType = sender.tag

        ' Resetting every element first leaves only the clicked one highlighted.
        For Each child As UC_ElementAssigned In SP_Elements.Children
            child.UC_TitleForeground = clsThememanager.Default_Black
            child.UC_ElementBackground = clsThememanager.Default_Transparent
        Next
        With CType(sender, UC_ElementAssigned)
            .UC_TitleForeground = clsThememanager.Default_Blue
            .UC_ElementBackground = clsThememanager.Default_Blue
        End With

        btnSave.IsEnabled = True
    End Sub
End Class
