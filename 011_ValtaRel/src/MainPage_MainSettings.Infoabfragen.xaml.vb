' Builds German-language info texts for a settings page. Two of them come from sys.master_files in
' SQL Server: the size limits and autogrowth of a database's data file and of its log file. The
' others come from the registry under HKEY_LOCAL_MACHINE: CPU clock speed, Windows product ID and
' machine GUID. The two SQL helpers run the same batch, which differs only in the file-type
' filter, and format the result with identical logic; because they call ExecuteReader, the caller
' must pass an already opened connection. Most failures are swallowed and yield "?", but
' GetCurrentClockSpeed rethrows them wrapped in a new exception.
Imports ValtaRel.dinob.base
Imports DotSpatial.Data
Imports DotSpatial.Topology
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Geometry
Imports LiveCharts
Imports LiveCharts.Wpf
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Server
Imports Microsoft.Win32
Imports OsmSharp
Imports OsmSharp.Complete
Imports Syncfusion.Charts
Imports Syncfusion.DataSource.Extensions
Imports Syncfusion.Windows.Controls
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Drawing
Imports System.IO.File
Imports System.IO.Packaging
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xml.Serialization
Partial Public Class MainPage_MainSettings
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Returns two lines for the database's data file (type 0): maximum size, then automatic
    ''' growth. On any exception, for example a closed connection or missing view permission, the
    ''' method returns whatever text has been built so far, or "?".
    ''' </summary>
    Private Function GetInfoDatabase(Database As String, SQLConn As SqlConnection) As String
        Dim Message1 As String = "?"
        Try
            ' sys.master_files stores size, max_size and growth in 8 KB pages, so multiplying by 8
            ' and dividing by 1024 gives MB; for example, 1280 pages become 10 MB. A max_size of
            ' -1 becomes 'UNLIMITED', and percent growth keeps its raw number with " %" appended.
            ' Because the values go into variables and the final SELECT has no FROM, one row
            ' always comes back, holding NULLs when no file matches.
            Dim query As String = "DECLARE @LogicalName sysname,
            @SizeMB BIGINT,
            @MaxSize VARCHAR(50),
            @Growth VARCHAR(50);
            SELECT TOP 1
            @LogicalName = mf.name,
            @SizeMB = CAST(mf.size AS BIGINT) * 8 / 1024,
            @MaxSize = CASE 
            WHEN mf.max_size = -1 THEN 'UNLIMITED'
            ELSE CAST((CAST(mf.max_size AS BIGINT) * 8 / 1024) AS varchar(50)) 
            END,
            @Growth = CASE 
            WHEN mf.is_percent_growth = 1 THEN CAST(mf.growth AS varchar(20)) + ' %'
            ELSE CAST((CAST(mf.growth AS BIGINT) * 8 / 1024) AS varchar(20)) 
            END
            FROM sys.master_files mf
            WHERE DB_NAME(mf.database_id) = @DbName
            AND mf.type = 0;
            SELECT @SizeMB AS Size ,
            @MaxSize AS MaxSize,
            @Growth AS Growth;"
            Using cmdSizeActual As New SqlCommand(query, SQLConn)
                ' The name is sent as a parameter and compared against DB_NAME(database_id), so it
                ' must be the database name, not a file name.
                cmdSizeActual.Parameters.AddWithValue("@DbName", Database)
                Using Result As SqlDataReader = cmdSizeActual.ExecuteReader()
                    If Result.Read Then
                        Dim MaxSize As String = Functions.Nz(Result("MaxSize"), "?")
                        ' A numeric value is formatted with thousands separators and gets " MB".
                        ' 'UNLIMITED' is shown as it is, and the lowercase comparison makes that
                        ' match case-insensitive. Any other text, including the "?" fallback, gets
                        ' " MB" appended.
                        If IsNumeric(MaxSize) Then
                            Message1 = "Maximale Größe: " & Functions.GetThousandsPoints(CDbl(MaxSize), False) & " MB"
                        ElseIf MaxSize.ToLower = "unlimited" Then
                            Message1 = "Maximale Größe: " & MaxSize
                        Else
                            Message1 = "Maximale Größe: " & MaxSize & " MB"
                        End If
                        Dim Growth As String = Functions.Nz(Result("Growth"), "?")
                        ' Both branches test for "%". A percentage growth value therefore never
                        ' gets " MB", while a page-derived value such as 64 is shown with " MB".
                        If IsNumeric(Growth) Then
                            Message1 += vbCrLf & "Automatische Vergrößerung: " & Functions.GetThousandsPoints(CDbl(Growth), False)
                            If InStr(Growth, "%") = 0 Then
                                Message1 += " MB"
                            End If
                        Else
                            Message1 &= vbCrLf & "Automatische Vergrößerung: " & Growth
                            If InStr(Growth, "%") = 0 Then
                                Message1 += " MB"
                            End If
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return Message1
    End Function
    ''' <summary>
    ''' Same batch and formatting as GetInfoDatabase, but the filter mf.type = 1 selects the log
    ''' file, so the two texts can be shown side by side in the same format.
    ''' </summary>
    Private Function GetInfoLogFiles(Database As String, SQLConn As SqlConnection) As String
        Dim Message1 As String = "?"
        Try
            Dim query As String = "DECLARE @LogicalName sysname,
            @SizeMB BIGINT,
            @MaxSize VARCHAR(50),
            @Growth VARCHAR(50);
            SELECT TOP 1
                @LogicalName = mf.name,
                @SizeMB      = CAST(mf.size AS BIGINT) * 8 / 1024,
                @MaxSize     = CASE 
                WHEN mf.max_size = -1 THEN 'UNLIMITED' ELSE CAST((CAST(mf.max_size AS BIGINT) * 8 / 1024) AS varchar(50)) 
                END,
                @Growth = CASE 
                WHEN mf.is_percent_growth = 1 THEN CAST(mf.growth AS varchar(20)) + ' %'
                ELSE CAST((CAST(mf.growth AS BIGINT) * 8 / 1024) AS varchar(20)) 
                END
            FROM sys.master_files mf
            WHERE DB_NAME(mf.database_id) = @DbName AND mf.type = 1;
            SELECT  
            @SizeMB AS Size ,
            @MaxSize AS MaxSize,
            @Growth AS Growth;"
            Using cmdSizeActual As New SqlCommand(query, SQLConn)
                cmdSizeActual.Parameters.AddWithValue("@DbName", Database)
                Using Result As SqlDataReader = cmdSizeActual.ExecuteReader()
                    If Result.Read Then
                        Dim MaxSize As String = Functions.Nz(Result("MaxSize"), "?")
                        If IsNumeric(MaxSize) Then
                            Message1 = "Maximale Größe: " & Functions.GetThousandsPoints(CDbl(MaxSize), False) & " MB"
                        ElseIf MaxSize.ToLower = "unlimited" Then
                            Message1 = "Maximale Größe: " & MaxSize
                        Else
                            Message1 = "Maximale Größe: " & MaxSize & " MB"
                        End If
                        Dim Growth As String = Functions.Nz(Result("Growth"), "?")
                        If IsNumeric(Growth) Then
                            Message1 += vbCrLf & "Automatische Vergrößerung: " & Functions.GetThousandsPoints(CDbl(Growth), False)
                            If InStr(Growth, "%") = 0 Then
                                Message1 += " MB"
                            End If
                        Else
                            Message1 &= vbCrLf & "Automatische Vergrößerung: " & Growth
                            If InStr(Growth, "%") = 0 Then
                                Message1 += " MB"
                            End If
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return Message1
    End Function
    ''' <summary>
    ''' Reads the "~MHz" value for processor 0 only, defaulting to 0 when the value is absent. If
    ''' the key itself is missing, cpuKey is Nothing and the GetValue call fails. Every failure is
    ''' rethrown as a new exception with a German message, so callers must catch it, unlike the
    ''' other helpers here.
    ''' </summary>
    Private Function GetCurrentClockSpeed() As UInteger
        Try
            Dim key As String = "HARDWARE\DESCRIPTION\System\CentralProcessor\0"
            Using cpuKey As RegistryKey = Registry.LocalMachine.OpenSubKey(key)
                Return Convert.ToUInt32(cpuKey.GetValue("~MHz", 0))
            End Using
        Catch ex As Exception
            Throw New Exception("Fehler beim Auslesen der CPU-Geschwindigkeit: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the ProductId string from the Windows NT CurrentVersion key. It returns "?" when the
    ''' key or value is missing, the value is empty, or reading throws.
    ''' </summary>
    Private Function GetProductID() As String
        Dim ProducID As String = "?"
        Try
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            If regKey IsNot Nothing Then
                Dim productId As String = regKey.GetValue("ProductId", "").ToString()
                If Not String.IsNullOrEmpty(productId) Then
                    ProducID = productId
                End If
            End If
            End Using
        Catch
            'Handle any errors (e.g., permissions issues, registry key not found)
        End Try
        Return ProducID
    End Function
    ''' <summary>
    ''' Returns the MachineGuid from the Cryptography key. Like GetProductID, it falls back to "?"
    ''' when the key or value is missing, the value is empty, or access fails.
    ''' </summary>
    Private Function GetGeräteID() As String
        Dim GeraeteID As String = "?"
        Try
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Cryptography")
            If regKey IsNot Nothing Then
                Dim Computerguid As String = regKey.GetValue("MachineGuid", "").ToString()
                If Not String.IsNullOrEmpty(Computerguid) Then
                    GeraeteID = Computerguid
                End If
            End If
            End Using

        Catch
            'Handle any errors (e.g., permissions issues, registry key not found)
        End Try
        Return GeraeteID
    End Function
End Class
