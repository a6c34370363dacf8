' Code-behind for a tabbed page that, on initialization, registers itself under a fixed DB object
' ID and title, opens on the first tab, and gives outside code access to three of its tab items.
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports System.Threading
Imports System.Windows.Threading

Public Class MainPage_Kostenarten
    Private ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New DispatcherTimer
    Public boolRefreshUsersDeleted As Boolean = False
    Public boolRefreshUsers As Boolean = False
    Public boolRefreshGroups As Boolean = False

    Dim lngDBObjectID As Long = 131 'Kostenarten DBObject

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        SubPageLoadStartParameter(Me, lngDBObjectID, TeBloTitle, "Kostenarten")

        MTC.SelectedIndex = 0

        ' In single mode the first grid row is set to zero pixels, hiding its contents.
        If boolSingleMode = True Then
            RD_0.Height = New GridLength(0, GridUnitType.Pixel)
        End If

    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Hands the active module and this page's navigation source to SwitchLockScreen.
        SwitchLockScreen(strActModul, NavigationService.Source.ToString)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

#Region "Ladeanimation"
    Private Sub SetLoading(Show As Boolean)
        If Show = True Then
            brdLoading.Visibility = Visibility.Visible
            For i = 0 To 3 'Öfter, damit das Rad auch da wirklich dreht.
                ' Sleeping briefly and then pumping pending messages lets the overlay appear
                ' before the caller continues work on the same thread.
                Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns the tab item declared in the page markup so code outside the page can reach it.
    ''' </summary>
    Public Function getMTI_Kostenstellen() As MahApps.Metro.Controls.MetroTabItem
        Return MTI_Kostenstellen
    End Function

    Public Function getMTI_Kostentraeger() As MahApps.Metro.Controls.MetroTabItem
        Return MTI_Kostenträger
    End Function

    Public Function getMTI_Sachkonten() As MahApps.Metro.Controls.MetroTabItem
        Return MTI_Sachkonten
    End Function

End Class
