Imports System.IO
Public Class Log
    ''' <summary>
    ''' Writes Text in the logfile
    ''' </summary>
    ''' <param name="Text">
    ''' Text to be logged
    ''' </param>
    ''' <param name="LogPath">
    ''' Path to logfile
    ''' </param>
    ''' <remarks>
    ''' If LogPath=""
    ''' Then use the folder Log in the application directory
    ''' </remarks>
    Public Shared Sub WriteLog(ByVal Text As String, Optional LogPath As String = "")
        Try
            Dim dtmToday As Date = Now.Date
            Dim strYear, strMonth, strDay As String
            strYear = dtmToday.Year.ToString
            strMonth = dtmToday.ToString("MMMM")
            strDay = dtmToday.ToString("dd.MM.yyyy") & ".txt"

            Dim strLogPath As String


            'If LogPath="" use the folder Log in the application directory.
            'Else use LogPath to write a log.

            strLogPath = If(LogPath <> "", LogPath, AppDomain.CurrentDomain.BaseDirectory & "Log")

            If Right(strLogPath, 1) <> "\" Then
                strLogPath &= "\"
            End If


            Dim strLogPathWithSubs As String
            strLogPathWithSubs = String.Format("{0}{1}\{2}", strLogPath, strYear, strMonth)

            Dim strFileName As String
            strFileName = String.Format("{0}\{1}", strLogPathWithSubs, strDay)

            If Directory.Exists(strLogPathWithSubs) = False Then
                Directory.CreateDirectory(strLogPathWithSubs)
            End If

            Using oFileStream As New StreamWriter(strFileName, True)
                oFileStream.WriteLine(Text)
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes error into the Cyneren Database table tblCynerenErrorLog.
    ''' </summary>
    ''' <param name="Infotext">
    ''' Meaningful description of the problem or error.
    ''' </param>
    ''' <param name="Username">
    ''' Entering here the domain\user name of the logged in Windows user, not the Cyneren user.
    ''' </param>
    ''' <param name="UserID">
    ''' Cyneren userID of loggedin user.
    ''' </param>
    ''' <param name="Modulname">
    ''' Name of the Cyneren module, for example "AltDB-DSR".
    ''' </param>
    ''' <param name="ObjectID">
    ''' If available, the CynerenID of the object in which the error occured. 
    ''' </param>
    ''' <param name="ErrorState">
    ''' Short but meaningful error message, eg AltDB-DSR: Driver not available
    ''' </param>
    '''<remarks>
    ''' Throws an error if it cannot log the error.
    ''' </remarks>
    Public Shared Sub WriteIntoCynerenErrorLog(ByVal Infotext As String, ByVal Username As String, ByVal UserID As Long, ByVal Modulname As String, ByVal ObjectID As Long, ByVal ErrorState As String, ByVal Conn_SQL As SqlClient.SqlConnection)
        Dim dc As New Dictionary(Of String, String) From {
            {"DateTimeOfError", "'" & Now.ToString & "'"},
            {"ErrorState", "'" & Replace(ErrorState, "'", "''") & "'"},
            {"ErrorInfo", "'" & Replace(Infotext, "'", "''") & "'"},
            {"NTUser", "'" & Replace(Username, "'", "''") & "'"},
            {"UserID", CStr(UserID)},
            {"SourceProcedure", "'" & Replace(Modulname, "'", "''") & "'"},
            {"SourceModule", "'" & Replace(Modulname, "'", "''") & "'"},
            {"ObjectID", CStr(ObjectID)}
            }
        Base.SQL.InsertInto("tblCynerenErrorLog", dc, Conn_SQL)

    End Sub
End Class
