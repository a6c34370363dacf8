' Groups administrative actions that the application calls by name. Most of them only open an
' admin or edit page through SwitchLockScreen with a pack URI. Kataster_FindAllObjectID reads
' numbers from the selected files, and DurchlaufeOrdner recursively shrinks images in place.
' ResetRAM and RepairDamagedTelePOIPolygons first ask for confirmation in an awaited dialog and
' only then act. The only shared state here is the Shared array lstOpenArgs.
Imports System.Net.Http
Imports System.Windows.Controls.Primitives
Imports ValtaRel.clsExecuteSQL.clsSQLStatements
Imports ESRI.ArcGIS.Client.Geometry
Imports Esri.ArcGISRuntime.Geometry
Imports MahApps.Metro.Controls
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports OsmSharp
Imports OsmSharp.Streams.Filters
Imports System.Windows.Threading
Imports System.Windows.Forms
Imports System.Data.Odbc
Imports ClosedXML.Excel
Imports Syncfusion.Windows.Shared
Imports System.Management
Imports System.Windows.Media.Effects
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Drawing
Imports System.Web
Imports System.Reflection.Emit
Imports System.Reflection
Imports System.ComponentModel
Imports Syncfusion.Data.Extensions
Imports Syncfusion.XLS.Implementation
Imports Microsoft.SqlServer
Imports Syncfusion.Pdf.Parsing
Imports System.Diagnostics.Eventing.Reader
Imports ESRI.ArcGIS.ArcMapUI

Partial Public Class clsDynamicAdminFunctions

    ''' <summary>
    ''' Shared across all instances; nothing in this class reads or writes it.
    ''' </summary>
    Public Shared lstOpenArgs As Array

#Region "Kataster"

    Public Sub Kataster_FindAllObjectID()

        Dim dlg As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog With {
            .Multiselect = True
            }
        ' Under WPF ShowDialog returns a nullable Boolean, so Cancel or closing the dialog skips
        ' all the work below.
        If dlg.ShowDialog() = True Then

            SetLoadingMainWindowMini(True, "Daten werden geladen...")

            ' The log sits in a desktop folder named by Now.Date.ToShortDateString, so the folder
            ' name follows the current culture's date format. Deleting it first means the check at
            ' the end only finds a log created during this run.
            If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & Now.Date.ToShortDateString & "\" & "Log.txt") Then
                System.IO.File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & Now.Date.ToShortDateString & "\" & "Log.txt")
            End If

            Using sqlConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)

                Try

                    ' Each selected file contributes only its first line, because of the Exit For
                    ' after the marker checks.
                    For Each strFile As String In dlg.FileNames

                        For Each line As String In System.IO.File.ReadLines(strFile)

                            ' The markers are searched in the whole path, case-sensitively, so a
                            ' path holding more than one marker enters more than one block.
                            If InStr(strFile, "YESCHANGES") > 0 Then
                                ' Takes the text after the last "-" in the file name and strips
                                ' ".MKi". For example, "C:\a\YESCHANGES-4711.MKi" gives "4711",
                                ' which becomes the Long 4711. A lowercase ".mki" is not removed,
                                ' so the conversion throws.
                                Dim intAdkobj As Long = Replace(Split(Split(strFile, "\")(Split(strFile, "\").Count - 1), "-")(Split(Split(strFile, "\")(Split(strFile, "\").Count - 1), "-").Count - 1), ".MKi", "")
                                ' The object id is the first "|"-separated field of the line, for
                                ' example "17|x" gives 17. A non-numeric field throws and ends up
                                ' in the Catch.
                                Dim intOID As Long = CStr(Split(line.ToString(), "|")(0))

                            End If

                            If InStr(strFile, "EDIT") > 0 Then
                                Dim intAdkobj As Long = Replace(Split(Split(strFile, "\")(Split(strFile, "\").Count - 1), "-")(Split(Split(strFile, "\")(Split(strFile, "\").Count - 1), "-").Count - 1), ".MKi", "")
                                Dim intOID As Long = CStr(Split(line.ToString(), "|")(0))

                            End If


                            If InStr(strFile, "NEW") > 0 Then
                                Dim intAdkobj As Long = Replace(Split(Split(strFile, "\")(Split(strFile, "\").Count - 1), "-")(Split(Split(strFile, "\")(Split(strFile, "\").Count - 1), "-").Count - 1), ".MKi", "")
                                Dim intOID As Long = CStr(Split(line.ToString(), "|")(0))

                            End If
                            Exit For
                        Next

                    Next

                Catch ex As Exception
                    SetLoadingMainWindowMini(False, "Daten werden geladen...")
                    MsgBox(ex.Message)
                    ' Returning here skips the log opening at the end, so the loading indicator is
                    ' reset just above.
                    Return
                End Try

            End Using

        End If

        ' This runs even when the dialog was cancelled, so a log left from an earlier run can
        ' still be opened then.
        If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & Now.Date.ToShortDateString & "\" & "Log.txt") Then
            Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & Now.Date.ToShortDateString & "\" & "Log.txt")
        End If
        SetLoadingMainWindowMini(False, "Daten werden geladen...")
    End Sub

    ''' <summary>
    ''' Resizes every jpg, jpeg or png file to Percent, handling the files of a folder before its
    ''' subfolders.
    ''' </summary>
    Private Sub DurchlaufeOrdner(pfad As String, Percent As Long)
        ' Hier definieren wir die erlaubten Dateiendungen
        Dim erlaubteEndungen As String() = {".jpg", ".jpeg", ".png"}

        Try
            ' Durchlaufe alle Dateien im aktuellen Ordner
            For Each datei In Directory.GetFiles(pfad)
                Dim info As New FileInfo(datei)

                ' Prüfe, ob die Dateiendung in der Liste der erlaubten Endungen enthalten ist
                If erlaubteEndungen.Contains(info.Extension.ToLower) AndAlso info.Name.ToLower.EndsWith(info.Extension.ToLower) Then
                    ' The resized copy is written next to the original with "NEU" appended. The
                    ' original is deleted and replaced only if that copy exists, so a failed
                    ' resize leaves the original untouched.
                    Dim tmpPath As String = info.FullName & "NEU"

                    SetLoadingMainWindowMini(True, "verkleinern... (" & info.FullName & ")")

                    ' CInt throws an OverflowException for a Percent outside the Int32 range, and
                    ' the Catch below handles it.
                    cyneren.base.DragAndDrop.ResizeAndSaveImage(info.FullName, tmpPath, CInt(Percent))
                    If System.IO.File.Exists(tmpPath) Then
                        System.IO.File.Delete(info.FullName)
                        System.IO.File.Move(tmpPath, info.FullName)
                    End If


                End If
            Next

            ' Durchlaufe alle Unterordner des aktuellen Ordners
            For Each unterPfad In Directory.GetDirectories(pfad)
                ' Each recursive call has its own Try, so an error in a subfolder shows a message
                ' and the parent keeps going. An error in this folder's file loop stops its
                ' remaining files and all of its subfolders.
                DurchlaufeOrdner(unterPfad, Percent)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "Datenbank"

    Public Sub ResetFlexiColumnSettings()



        ' The pack URI must match the XAML resource path in the ValtaRel assembly.
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Admin/SubPage_AdminResetFlexiColumns.xaml")

    End Sub

#End Region

#Region "test"


    Public Sub ExecuteSQLScript()

        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Admin/SubPage_Admin_ExecuteSQLScript.xaml")

    End Sub

#End Region


    Public Sub EditTables()

        SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditTables.xaml")

    End Sub


    Public Sub EditFehlzeiten()

        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Stammdaten/Personaldaten/SubPage_Personaldaten_EditFehlzeiten.xaml")

    End Sub


    ''' <summary>
    ''' As an Async Sub it returns to the caller at the first Await, and nothing can await it.
    ''' </summary>
    Public Async Sub ResetRAM()
        If Await ShowMessageBox(CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?") = True Then

            Thread_FlushMemory()
            ShowStatusInfo("Speicher zurückgesetzt", "Green")

        End If
    End Sub


    Public Async Sub RepairDamagedTelePOIPolygons()
        If Await ShowMessageBox(CurrentWindow, "Funktion ausführen", "Möchten Sie die Funktion wirklich ausführen?") = True Then


            ' The connection stays open for all of the geography steps and is disposed before the
            ' completion message appears.
            Using sqlConn = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                ' FillGeography runs first. After it, the orientation check runs on the line and
                ' area columns of both tables, and RepairDamagedPolygons runs last.
                cyneren.base.clsGEO.FillGeography(sqlConn)
                cyneren.base.clsGEO.CheckAndReorientGeotypes("tbl NK Abschnitte", "NKGeography", sqlConn)
                cyneren.base.clsGEO.CheckAndReorientGeotypes("tbl NK Abschnitte", "NKGeographyArea", sqlConn)
                cyneren.base.clsGEO.CheckAndReorientGeotypes("tblTelePOI", "POIGeography", sqlConn)
                cyneren.base.clsGEO.CheckAndReorientGeotypes("tblTelePOI", "POIGeographyArea", sqlConn)
                cyneren.base.clsGEO.RepairDamagedPolygons(sqlConn)


            End Using

            Await ShowMessageBox(CurrentWindow, "Fertig", "Ausführung der Funktion wurde abgeschlossen.", "Ok", "", "", "", 0)

        End If
    End Sub

End Class
