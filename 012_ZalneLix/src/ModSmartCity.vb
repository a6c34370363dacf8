' Exchanges order reminders with SmartCity through XML files in a backend folder. The import scans
' Processing\Download, turns each XML file into a name/value dictionary via ReadXml, inserts one
' tblAuftragsErinnerung row per file via SaveValues, and moves the file to the archive. It then
' records run time, error text and status in a field value and ends the process. The export reads
' one row back, reverses the coordinate scaling and writes a file of the same Header/Body-Column
' layout into Processing\Upload through CreateXml and WriteColumn, keeping a copy in the archive.
' Both directions scale coordinates by 6000000 and swap X and Y.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml

Module ModSmartCity
    ''' <summary>
    ''' Each ID returned by an insert in SaveValues is appended here; being module-level, the list
    ''' keeps growing for the life of the process.
    ''' </summary>
    Dim lstCreatedAuftraege As New List(Of Long)

    Sub SmartCity_Import()
        Dim strFehler As String = ""
        Dim strLastRuntime As String = "Letzter Durchlauf: " & Now
        Dim strStatus As String = "Alles ok"

        Dim strAPath As String = strActBackendPath & "Schnittstelle_SmartCity\Processing\Download"

        Dim dicValues As Dictionary(Of String, String)

        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Try
                If Directory.Exists(strAPath) Then
                    dicValues = Nothing
                    For Each strPath As String In Directory.GetFiles(strAPath)
                        If strPath.EndsWith(".xml") Then
                            ' A file is archived only after its row was inserted; if reading or
                            ' inserting throws, the loop stops, that file and any later ones stay
                            ' in Download, and the error goes to the status record.
                            dicValues = ReadXml(strPath)
                            If Not IsNothing(dicValues) Then 'Datei Lesefehler
                                SaveValues(dicValues, SQLConn)
                                DoArchive(strPath, strActBackendPath & "Schnittstelle_SmartCity\Archive\Download")
                            End If
                        End If
                    Next strPath
                End If
            Catch ex As Exception
                strStatus = "Error"
                ' Apostrophes are removed from the message before it is stored in the status
                ' record.
                strFehler = ex.Message.Replace("'", "")
            End Try

            Dim lstHeader As List(Of String) = cyneren.base.Functions.GetFieldValue("", "", lngActClientID, lngActUserID, "", "ZalneLix_SmartCity", "", "", SQLConn)
            ' When no status record exists for ZalneLix_SmartCity, one is created with the run
            ' time, error text and status; otherwise the same three values are written into its
            ' three columns, using the list's second entry as the record argument.
            If lstHeader.Count = 0 Then 'Datensatz anlegen
                cyneren.base.Functions.SetFieldValue(Now.ToString, strFehler, lngActClientID, lngActUserID, "", "ZalneLix_SmartCity", strStatus, , SQLConn)
            Else
                cyneren.base.Functions.UpdateFieldValue(lstHeader.Item(1), , , , , , "ZalneLix_SmartCity", , , "secondFieldValue", Now.ToString, False, SQLConn)
                cyneren.base.Functions.UpdateFieldValue(lstHeader.Item(1), , , , , , "ZalneLix_SmartCity", , , "FieldValue", strFehler, False, SQLConn)
                cyneren.base.Functions.UpdateFieldValue(lstHeader.Item(1), , , , , , "ZalneLix_SmartCity", , , "thirdFieldValue", strStatus, False, SQLConn)
            End If
        End Using

        ' The process ends with exit code 0 whether or not an error occurred, so failures show
        ' only through the stored status.
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Builds a column/value map for one tblAuftragsErinnerung insert; text and date values carry
    ''' their own SQL quotes, numbers are added bare, and a column whose input key is missing is
    ''' simply left out.
    ''' </summary>
    Private Sub SaveValues(DicValues As Dictionary(Of String, String), SQLConn As SqlConnection)
        Dim strAbsender As String = "9999999999"       'feste Absendernummer für DINOB Einsätze
        Dim strKey As String = ""
        Dim dicDBParams As New Dictionary(Of String, String)

        strKey = "SCID"
        ' SCID becomes TeleEinsatzID only if it is numeric, so a non-numeric ID is dropped rather
        ' than breaking the insert.
        If DicValues.ContainsKey(strKey) AndAlso IsNumeric(DicValues.Item(strKey)) Then
            dicDBParams.Add("TeleEinsatzID", DicValues.Item(strKey))
        End If

        strKey = "Timestamp"
        If DicValues.ContainsKey(strKey) Then
            ' The same Timestamp feeds two columns: the full date-time here and the date part as
            ' Merkdatum below.
            dicDBParams.Add(strKey, "'" & cyneren.base.Functions.FormatDateToSQLDateTime(DicValues.Item(strKey)) & "'")
        End If

        strKey = "Timestamp"
        If DicValues.ContainsKey(strKey) Then
            dicDBParams.Add("Merkdatum", "'" & cyneren.base.Functions.FormatDateToSQLDate(DicValues.Item(strKey)) & "'")
        End If

        strKey = "Auftrag"
        If DicValues.ContainsKey(strKey) Then
            ' Single quotes are doubled so the text can sit inside the quoted SQL literal, e.g.
            ' O'Neil becomes 'O''Neil'.
            dicDBParams.Add(strKey, "'" & Replace(DicValues.Item(strKey), "'", "''") & "'")
        End If

        Dim lstStatusinfo As List(Of String) = cyneren.base.Auftraege.GetListAuftragsstatus(lngActClientID, SQLConn)
        ' Takes the first status entry whose text before the bar is angenommen and stores the part
        ' after the bar; the incoming Status value itself is never used, only whether the key is
        ' present.
        For i As Integer = 0 To lstStatusinfo.Count - 1
            If Split(lstStatusinfo.Item(i), "|")(0) = "angenommen" Then
                strKey = "Status"
                If DicValues.ContainsKey(strKey) Then
                    dicDBParams.Add(strKey, Split(lstStatusinfo.Item(i), "|")(1))
                End If
                Exit For
            End If
        Next

        '--- Koordinaten ---
        ' Dinob:0,0 = SmartCity:0,0
        ' Dinob X,Y liegt im S,W
        ' SmartCity X=S Y=W
        strKey = "X"
        If DicValues.ContainsKey(strKey) Then
            Dim lngX As Long = 0
            Try
                ' Scales the value to whole units and stores it under the swapped column, e.g. 0.5
                ' becomes 3000000 in Y; CLng rounds to the nearest whole number. If the value does
                ' not convert, the column is silently left out.
                lngX = CLng(DicValues.Item(strKey) * 6000000)
                dicDBParams.Add("Y", lngX)
            Catch
            End Try
        End If

        strKey = "Y"
        If DicValues.ContainsKey(strKey) Then
            Dim lngY As Long = 0
            Try
                ' Mirrors the X step: the incoming Y value lands in column X.
                lngY = CLng(DicValues.Item(strKey) * 6000000)
                dicDBParams.Add("X", lngY)
            Catch
            End Try
        End If
        '--- Ende Koordinaten ---

        dicDBParams.Add("ClientID", lngActClientID)
        ' A fixed sender number, source object 164 and user SmartCity mark every row as coming
        ' from this import.
        dicDBParams.Add("Name", "'" & strAbsender & "'")
        dicDBParams.Add("QuelleDBObjectID", 164)
        dicDBParams.Add("User", "'SmartCity'")

        ' The ID returned by the insert is kept in the module-level list.
        Dim lngID As Long = cyneren.base.SQL.InsertIntoWithResult("tblAuftragsErinnerung", dicDBParams, SQLConn)
        lstCreatedAuftraege.Add(lngID)
    End Sub

    ''' <summary>
    ''' Flattens Header child elements (element name to text) and Body Column entries (Name text to
    ''' Value text) into one dictionary. Load throws on a missing or malformed file. A later entry
    ''' with the same name overwrites an earlier one, so Body values win over Header values.
    ''' </summary>
    Private Function ReadXml(pfad As String) As Dictionary(Of String, String)

        Dim dictionary As New Dictionary(Of String, String)()
        Dim xmlDoc As New XmlDocument()
        ' Disabling the resolver stops Load from fetching external DTDs or entities.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(pfad)

        'Columns aus Header lesen
        Dim headerNode As XmlNode = xmlDoc.SelectSingleNode("/Document/Header")
        If headerNode IsNot Nothing Then
            For Each colNode As XmlNode In headerNode.ChildNodes
                dictionary(colNode.Name) = colNode.InnerText
            Next
        End If

        'Columns aus Body lesen
        Dim bodyNode As XmlNodeList = xmlDoc.SelectNodes("/Document/Body/Column")
        For Each colNode As XmlNode In bodyNode
            ' Namen und Wert des Column extrahieren
            Dim nameNode As XmlNode = colNode.SelectSingleNode("Name")
            Dim valueNode As XmlNode = colNode.SelectSingleNode("Value")
            ' A Column lacking either its Name or its Value child is skipped.
            If nameNode IsNot Nothing AndAlso valueNode IsNot Nothing Then
                dictionary(nameNode.InnerText) = valueNode.InnerText
            End If
        Next
        Return dictionary
    End Function

    ''' <summary>
    ''' Writes the state of one reminder row to an upload file; if the ID matches no row, nothing is
    ''' written.
    ''' </summary>
    Public Sub SmartCity_Export(AuftragsErinnID As Long)
        Dim strAPath As String = strActBackendPath & "Schnittstelle_SmartCity\Processing\Upload\"
        Dim exists As Boolean = False
        Dim SCID As Long = 0

        Dim Auftrag As String = ""
        Dim Status As String = ""
        Dim Kategorie As String = ""
        Dim PrioID As String = ""
        Dim X As String = ""
        Dim Y As String = ""

        Dim strSQL As String = "SELECT * " &
                               "FROM tblAuftragserinnerung " &
                               "WHERE AuftragsErinnID=@AuftragsErinnID"

        Using SQLConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@AuftragsErinnID", AuftragsErinnID)

                Using SQLDr As SqlDataReader = SQLCommand.ExecuteReader
                    If SQLDr.HasRows Then
                        exists = True
                        If SQLDr.Read Then
                            SCID = cyneren.base.Functions.Nz(SQLDr("TeleEinsatzID"))
                            Auftrag = cyneren.base.Functions.Nz(SQLDr("Auftrag"))
                            Status = cyneren.base.Functions.Nz(SQLDr("Status"))
                            Kategorie = cyneren.base.Functions.Nz(SQLDr("Kategorie"))

                            ' Reverses the import scaling and swap: stored column Y, e.g. 3000000,
                            ' becomes exported X 0.5; an empty or non-numeric value is passed
                            ' through unchanged.
                            X = cyneren.base.Functions.Nz(SQLDr("Y"))
                            If Len(X) > 0 AndAlso IsNumeric(X) Then
                                X = CStr(CDbl(X) / 6000000)
                            End If

                            Y = cyneren.base.Functions.Nz(SQLDr("X"))
                            If Len(Y) > 0 AndAlso IsNumeric(Y) Then
                                Y = CStr(CDbl(Y) / 6000000)
                            End If
                        End If
                    End If
                End Using
            End Using
        End Using

        If exists Then
            '<Header> Übergabe
            Dim Dic_Header As New Dictionary(Of String, String)
            Dic_Header.Add("SCID", SCID)
            Dic_Header.Add("DINOBID", AuftragsErinnID)
            Dic_Header.Add("Flag", "StatusChange_Order")
            Dic_Header.Add("Sender", "Dinob")
            Dic_Header.Add("Timestamp", Now)

            '<Column> Übergabe
            Dim Dic_Body As New Dictionary(Of String, String)
            Dic_Body.Add("Auftrag", Auftrag)
            Dic_Body.Add("Status", Status)
            Dic_Body.Add("Kategorie", Kategorie)
            Dic_Body.Add("PrioritätID", PrioID)
            Dic_Body.Add("X", X)
            Dic_Body.Add("Y", Y)

            Dim strDatum As String = cyneren.base.Functions.FormatDateToSQLDate(Now)
            Dim strZeit As String = Replace(Now.ToLongTimeString, ":", "")
            ' The file name is dinob_, the ID, the SQL-formatted date and the long time without
            ' colons, e.g. 14:05:09 gives 140509, so two exports of the same row within one second
            ' target the same name.
            strAPath = strAPath & "dinob_" & CStr(AuftragsErinnID) & "_" & strDatum & "_" & strZeit & ".xml"

            Try
                'Datei anlegen
                CreateXml(Dic_Header, Dic_Body, strAPath)
                ' The file stays in Upload and a copy goes to the archive; any failure is shown in
                ' a message box rather than passed to the caller.
                DoArchive(strAPath, strActBackendPath & "Schnittstelle_SmartCity\Archive\Upload", True)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Methode zum Schreiben einer XML-Datei
    ''' </summary>
    ''' <param name="Dic_Header">Header-Parameter als Dictionary</param>
    ''' <param name="Dic_Body">Body-Parameter als Dictionary</param>
    ''' <param name="dateipfad">Pfad und Dateiname der zu schreibenden XML-Datei</param>
    Public Sub CreateXml(Dic_Header As Dictionary(Of String, String), Dic_Body As Dictionary(Of String, String), dateipfad As String)
        Dim settings As New XmlWriterSettings With {
            .Indent = True,
            .Encoding = System.Text.Encoding.UTF8
        }

        ' Header entries become elements named after their keys, so each key must be a valid XML
        ' name; body entries go through WriteColumn, which stores their names as text. The layout
        ' matches what ReadXml reads back.
        Using writer As XmlWriter = XmlWriter.Create(dateipfad, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement("Document")

            ' Write Header
            writer.WriteStartElement("Header")
            For i As Integer = 0 To Dic_Header.Count - 1
                ' Keys(i) and Values(i) walk both collections by position, relying on the two
                ' keeping the same order.
                writer.WriteElementString(Dic_Header.Keys(i), Dic_Header.Values(i))
            Next
            writer.WriteEndElement() ' Header

            ' Write Body
            writer.WriteStartElement("Body")
            For i As Integer = 0 To Dic_Body.Count - 1
                WriteColumn(writer, Dic_Body.Keys(i), Dic_Body.Values(i))
            Next
            writer.WriteEndElement() ' Body

            writer.WriteEndElement() ' Document
            writer.WriteEndDocument()
        End Using
    End Sub

    ''' <summary>
    ''' The Value element is always written, even when empty, so a reader that requires both Name
    ''' and Value still finds the column.
    ''' </summary>
    Private Sub WriteColumn(writer As XmlWriter, name As String, value As String)
        writer.WriteStartElement("Column")
        writer.WriteElementString("Name", name)
        writer.WriteStartElement("Value")
        If Not String.IsNullOrEmpty(value) Then
            writer.WriteString(value)
        End If
        writer.WriteEndElement() ' Value
        writer.WriteEndElement() ' Column
    End Sub

    ''' <summary>
    ''' bewegt Datei in die Archive-Ordner
    ''' </summary>
    ''' <param name="SourcePath">Pfad der Datei</param>
    ''' <param name="DestPath">Archivordner</param>
    ''' <param name="boolCopy">Datei gleitzeitig verschieben und kopieren (eigenlichen, Originalpfad beibehalten und kopie in Archiv</param>
    ''' <remarks>Archiv \ Jahr \ NameMonat \ Datei</remarks>
    Private Sub DoArchive(SourcePath As String, DestPath As String, Optional boolCopy As Boolean = False)
        Dim dt As Date = Now
        Dim fileExt As New FileInfo(SourcePath) ' für Extension und Name
        ' The target folder is DestPath\year\month name of the current time; the month name
        ' follows the current culture.
        Dim path As String = DestPath & "\" & Year(dt) & "\" & MonthName(Month(dt))
        If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
        If boolCopy Then
            File.Copy(SourcePath, path & "\" & fileExt.Name, True)
        Else
            ' File.Move fails when the target exists, so an earlier archived file of the same name
            ' is deleted first, whereas Copy overwrites directly.
            If File.Exists(path & "\" & fileExt.Name) Then
                File.Delete(path & "\" & fileExt.Name)
            End If
            File.Move(SourcePath, path & "\" & fileExt.Name)
        End If
    End Sub
End Module
