' Changes the deployment status of the rows selected in the grid, handles the status-change and
' log-off buttons, and prepares a map image before a report. fctChangeTeleEinsatzstatus uses one
' SQL connection for every selected row. For each row that was not entered manually, it looks up
' the status name, updates tblTeleEinsatz and then the mirror table. It refreshes once at the end.
' MakeThingsBeforeReport only does work for object 188: it needs the map to be loaded, and it
' writes the exported map view as a JPEG into a per-user temp folder.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Esri.ArcGISRuntime.UI
Imports Esri.ArcGISRuntime.UI.Controls
Imports cyneren
Imports cyneren.base
Imports cyneren.DocxTools
Imports MahApps.Metro.Controls
Imports Syncfusion.UI.Xaml.Grid
Imports DocumentFormat.OpenXml
Imports IWshRuntimeLibrary
Imports Syncfusion.XlsIO
Imports System.ComponentModel
Imports System.IO.Compression
Imports DocumentFormat.OpenXml.Packaging

Partial Public Class MainPage_Einsatzmanager
    Inherits Page

    Public Async Sub fctChangeTeleEinsatzstatus(lngNewType As Long)

        ' Set only when at least one row is not manually entered. The grid then refreshes once
        ' after the loop, and not at all if every row was skipped.
        Dim boolRefresh As Boolean = False

        Using SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            For lngRow As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1

                Dim lngActID As Long = MainPagePropertys.DGFlexi.SelectedItems(lngRow).row("TeleEinsatzID")


                ' The comparison is on the lower-cased value, so "Manuell erfasst" and other
                ' casings are also blocked.
                If CStr(MainPagePropertys.DGFlexi.SelectedItems(lngRow).row("EinsatzstatusTyp")).ToLower = "manuell erfasst" Then
                    Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Der Einsatzstatus von Einsatz " & lngActID & " kann nicht geändert werden, da der Einsatz manuell erfasst wurde!")
                Else

                    ' tblMedes_CynerenEinsatzmanager aktualisieren
                    boolRefresh = True

                    Dim strTeleStatusTyp As String

                    Dim strSQL As String = "SELECT EinsatzStatusTyp FROM tblTeleEinsatzStatusTypStatic WHERE TeleEinsatzStatusTypID=@TeleEinsatzStatusTypID"
                    Using SQLCom As New SqlCommand(strSQL, SQL)
                        SQLCom.Parameters.AddWithValue("@TeleEinsatzStatusTypID", lngNewType)
                        Using dt As SqlDataReader = SQLCom.ExecuteReader
                            While dt.Read
                                strTeleStatusTyp = dt("EinsatzStatusTyp")
                            End While
                        End Using
                    End Using

                    strSQL = "UPDATE tblTeleEinsatz
                SET TeleEinsatzStatusTypID = @TeleEinsatzStatusTypID, [Timestamp] = @Timestamp, [User] = @User
                WHERE TeleEinsatzID = @TeleEinsatzID"
                    Using SQLCom As New SqlCommand(strSQL, SQL)
                        SQLCom.Parameters.AddWithValue("@TeleEinsatzStatusTypID", lngNewType)
                        ' The user column gets an empty string when no username is set.
                        SQLCom.Parameters.AddWithValue("@Timestamp", FormatDateToSQLDateTime(Now))
                        SQLCom.Parameters.AddWithValue("@User", If(strActUsername, ""))
                        SQLCom.Parameters.AddWithValue("@TeleEinsatzID", lngActID)
                        SQLCom.ExecuteNonQuery()
                    End Using

                    strSQL = "UPDATE tblMedes_CynerenEinsatzmanager
                SET Einsatzstatus = @Einsatzstatus
                WHERE EinsatzNr = @EinsatzNr"
                    Using SQLCom As New SqlCommand(strSQL, SQL)
                        SQLCom.Parameters.AddWithValue("@Einsatzstatus", If(strTeleStatusTyp, ""))
                        ' EinsatzNr in the mirror table is matched against the TeleEinsatzID, so
                        ' both tables are keyed by the same number.
                        SQLCom.Parameters.AddWithValue("@EinsatzNr", lngActID)
                        SQLCom.ExecuteNonQuery()
                    End Using

                End If


            Next

        End Using

        If boolRefresh Then

            btnRefresh_Click(Nothing, Nothing)

        End If


    End Sub


    Private Async Sub btn_ChangeEinsatzstatus_Click(sender As Object, e As RoutedEventArgs)
        ' Shows the Einsatzstatus subpage of the Telematik module through the lock-screen switch
        ' for the current module.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Telematik/SubPage_Einsatzstatus.xaml")
    End Sub


    Private Async Sub btn_LogOff_Click(sender As Object, e As RoutedEventArgs)
        ' The log-off runs only when the dialog returns True.
        Dim boolLogOff As Boolean = Await ShowMessageBox(CurrentWindow, "Abmelden", "Möchten Sie sich wirklich abmelden?", "Ja", "Nein")

        If boolLogOff = True Then

            MainWindow_Global.MI_ChangeUser_Click(Nothing, Nothing)

        End If
    End Sub

    Public Async Function MakeThingsBeforeReport(Optional DBObjectID As Long = 0) As Task(Of Boolean)
        Try
            ' Any other ID, including the default 0, does nothing and returns True.
            Select Case DBObjectID
                Case 188

                    ' A visible load button means the map has not been loaded yet. The cursor is
                    ' reset first so the wait cursor does not stay during the message.
                    If brd_LoadEinsatzButton.Visibility = Windows.Visibility.Visible Then
                        MainWindow_Global.Cursor = Cursors.Arrow
                        Await ShowMessageBox(CurrentWindow, "Karte nicht geladen", "Die Karte muss geladen sein, um den Bericht anzeigen zu können.")
                        Return False
                    Else

                        ' For example, user 42 gets the folder Temp\42 under the backend path.
                        Dim strPath As String = IO.Path.Combine(strActBackendPath, "Temp", lngActUserID.ToString)

                        ' Deleting and recreating the folder empties it of earlier exports. Errors
                        ' are ignored, so the export is still attempted.
                        Try
                            If Directory.Exists(strPath) Then Directory.Delete(strPath, True)
                            Directory.CreateDirectory(strPath)

                        Catch ex As Exception

                        End Try

                        ' For example, the current ID 1234 produces 1234.jpg.
                        Dim strPicToSave As String = IO.Path.Combine(strPath, String.Format("{0}.jpg", MainPagePropertys.lngActID))

                        ' The map view is exported as a runtime image and converted to a
                        ' WriteableBitmap, which CreateThumbnail needs. The file is then shrunk
                        ' with the value 95.
                        Dim rtImage As RuntimeImage = Await DirectCast(UC_Map.myMapView, GeoView).ExportImageAsync()
                        Dim imgSource As ImageSource = Await rtImage.ToImageSourceAsync()
                        Dim wbBitmap As WriteableBitmap = CType(imgSource, WriteableBitmap)
                        UC_Map.CreateThumbnail(strPicToSave, wbBitmap)
                        ShrinkPic(strPicToSave, 95)

                    End If

            End Select

            Return True
        Catch ex As Exception
            ' Any failure, including in the map export, shows its message and returns False.
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

End Class
