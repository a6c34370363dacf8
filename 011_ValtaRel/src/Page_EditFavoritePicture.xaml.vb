' A page over brdLockScreen for editing favorite pictures. On load, and only while brdLockScreen
' is visible, it resets the favorites page's change timer and runs a media search for lngAreaID
' and the current user. The button leaves through SwitchLockScreen, and unloading tells the
' favorites page to reload its pictures.
Imports System.Windows
Imports System.Windows.Controls
Imports ClosedXML.Excel
Imports Syncfusion.Windows.Shared
Imports Syncfusion.XlsIO.Implementation
Imports System.Web
Imports Syncfusion.Data.Extensions
Imports cyneren.base

Public Class Page_EditFavoritePicture

    ''' <summary>
    ''' Area passed to UC_Media.SearchMedia on load. It is public, so it can be set before the page
    ''' loads.
    ''' </summary>
    Public lngAreaID As Long = 20
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        If MainWindow_Global.brdLockScreen.Visibility = Visibility.Visible Then

            If MainPage_Global_FavoritePictures IsNot Nothing Then
                MainPage_Global_FavoritePictures.ResetWechselTimer()
            End If
            UC_Media.SearchMedia(lngAreaID, lngActUserID, "", Nothing, False, False, True)

        End If


    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)

    End Sub

    Private Sub Page_Unloaded(sender As Object, e As RoutedEventArgs)
        ' The reload is skipped when no favorites page exists.
        If MainPage_Global_FavoritePictures IsNot Nothing Then
            MainPage_Global_FavoritePictures.LoadFavoritePictures()
        End If
    End Sub
End Class
