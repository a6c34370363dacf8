' Each time the tooltip grid turns visible, its text blocks are refilled from the shared
' current-session values and the user image is redrawn at size 26.
Imports System.Windows.Controls

Public Class Page_ToolTip_UserInfo
    Private Sub Grid_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the change to visible triggers the refresh.
        If CBool(e.NewValue) = True Then
            TeBloUsername.Text = strActUsername
            TeBloUserID.Text = lngActUserID
            TeBloMandant.Text = strActClientname
            TeBloMandantID.Text = lngActClientID
            TeBloServer.Text = strActServer
            TeBloDatabase.Text = strActDatabase
            SetImage(brdUserImage, 26, lngActUserID, strActUsername, Nothing)
        End If
    End Sub
End Class
