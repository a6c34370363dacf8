' Lets the user choose which entry types the active planner grid lists as invisible, toggling each
' type ID as its checkbox fires. It also keeps the tab control on its first tab at start and on
' abort.
Imports System.Windows
Imports System.Windows.Controls

Public Class SubPage_Arbeitszeiten_Displaysettings
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        MATC.SelectedIndex = 0
        SetHandler()
    End Sub
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)

    End Sub
    Private Sub SetHandler()
    End Sub
    Private Sub LoadElements()
    End Sub
    Private Sub CBSetVisibility(sender As Object, e As RoutedEventArgs)
        Dim ucPlaner As UC_PlanerGrid = DicMainPages(lngActDBObjectID).GetUC_Planer
        ' sender.tag(0) is read late-bound and converted to Long. An ID already in the list is
        ' removed and a missing one is added, so each event flips that ID's membership.
        If ucPlaner.lstInvisibleTypIDs.Contains(CLng(sender.tag(0))) Then
            ucPlaner.lstInvisibleTypIDs.Remove(CLng(sender.tag(0)))
        Else
            ucPlaner.lstInvisibleTypIDs.Add(CLng(sender.tag(0)))
        End If
    End Sub
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        MATC.SelectedIndex = 0
    End Sub
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Async Sub SaveData()
    End Sub

End Class
