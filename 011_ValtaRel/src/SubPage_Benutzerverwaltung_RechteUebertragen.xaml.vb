' Shows one user, picked by the page's open argument, with name and photo, and lists every
' non-deleted user of the active client as a checkable entry. On initialization the page consumes
' the global open argument, fills the header, then builds the list through LoadElements. Each
' database read opens its own short-lived SQL connection. Both the abort and save handlers return
' control through SwitchLockScreen. SetLoading toggles a loading overlay.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class MainPage_Benutzerverwaltung_RechteUebertragen
    Inherits Page
    Private ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As System.Windows.Threading.DispatcherTimer = New System.Windows.Threading.DispatcherTimer

    Public boolRefreshMainObject As Boolean = False 'Flag, ob das MainObject neu geladen werden muss

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        If boolSingleMode = True Then
            ' In single mode the first grid row is collapsed to zero height, hiding it.
            RD_0.Height = New GridLength(0, GridUnitType.Pixel)
        End If

        ' The global open argument is converted to the user ID and consumed once. Clearing it
        ' stops a later page load from reusing it.
        Dim OpenArg As Long = strActOpenArgs
        strActOpenArgs = "" 'wieder zurücksetzen, damit keine Endlosschleifen entstehen können.

        Using cnn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            TeBloPers.Text = cyneren.base.GetValues.GetNTUser(OpenArg, cnn)
        End Using

        ' The same user ID drives the header photo. GetUserImage yields a string that must form a
        ' valid Uri for the BitmapImage.
        Dim myFoto As String = GetUserImage(26, OpenArg, True, True, True)
        brdUserImage.Background = New ImageBrush() With {.ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri(myFoto))}

        LoadElements()

    End Sub

    Private Sub LoadElements(Optional UserGroupID As Long = 0)
        ' Clearing first lets repeated calls rebuild the list instead of appending to it.
        SP_Elements.Children.Clear()

        ' The join with the client access table, together with the HAVING filter on ClientID and
        ' isDeleted, keeps only active users of the current client. The grouping collapses
        ' duplicate access rows for the same user and client into one entry.
        Dim strSQL As String = "SELECT tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName
        FROM tblUser INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
        GROUP BY tblUser.UserID, tblUser.NTUser, tblUser.datCreate, tblUser.ChristianName, tblUser.LastName, tblUser.isDeleted, tblUserClientAccess.ClientID
        HAVING (((tblUser.isDeleted)=@IsDeleted) AND ((tblUserClientAccess.ClientID)=@ClientID))"

        Using cnn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using cmd As SqlCommand = New SqlCommand(strSQL, cnn)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                cmd.Parameters.AddWithValue("@IsDeleted", 0)
                Using reader As SqlDataReader = cmd.ExecuteReader
                    Do While reader.Read
                        Dim myTitle As String = ""

                        Dim mySubTitle As String = cyneren.base.Functions.Nz(reader.Item("ChristianName"), "") & " " & cyneren.base.Functions.Nz(reader.Item("LastName"), "")
                        ' Both names empty gives just " " (length 1), so the suffix is dropped.
                        ' "Anna" with no last name gives "Anna " and becomes " (Anna )".
                        If Len(mySubTitle) <= 1 Then
                            mySubTitle = ""
                        Else
                            mySubTitle = " (" & mySubTitle & ")"
                        End If

                        Dim strImageSource As String = GetUserImage(26, CLng(reader.Item("UserID")), False, False, False)

                        ' Every entry starts unchecked, with its checkbox and image visible and
                        ' its border collapsed.
                        Dim UC As New UC_ElementAssigned() With {.UC_Title = reader.Item("NTUser") & mySubTitle, .UC_SubTitle = myTitle, .Margin = New Thickness(125, 2.5, 125, 2.5), .UC_ShowMouseOverEffect = True, .UC_IsImageVisibility = Visibility.Visible, .UC_ImageSource = strImageSource, .UC_IsCheckBoxVisibility = Visibility.Visible, .UC_IsChecked = False, .UC_IsBorderVisibility = Visibility.Collapsed}

                        SP_Elements.Children.Add(UC)
                    Loop
                End Using
            End Using
        End Using
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Call Mod_Funktionen.SetMTCForecolor(sender, e)
    End Sub

    Private Sub SetLoading(Show As Boolean)
        If Show = True Then 'Loading einblenden
            brdLoading.Visibility = Visibility.Visible
            ' Short sleeps with DoEvents let the overlay render before the caller goes on blocking
            ' the UI thread.
            For i As Integer = 0 To 3
                System.Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else 'Loading ausblenden

            brdLoading.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

        ' Makes the same call as Abort, passing this page's source URI and False.
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub
End Class
