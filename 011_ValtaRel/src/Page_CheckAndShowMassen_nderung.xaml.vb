Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Confirmation page for a bulk edit. It lists each field that will change and reports the choice
''' through ReturnedValue before closing the sub-window.
''' </summary>
Public Class Page_CheckAndShowMassenänderung

    Dim lngActID As Long 'specify which DB-Object should be worked with
    Private blnLoadFailed As Boolean = False
    ''' <summary>
    ''' The list is of String, so the 0 and 1 added below are stored as "0" and "1".
    ''' </summary>
    Property ReturnedValue As List(Of String) = New List(Of String) 'in order to work with 0=abort, 1=accept

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Queued on the dispatcher, so the list is built after Initialized returns rather than
        ' inside it.
        Dispatcher.InvokeAsync(
          Sub()
              LoadElements()
          End Sub)
    End Sub

    Private Sub LoadElements()
        Try

            ' Cleared first so a second load does not duplicate the entries.
            SP_Elements.Children.Clear()
            blnLoadFailed = False

            'checkchanges
            Dim lstCheckChanges As List(Of Object) = DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lstCheckChanges

            Dim dg As DataGrid = DicMainPages.Item(lngActDBObjectID).GetDGFlexi

            ' The count comes from the grid's current selection, for example "(3)" for three
            ' selected rows.
            TeBloTitle2.Text = "Änderung der selektierten Datensätze (" & dg.SelectedItems.Count & ")"

            'only elements which potentially is changed
            For i = 0 To lstCheckChanges.Count - 1
                ' Only change controls whose third ancestor is a StackPanel are listed, and other
                ' entries are skipped silently. A missing parent throws, and the catch then
                ' blocks confirming the half-built list.
                If lstCheckChanges(i).parent.parent.parent.GetType.Name = "StackPanel" Then
                    Dim spElement As StackPanel = lstCheckChanges(i).parent.parent.parent

                    ' The first child of that panel must be the field's title control, or the cast
                    ' fails.
                    Dim spTitle As UC_TextblockTitle = spElement.Children(0)

                    Dim valueEntered As String = Mod_Save.GetValueFromCheckChanges(spElement, True)

                    Dim _ucUneditable As New UC_ElementAssigned With {.UC_Title = "Feld: " & spTitle.UC_Text,
                                                                       .UC_SubTitle = "Änderung: " & valueEntered,
                                                                       .UC_IsBorderVisibility = Visibility.Collapsed,
                                                                       .Margin = New Thickness(0, 2.5, 0, 2.5),
                                                                       .UC_IsImageVisibility = Visibility.Visible,
                                                                       .UC_ImageSource = "/ValtaRel;component/Medien/Icons/warning_yellow_24px.png",
                                                                       .UC_ImageHeight = 14}

                    SP_Elements.Children.Add(_ucUneditable)
                End If
            Next
        Catch ex As Exception
            blnLoadFailed = True
            MessageBox.Show("Die Änderungen konnten nicht vollständig angezeigt werden: " & ex.Message)
        End Try
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ReturnedValue.Add(0)
        ReturnedValue = ReturnedValue 'trigger OnPropertyChanged

        'to close properly the parent
        MainSubWindow_Global.Close()
    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        ' Enter and Return share one Key value whose name is "Return", so either key confirms like
        ' Übernehmen.
        If e.Key.ToString = "Return" Then
            BtnSave_Click(sender, e)
        End If
    End Sub

    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        If blnLoadFailed Then Return

        ' The choice is appended before the window closes, so a listener sees it before the page
        ' goes away.
        ReturnedValue.Add(1)
        ReturnedValue = ReturnedValue 'trigger OnPropertyChanged

        'to close properly the parent
        MainSubWindow_Global.Close()

    End Sub

End Class
