' A WPF user control that shows a loading overlay, updates counts in tab headers, fades item
' panels on hover, and waits for a pause in typing before searching the database. Each accepted
' keystroke in the search box replaces the pending DispatcherTimer, and when it ticks,
' ChangeSource stops it and queries tblObjectPhoto for modules whose name starts with "Kataster-".
' GridMedia_Initialized must run first, because it fetches the search box and attaches the text
' handler.
Imports Syncfusion.UI.Xaml.Grid
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports MahApps.Metro.Controls

Public Class UC_Vorlage

    ''' <summary>
    ''' Replaced on every accepted keystroke, so only the latest timer can tick.
    ''' </summary>
    Dim TimerChangeSource As New System.Windows.Threading.DispatcherTimer
    Dim boolTimerFlexi As Boolean

    Dim TBSearch As New TextBox
    Dim boolOpen As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub GridMedia_Initialized(sender As Object, e As EventArgs)
        ' Relies on the first child of the UC_Search content being a TextBox, or the cast fails.
        TBSearch = Me.UC_Search.Content.children(0)
        AddHandler TBSearch.TextChanged, AddressOf TBSearch_TextChanged

        DDB.Content = "Kategorie: Alle "
        boolOpen = True

    End Sub

    Sub Set_Loading(Show As Boolean)
        If Show = True Then
            Me.brdLoading.Visibility = Visibility.Visible
            ' Four rounds of message pumping with 10 ms sleeps, about 40 ms, let the overlay
            ' render before the caller keeps the UI thread busy.
            For i As Integer = 0 To 3
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            Next
        Else
            Me.brdLoading.Visibility = Visibility.Hidden
        End If
    End Sub

#Region "Setup Veranstaltungen"

#End Region

    Private Sub UpdateTabItemHeader(ByVal TabControl As MetroAnimatedTabControl, ByVal Tabname As String, ByVal Count As Long)
        Try
            Dim tabitem As MetroTabItem
            For Each tabitem In TabControl.Items
                ' Custom headers match on UC_Title. Other headers match on the first word of their
                ' second child's text, so "Fotos (3)" gives "Fotos" and becomes "Fotos (7)". Any
                ' exception ends the loop without a message.
                If tabitem.Header.GetType.Name = "UC_TabItemHaeder" Then
                    Dim TabitemHaeder As UC_TabItemHaeder = tabitem.Header
                    If TabitemHaeder.UC_Title = Tabname Then TabitemHaeder.UC_Counter = " (" & Count & ")"
                Else
                    If Split(tabitem.Header.children(1).text, " ")(0) = Tabname Then
                        tabitem.Header.children(1).text = Tabname & " (" & Count & ")"
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception

        End Try


    End Sub

#Region "Liste"


#End Region


#Region "bItem Mouse Effects"
    Private Sub MediaMouseEnter(sender As Object, e As MouseEventArgs)
        ' The sender panel must hold a Border first and a TextBlock second.
        Dim bItem As Border = CType(sender, Panel).Children(0)
        Dim tb As TextBlock = CType(sender, Panel).Children(1)

        Dim animation1 As New System.Windows.Media.Animation.DoubleAnimation(0.75, TimeSpan.FromSeconds(0.01))
        bItem.BeginAnimation(Border.OpacityProperty, animation1)
        tb.Foreground = clsThememanager.Default_Blue
    End Sub
    Private Sub MediaMouseLeave(sender As Object, e As MouseEventArgs)
        Dim bItem As Border = CType(sender, Panel).Children(0)
        Dim tb As TextBlock = CType(sender, Panel).Children(1)

        Dim animation1 As New System.Windows.Media.Animation.DoubleAnimation(1.0, TimeSpan.FromSeconds(0.3))
        bItem.BeginAnimation(Border.OpacityProperty, animation1)
        tb.Foreground = clsThememanager.Default_SlateGray
    End Sub
#End Region


    Private Sub TBSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerChangeSource IsNot Nothing Then TimerChangeSource.Stop()

        ' If FindSonderzeichen returns True, no timer is created, and the timer stopped above
        ' cancels any pending search.
        If cyneren.base.Functions.FindSonderzeichen(sender.text) = False Then
            TimerChangeSource = New System.Windows.Threading.DispatcherTimer()
            With TimerChangeSource
                If (Len(sender.text & Nothing)) > 0 Then
                    ' 6,000,000 ticks is 0.6 s. Empty text uses a zero interval, so the search
                    ' runs on the next dispatcher pass.
                    .Interval = New TimeSpan(6000000)
                Else
                    .Interval = New TimeSpan(0)
                End If
                .Start()
            End With

            AddHandler TimerChangeSource.Tick, AddressOf ChangeSource
        End If
    End Sub
    Public Sub ChangeSource(sender As Object, e As EventArgs)
        ' Stopping the sender makes the timer fire only once. A direct call with Nothing skips
        ' this step.
        If Not IsNothing(sender) Then sender.Stop()

        Using PConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim StrWhere As String = ""
            If Len(Me.TBSearch.Text & "") > 0 Then
                Dim Searchcolumns As New List(Of String)
                ' Other modules run no query.
                If Left(strActModul, 9) = "Kataster-" Then
                    ' Builds the WHERE clause by matching the search text against the Note and
                    ' Extension columns.
                    StrWhere = cyneren.base.Search.FlexiSearch("LIKE", Me.TBSearch.Text, "Note|Extension", "tblObjectPhoto", PConn)
                    strSQL = "SELECT ObjectPhotoID
                FROM tblObjectPhoto
                " & StrWhere & " "

                    Dim odcmd As New SqlCommand(strSQL, PConn)
                    Dim oRead As SqlDataReader = odcmd.ExecuteReader()

                    Do While oRead.Read()

                    Loop
                    oRead.Close()
                End If
                boolTimerFlexi = False
            End If
        End Using
    End Sub
End Class
