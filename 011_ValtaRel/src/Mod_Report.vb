' Reads per-object report flags from tblDBObjectReportSettings in a local SQLite database. Each
' function returns its default when no row exists or the query fails.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO.Compression

Imports System.Security.Cryptography
Imports System.Windows.Markup.XamlReader
Imports cyneren.base
Imports cyneren.base.ArcGIS
Imports cyneren.base.CareerSystem
Imports cyneren.base.Console
Imports cyneren.base.Dokumentenmanagement
Imports cyneren.base.Functions
Imports cyneren.base.GUI
Imports cyneren.base.Kataster
Imports cyneren.base.Logging
Imports cyneren.base.SQL
Imports cyneren.base.System.Windows.Forms


Module Mod_Report

    ''' <summary>
    ''' Returns the MultiSelection flag for the object, defaulting to True, so a missing row or any
    ''' error allows multi-selection. With no declared return type, the Boolean is returned as
    ''' Object.
    ''' </summary>
    Public Function GetObjectReportSettings_MultiSelection(ObjectID As Long, Conn_SQLite As SQLiteConnection)
        Dim Bytecode As Boolean = True

        Try
            Dim strSQL_Settings As String

            strSQL_Settings = "SELECT MultiSelection FROM tblDBObjectReportSettings WHERE DBObjectID=" & ObjectID & ""
            Using Command_Settings As New SQLiteCommand(strSQL_Settings, Conn_SQLite)
                Using Reader_Settings As SQLiteDataReader = Command_Settings.ExecuteReader
                    ' Only the first matching row is read.
                    If Reader_Settings.Read Then
                        ' The value is converted to Boolean; a DBNull throws, and the empty Catch
                        ' leaves the default True.
                        Bytecode = Reader_Settings("MultiSelection")
                    End If
                End Using
            End Using
        Catch ex As Exception

        End Try

        Return Bytecode
    End Function

    ''' <summary>
    ''' Same lookup for ShowFlexiFilter, but defaulting to False, so the filter stays hidden unless
    ''' a row enables it.
    ''' </summary>
    Public Function GetObjectReportSettings_ShowFlexiFilter(ObjectID As Long, Conn_SQLite As SQLiteConnection)
        Dim Bytecode As Boolean = False

        Try
            Dim strSQL_Settings As String


            strSQL_Settings = "SELECT ShowFlexiFilter FROM tblDBObjectReportSettings WHERE DBObjectID=" & ObjectID & ""
            Using Command_Settings As New SQLiteCommand(strSQL_Settings, Conn_SQLite)
                Using Reader_Settings As SQLiteDataReader = Command_Settings.ExecuteReader
                    If Reader_Settings.Read Then
                        Bytecode = Reader_Settings("ShowFlexiFilter")
                    End If
                End Using
            End Using
        Catch ex As Exception

        End Try

        Return Bytecode
    End Function

End Module
