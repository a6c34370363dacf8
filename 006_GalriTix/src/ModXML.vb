' Loads and stores per-user settings in config.xml beside the executable, then builds the SQL
' connection. ReadXML drives everything. PrepareSettings fills the default list, and the file is
' created with an empty config root if it is missing. AddUserToConfig appends a block for the
' current Windows user, and the loop then copies values between that block and the shared globals
' through CheckChildNodes. ReadIni runs afterwards and, when its file can be read, replaces
' server, database and backend path. Server and database must end up non-empty or the application
' shuts down.
Imports cyneren.base

Module ModXML
    ''' <summary>
    ''' Holds the defaults written for a new user block; PrepareSettings fills it, so it is Nothing
    ''' until ReadXML has run.
    ''' </summary>
    Private listSettings As List(Of XMLSetting)
    ''' <summary>
    ''' Pairs an element name with the default text written for a new user; the one-argument
    ''' constructor leaves Value as Nothing.
    ''' </summary>
    Public Structure XMLSetting
        Public strName As String
        Public Value As Object
        Public Sub New(N As String, V As Object)
            strName = N
            Value = V
        End Sub
        Public Sub New(N As String)
            strName = N
        End Sub
    End Structure

    ''' <summary>
    ''' The order of this list is the order of the elements under settings in a newly added user
    ''' block.
    ''' </summary>
    Private Sub PrepareSettings()
        listSettings = New List(Of XMLSetting) From {
            New XMLSetting("driver", "SQL Server"),
            New XMLSetting("server"),
            New XMLSetting("database"),
            New XMLSetting("clientid", 1001001),
            New XMLSetting("backendpath"),
            New XMLSetting("lastmap"),
            New XMLSetting("showmarkerborder", True),
            New XMLSetting("showtiptext", False),
            New XMLSetting("dynamicpoiloading", True),
            New XMLSetting("autoloadtracking", True),
            New XMLSetting("basemap", "OpenStreetMap")
        }
    End Sub
    ''' <summary>
    ''' With boolSave True, the current global values are written into the user's elements and the
    ''' file is saved; with False, the element texts are read into the globals and conn_SQL is
    ''' created.
    ''' </summary>
    Public Sub ReadXML(boolSave As Boolean)
        PrepareSettings()
        strActApplicationPath = AppDomain.CurrentDomain.BaseDirectory
        Dim strXMLFile As String = strActApplicationPath & "config.xml"
        ' A minimal document with only the config root lets AddUserToConfig and the later Load
        ' succeed on first start.
        If Not IO.File.Exists(strXMLFile) Then
            Try
                Dim sw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(strXMLFile, False)
                sw.WriteLine("<?xml version=""1.0""?>")
                sw.WriteLine("<config>")
                sw.WriteLine("</config>")
                sw.Close()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

        ' Runs before this document is loaded, so a user block it adds is already part of what the
        ' loop below reads.
        AddUserToConfig(strXMLFile)
        Dim doc As New System.Xml.XmlDocument
        Try
            doc.Load(strXMLFile)
        Catch ex As Exception
            Windows.MessageBox.Show(ex.Message, "Fehler in config.xml")
            Windows.Application.Current.Shutdown()
            Exit Sub
        End Try

        Try
            Dim indx As Integer = 0
            ' indx counts every child of the root, matched or not, so ChildNodes(indx) is the same
            ' node as benutzer; a user matches when its first child's text equals the Windows user
            ' name, ignoring case.
            For Each benutzer In doc.DocumentElement.ChildNodes
                If benutzer.firstchild.innertext.tolower = Environment.UserName.ToLower Then
                    For Each setting In doc.DocumentElement.ChildNodes(indx).ChildNodes
                        ' The children of both username and settings are visited; only the element
                        ' names listed below act, so the text inside username falls through.
                        For Each child In setting.childnodes
                            Select Case child.name.ToString.ToLower
                                Case "driver"
                                    strDriver = CheckChildNodes(boolSave, child, strDriver)
                                Case "server"
                                    strServer = CheckChildNodes(boolSave, child, strServer)
                                Case "database"
                                    strDatabase = CheckChildNodes(boolSave, child, strDatabase)
                                Case "clientid"
                                    ' CheckChildNodes returns a String, so non-string globals rely
                                    ' on implicit conversion, e.g. "1001001" for the client id or
                                    ' "True" for the flags.
                                    lngActClientID = CheckChildNodes(boolSave, child, lngActClientID)
                                Case "backendpath"
                                    strActBackendPath = CheckChildNodes(boolSave, child, strActBackendPath)
                                    ' Keeps a trailing backslash so file names can be appended
                                    ' directly; "D:\data" becomes "D:\data\".
                                    If Right(strActBackendPath, 1) <> "\" Then strActBackendPath &= "\"
                                Case "showmarkerborder"
                                    boolDrawPointOutline = CheckChildNodes(boolSave, child, boolDrawPointOutline)
                                Case "showtiptext"
                                    boolDrawTextsymbol = CheckChildNodes(boolSave, child, boolDrawTextsymbol)
                                Case "dynamicpoiloading"
                                    boolLoadDynamicGraphics = CheckChildNodes(boolSave, child, boolLoadDynamicGraphics)
                                Case "autoloadtracking"
                                    boolAutoloadTracking = CheckChildNodes(boolSave, child, boolAutoloadTracking)
                                Case "basemap"
                                    strActBasemap = CheckChildNodes(boolSave, child, strActBasemap)
                            End Select
                        Next
                    Next setting
                End If
                indx += 1
            Next benutzer
        Catch exA As Exception
            MsgBox(exA.Message)
        End Try

        ' Runs after the XML loop, so when the ini is readable its server, database and backend
        ' path win over the XML values.
        ReadIni()

        ' Depends on the final backend path, which is why it comes after ReadIni.
        strPassword = SQL.CheckSQLPassword(strActBackendPath)

        ' Appending "" turns Nothing into an empty string, so Len catches both unset and empty
        ' values.
        If Len(strServer & "") = 0 Or Len(strDatabase & "") = 0 Then
            Windows.MessageBox.Show("Die Einträge 'Server' oder 'Datenbank' sind nicht korrekt!" & vbNewLine & "Bitte prüfen Sie die Datei 'config.xml' in Ihrem Programmverzeichnis.", "Fehler", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
            ' Opens the program folder so the user can edit config.xml before starting again.
            Process.Start("explorer.exe", strActApplicationPath)
            Windows.Application.Current.Shutdown()
            Exit Sub
        End If

        If boolSave Then
            Try
                doc.Save(strXMLFile)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Else
            ' Only built in read mode; the connection object is created here but not opened.
            conn_SQL = New SqlClient.SqlConnection("Data Source= " & strServer & ";Database=" & strDatabase & ";User ID=" & strUser & ";Password= " & strPassword & ";Connection Timeout=15;MultipleActiveResultSets=True")
        End If
    End Sub

    ''' <summary>
    ''' In save mode writes Variable into the node and returns it as a string; otherwise returns the
    ''' node text with CRLF pairs removed and outer spaces trimmed, so "  srv01" plus a line break
    ''' gives "srv01". Childnode is late-bound.
    ''' </summary>
    Private Function CheckChildNodes(save As Boolean, Childnode As Object, Variable As Object) As String
        If save Then
            Childnode.InnerText = Variable
            CheckChildNodes = CStr(Variable)
        Else
            CheckChildNodes = Trim(Replace(Childnode.InnerText, vbNewLine, ""))
        End If

    End Function

    ''' <summary>
    ''' If no block exists for the current Windows user, appends user with a lower-cased username
    ''' and a settings element holding each entry of listSettings, then saves; a load failure only
    ''' shows a message and leaves the file unchanged.
    ''' </summary>
    Private Sub AddUserToConfig(XMLFile As String)
        Dim doc As New System.Xml.XmlDocument
        Try
            doc.Load(XMLFile)
        Catch ex As Exception
            Windows.MessageBox.Show("Fehler beim Anlegen des Nutzers")
            Exit Sub
        End Try

        Try
            Dim boolUser As Boolean = False
            For Each benutzer In doc.DocumentElement.ChildNodes
                ' Same matching rule as in ReadXML: first child's text compared without regard to
                ' case.
                If benutzer.firstchild.innertext.tolower = Environment.UserName.ToLower Then
                    boolUser = True
                End If
            Next
            If boolUser = False Then
                Dim eUser, eUsername, eSettings, eSetting As System.Xml.XmlElement
                eUser = doc.CreateElement("user")
                doc.DocumentElement.AppendChild(eUser)
                eUsername = doc.CreateElement("username")
                eUsername.InnerText = Environment.UserName.ToLower
                eUser.AppendChild(eUsername)
                eSettings = doc.CreateElement("settings")
                eUser.AppendChild(eSettings)
                For Each setting As XMLSetting In listSettings
                    eSetting = doc.CreateElement(setting.strName)
                    eSetting.InnerText = setting.Value
                    eSettings.AppendChild(eSetting)
                Next
                doc.Save(XMLFile)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Looks for the ini file at successive parent levels of the application path, then parses
    ''' key=value lines; the last candidate is used even if absent, in which case the read throws
    ''' and the globals keep their values.
    ''' </summary>
    Private Sub ReadIni()
        Dim strIni As String = ""
        Dim strActServer As String = ""
        Dim strActDatabase As String = ""

        ' These locals hide the module-level globals of the same name, which is why the results
        ' are assigned through ModFunctions below.
        Dim strActBackendPath As String = ""
        Dim strActFrontendPath As String = ""

        If IO.File.Exists(IO.Directory.GetParent(ModFunctions.strActApplicationPath).ToString & "\cyneren.ini") Then
            strIni = IO.Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).ToString & "\cyneren.ini"
        Else
            If IO.File.Exists(IO.Directory.GetParent(IO.Directory.GetParent(ModFunctions.strActApplicationPath).ToString).ToString & "\cyneren.ini") Then
                strIni = IO.Directory.GetParent(IO.Directory.GetParent(ModFunctions.strActApplicationPath).ToString).ToString & "\cyneren.ini"
            Else
                strIni = IO.Directory.GetParent(IO.Directory.GetParent(IO.Directory.GetParent(ModFunctions.strActApplicationPath).ToString).ToString).ToString & "\cyneren.ini"
            End If
        End If

        Dim strLines As String()
        Try
            strLines = IO.File.ReadAllLines(strIni)

            For Each line In strLines
                ' The key is compared lower-cased but the value is cut from the original line, so
                ' "Server=SQL01" yields "SQL01" with its case kept.
                If Left(line.ToString.ToLower, 7) = "server=" Then strActServer = (line.ToString.Substring(7))
                If Left(line.ToString.ToLower, 9) = "database=" Then strActDatabase = (line.ToString.Substring(9))
                If Left(line.ToString.ToLower, 12) = "backendpfad=" Then
                    strActBackendPath = (line.ToString.Substring(12))
                    If Right(strActBackendPath, 1) <> "\" Then strActBackendPath &= "\"
                End If
                If Left(line.ToString.ToLower, 13) = "frontendpfad=" Then
                    strActFrontendPath = (line.ToString.Substring(13))
                    ' Variables such as %APPDATA% are expanded before the trailing backslash is
                    ' added.
                    strActFrontendPath = Environment.ExpandEnvironmentVariables(strActFrontendPath)
                    If Right(strActFrontendPath, 1) <> "\" Then strActFrontendPath &= "\"
                End If
            Next line
        Catch ex As Exception
            Exit Sub
        End Try

        ' Reached only after a successful read; keys missing from the file set these globals to
        ' empty strings.
        strServer = strActServer
        strDatabase = strActDatabase
        ModFunctions.strActBackendPath = strActBackendPath
        ModFunctions.strActFrontendPath = strActFrontendPath

    End Sub
End Module
