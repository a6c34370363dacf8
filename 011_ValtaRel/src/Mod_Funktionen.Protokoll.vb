' Shared helpers for the application's module, mostly working through module-level globals such as
' the current server, database, user ID, the shared strSQL and MainWindow_Global. It finds module
' executables on disk and keeps the per-user filter table tmptblFlexiFilterIDUser in SQL Server.
' WriteInFlexiFilterIDUser first clears all of the current user's rows on the caller's connection,
' then hands the grid rows to BulkInsert_tmptblFlexiFilterIDUser, which writes them in one
' transaction. Other routines write and prune the error log, record logins in tblLogUser, and read
' the start mode from the command line. The rest run WPF brush and opacity animations for focus,
' blinking and status messages, and restore saved theme resources.
Imports cyneren.base.SQL
Imports cyneren.base.Functions
Imports cyneren.base.Log

Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.IO

Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.UI.Controls
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging

Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Security
Imports System.Windows.Ink
Imports System.Windows.Media
Imports MahApps.Metro

Partial Module Mod_Funktionen



    ''' <summary>
    ''' Searches for Filename\Filename.exe in a fixed order. It tries strActFrontendPath\Module
    ''' first, then the base directory's Module folder and the Module folders up to three parent
    ''' levels above it, then the same levels without the Module folder. The result is a full path,
    ''' or an empty string after a message box when nothing matches, so callers must check for "".
    ''' </summary>
    Public Function OpenModulFile(ByVal Filename As String) As String
        Dim strPath As String = ""
        Try
            strPath = strActFrontendPath & "Module\" & Filename & "\" & Filename & ".exe"
            If File.Exists(strPath) = False Then
                If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "\Module\" & Filename & "\" & Filename & ".exe") Then
                    strPath = AppDomain.CurrentDomain.BaseDirectory & "\Module\" & Filename & "\" & Filename & ".exe"
                ElseIf File.Exists(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString + "\Module\" & Filename & "\" & Filename & ".exe") Then
                    strPath = Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString + "\Module\" & Filename & "\" & Filename & ".exe"
                ElseIf File.Exists(Directory.GetParent(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString).ToString + "\Module\" & Filename & "\" & Filename & ".exe") Then
                    strPath = Directory.GetParent(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString).ToString + "\Module\" & Filename & "\" & Filename & ".exe"
                Else
                    ' The last level is assigned without an existence check; the check below
                    ' catches it if the file is missing and moves on to the next search pattern.
                    strPath = Directory.GetParent(Directory.GetParent(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString).ToString).ToString + "\Module\" & Filename & "\" & Filename & ".exe"
                End If
            End If
            If File.Exists(strPath) = False Then
                If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "\" & Filename & "\" & Filename & ".exe") Then
                    strPath = AppDomain.CurrentDomain.BaseDirectory & "\" & Filename & "\" & Filename & ".exe"
                ElseIf File.Exists(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString + "\" & Filename & "\" & Filename & ".exe") Then
                    strPath = Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString + "\" & Filename & "\" & Filename & ".exe"
                ElseIf File.Exists(Directory.GetParent(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString).ToString + "\" & Filename & "\" & Filename & ".exe") Then
                    strPath = Directory.GetParent(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString).ToString + "\" & Filename & "\" & Filename & ".exe"
                Else
                    strPath = Directory.GetParent(Directory.GetParent(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString).ToString).ToString + "\" & Filename & "\" & Filename & ".exe"
                End If
            End If
            ' An empty return value is the only not-found signal; no exception leaves this
            ' function.
            If File.Exists(strPath) = False Then
                MsgBox(strPath & " wurde nicht gefunden!")
                strPath = ""
            End If
        Catch ex As Exception
            ' strPath may still hold a partly built path here, so the message can show whichever
            ' candidate was being tried.
            MsgBox(strPath & " wurde nicht gefunden! " & ex.Message)
            strPath = ""
        End Try

        Return strPath
    End Function


    ''' <summary>
    ''' Expects the control to sit in a StackPanel whose first child is a UC_TextblockTitle, and
    ''' returns that title's UC_ColumnID. A different parent, an empty panel or another first child
    ''' all give 0, so 0 means no column was found.
    ''' </summary>
    Public Function GetBUColumnID(UC As UserControl) As Long
        Dim sp As StackPanel = TryCast(UC.Parent, StackPanel)
        If (Not sp Is Nothing) AndAlso (sp.Children.Count > 0) Then
            Dim UCTitle As UC_TextblockTitle = TryCast(sp.Children(0), UC_TextblockTitle)
            If (Not UCTitle Is Nothing) Then
                Return UCTitle.UC_ColumnID
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Removes only the row matching the current user, this one key and this module ID, unlike
    ''' WriteInFlexiFilterIDUser, which clears every row of the user. It opens its own connection
    ''' and does not catch errors.
    ''' </summary>
    Public Sub DeleteFromFlexiFilterIDUser(FlexiFilterPK As Long, FLexiFilterModulID As Long)
        Dim strSQL As String = "DELETE FROM tmptblFlexiFilterIDUser WHERE UserID=@UserID and FlexiFilterPK=@FlexiFilterPK and FlexiFilterModulID=@FLexiFilterModulID"

        Using SQLCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SqlCmd As New SqlCommand(strSQL, SQLCon)
                SqlCmd.Parameters.AddWithValue("@UserID", lngActUserID)
                SqlCmd.Parameters.AddWithValue("@FlexiFilterPK", FlexiFilterPK)
                SqlCmd.Parameters.AddWithValue("@FLexiFilterModulID", FLexiFilterModulID)

                SqlCmd.ExecuteNonQuery()
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Rebuilds the current user's filter ID list from a DataGrid on the given connection, which
    ''' must already be open for ExecuteNonQuery and BeginTransaction. With OnlySelectedItems it
    ''' takes only the selected rows, otherwise all rows.
    ''' </summary>
    Public Sub WriteInFlexiFilterIDUser(IDColumn As String, DG As DataGrid, SQLCon As SqlConnection, Optional OnlySelectedItems As Boolean = True)
        Try
            Dim lngDBObjectID As Long = lngActDBObjectID
            ' Uses the module-level strSQL and deletes rows for every module of the user, so all
            ' earlier filters of this user are discarded, not only those of the current module.
            strSQL = "DELETE FROM tmptblFlexiFilterIDUser
            WHERE UserID = @UserID"


            Using SqlCmd = New SqlCommand(strSQL, SQLCon)
                SqlCmd.Parameters.AddWithValue("@UserID", lngActUserID)


                SqlCmd.ExecuteNonQuery()
            End Using

            ' DicMainPages is keyed by the current DB object ID, and the page is used late-bound,
            ' so it must expose getUC_Flexi and, for 168, lngActSelectedDBObjectID_Modul.
            Dim Page As Object = DicMainPages(lngDBObjectID)
            Dim FlexiPage As UC_Flexi = Page.getUC_Flexi
            ' For object 168 the rows are stored under the page's selected module ID instead of
            ' 168 itself.
            If lngDBObjectID = 168 Then
                lngDBObjectID = Page.lngActSelectedDBObjectID_Modul
            End If

            If OnlySelectedItems = True Then
                BulkInsert_tmptblFlexiFilterIDUser(DG.SelectedItems, SQLCon, IDColumn, lngActUserID, lngDBObjectID, strActModul)
            Else
                BulkInsert_tmptblFlexiFilterIDUser(DG.Items, SQLCon, IDColumn, lngActUserID, lngDBObjectID, strActModul)
            End If
        Catch ex As Exception
            ' Errors are only logged, not rethrown. If the insert fails after the delete has run,
            ' the user is left with no rows at all.
            WriteErrorLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one ID per list item into tmptblFlexiFilterIDUser, together with the user, module ID
    ''' and module name. It reads each item through a late-bound indexer by IDColumn, so items such
    ''' as DataRowView must support item(columnName).
    ''' </summary>
    Private Sub BulkInsert_tmptblFlexiFilterIDUser(DGList As IList, SQLCon As SqlConnection, IDColumn As String, lngActUserID As Long, lngDBObjectID As Long, strActModul As String)

        Dim FD_Table As New DataTable()
        FD_Table.Columns.AddRange(New DataColumn() {New DataColumn("UserID", GetType(Integer)), New DataColumn("FlexiFilterPK", GetType(Integer)), New DataColumn("FlexiFilterModulID", GetType(Integer)), New DataColumn("FlexiFilterModul", GetType(String))})

        For i As Integer = 0 To DGList.Count - 1
            ' Nz turns a null ID into 0, so such rows are inserted with FlexiFilterPK 0 instead of
            ' being skipped.
            Dim IDPK As Long = Nz(DGList(i)(IDColumn), 0)
            FD_Table.Rows.Add(lngActUserID, IDPK, lngDBObjectID, strActModul)
        Next

        ' The bulk copy is enlisted in this transaction, and Commit runs only after WriteToServer
        ' succeeds. An exception leaves the Using block without committing, and the rows are
        ' rolled back.
        Using SQLtrans As SqlTransaction = SQLCon.BeginTransaction
            Using bulkcopy As SqlBulkCopy = New SqlBulkCopy(SQLCon, SqlBulkCopyOptions.Default, SQLtrans)
                bulkcopy.DestinationTableName = "tmptblFlexiFilterIDUser"
                ' Explicit name-to-name mappings, so the table's column order in the database does
                ' not have to match the DataTable.
                For Each col As String In {"UserID", "FlexiFilterPK", "FlexiFilterModulID", "FlexiFilterModul"}
                    bulkcopy.ColumnMappings.Add(col, col)
                Next
                ' Rows are sent in batches of 2000, so 4500 rows go as 2000, 2000 and 500. A
                ' timeout of 0 means the copy may run without a time limit.
                bulkcopy.BatchSize = 2000
                bulkcopy.BulkCopyTimeout = 0
                bulkcopy.WriteToServer(FD_Table)
            End Using
            SQLtrans.Commit()
        End Using

    End Sub


    ''' <summary>
    ''' Builds one log block: a blank line, a header with timestamp, Windows user, server, database
    ''' and version, the message, and a dashed separator. It then passes the block to WriteLog with
    ''' an empty second argument.
    ''' </summary>
    Public Sub WriteErrorLog(ExMessage As String)
        Dim strError As String = vbNewLine

        strError &= Now & " | User:" & System.Environment.UserName & " | Server:" & strActServer & " | Datenbank:" & strActDatabase & " | Version:" & strActVersionsNumber & vbNewLine
        strError &= ExMessage & vbNewLine


        strError &= "--------------------"

        WriteLog(strError, "")
    End Sub

    ''' <summary>
    ''' Deletes yearly log subfolders up to and including Year, together with everything inside
    ''' them.
    ''' </summary>
    Public Sub DeleteErrorLog(Year As Long)
        Try
            ' Prüfen, ob der letzte Buchstabe ein Backslash ist
            If Right(strActApplicationLogPath, 1) <> "\" Then
                ' The trailing backslash is added to the global path itself, so the change
                ' persists for later users of strActApplicationLogPath.
                strActApplicationLogPath &= "\"
            End If

            ' Prüfen, ob das Verzeichnis existiert
            If IO.Directory.Exists(strActApplicationLogPath) Then
                ' Alle Unterordner im angegebenen Verzeichnis abrufen
                For Each folder In IO.Directory.GetDirectories(strActApplicationLogPath)
                    ' Den Ordnernamen extrahieren
                    Dim folderName As String = IO.Path.GetFileName(folder)

                    ' Prüfen, ob der Ordnername eine Jahreszahl ist
                    Dim folderYear As Long
                    ' Only folders whose whole name parses as a number count. With Year 12,
                    ' folders "9" and "12" are removed, while "13" and non-numeric names are kept.
                    If Long.TryParse(folderName, folderYear) AndAlso folderYear <= Year Then
                        ' Wenn die Jahreszahl kleiner oder gleich dem angegebenen Jahr ist, Ordner löschen
                        IO.Directory.Delete(folder, True)
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("Fehler beim Löschen der Log-Ordner: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Tracks logged-in users in tblLogUser by user name and does nothing in terminal mode. On open
    ''' it inserts a row only when boolLogUser_Parameter is set and no row exists yet; on close it
    ''' deletes every row for that name.
    ''' </summary>
    Public Sub LogUser(Open As Boolean)
        If boolTerminal = True Then Return
        Try
            ' Single quotes are doubled because the name is pasted into SQL string literals below
            ' instead of being passed as a parameter.
            Dim strUserSQL As String = Replace(strActUsername, "'", "''")
            Using SQLCon As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                If Open = True Then
                    If boolLogUser_Parameter Then
                        ' A result of 0, the default passed here, is treated as no existing row
                        ' for this user.
                        Dim intUserID As Integer = GetSingleIntFromSQL("SELECT CurID FROM tblLogUser WHERE [User]='" & strUserSQL & "'", SQLCon, 0)
                        If intUserID = 0 Then
                            ' The dictionary values are complete SQL literals, quotes included, as
                            ' InsertInto receives them.
                            Dim Columns As New Dictionary(Of String, String) From {
                                {"User", "'" & strUserSQL & "'"},
                                {"eingelogged", "'" & FormatDateToSQLDateTime(Now) & "'"}
                            }
                            InsertInto("tblLogUser", Columns, SQLCon)
                        End If

                    End If
                Else
                    strSQL = "DELETE
                    FROM tblLogUser
                    WHERE [User]='" & strUserSQL & "'"

                    ' Only a failing delete is shown to the user; failures anywhere else in this
                    ' method are swallowed silently by the outer Catch.
                    Try
                        ExecuteSQLString(strSQL, SQLCon, 0, Nothing)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' checkt ob das Programm vom StartupModul ausgeführt wird mit c oder e
    ''' </summary>
    ''' <returns></returns>
    Public Function IsSingleModus() As Boolean
        Dim IsSingle As Boolean = False
        Try
            ' Argument 1 is the first real argument after the executable path; its first
            ' "|"-separated part holds the mode.
            If Environment.GetCommandLineArgs().Length > 1 Then
                If Len(If(Environment.GetCommandLineArgs()(1), "")) > 0 Then
                    ' The conversion to Byte throws on text that is not numeric or out of range;
                    ' the Catch then leaves the result False. "2|x" gives True, while "3|x" or
                    ' "a|x" gives False.
                    Dim intModus As Byte = Split(Environment.GetCommandLineArgs()(1), "|")(0)
                    If intModus = 1 OrElse intModus = 2 Then
                        IsSingle = True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return IsSingle
    End Function

    Public Sub SetSliderZoom()
        ' The slider works in percent, so a zoom of 1.25 shows as 125. Nothing happens while the
        ' slider does not exist.
        If Not IsNothing(Sl_Zoom) Then Sl_Zoom.Value = dblActZoomValue * 100
    End Sub


    ''' <summary>
    ''' Returns True as soon as one change maps to a watched column ID; an empty change list returns
    ''' False.
    ''' </summary>
    Public Function CheckChangeImportantData(lstCheckColumnIDs As List(Of Long), CheckChanges As List(Of Object)) As Boolean
        Dim ret As Boolean = False
        For i As Integer = 0 To CheckChanges.Count - 1
            Dim BUColumnID As Long = GetBUColumnIDFromCheckChanges(CheckChanges(i))
            If lstCheckColumnIDs.Contains(BUColumnID) Then
                ret = True
                Exit For
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Uses the same scan as CheckChangeImportantData, but shows the price notice once when any
    ''' watched column changed, however many of them did.
    ''' </summary>
    Public Sub CheckMessageChangePreise(lstCheckColumnIDs As List(Of Long), CheckChanges As List(Of Object))
        Dim ret As Boolean = False
        For i As Integer = 0 To CheckChanges.Count - 1
            Dim BUColumnID As Long = GetBUColumnIDFromCheckChanges(CheckChanges(i))
            If lstCheckColumnIDs.Contains(BUColumnID) Then
                ret = True
                Exit For
            End If
        Next

        If ret = True Then
            ShowMessageChangePreise("Preise geändert", "Die geänderten Preise werden erst bei zukünftigen Buchungen berücksichtigt.")
        End If
    End Sub

    ''' <summary>
    ''' A fresh brush is animated from its own initial color to BlinkColor. Because From is Nothing,
    ''' the start value is that brush's color, not the object's old background. Obj is late-bound
    ''' and must have a Background property.
    ''' </summary>
    Public Sub SetFocusObject_Enter(BlinkColor As Color, Obj As Object, Optional DurationTime As Double = 0.2)
        Dim tmpSolidColorBrush As New SolidColorBrush()
        Dim ca As New ColorAnimation() With {
            .Duration = New Duration(TimeSpan.FromSeconds(DurationTime)),
            .AutoReverse = False,
            .From = Nothing,
            .To = BlinkColor
        }
        ca.EasingFunction = New BackEase() With {
            .EasingMode = EasingMode.EaseIn
        }

        tmpSolidColorBrush.BeginAnimation(SolidColorBrush.ColorProperty, ca)

        Obj.Background = tmpSolidColorBrush
    End Sub

    ''' <summary>
    ''' Unlike the Enter variant, the start color is given explicitly, so the fade always begins at
    ''' FromColor.
    ''' </summary>
    Public Sub SetFocusObject_Leave(FromColor As Color, ToColor As Color, Obj As Object, Optional DurationTime As Double = 0.2)
        Dim tmpSolidColorBrush As New SolidColorBrush()
        Dim ca As New ColorAnimation() With {
            .Duration = New Duration(TimeSpan.FromSeconds(DurationTime)),
            .AutoReverse = False,
            .From = FromColor,
            .To = ToColor
        }
        ca.EasingFunction = New BackEase() With {
            .EasingMode = EasingMode.EaseOut
        }

        tmpSolidColorBrush.BeginAnimation(SolidColorBrush.ColorProperty, ca)

        Obj.Background = tmpSolidColorBrush
    End Sub
    ''' <summary>
    ''' AutoReverse plays the animation forward and back, so one blink lasts twice DurationTime: two
    ''' seconds with the default of 1.
    ''' </summary>
    Public Sub SetBlinkObject(BlinkColor As Color, Obj As Object, Optional DurationTime As Double = 1)
        Dim tmpSolidColorBrush As New SolidColorBrush()
        Dim ca As New ColorAnimation() With {
            .Duration = New Duration(TimeSpan.FromSeconds(DurationTime)),
            .AutoReverse = True,
            .From = Nothing,
            .To = BlinkColor
        }
        ca.EasingFunction = New BackEase() With {
            .EasingMode = EasingMode.EaseInOut
        }

        tmpSolidColorBrush.BeginAnimation(SolidColorBrush.ColorProperty, ca)

        Obj.Background = tmpSolidColorBrush
    End Sub

    Public Sub ShowZoomInfo(Obj As Object)
        ' CLng rounds with banker's rounding, so an opacity of 0.4 or 0.5 counts as hidden and
        ' flashes in and back out over 1 s. An opacity of 0.6 rounds to 1 and fades out over 1.1
        ' s.
        If CLng(Obj.opacity) <= 0 Then
            Dim da As New DoubleAnimation() With {
                .Duration = New Duration(TimeSpan.FromSeconds(0.5)),
                .AutoReverse = True,
                .From = 0,
                .To = 1
            }
            da.EasingFunction = New BackEase() With {
                .EasingMode = EasingMode.EaseOut
            }

            Obj.BeginAnimation(UIElement.OpacityProperty, da)
        Else
            Dim da As New DoubleAnimation() With {
                .Duration = New Duration(TimeSpan.FromSeconds(1.1)),
                .AutoReverse = False,
                .From = 1,
                .To = 0
            }
            da.EasingFunction = New BackEase() With {
                .EasingMode = EasingMode.EaseIn
            }

            Obj.BeginAnimation(UIElement.OpacityProperty, da)
        End If
    End Sub

    ''' <summary>
    ''' Farbe picks a background and foreground brush pair. Only "Green" and "Red" show an icon, and
    ''' any unknown value falls back to the green colors without an icon.
    ''' </summary>
    Public Sub ShowStatusInfo(Text As String, Optional Farbe As String = "Green", Optional Seconds As Double = 1, Optional ShowCloseButton As Boolean = False)
        MainWindow_Global.BrdStatusInfo.Visibility = Visibility.Visible
        ' The icon is hidden first, so colors without their own case here show no leftover icon
        ' from an earlier call.
        MainWindow_Global.ImgStatusInfo.Visibility = Visibility.Collapsed

        Dim Obj As Object = MainWindow_Global.BrdStatusInfo
        Dim tmpFromBackgroundColor As SolidColorBrush
        Dim tmpToForegroundColor As SolidColorBrush = Nothing

        Select Case Farbe
            Case "Green"
                tmpFromBackgroundColor = clsThememanager.Default_Green_Light1
                tmpToForegroundColor = clsThememanager.Default_Green
                MainWindow_Global.ImgStatusInfo.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/statusinfo_green_24px.png"))
                MainWindow_Global.ImgStatusInfo.Visibility = Visibility.Visible
            Case "Red"
                tmpFromBackgroundColor = Application.Current.FindResource("Default_Red_Light1")
                tmpToForegroundColor = clsThememanager.Default_Red
                MainWindow_Global.ImgStatusInfo.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/statusinfo_red_24px.png"))
                MainWindow_Global.ImgStatusInfo.Visibility = Visibility.Visible
            Case "Blue"
                tmpFromBackgroundColor = clsThememanager.Default_Blue_Light3
                tmpToForegroundColor = clsThememanager.Default_Blue
            Case "Yellow"
                tmpFromBackgroundColor = clsThememanager.Default_Yellow_Light
                tmpToForegroundColor = clsThememanager.Default_Yellow_Dark2
            Case "Gray"
                tmpFromBackgroundColor = clsThememanager.BorderLine_GrayLight
                tmpToForegroundColor = clsThememanager.Default_SlateGray
            Case "Black"
                tmpFromBackgroundColor = Application.Current.FindResource("Default_Gray_Light1")
                tmpToForegroundColor = clsThememanager.Default_Black
            Case Else
                tmpFromBackgroundColor = clsThememanager.Default_Green_Light1
                tmpToForegroundColor = clsThememanager.Default_Green
        End Select

        Obj.Background = (tmpFromBackgroundColor)
        Obj.borderbrush = (tmpToForegroundColor)
        MainWindow_Global.TeBloStatusInfo.Foreground = (tmpToForegroundColor)
        MainWindow_Global.TeBloStatusInfo.Text = Text

        ' Without a close button the box fades in and straight back out over twice Seconds and
        ' ignores the mouse. With a close button it fades in and stays until closed.
        If ShowCloseButton = False Then
            Obj.ishittestvisible = False
            MainWindow_Global.btnCloseStatusInfo.Visibility = Visibility.Collapsed

            Dim da As New DoubleAnimation() With {
            .Duration = New Duration(TimeSpan.FromSeconds(Seconds)),
            .AutoReverse = True,
            .From = 0,
            .To = 1
        }
            da.EasingFunction = New BackEase() With {
                .EasingMode = EasingMode.EaseOut
            }

            Obj.BeginAnimation(UIElement.OpacityProperty, da)
        Else
            Obj.ishittestvisible = True
            MainWindow_Global.btnCloseStatusInfo.Visibility = Visibility.Collapsed

            Dim da As New DoubleAnimation() With {
            .Duration = New Duration(TimeSpan.FromSeconds(Seconds)),
            .AutoReverse = False,
            .From = 0,
            .To = 1
        }
            da.EasingFunction = New BackEase() With {
                .EasingMode = EasingMode.EaseOut
            }

            Obj.BeginAnimation(UIElement.OpacityProperty, da)
            MainWindow_Global.btnCloseStatusInfo.Foreground = tmpToForegroundColor
            MainWindow_Global.btnCloseStatusInfo.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Puts back the saved colors and brushes in the first merged resource dictionary, converting
    ''' each stored value through ColorConverter or BrushConverter. Only keys present in the saved
    ''' dictionaries change. Nothing runs unless saved brushes exist, even when saved colors do.
    ''' </summary>
    Public Sub ResetDarkMode()
        If DicOld_SolidColorBrush.Count > 0 Then

            For i As Integer = 0 To Application.Current.Resources.MergedDictionaries(0).Keys.Count - 1
                Dim ModulKey As String = CType(Application.Current.Resources.MergedDictionaries(0).Keys(i), String)
                If DicOld_Color.ContainsKey(ModulKey) Then
                    Application.Current.Resources.MergedDictionaries(0).Item(ModulKey) = CType(New ColorConverter().ConvertFrom(DicOld_Color(Application.Current.Resources.MergedDictionaries(0).Keys(i))), Color)
                End If
            Next
            For i As Integer = 0 To Application.Current.Resources.MergedDictionaries(0).Keys.Count - 1
                Dim ModulKey As String = CType(Application.Current.Resources.MergedDictionaries(0).Keys(i), String)
                If DicOld_SolidColorBrush.ContainsKey(ModulKey) Then
                    Application.Current.Resources.MergedDictionaries(0).Item(ModulKey) = CType(New BrushConverter().ConvertFrom(DicOld_SolidColorBrush(Application.Current.Resources.MergedDictionaries(0).Keys(i))), SolidColorBrush)
                End If
            Next
        End If
    End Sub

End Module
