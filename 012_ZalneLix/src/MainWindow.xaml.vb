' Sets up the window's mode from the first command-line argument, a pipe-separated string, after
' checking that Base.db sits beside the executable and reading the ini settings. An argument whose
' second field is "Import" shows a loading border and starts a timer. The timer's tick reads a
' batch value and lists matching rows from tblCynerenErrorLog as warnings. Otherwise the first
' field is an interface ID: 17, 18 and 20 run fixed imports or exports, and any other ID opens the
' import or export tab. The file-picker and text handlers fill txtPfad, and the execute button is
' enabled only for an existing file with an allowed extension.
Imports System.IO
Imports Microsoft.Win32
Imports ValtaRel
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Public Class MainWindow

    ''' <summary>
    ''' Set True once the argument has been read as interface, client and user fields.
    ''' </summary>
    Public boolFindParameter As Boolean = False
    ''' <summary>
    ''' Single-shot timer: its tick handler stops it at once, so the import runs once and only after
    ''' initialization has returned and the loading border can render.
    ''' </summary>
    ReadOnly TimerLoading As New DispatcherTimer


    Private Sub Window_Initialized(sender As Object, e As EventArgs)

        TeBlo_Version.Text = "Version: " & strActVersionsNumber

        strActSQLiteDatabase = AppDomain.CurrentDomain.BaseDirectory & "Base.db"

        ' Without the database, initialization stops before ReadIni and before MainWindow_Global
        ' is set, so no mode or tab is chosen.
        If File.Exists(strActSQLiteDatabase) = False Then
            MsgBox("Keine Base.db gefunden!")
            Exit Sub
        End If

        ReadIni()

        'Notwendig für Updates
        MainWindow_Global = Me

        'Prüfen ob es sich um einen Startaufruf handelt oder ob die Schnittstelle direkt integriert werden soll
        If Environment.GetCommandLineArgs.Length > 1 Then
            ' Appending "" makes a Nothing argument count as empty instead of throwing.
            If Len(Environment.GetCommandLineArgs(1).ToString & "") > 0 Then

                ' The argument must have at least two pipe fields. For example, "X|Import|5|7"
                ' takes this branch with client 5 and user 7, and the first field is ignored.
                If Split(Environment.GetCommandLineArgs(1), "|")(1) = "Import" Then
                    ' 0 = Format; 1 = "Import"; 2 = ActClient; 3 = ActUser) in der Befehlszeile wurde übergeben
                    strSchnittstellentyp = "TB"
                    RefreshBorder(True, 0, 100, "Daten werden eingelesen...")
                    lngActClientID = Split(Environment.GetCommandLineArgs(1), "|")(2)
                    lngActUserID = Split(Environment.GetCommandLineArgs(1), "|")(3)

                    AddHandler TimerLoading.Tick, AddressOf TimerReadMobileTB
                    TimerLoading.Start()

                    TCC.SelectedIndex = 1

                    Exit Sub
                End If

                ' In this form the fields are ID|client|user[|extra]. For example, "18|5|7|out"
                ' runs the export with "out" as its fourth field.
                lngActSchnittstellenID = Split(Environment.GetCommandLineArgs(1), "|")(0)
                lngActClientID = Split(Environment.GetCommandLineArgs(1), "|")(1)
                lngActUserID = Split(Environment.GetCommandLineArgs(1), "|")(2)
                boolFindParameter = True

                'Prüfen welche Schnittstelle ausgeführt werden soll
                Select Case lngActSchnittstellenID
                    Case 17
                        'SmartCity-Software Import
                        SmartCity_Import()
                    Case 18
                        'SmartCity-Software Export
                        SmartCity_Export(Split(Environment.GetCommandLineArgs(1), "|")(3))
                        'Fensterhanlde schließen, damit das das ClassReportcall ausgeführt wird. Bei End macht der ReportCall weiter..
                        System.Environment.Exit(0)
                        Exit Select
                    Case 20
                        'Tisoware
                        Tisoware_Import()
                    ' SetSchnittstelle sets strSchnittstellenArt. Import shows tab 0, Export shows
                    ' tab 2 and prepares the export, and any other value leaves the tab unchanged.
                    Case Else
                        SetSchnittstelle()
                        If strSchnittstellenArt = "Import" Then
                            TCC.SelectedIndex = 0
                        ElseIf strSchnittstellenArt = "Export" Then
                            TCC.SelectedIndex = 2
                            SetExport()
                        End If
                End Select
            End If
        Else
            ' With no argument, the window falls back to hard-coded interface 10 and user 123 on
            ' the import tab.
            TCC.SelectedIndex = 0
            lngActSchnittstellenID = 10
            lngActUserID = 123
            SetSchnittstelle()
        End If

    End Sub


    ''' <summary>
    ''' The string returned by ReadMobileTB is the ErrorState filter, and Nothing becomes "". Every
    ''' matching log row becomes one warning entry in the expander.
    ''' </summary>
    Private Sub TimerReadMobileTB()

        TimerLoading.Stop()
        SP_Expander.Children.Clear()

        Dim strBatch As String = ReadMobileTB()
        Dim strSQL_ImportTB As String
        Dim SQLConnection_ImportTB As SqlConnection
        Dim SQLReader_ImportTB As SqlDataReader
        SQLConnection_ImportTB = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
        Try
            SQLConnection_ImportTB.Open()
        Catch ex As Exception
            MsgBox("SQL Server ist nicht erreichbar. Einlesen wird abgebrochen. " & vbNewLine & ex.Message)
            ' Leaving here keeps the loading border visible and the expander empty.
            Exit Sub
        End Try

        strSQL_ImportTB = "SELECT ErrorInfo, ErrorOberflaeche
        FROM tblCynerenErrorLog
        WHERE (((tblCynerenErrorLog.ErrorState)=@ErrorState))"

        Dim SQLCommand_ImportTB As New SqlCommand(strSQL_ImportTB, SQLConnection_ImportTB)
        SQLCommand_ImportTB.Parameters.AddWithValue("@ErrorState", If(strBatch, ""))
        SQLReader_ImportTB = SQLCommand_ImportTB.ExecuteReader()

        ' With no rows, the expander is hidden and the title spans both grid rows to fill the
        ' space.
        If SQLReader_ImportTB.HasRows = False Then
            brdExpander.Visibility = Visibility.Collapsed
            SP_TitleImportTB.SetValue(Grid.RowSpanProperty, 2)
        Else
            ' The window grows 300 units each way to make room for the warning list.
            Me.Height += 300
            Me.Width += 300
            brdExpander.Visibility = Visibility.Visible
            SP_TitleImportTB.SetValue(Grid.RowSpanProperty, 1)
            TeBloTitle_ImportTB.Text = "Daten wurden mit Warnungen eingelesen"
            img_ImportTB.Source = New BitmapImage(New Uri("pack://application:,,,/ZalneLix;component/Icons/warning_yellow_64px.png"))
            While SQLReader_ImportTB.Read()
                Dim ActStackpanel As New StackPanel With {.Orientation = Orientation.Vertical, .Margin = New Thickness(0, 0, 0, 15)}
                ' ErrorInfo is split on "|". The third field becomes the bold heading and the
                ' first field the line below it. For example, "A|B|C" shows C, then A, and B is
                ' not shown. A value with fewer than three fields throws here.
                Dim ActTextblock1 As New TextBlock With {.Text = Split(SQLReader_ImportTB.GetValue(0), "|")(2), .FontWeight = FontWeights.Bold, .TextWrapping = TextWrapping.Wrap, .Foreground = FindResource("Default_SlateGray"), .FontSize = 13}
                Dim ActTextblock2 As New TextBlock With {.Text = Split(SQLReader_ImportTB.GetValue(0), "|")(0), .FontWeight = FontWeights.Normal, .TextWrapping = TextWrapping.Wrap, .Foreground = FindResource("Default_SlateGray"), .FontSize = 13}
                Dim ActTextblock3 As New TextBlock With {.Text = Nz(SQLReader_ImportTB.GetValue(1), ""), .FontWeight = FontWeights.Normal, .TextWrapping = TextWrapping.Wrap, .Foreground = FindResource("Default_SlateGray"), .FontSize = 13}
                ActStackpanel.Children.Add(ActTextblock1)
                ActStackpanel.Children.Add(ActTextblock2)
                ActStackpanel.Children.Add(ActTextblock3)
                SP_Expander.Children.Add(ActStackpanel)
            End While
        End If

        SQLReader_ImportTB.Close()
        SQLConnection_ImportTB.Close()

        ' The count is the number of panels added, and it is 0 when there were no rows because the
        ' panel was cleared at the start.
        ExpErrors.Header = "Hinweismeldungen (" & SP_Expander.Children.Count & ")"

        brdLoading.Visibility = Visibility.Collapsed
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        SaveSchnittstelle(txtPfad.Text, lngActSchnittstellenID)
    End Sub

    Private Sub TextBox_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim dlg = New OpenFileDialog() With {
            .Multiselect = False
        }

        ' The dialog returns a nullable Boolean, so comparing with True treats both cancel and
        ' Nothing as no selection.
        Dim result As Boolean? = dlg.ShowDialog()

        If result = True Then
            Path.GetExtension(dlg.FileName.ToLower)
            ' GetExtension yields the lower-cased extension with its dot, e.g. ".csv", so it is
            ' accepted only if lstExtensions holds exactly that string.
            If lstExtensions.Contains(Path.GetExtension(dlg.FileName.ToLower)) = False Then
                MsgBox("Dateityp nicht zulässig!")
            Else
                txtPfad.Text = dlg.FileName
                btnExecute.Focus()
            End If
        End If
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs)
        Dim dlg = New OpenFileDialog() With {
            .Multiselect = True
        }

        ' Several files can be selected, but FileName carries only the first one. No extension
        ' check happens here; txtPfad_TextChanged decides whether the button is enabled.
        Dim result As Boolean? = dlg.ShowDialog()

        If result = True Then
            txtPfad.Text = dlg.FileName
        End If
    End Sub

    Private Sub txtPfad_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Len(txtPfad.Text & "") > 0 Then
            ' Or evaluates both tests, and the button is enabled only when the extension is
            ' allowed and the file exists.
            If lstExtensions.Contains(Path.GetExtension(txtPfad.Text.ToLower)) = False Or File.Exists(txtPfad.Text) = False Then
                btnExecute.IsEnabled = False
            Else
                btnExecute.IsEnabled = True
            End If
        Else
            btnExecute.IsEnabled = False
        End If
    End Sub

    Private Sub btnCloseImportTB_Click(sender As Object, e As RoutedEventArgs)
        ' Both close buttons end the process immediately with exit code 1.
        Environment.Exit(1)
    End Sub

    Private Sub btnCloseExport_Click(sender As Object, e As RoutedEventArgs)
        Environment.Exit(1)
    End Sub

    Private Sub btnOpenExportFile_Click(sender As Object, e As RoutedEventArgs)
        ' Reads the path late-bound from the clicked button's content text and opens its folder in
        ' Explorer.
        System.Diagnostics.Process.Start("explorer.exe", Path.GetDirectoryName(sender.content.text))
    End Sub

End Class
