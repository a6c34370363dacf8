' Filters a StackPanel of UC_ElementAssigned items by the text typed into a TextBox, debounced
' through a DispatcherTimer. Each text change stops the pending timer and starts a new one. When
' it fires, every item whose title or subtitle contains the text, ignoring case, is shown and the
' rest are collapsed. Unload detaches the TextChanged handler and stops the timer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms.ListBox
Imports System.Windows.Threading
Imports System.ComponentModel

Public Class clsSearch_UCElementsAssigned
    Private ReadOnly txtSearchelement As TextBox
    Dim TimerSearchFlexiFields As New DispatcherTimer
    Dim SPElements As StackPanel
    Public Sub New(ByVal Searchelement As TextBox, Optional SP As StackPanel = Nothing)
        txtSearchelement = Searchelement
        SPElements = SP

        AddHandler txtSearchelement.TextChanged, AddressOf Searchelement_TextChanged
    End Sub

    Public Sub Unload()
        Try
            RemoveHandler txtSearchelement.TextChanged, AddressOf Searchelement_TextChanged

            If IsNothing(Me.TimerSearchFlexiFields) = False Then
                Me.TimerSearchFlexiFields.Stop()
                Me.TimerSearchFlexiFields = Nothing
            End If

        Catch ex As Exception

        End Try

    End Sub

    Sub Searchelement_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        ' An empty box runs the filter on the next dispatcher pass so all items reappear at once.
        ' Typed text waits one second, so a burst of keystrokes triggers a single search.
        If Len(txtSearchelement.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If

        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub


    Private Sub Search()
        ' Without a StackPanel nothing is filtered, and every child must be a UC_ElementAssigned
        ' or the loop's cast fails. InStr with empty search text returns 1, so an empty box shows
        ' every item.
        If Not IsNothing(txtSearchelement) AndAlso Not IsNothing(SPElements) Then

            For Each Searchelement As UC_ElementAssigned In SPElements.Children

                If InStr(Searchelement.UC_Title.ToLower, txtSearchelement.Text.ToLower) > 0 Or InStr(Searchelement.UC_SubTitle.ToLower, txtSearchelement.Text.ToLower) > 0 Then
                    Searchelement.Visibility = Visibility.Visible
                Else
                    Searchelement.Visibility = Visibility.Collapsed
                End If

            Next
        End If
    End Sub
End Class
