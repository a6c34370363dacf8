' Handles the main window's event-level behaviour. It bolds the selected main tab's header, opens
' web pages from menu items, loads the login page in a chosen mode, fades out status and update
' notices, and opens help on F1. IsLoginModul reads a flag from the active SQLite database. The
' notes menu item refreshes its count from the client SQL Server database on every mouse press.
' WndProc accepts WM_COPYDATA messages from another process, brings the window forward and runs
' the numbered function each message carries.
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports MahApps.Metro.Controls
Imports cyneren.base

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' Win32 message number for copy-data messages, which WndProc compares against.
    ''' </summary>
    Const WM_COPYDATA As Integer = &H4A

#Region "Section-Variables"

#End Region

#Region "Section-Main"

#Region "TabControl_Main_SelectionChanged"
    Private Sub TabControl_Main_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        Try
            ' SelectionChanged is a routed event, so selection changes in ComboBoxes inside the
            ' tabs bubble up here and are ignored; the Try swallows any failure while reading
            ' OriginalSource.
            If Not IsNothing(e) AndAlso e.OriginalSource.GetType().Name = "ComboBox" Then
                Exit Sub
            End If
        Catch

        End Try

        ' The double negation means the name must equal "TabControl_Main", so nested tab controls
        ' do not restyle the main tab headers; sender is late bound.
        If Not IsNothing(sender.SelectedValue) AndAlso e.OriginalSource.GetType().Name = "MetroTabControl" AndAlso Not e.OriginalSource.name <> "TabControl_Main" Then
            Try
                For i = 0 To sender.Items.Count - 1
                    ' Compares each tab's header with the selected tab's header: a match gets
                    ' SemiBold, every other tab is reset to Normal.
                    If CType(sender.Items(i), HeaderedContentControl).Header = sender.SelectedValue.header Then sender.Items(i).SetValue(HeaderedControlHelper.HeaderFontWeightProperty, Windows.FontWeights.SemiBold) Else sender.Items(i).SetValue(HeaderedControlHelper.HeaderFontWeightProperty, Windows.FontWeights.Normal)
                Next
            Catch ex As Exception

            End Try
        End If

    End Sub
#End Region

#Region "MainWindow"


    Private Sub MI_Website_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("https://www.vendor.example/")
    End Sub


    Private Sub SetOffUpdateHinweis()
        ' Waits 3 seconds, then fades the notice from fully opaque to transparent over 1 second;
        ' the opacity stays at 0 once the animation ends.
        Dim da As New DoubleAnimation() With {.Duration = New Duration(TimeSpan.FromSeconds(1)),
                                                .AutoReverse = False,
                                                .From = 1,
                                                .To = 0,
            .BeginTime = TimeSpan.FromSeconds(3)}

        GrUpdateHinweis.BeginAnimation(UIElement.OpacityProperty, da)
    End Sub


    Private Sub BtnCloseStatusInfo_Click(sender As Object, e As RoutedEventArgs)
        ' Turned off first so the transparent border no longer catches clicks meant for controls
        ' beneath it.
        BrdStatusInfo.IsHitTestVisible = False
        MainWindow_Global.btnCloseStatusInfo.Visibility = Visibility.Collapsed
        Dim da As New DoubleAnimation() With {.Duration = New Duration(TimeSpan.FromSeconds(0)),
                                                .AutoReverse = False,
                                                .From = 1,
                                                .To = 0}
        ' With a zero duration the easing has no visible effect, and opacity drops to 0 at once.
        da.EasingFunction = New BackEase With {.EasingMode = EasingMode.EaseOut}
        BrdStatusInfo.BeginAnimation(UIElement.OpacityProperty, da)
    End Sub

    Private Sub MI_StartAnyDeskOnline_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("https://www.vendor.example/downloads/Fernwartung.exe")
    End Sub

    Private Sub MetroWindow_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' PreviewKeyDown tunnels from the window down, so F1 is caught before a focused child
        ' control can handle it.
        If e.Key = Key.F1 Then
            OpenHelpcenter()
        End If
    End Sub

    Private Function IsLoginModul(ByVal ObjectID As Long) As Boolean
        Dim bolIsLoginModul As Boolean = False

        Using sqlconnection As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Dim sqlCommandGetDBList As String = "SELECT Login FROM tblDBObject WHERE DBObjectID=@ObjectID"

            Using sqlCommand As SQLiteCommand = New SQLiteCommand(sqlCommandGetDBList, sqlconnection)
                sqlCommand.Parameters.AddWithValue("@ObjectID", ObjectID)
                Using reader As SQLiteDataReader = sqlCommand.ExecuteReader
                    While reader.Read()
                        ' If several rows match, the last one wins; if none match, the flag stays
                        ' False.
                        bolIsLoginModul = CBool(reader("Login"))
                    End While
                End Using
            End Using
        End Using


        ' The result is inverted: a true Login flag yields False, while a false flag or a missing
        ' row yields True.
        If bolIsLoginModul = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub MI_ChangePasswort_Click(sender As Object, e As RoutedEventArgs)
        ' The mode string is assigned before LoadInputWindow runs, so it is already set when the
        ' page is loaded.
        strActOpenArgs = "ChangePW"
        LoadInputWindow(New Page_Login, True)
    End Sub

    Private Sub MI_Youtube_01_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("https://wiki.vendor.example/4kjcfLF1WzUcpPbXiT2F/videohilfen")
    End Sub

    Private Sub MI_Newsletter_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("https://www.vendor.example/newsletter/")
    End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub MI_ChangeDatabase_Click(sender As Object, e As RoutedEventArgs)
        strActOpenArgs = "DatabaseManagement"
        LoadInputWindow(New Page_Login, True)
    End Sub

    Private Sub btn_OpenVideo_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("https://share.synthesia.io/eb4818e6-b9f5-43f8-a90e-cb5763a7fd28")
    End Sub

    Private Sub MI_OpenNotice_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, "")
    End Sub

    Private Sub MenuItem_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        ' A new connection is opened on each mouse press and disposed right after the count is
        ' read, so the header count stays current.
        Using sqlconnectionMandant As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            MI_OpenNotice.Header = "Notizen (" & GetValues.GetObjectNotesCount(lngActClientID, sqlconnectionMandant) & ")"
        End Using
    End Sub

    Private Function WndProc(hwnd As IntPtr, msg As Integer, wParam As IntPtr,
   lParam As IntPtr, ByRef handled As Boolean) As IntPtr

        If msg = WM_COPYDATA Then
            ' For WM_COPYDATA, lParam points to a COPYDATASTRUCT whose lpData holds the sender's
            ' text, read here as a null-terminated UTF-16 string.
            Dim cds = CType(Marshal.PtrToStructure(lParam,
            GetType(COPYDATASTRUCT)), COPYDATASTRUCT)

            Dim arg = Marshal.PtrToStringUni(cds.lpData)
            ' Every copy-data message is marked handled, even when its text is not a number and
            ' nothing else happens.
            handled = True
            Dim id As Integer = 0

            If Not String.IsNullOrWhiteSpace(arg) AndAlso Integer.TryParse(arg, id) Then

                If WindowState = WindowState.Minimized Then
                    WindowState = WindowState.Normal ' Fenster nach vorne holen und fokussieren
                End If

                Me.Show()
                Me.Activate()
                ' Setting Topmost on and then off raises the window above others without leaving
                ' it permanently on top.
                Me.Topmost = True
                Me.Topmost = False
                Me.Focus()

                ' The parsed number is converted implicitly and passed to MakeFunction as the
                ' function to run, for example "12" becomes 12.
                MakeFunction(id, "")
            End If
        End If

        Return IntPtr.Zero
    End Function

    Private Sub CloseTab(param As Object)
        ' Only a TabItem parameter triggers removal, and the item itself is not passed on to
        ' RemoveTabItem.
        If TypeOf (param) Is TabItem Then
            RemoveTabItem()
        End If
    End Sub


#End Region

#End Region

End Class
