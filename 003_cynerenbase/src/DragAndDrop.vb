' Stores, lists, renames, re-categorises and deletes media files attached to database records,
' keeping each file on disk under a folder tree below the backend path that mirrors one row in
' tblDragAndDrop or, for the object branch, tblObjectPhoto. SaveMedia inserts the row first and
' names the copied file after the new identity, six digits zero-padded. GetMedia later rebuilds
' that path from the same row, and DeleteMedia removes the row and the files. Photos can also get
' two reduced variants written by SaveImagesWithHL_TempThenCopy and ShrinkPicToFile. Every public
' method opens Conn_SQL when it is not already open. SaveMedia, SetDocCatID, GetCatAnzahl and
' GetMedia close it again only when they opened it themselves.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging

Public Class DragAndDrop
    ''' <summary>
    ''' Builds one SELECT from the key arguments and reads every row into a pipe-delimited entry.
    ''' Each entry holds nine fields in this order: full path, object-branch flag, row id, type
    ''' folder, extension, note with any "|" removed, reference flag, create date, and whether the
    ''' file was found. Removing "|" from the note keeps the field positions fixed for callers that
    ''' split on "|". It returns Nothing when no key case applies, when Conn_SQL is Nothing or when
    ''' opening it fails. A query with no matching rows gives an empty list.
    ''' </summary>
    Public Shared Function GetMedia(ByVal lngAreaID As Long, ByVal lngID As Long, strID As String, ByVal strBackendPath As String, ByVal lngClientID As Long, ByVal Conn_SQL As SqlClient.SqlConnection, Optional ByVal DocCatID As Long = -1, Optional Dokumentenmanagement As Boolean = False) As List(Of String)

        Dim blnCloseConn As Boolean = False
        Dim strSQL As String
        Dim ret As New List(Of String)

        Dim fntTYP As String = ""
        Dim fntFONT As String = ""
        Dim fntStyles As String = ""

        Dim strFolderTYP As String
        Dim strFolderFONT As String
        Dim strFolderStyles As String

        Dim filePath As String = ""

        Dim FileType As String = ""
        Dim Extension As String = ""
        Dim photoPath As String = ""
        Dim photoID As Long = 0
        Dim docid As Long = 0

        Dim pNote As String
        Dim pIsReference As Boolean
        Dim pCreateDate As String

        Dim pDocCatID As Long = 0

        Dim CatFolder As String = ""

        ' tSource always holds "tblDragAndDrop" here, so the FullPath override further down never
        ' takes effect.
        Dim tSource As String = "tblDragAndDrop"
        Dim tColName As String = "FullPath"

        Dim boolKataster As Boolean = False

        ' lngID <> 0 becomes -1 or 0 as a Long, and a bitwise And with -1 leaves lngAreaID
        ' unchanged. The test is therefore non-zero only when both ids are non-zero. For example,
        ' area 5 with id 7 gives 5 And -1 = 5, which is true. Dokumentenmanagement matches lngID
        ' against PrimaryKey instead of the ID column.
        If (lngAreaID And lngID <> 0) Then
            If Dokumentenmanagement = True Then
                strSQL = "SELECT PrimaryKey, createDate,Note, " & tColName & ",relativPath AS Path, Extension, FileType, ID, IsReference, DocCatID
                FROM " & tSource & ""
                ' DocCatID > 0 filters on that one category, -1 applies no category filter, and -2
                ' keeps only rows with a negative category. For 0 or any other negative value, no
                ' WHERE clause is appended, so every row of the table is read.
                If DocCatID > 0 Then
                    strSQL = strSQL & " WHERE (((AreaID)=" & lngAreaID & ") AND ((PrimaryKey)=" & lngID & ") AND (DocCatID=" & DocCatID & "))"
                Else
                    If DocCatID = -1 Then
                        strSQL = strSQL & " WHERE (((AreaID)=" & lngAreaID & ") AND ((PrimaryKey)=" & lngID & "))"
                    ElseIf DocCatID = -2 Then
                        strSQL = strSQL & " WHERE AreaID=" & lngAreaID & " AND PrimaryKey=" & lngID & " AND DocCatID < 0"
                    End If

                End If
                strSQL = strSQL & " ORDER BY createDate Desc"
            Else

                strSQL = "SELECT PrimaryKey, createDate, Note, " & tColName & ", relativPath AS Path, Extension, FileType, ID, IsReference, DocCatID
                FROM " & tSource & ""
                If DocCatID > 0 Then
                    strSQL = strSQL & " WHERE (((AreaID)=" & lngAreaID & ") AND ((ID)=" & lngID & ") AND (DocCatID=" & DocCatID & "))"
                Else
                    If DocCatID = -1 Then
                        strSQL = strSQL & " WHERE (((AreaID)=" & lngAreaID & ") AND ((ID)=" & lngID & "))"
                    ElseIf DocCatID = -2 Then
                        strSQL = strSQL & " WHERE AreaID=" & lngAreaID & " AND ID=" & lngID & " AND DocCatID < 0"
                    End If
                End If

                strSQL = strSQL & " ORDER BY createDate Desc"
            End If
        ElseIf lngAreaID <> 0 And Len(strID) > 0 Then
            ' This is the string-key case, used when lngID is 0 and strID is not empty. strID goes
            ' in as the @StrID parameter, while the numeric ids are concatenated into the text.
            strSQL = "SELECT PrimaryKey, createDate, Note, " & tColName & ", relativPath As Path, Extension, FileType, ID, IsReference, DocCatID
            FROM " & tSource & ""
            If DocCatID > 0 Then
                strSQL = strSQL & " WHERE(((AreaID) = " & lngAreaID & ") AND ((StrID) =@StrID) AND (DocCatID=" & DocCatID & "))"
            Else
                If DocCatID = -1 Then
                    strSQL = strSQL & " WHERE(((AreaID) = " & lngAreaID & ") AND ((StrID) =@StrID))"
                ElseIf DocCatID = -2 Then
                    strSQL = strSQL & " WHERE AreaID = " & lngAreaID & " AND StrID =@StrID AND DocCatID < 0"
                End If
            End If

            strSQL = strSQL & " ORDER BY createDate Desc"
        ElseIf lngAreaID = 0 Then
            ' Area 0 reads object photos instead, joined through tblObjectKontrolle to the object
            ' and to tblUser. Deleted photos are excluded, and lngID is matched against ObjectID.
            strSQL = "SELECT tblObject.ObjectID, tblObjectPhoto.Height, tblObjectPhoto.Width, tblObjectPhoto.ObjectKontrollID, tblObjectPhoto.[createDate], tblObjectPhoto.[Note], tblUser.[NTUser], tblObjectPhoto.relativPath, tblObjectPhoto.FileSize, tblObjectPhoto.Extension, tblObjectPhoto.FileType, tblObjectPhoto.ObjectPhotoID, tblObjectPhoto.IsReference, tblObjectPhoto.DocCatID
            FROM (tblObject INNER JOIN (tblObjectPhoto INNER JOIN tblObjectKontrolle ON tblObjectPhoto.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID) ON tblObject.ObjectID = tblObjectKontrolle.ObjectID) INNER JOIN tblUser ON tblObjectPhoto.createUserID = tblUser.UserID"
            If DocCatID > 0 Then
                strSQL = strSQL & " WHERE (((tblObjectPhoto.isDeleted)=0) AND ((tblObject.ObjectID)=" & lngID & ") AND (tblObjectPhoto.DocCatID=" & DocCatID & "))"
            Else
                If DocCatID = -1 Then
                    strSQL = strSQL & " WHERE (((tblObjectPhoto.isDeleted)=0) AND ((tblObject.ObjectID)=" & lngID & "))"
                ElseIf DocCatID = -2 Then
                    strSQL = strSQL & " WHERE tblObjectPhoto.isDeleted=0 AND tblObject.ObjectID=" & lngID & " AND DocCatID < 0"
                End If
            End If
            ' boolKataster switches the reader below to positional columns and is also passed on
            ' inside every result entry.
            boolKataster = True
        Else
            ' This is reached when lngAreaID is non-zero, lngID is 0 and strID is empty.
            Return Nothing
        End If

        ' All paths below are built by plain concatenation, so the backend path must end with
        ' exactly one backslash.
        If Right(strBackendPath, 1) <> "\" Then
            strBackendPath = strBackendPath & "\"
        End If

        ' blnCloseConn stays False when the caller passed an already open connection, so the
        ' Finally block leaves that connection open.
        If Not IsNothing(Conn_SQL) Then

            If Conn_SQL.State <> ConnectionState.Open Then
                Try
                    Conn_SQL.Open()
                    blnCloseConn = True
                Catch
                    Return Nothing
                End Try
            End If

            Dim Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            ' The parameter is always added, even when the SQL text has no @StrID placeholder;
            ' If(strID, "") keeps a Nothing strID from reaching AddWithValue.
            Command_SQL.Parameters.AddWithValue("@StrID", If(strID, ""))

            Try

                ' Spaces are removed from the client name to form a folder name, so "Client A"
                ' becomes the folder "ClientA".
                Dim strClientName As String = Replace(GetValues.GetClientName(lngClientID, Conn_SQL), " ", "")

                Using DR_SQL As SqlClient.SqlDataReader = Command_SQL.ExecuteReader

                    While DR_SQL.Read

                        ' The object query has no PrimaryKey or Path column, so values are read by
                        ' position and depend on its SELECT order: 11 ObjectPhotoID, 10 FileType,
                        ' 9 Extension, 7 relativPath, 5 Note, 12 IsReference, 13 DocCatID.
                        If boolKataster = True Then

                            photoID = DR_SQL.GetValue(11)
                            FileType = DR_SQL.GetValue(10)
                            Extension = DR_SQL.GetValue(9)
                            CatFolder = DR_SQL.GetValue(7)
                            pNote = Functions.Nz(DR_SQL.GetValue(5), Nothing)
                            pIsReference = DR_SQL.GetValue(12)
                            pDocCatID = Functions.Nz(DR_SQL.GetValue(13), -1)
                            pCreateDate = Functions.Nz(DR_SQL.Item("createDate"), "")
                        Else
                            photoID = DR_SQL.Item("PrimaryKey")
                            FileType = DR_SQL.Item("FileType")
                            Extension = DR_SQL.Item("Extension")
                            CatFolder = DR_SQL.Item("Path")
                            pNote = Functions.Nz(DR_SQL.Item("Note"), Nothing)
                            pIsReference = DR_SQL.Item("IsReference")
                            pDocCatID = Functions.Nz(DR_SQL.Item("DocCatID"), -1)

                            pCreateDate = Functions.Nz(DR_SQL.Item("createDate"), "")
                        End If


                        ' Only Photo sets fntTYP to "O", which becomes the file-name suffix. Every
                        ' other type has no suffix and takes its folder name from this mapping,
                        ' which mirrors the one in SaveMedia.
                        If FileType = "Photo" Then
                            fntTYP = "O"
                            fntFONT = "H"
                            fntStyles = "L"
                            strFolderTYP = "Bilder"
                        ElseIf FileType = "Document" Then
                            fntTYP = ""
                            strFolderTYP = "Dokumente"
                        ElseIf FileType = "Video" Then
                            fntTYP = ""
                            strFolderTYP = "Videos"
                        ElseIf FileType = "VoiceMemo" Then
                            fntTYP = ""
                            strFolderTYP = "Sprachmemos"
                        Else
                            fntTYP = ""
                            strFolderTYP = "Unknown"
                        End If

                        ' The folder is backend\KE\client\type folder\relative path stored on the
                        ' row.
                        strFolderFONT = strBackendPath & "KE\" & strClientName & "\" & strFolderTYP & "\" & CatFolder


                        ' Right("000000" & id, 6) pads the id to six digits. For example, id 42 of
                        ' a Photo with extension JPG gives "000042O.JPG", and a Document with id
                        ' 42 and extension PDF gives "000042.PDF". Ids over 999999 keep only their
                        ' last six digits.
                        Dim strFilename As String = Right("000000" & photoID, 6) & fntTYP & "." & Extension
                        Dim originalFilename As String = strFolderFONT & "\" & strFilename
                        If boolKataster = False Then
                            If tSource = "vw_DragAndDrop" Then
                                originalFilename = DR_SQL.Item("FullPath")
                            End If
                        End If

                        Dim iReplacedFile As Boolean = False
                        ' A file that exists at the computed path is returned with True in the
                        ' last field.
                        If System.IO.File.Exists(originalFilename) Then
                            If Not ret.Contains(originalFilename) Then
                                ' The Contains check compares against whole pipe-joined entries,
                                ' not bare paths.
                                ret.Add(originalFilename & "|" & boolKataster & "|" & photoID & "|" & strFolderTYP & "|" & Extension & "|" & Replace(pNote, "|", "") & "|" & pIsReference & "|" & pCreateDate & "|" & True)
                                iReplacedFile = True
                            End If
                        Else
                            ' Only for area 3 is a missing file searched for by name anywhere
                            ' below the client folder, and the first hit is used as its path.
                            If lngAreaID = 3 Then
                                ' SucheDateiImOrdner returns Nothing when the search throws, for
                                ' example when the client folder does not exist, and the IsNothing
                                ' check skips the search in that case.
                                Dim files() As String = SucheDateiImOrdner(strBackendPath & "KE\" & strClientName & "\", strFilename)
                                If Not IsNothing(files) Then
                                    If files.Count = 0 Then
                                        ' When the exact name is not found, the search is retried
                                        ' with an extra "O" before the dot. For example,
                                        ' "000042.PDF" becomes "000042O.PDF".
                                        files = SucheDateiImOrdner(strBackendPath & "KE\" & strClientName & "\", Right("000000" & photoID, 6) & fntTYP & "O." & Extension)
                                        If files.Count > 0 Then
                                            ret.Add(files(0) & "|" & boolKataster & "|" & photoID & "|" & strFolderTYP & "|" & Extension & "|" & Replace(pNote, "|", "") & "|" & pIsReference & "|" & pCreateDate & "|" & True)
                                            iReplacedFile = True
                                        End If
                                    Else
                                        ret.Add(files(0) & "|" & boolKataster & "|" & photoID & "|" & strFolderTYP & "|" & Extension & "|" & Replace(pNote, "|", "") & "|" & pIsReference & "|" & pCreateDate & "|" & True)
                                        iReplacedFile = True
                                    End If

                                End If
                            End If
                        End If

                        ' Rows whose file was not found are still returned, with the computed path
                        ' and False as the last field, so the caller sees every database row.
                        If Not iReplacedFile Then
                            ret.Add(originalFilename & "|" & boolKataster & "|" & photoID & "|" & strFolderTYP & "|" & Extension & "|" & Replace(pNote, "|", "") & "|" & pIsReference & "|" & pCreateDate & "|" & False)
                        End If

                    End While

                End Using
            Finally
                Command_SQL.Dispose()
                ' The reader is disposed by its Using block before this Finally runs, so the
                ' connection is closed only after reading has finished.
                If blnCloseConn = True Then
                    Conn_SQL.Close()
                End If
            End Try

        Else
            Return Nothing
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Recursive file search that turns any exception, such as a missing or inaccessible folder,
    ''' into a Nothing result; an empty array means the search ran and found nothing.
    ''' </summary>
    Private Shared Function SucheDateiImOrdner(ByVal pfad As String, ByVal dateiname As String) As String()

        Dim files() As String = Nothing
        Try
            files = Directory.GetFiles(pfad, dateiname, SearchOption.AllDirectories)
        Catch ex As Exception

        End Try

        Return files
    End Function

    ''' <summary>
    ''' Classifies strFilename by extension and inserts a database row for it. It then copies the
    ''' file to a name built from the new identity and deletes the row again if the copy failed.
    ''' Area 0 uses tblObjectPhoto under an object, generation folder tree, and any other area uses
    ''' tblDragAndDrop under the area's Group folder. lngShrinkWidth and lngShrinkHeight are not
    ''' read. Errors during insert or photo processing are reported with MsgBox rather than thrown.
    ''' </summary>
    Public Shared Sub SaveMedia(ByVal lngAreaID As Long, ByVal lngID As Long, ByVal strID As String,
                                ByVal strFilename As String, ByVal strBackendPath As String, ByVal lngClientID As Long, ByVal lngUserID As Long, ByVal strUsername As String,
                                ByVal Conn_SQL As SqlClient.SqlConnection, Optional ByVal lngShrinkWidth As Long = 0, Optional ByVal lngShrinkHeight As Long = 0,
                                Optional ByVal DocCatID As Long = -1, Optional ByVal ShrinkPercent As Long = 0, Optional CreateHL As Boolean = True)
        Dim blnCloseConn As Boolean = False
        Dim strSQL As String
        Dim ret As New List(Of String)

        Dim fntTYP As String = ""
        Dim fntFONT As String = ""
        Dim fntStyles As String = ""
        Dim filePath As String = ""

        Dim photoID As Long = 0
        Dim docid As Long = 0

        Dim lngHeight As Long
        Dim lngWidth As Long
        Dim lngFileSize As Long
        Dim boolPortrait As Long


        ' blnCloseConn records whether this call opened the connection, so that only a connection
        ' opened here is closed on exit.
        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                blnCloseConn = True
            Catch
                Exit Sub
            End Try
        End If

        Dim boolUseID As Boolean = False
        Dim bounUseStrID As Boolean = False
        Dim boolUseObjectID As Boolean = False
        Dim btn_kopieren As Boolean = False

        ' These key cases follow the same rules as GetMedia: area and id both non-zero, then area
        ' with a string key, then area 0 for objects. Any other combination exits before anything
        ' is written.
        If (lngAreaID And lngID <> 0) Then
            boolUseID = True
        ElseIf lngAreaID <> 0 And Len(strID) <> 0 Then
            bounUseStrID = True
        ElseIf lngAreaID = 0 Then
            boolUseObjectID = True
        Else
            Exit Sub
        End If

        If Right(strBackendPath, 1) <> "\" Then
            strBackendPath = strBackendPath & "\"
        End If

        Dim ZielPfad As String
        Dim FileendingHL As String
        Dim FileType As String = ""
        Dim backslash As String
        Dim erw As String = ""

        ' GetExtension includes the dot, for example ".PDF". The lower-casing below makes matching
        ' case-insensitive, while the stored Extension keeps the upper-cased text without the dot.
        Dim Fileending As String = IO.Path.GetExtension(strFilename)

        Dim strNote As String
        Dim fileCreateDate As Date
        Dim FileendingL As String
        Dim force_dirPath As String

        ' The folder names here must match the ones GetMedia derives from FileType, or saved files
        ' will not be found again.
        Select Case Fileending.ToLower
            Case ".jpg", ".png", ".jpeg"
                FileType = "Photo"
                backslash = "Bilder"
            Case ".mp4", ".mov", ".avi", ".flv", ".mpeg"
                FileType = "Video"
                backslash = "Videos"
            Case ".doc", ".xls", ".pdf", ".txt", ".docx", ".xlsx", ".xml"
                FileType = "Document"
                backslash = "Dokumente"
            Case ".m4a"
                FileType = "VoiceMemo"
                backslash = "Sprachmemos"
            ' A file without an extension is ignored entirely: no row is written and no file is
            ' copied.
            Case ""
                Exit Sub
            Case Else
                FileType = "Unknown"
                backslash = "Unknown"
        End Select

        ' For objects, the target folder, control id and generation all come from the object's
        ' newest control row.
        If boolUseObjectID = True Then

            Dim GenerationID As Long = 0
            Dim DragAndDropFolder As String = ""
            Dim photoKontrollID As Long = 0
            Dim generationStr As String = ""

            ' TOP(1) with ORDER BY Generation DESC returns only the highest generation. If no row
            ' matches, GenerationID and photoKontrollID stay 0 and DragAndDropFolder stays empty.
            strSQL = "SELECT TOP(1)Generation, KatasterName, ObjectKontrollID"
            strSQL = strSQL & " FROM dbo.tblObject"
            strSQL = strSQL & " INNER JOIN dbo.tblObjectKontrolle ON tblObjectKontrolle.ObjectID=tblObject.ObjectID"
            strSQL = strSQL & " INNER JOIN dbo.tblObjectKataster ON tblObjectKataster.ObjectKatasterID=tblObject.ObjectKatasterID"
            strSQL = strSQL & " INNER JOIN dbo.tblObjectServerKontrollField ON tblObjectServerKontrollField.ObjectKatasterStandardID=tblObjectKataster.ObjectKatasterStandardID AND tblObjectServerKontrollField.ObjectKatasterStandardID=tblObjectKataster.ObjectKatasterStandardID"
            strSQL = strSQL & " WHERE tblObject.ObjectID=@ObjectID"
            strSQL = strSQL & " ORDER BY Generation DESC"

            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@ObjectID", lngID)
                Using DR As SqlClient.SqlDataReader = Command_SQL.ExecuteReader()
                    While DR.Read
                        GenerationID = DR.GetValue(0)
                        DragAndDropFolder = DR.GetValue(1)
                        photoKontrollID = DR.GetValue(2)
                    End While
                End Using
            End Using

            If Len(CStr(GenerationID)) = 1 Then
                generationStr = "00" & GenerationID
            ElseIf Len(CStr(GenerationID)) = 2 Then
                generationStr = "0" & GenerationID
            Else
                generationStr = GenerationID
            End If

            ' The relative path is folder\hundred-block\object id\generation. For example,
            ' ObjectID 12345 at generation 7 gives KatasterName\012300\12345\007, because 12345 \
            ' 100 * 100 = 12300, padded to six digits.
            force_dirPath = DragAndDropFolder & "\" & Right("000000" & (lngID \ 100) * 100, 6) & "\" & lngID & "\" & Right("000" & GenerationID, 3)

            ' CreateDirectory also creates any missing parent folders.
            ZielPfad = strBackendPath & "KE\" & Replace(GetValues.GetClientName(lngClientID, Conn_SQL), " ", "") & "\" & backslash & "\" & force_dirPath
            If Not System.IO.Directory.Exists(ZielPfad) Then
                System.IO.Directory.CreateDirectory(ZielPfad)
            End If

            lngHeight = 0
            boolPortrait = 0
            lngFileSize = 0
            lngWidth = 0

            fileCreateDate = Now()
            ' The note is the source file name without its directory and extension. For example,
            ' "C:\in\Plan.jpg" gives "Plan".
            strNote = Replace(Split(strFilename, "\")(Split(strFilename, "\").Length - 1), Fileending, "")

            ' Height, width, size and portrait are stored as 0, and the photo is inserted as not
            ' deleted and not a reference.
            strSQL = "INSERT INTO tblObjectPhoto ( createUserID, Height, ObjectKontrollID, relativPath, isPortrait, FileSize, isDeleted, isReference, Width, createDate, [Note], FileType, Extension, DocCatID)
            SELECT " & lngUserID & " AS Ausdr1, " & lngHeight & " AS Ausdr2, " & photoKontrollID & " AS Ausdr3, @relativPath AS Ausdr4, " & boolPortrait & " AS Ausdr5, " & lngFileSize & " AS Ausdr6, " & 0 & " AS Ausdr7, " & 0 & " AS Ausdr8, " & lngWidth & " AS Ausdr9, '" & Functions.FormatDateToSQLDateTime(fileCreateDate) & "' AS Ausdr10, @Note AS Ausdr11, '" & FileType & "' AS Ausdr12, @Extension AS Ausdr13, " & DocCatID & " AS Ausdr14"

            Dim Max_ID As Long
            ' SCOPE_IDENTITY returns the identity created by this batch's INSERT. ExecuteScalar
            ' reads it into Max_ID, which then names the file and targets the rollback delete.
            strSQL = strSQL & "; SELECT CAST(SCOPE_IDENTITY() AS bigint)"

            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@relativPath", If(force_dirPath, ""))
                Command_SQL.Parameters.AddWithValue("@Note", If(strNote, ""))
                Command_SQL.Parameters.AddWithValue("@Extension", If(Replace(Fileending.ToUpper, ".", ""), ""))
                Try
                    ' If the insert fails, no file has been copied yet. The method closes a
                    ' connection it opened itself, shows the error and stops.
                    Max_ID = Command_SQL.ExecuteScalar
                Catch ex As Exception
                    If blnCloseConn = True Then
                        Conn_SQL.Close()
                    End If
                    MsgBox(ex.Message)
                    Exit Sub
                End Try
            End Using


            Dim boolAlreadyReference As Boolean = False

            ' This checks whether the object already has a non-deleted reference photo. Reading
            ' one row is enough to decide.
            strSQL = "SELECT tblObjectPhoto.isReference
            FROM tblObjectPhoto RIGHT OUTER JOIN tblObjectKontrolle ON tblObjectPhoto.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID RIGHT OUTER JOIN
            tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID
            WHERE (tblObjectPhoto.isDeleted = 0) AND (tblObject.deleteDate IS NULL) AND (tblObject.ObjectID = @ObjectID) AND (tblObjectPhoto.isReference = 1)"

            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@ObjectID", lngID)
                Using DR As SqlClient.SqlDataReader = Command_SQL.ExecuteReader()
                    If DR.Read Then
                        boolAlreadyReference = True
                    End If
                End Using
            End Using

            ' TOP (1) without ORDER BY leaves the choice of row to the server when the object has
            ' several non-reference photos.
            If boolAlreadyReference = False Then
                'set the first picture as reference - if no reference exists
                strSQL = "UPDATE TOP (1) tblObjectPhoto
                SET isReference = 1
                FROM tblObjectPhoto RIGHT OUTER JOIN
                tblObjectKontrolle ON tblObjectPhoto.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID RIGHT OUTER JOIN
                tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID
                WHERE (tblObjectPhoto.isDeleted = 0) AND (tblObject.deleteDate IS NULL) AND (tblObject.ObjectID = " & lngID & ") AND (tblObjectPhoto.isReference = 0)"
                Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                    Command_SQL.ExecuteNonQuery()
                End Using
            End If

            ' The id of the inserted row names the file and is used for the rollback delete.

            If FileType = "Photo" Then
                ' The copy is skipped when the target folder already holds a file with the
                ' source's own name. btn_kopieren then stays False and the row is kept.
                If Not System.IO.File.Exists(ZielPfad & "\" & Right(strFilename, Len(strFilename) - InStrRev(strFilename, "\"))) Then
                    Try
                        FileendingHL = Right("000000" & Max_ID, 6) & "O" & Fileending
                        Dim destFile = Path.Combine(ZielPfad, FileendingHL)

                        ' With CreateHL off, only the main file is written: a scaled JPEG-encoded
                        ' copy when ShrinkPercent > 0, otherwise a byte copy. With CreateHL on,
                        ' the two reduced variants are written as well.
                        If CreateHL = False Then
                            If ShrinkPercent > 0 Then
                                ResizeAndSaveImage(strFilename, destFile, ShrinkPercent)
                            Else
                                File.Copy(strFilename, destFile, True)
                            End If
                        Else
                            ' Any exception from the image work lands in the Catch below, which
                            ' marks the new row for deletion.
                            SaveImagesWithHL_TempThenCopy(strFilename, ZielPfad, Max_ID, Fileending, ShrinkPercent)
                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        btn_kopieren = True
                    End Try
                End If

            Else
                ' Non-photo files get no suffix, so id 42 with ".pdf" is stored as "000042.pdf",
                ' keeping the source's extension case.
                FileendingHL = Right("000000" & Max_ID, 6) & Fileending
                Try
                    System.IO.File.Copy(strFilename, ZielPfad & "\" & FileendingHL, True)
                Catch
                    btn_kopieren = True
                End Try
            End If
            ' A failed copy deletes the row inserted above, so no row points at a missing file.
            If btn_kopieren = True Then
                strSQL = "DELETE FROM tblObjectPhoto
                WHERE ObjectPhotoID=" & Max_ID & ""
                Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                    Command_SQL.ExecuteNonQuery()
                End Using
            End If


        Else

            fileCreateDate = Now()
            Dim Note As String = Replace(Split(strFilename, "\")(Split(strFilename, "\").Length - 1), Fileending, "")
            Dim strFullpath As String = ""
            Dim FileSize As Long = 0
            Dim StrDocCat As String = ""

            ' The area's Group value names the subfolder below the type folder. If the area has no
            ' row, StrDocCat stays empty and the file lands directly in the type folder.
            strSQL = "SELECT tblDragAndDropArea.[Group]
            FROM tblDragAndDropArea
            WHERE (((tblDragAndDropArea.AreaID)=@AreaID))"


            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@AreaID", lngAreaID)
                Using DR As SqlClient.SqlDataReader = Command_SQL.ExecuteReader()
                    If DR.Read Then
                        StrDocCat = DR.GetValue(0)
                    End If
                End Using
            End Using

            ' For areas, the relative path is only the group name. For example, Group "Plans" with
            ' a PDF gives backend\KE\client\Dokumente\Plans.
            force_dirPath = StrDocCat

            ZielPfad = strBackendPath & "KE\" & Replace(GetValues.GetClientName(lngClientID, Conn_SQL), " ", "") & "\" & backslash & "\" & force_dirPath


            If Not System.IO.Directory.Exists(ZielPfad) Then
                System.IO.Directory.CreateDirectory(ZielPfad)
            End If

            ' FullPath is inserted empty because the final file name depends on the identity this
            ' insert creates. It is filled in by the update after the copy.
            strSQL = "INSERT INTO tblDragAndDrop ( AreaID, createDate, Note, Username, FullPath, relativPath, Width, Height, ClientID, StrID, ID, FileSize, Extension, FileType, DocCatID )
            SELECT " & lngAreaID & ", '" & Functions.FormatDateToSQLDateTime(fileCreateDate) & "', @Note, @Username, @FullPath, @relativPath, " & lngWidth & ", " & lngHeight & ",'" & lngClientID & "', @StrID, " & lngID & ", " & FileSize & ", @Extension, '" & FileType & "', " & DocCatID & ""


            Dim Max_ID As Long
            strSQL = strSQL & "; SELECT CAST(SCOPE_IDENTITY() AS bigint)"

            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@Note", If(Note, ""))
                Command_SQL.Parameters.AddWithValue("@Username", If(strUsername, ""))
                Command_SQL.Parameters.AddWithValue("@FullPath", If(strFullpath, ""))
                Command_SQL.Parameters.AddWithValue("@relativPath", If(StrDocCat, ""))
                Command_SQL.Parameters.AddWithValue("@StrID", If(strID, ""))
                Command_SQL.Parameters.AddWithValue("@Extension", If(Replace(Fileending.ToUpper, ".", ""), ""))
                Try
                    Max_ID = Command_SQL.ExecuteScalar
                Catch ex As Exception
                    If blnCloseConn = True Then
                        Conn_SQL.Close()
                    End If
                    MsgBox(ex.Message)
                    Exit Sub
                End Try
            End Using


            Dim strTrueFullpath As String = ""

            If FileType = "Photo" Then
                Try
                    ' The FullPath written to the row always uses the "O" name, which is the name
                    ' GetMedia rebuilds for photos.
                    FileendingL = Right("000000" & Max_ID, 6) & "O" & Fileending
                    strTrueFullpath = ZielPfad & "\" & FileendingL
                    Dim destFile = Path.Combine(ZielPfad, FileendingL)

                    If CreateHL = False Then
                        If ShrinkPercent > 0 Then
                            ResizeAndSaveImage(strFilename, destFile, ShrinkPercent)
                        Else
                            File.Copy(strFilename, destFile, True)
                        End If
                    Else
                        SaveImagesWithHL_TempThenCopy(strFilename, ZielPfad, Max_ID, Fileending, ShrinkPercent)
                    End If

                Catch ex As Exception
                    MsgBox(ex.Message)
                    btn_kopieren = True
                End Try


            Else
                FileendingL = Right("000000" & Max_ID, 6) & Fileending
                strTrueFullpath = ZielPfad & "\" & FileendingL
                Try
                    System.IO.File.Copy(strFilename, ZielPfad & "\" & FileendingL, True)
                Catch
                    btn_kopieren = True
                End Try
            End If

            ' The value is written already quoted, with embedded single quotes doubled. For
            ' example, a path containing O'Neil becomes 'O''Neil'.
            Dim Dic_PARA As New Dictionary(Of String, String)
            Dic_PARA.Add("FullPath", "'" & Replace(strTrueFullpath, "'", "''") & "'")
            Call SQL.UpdateTable("tblDragAndDrop", "PrimaryKey", Max_ID, "", Dic_PARA, Conn_SQL)


            ' This runs after the FullPath update, so a failed copy removes the row together with
            ' the path just stored on it.
            If btn_kopieren = True Then
                strSQL = "DELETE FROM tblDragAndDrop
                WHERE PrimaryKey=" & Max_ID & ""
                Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                    Command_SQL.ExecuteNonQuery()
                End Using
            End If
        End If

        ' Early exits above on invalid keys or empty extensions return before this line; the
        ' insert-failure exits close the connection themselves.
        If blnCloseConn = True Then
            Conn_SQL.Close()
        End If

    End Sub

    ''' <summary>
    ''' Scales both sides by percent and always encodes the result as JPEG, whatever extension
    ''' outputPath has.
    ''' </summary>
    Public Shared Sub ResizeAndSaveImage(ByVal inputPath As String, ByVal outputPath As String, ByVal percent As Integer)

        ' For example, 50 percent gives scale 0.5, so a 4000x3000 source becomes 2000x1500.
        Dim scale As Double = percent / 100.0

        Using src As New Bitmap(inputPath)
            ' Math.Max keeps each side at least 1 pixel, so very small percentages still produce a
            ' valid bitmap.
            Dim targetW As Integer = Math.Max(1, CInt(src.Width * scale))
            Dim targetH As Integer = Math.Max(1, CInt(src.Height * scale))

            Using dst As New Bitmap(targetW, targetH)
                dst.SetResolution(src.HorizontalResolution, src.VerticalResolution)

                Using g As Graphics = Graphics.FromImage(dst)
                    ' SourceCopy overwrites destination pixels instead of blending.
                    ' HighQualityBicubic sets the quality of the resampling itself, while the
                    ' other settings favour speed.
                    g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                    g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed
                    g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed
                    g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighSpeed

                    g.DrawImage(src, 0, 0, targetW, targetH)
                End Using

                ' First throws if no JPEG encoder is installed; the exception then reaches
                ' SaveMedia's Catch, which rolls the row back.
                Dim encJpg = ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid)
                Dim ep As New EncoderParameters(1)
                ' Clamping the constant 75 to the range 1–100 always yields 75.
                ep.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, Math.Max(1L, Math.Min(100L, 75L)))
                dst.Save(outputPath, encJpg, ep)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the note on one row, in tblObjectPhoto when boolKataster is set, otherwise in
    ''' tblDragAndDrop. A Nothing note is stored as an empty string.
    ''' </summary>
    Public Shared Sub RenameMedia(ByVal lngPrimaryKey As Long, ByVal boolKataster As Boolean, ByVal strNewNote As String, ByVal Conn_SQL As SqlClient.SqlConnection)

        Dim strSQL As String

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
            Catch
                Exit Sub
            End Try
        End If

        ' boolKataster takes the same value GetMedia puts in the second field of each entry, which
        ' selects the table that owns the key.
        If boolKataster = True Then
            strSQL = "UPDATE tblObjectPhoto SET tblObjectPhoto.[Note] = @Note
            WHERE (((tblObjectPhoto.ObjectPhotoID)=" & lngPrimaryKey & "))"
        Else
            strSQL = "UPDATE tblDragAndDrop SET tblDragAndDrop.[Note] = @Note
            WHERE (((tblDragAndDrop.PrimaryKey)=" & lngPrimaryKey & "))"
        End If

        Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            Command_SQL.Parameters.AddWithValue("@Note", If(strNewNote, ""))
            Command_SQL.ExecuteNonQuery()
        End Using

    End Sub


    ''' <summary>
    ''' Builds all three photo files in a temp folder under GUID names and only then copies them to
    ''' destDir as id plus O, H or L. A failed decode therefore never leaves a half-written file
    ''' under the final names. The copies run in order, so a failure in a later copy leaves the
    ''' earlier ones in place. The exception propagates to SaveMedia.
    ''' </summary>
    Private Shared Sub SaveImagesWithHL_TempThenCopy(srcPath As String, destDir As String, photoId As Long, ending As String, shrinkPercent As Integer)

        ' For example, photoId 42 with ".jpg" gives 000042O.jpg, 000042H.jpg and 000042L.jpg.
        Dim baseName As String = Right("000000" & photoId, 6)

        Dim iOriginal As String = IO.Path.Combine(destDir, baseName & "O" & ending)
        Dim iHL As String = IO.Path.Combine(destDir, baseName & "H" & ending)
        Dim iLow As String = IO.Path.Combine(destDir, baseName & "L" & ending)

        ' CreateDirectory does nothing when the folder already exists, so repeated calls share one
        ' temp folder.
        Dim TempRoot As String = IO.Path.Combine(IO.Path.GetTempPath(), "CYNEREN_ImageWork")
        IO.Directory.CreateDirectory(TempRoot)

        ' A fresh GUID for each temp file keeps concurrent saves from colliding in the shared temp
        ' folder.
        Dim tOriginal As String = IO.Path.Combine(TempRoot, Guid.NewGuid().ToString("N") & ending)
        Dim tHL As String = IO.Path.Combine(TempRoot, Guid.NewGuid().ToString("N") & ending)
        Dim tLow As String = IO.Path.Combine(TempRoot, Guid.NewGuid().ToString("N") & ending)

        Try

            ' Only the O file honours shrinkPercent. Both reduced variants are always decoded from
            ' the untouched source file.
            If shrinkPercent > 0 Then
                ResizeAndSaveImage(srcPath, tOriginal, shrinkPercent)
            Else
                IO.File.Copy(srcPath, tOriginal, True)
            End If

            ' Setting both decode width and height makes WPF scale to exactly these pixel sizes
            ' without preserving the aspect ratio.
            ShrinkPicToFile(srcPath, tHL, 421, 291)
            ShrinkPicToFile(srcPath, tLow, 94, 65)

            IO.File.Copy(tOriginal, iOriginal, True)
            IO.File.Copy(tHL, iHL, True)
            IO.File.Copy(tLow, iLow, True)

        Finally
            ' Temp files are removed whether or not the copies succeeded, and SafeDelete never
            ' throws, so cleanup cannot hide the original exception.
            SafeDelete(tOriginal)
            SafeDelete(tHL)
            SafeDelete(tLow)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a file when the path is not blank and the file exists, and ignores every error,
    ''' including files that are locked.
    ''' </summary>
    Private Shared Sub SafeDelete(p As String)
        Try
            If Not String.IsNullOrWhiteSpace(p) AndAlso IO.File.Exists(p) Then
                IO.File.Delete(p)
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Decodes inputPath directly at width x height and writes it to outputPath as JPEG at quality
    ''' 75, replacing any existing file.
    ''' </summary>
    Private Shared Sub ShrinkPicToFile(inputPath As String, outputPath As String, width As Long, height As Long)

        Dim src As BitmapImage

        ' The stream is read-only with FileShare.Read, so other readers of the source are not
        ' blocked, and the 1 MB buffer with SequentialScan suits a single forward read.
        Using input As New FileStream(inputPath, FileMode.Open, FileAccess.Read, FileShare.Read, 1024 * 1024, FileOptions.SequentialScan)
            src = New BitmapImage()
            src.BeginInit()
            ' OnLoad reads the whole image before EndInit returns, which lets the Using block
            ' close the file. Freeze then makes the image read-only and usable from any thread.
            src.CacheOption = BitmapCacheOption.OnLoad
            src.CreateOptions = BitmapCreateOptions.IgnoreColorProfile
            src.StreamSource = input
            ' Decoding straight to the target size avoids holding the full-resolution bitmap in
            ' memory.
            src.DecodePixelWidth = width
            src.DecodePixelHeight = height
            src.EndInit()
            src.Freeze()
        End Using

        ' Clamping 75 to the range 1–100 always gives 75.
        Dim encoder As New JpegBitmapEncoder() With {.QualityLevel = Math.Max(1, Math.Min(100, 75))}
        encoder.Frames.Add(BitmapFrame.Create(src))

        Using fs As New FileStream(outputPath,
                               FileMode.Create, FileAccess.Write, FileShare.None,
                               1024 * 1024, FileOptions.SequentialScan)
            encoder.Save(fs)
        End Using

    End Sub

    ''' <summary>
    ''' Deletes the database row and then the file at strFullPath. For photos it also deletes the H
    ''' and L variants. File errors are swallowed, so a missing file never stops the method.
    ''' </summary>
    Public Shared Sub DeleteMedia(ByVal lngPrimaryKey As Long, ByVal boolKataster As Boolean, ByVal strFullPath As String, ByVal Conn_SQL As SqlClient.SqlConnection)

        Dim strFixFilepath, strFileName As String
        Dim File_Type As String = ""
        Dim strSQL As String

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
            Catch
                Exit Sub
            End Try
        End If

        ' FileType is read before the delete because the row no longer exists afterwards. An
        ' unknown key leaves File_Type empty and only strFullPath is deleted.
        If boolKataster = True Then

            strSQL = "SELECT tblObjectPhoto.FileType
            FROM tblObjectPhoto
            WHERE (((tblObjectPhoto.ObjectPhotoID)=@ObjectPhotoID))"

            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@ObjectPhotoID", lngPrimaryKey)
                Using DR_SQL As SqlClient.SqlDataReader = Command_SQL.ExecuteReader
                    If DR_SQL.Read Then
                        File_Type = DR_SQL.GetValue(0)
                    End If
                End Using
            End Using

            strSQL = "DELETE FROM tblObjectPhoto
            WHERE ObjectPhotoID = " & lngPrimaryKey & ""
        Else

            strSQL = "SELECT tblDragAndDrop.FileType
            FROM tblDragAndDrop
            WHERE (((tblDragAndDrop.PrimaryKey)=@PrimaryKey))"

            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@PrimaryKey", lngPrimaryKey)
                Using DR_SQL As SqlClient.SqlDataReader = Command_SQL.ExecuteReader
                    If DR_SQL.Read Then
                        File_Type = DR_SQL.GetValue(0)
                    End If
                End Using
            End Using

            strSQL = "DELETE FROM tblDragAndDrop
            WHERE PrimaryKey = " & lngPrimaryKey & ""
        End If

        ' The row is removed before any file, so a file that cannot be deleted is left on disk
        ' without a row.
        Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            Command_SQL.ExecuteNonQuery()
        End Using

        Try

            ' The variant names come from replacing every "O" in the file name. For example,
            ' ...\000042O.JPG becomes ...\000042H.JPG and ...\000042L.JPG.
            If File_Type = "Photo" Then
                strFileName = Split(strFullPath, "\")(Split(strFullPath, "\").Count - 1)
                Try
                    ' Each delete has its own Try, so a missing O file still lets the H and L
                    ' deletes run.
                    System.IO.File.Delete(strFullPath)
                Catch
                End Try
                strFixFilepath = Replace(strFileName, "O", "H")
                Try
                    System.IO.File.Delete(Replace(strFullPath, strFileName, strFixFilepath))
                Catch
                End Try
                strFixFilepath = Replace(strFileName, "O", "L")
                Try
                    System.IO.File.Delete(Replace(strFullPath, strFileName, strFixFilepath))
                Catch
                End Try
            Else
                Try
                    System.IO.File.Delete(strFullPath)
                Catch
                End Try
            End If

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Toggles the reference flag for photos only. It first clears the flag on all photos of the
    ''' same owner and then sets -1 on the chosen row unless that row already was the reference.
    ''' Calling it on the current reference therefore leaves no reference at all. Rows of any other
    ''' type, and unknown keys, are left unchanged.
    ''' </summary>
    Public Shared Sub SetIsReference(ByVal lngPrimaryKey As Long, ByVal lngObjectID As Long, ByVal boolKataster As Boolean, ByVal Conn_SQL As SqlClient.SqlConnection)
        Dim strSQL As String
        Dim File_Type As String = ""
        Dim lngAreaID As Long = 0

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
            Catch
                Exit Sub
            End Try
        End If

        ' In the object branch, the owner is lngObjectID as passed by the caller; the
        ' tblDragAndDrop branch reads its owner from the row itself.
        If boolKataster = True Then

            Dim boolReference As Boolean

            strSQL = "SELECT tblObjectPhoto.FileType, tblObjectPhoto.IsReference
            FROM tblObjectPhoto
            WHERE (ObjectPhotoID = @ObjectPhotoID)"

            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@ObjectPhotoID", lngPrimaryKey)
                Using DR_SQL As SqlClient.SqlDataReader = Command_SQL.ExecuteReader
                    If DR_SQL.Read Then
                        File_Type = DR_SQL.GetValue(0)
                        boolReference = DR_SQL.GetValue(1)
                    End If
                End Using
            End Using

            ' File_Type is empty for a missing row, which falls into Case Else and changes
            ' nothing.
            Select Case File_Type
                Case "Photo"

                    ' This clears the flag on every photo of the object, including the chosen one,
                    ' and does so before the previous state is checked below.
                    strSQL = "UPDATE tblObjectPhoto
            SET isReference = 0
            FROM tblObjectPhoto INNER JOIN tblObjectKontrolle ON tblObjectPhoto.ObjectKontrollID = tblObjectKontrolle.ObjectKontrollID INNER JOIN tblObject ON tblObjectKontrolle.ObjectID = tblObject.ObjectID
            WHERE (tblObject.ObjectID = " & lngObjectID & ")"

                    Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                        Command_SQL.ExecuteNonQuery()
                    End Using

                    ' boolReference holds the state read before the clear. For example, a row that
                    ' was already the reference is only cleared, while any other row becomes the
                    ' new sole reference.
                    If boolReference = False Then

                        ' -1 is the value VB gives for True, and it reads back as True through the
                        ' Boolean fields in GetMedia.
                        strSQL = "UPDATE tblObjectPhoto SET tblObjectPhoto.isReference = -1
                WHERE (((tblObjectPhoto.ObjectPhotoID)=" & lngPrimaryKey & "))"

                        Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                            Command_SQL.ExecuteNonQuery()
                        End Using
                    End If

                Case Else
                    Exit Sub
            End Select
        Else

            Dim boolReference As Boolean
            ' AreaID is needed so the clear below stays within the row's own area.
            strSQL = "SELECT tblDragAndDrop.FileType, tblDragAndDrop.AreaID, tblDragAndDrop.IsReference
            FROM tblDragAndDrop
            WHERE (tblDragAndDrop.PrimaryKey = @PrimaryKey)"

            Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                Command_SQL.Parameters.AddWithValue("@PrimaryKey", lngPrimaryKey)
                Using DR_SQL As SqlClient.SqlDataReader = Command_SQL.ExecuteReader
                    If DR_SQL.Read Then
                        File_Type = DR_SQL.GetValue(0)
                        lngAreaID = DR_SQL.GetValue(1)
                        boolReference = DR_SQL.GetValue(2)
                    End If
                End Using
            End Using

            Select Case File_Type
                Case "Photo"

                    ' The owner is identified the same way GetMedia does: by StrID when it is
                    ' non-empty, otherwise by the numeric ID, both within the same AreaID.
                    strSQL = "SELECT [ID], StrID from tblDragAndDrop 
            WHERE PrimaryKey=@PrimaryKey"

                    Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                        Command_SQL.Parameters.AddWithValue("@PrimaryKey", lngPrimaryKey)
                        Using DR_SQL As SqlClient.SqlDataReader = Command_SQL.ExecuteReader
                            If DR_SQL.Read Then
                                Dim lID As Long = DR_SQL.Item("ID")
                                Dim strID As String = DR_SQL.Item("StrID")
                                If Len(strID) > 0 Then
                                    strSQL = "UPDATE tblDragAndDrop SET tblDragAndDrop.IsReference = 0
                            WHERE tblDragAndDrop.AreaID=" & lngAreaID & " AND [StrID]=@StrID"
                                Else
                                    strSQL = "UPDATE tblDragAndDrop SET tblDragAndDrop.IsReference = 0
                            WHERE tblDragAndDrop.AreaID=" & lngAreaID & " AND [ID]=" & lID & ""

                                End If
                                ' The second command runs while the reader on the same connection
                                ' is still open.
                                Using Command_SQL2 As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                                    Command_SQL2.Parameters.AddWithValue("@StrID", If(strID, ""))
                                    Command_SQL2.ExecuteNonQuery()
                                End Using
                            End If
                        End Using
                    End Using

                    ' The same toggle applies as in the object branch: only a row that was not the
                    ' reference becomes the sole reference.
                    If boolReference = False Then

                        strSQL = "UPDATE tblDragAndDrop SET tblDragAndDrop.IsReference = -1
                WHERE (((tblDragAndDrop.PrimaryKey)=" & lngPrimaryKey & "))"

                        Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
                            Command_SQL.ExecuteNonQuery()
                        End Using

                    End If

                Case Else
                    Exit Sub
            End Select

        End If


    End Sub

    ''' <summary>
    ''' Moves one row to another document category in tblObjectPhoto or tblDragAndDrop. DocCatID is
    ''' written as given, so the negative values that GetMedia filters on with -2 can be stored here
    ''' too.
    ''' </summary>
    Public Shared Sub SetDocCatID(ByVal lngPrimaryKey As Long, ByVal DocCatID As Long, ByVal boolKataster As Boolean, ByVal Conn_SQL As SqlClient.SqlConnection)

        Dim blnCloseConn As Boolean = False
        Dim strSQL As String

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                blnCloseConn = True
            Catch
                Exit Sub
            End Try
        End If

        If boolKataster = True Then
            strSQL = "UPDATE tblObjectPhoto SET tblObjectPhoto.DocCatID = " & DocCatID & "
            WHERE (((tblObjectPhoto.ObjectPhotoID)=" & lngPrimaryKey & "))"
        Else
            strSQL = "UPDATE tblDragAndDrop SET tblDragAndDrop.DocCatID = " & DocCatID & "
            WHERE (((tblDragAndDrop.PrimaryKey)=" & lngPrimaryKey & "))"
        End If

        Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            Command_SQL.ExecuteNonQuery()
        End Using

        ' Only a connection opened by this call is closed, so a caller's open connection survives.
        If blnCloseConn = True Then
            Conn_SQL.Close()
        End If

    End Sub

    ''' <summary>
    ''' Counts the tblDragAndDrop rows in one category. Object photos are not counted, and 0 is
    ''' returned when the connection cannot be opened.
    ''' </summary>
    Public Shared Function GetCatAnzahl(ByVal DocCatID As Long, ByVal Conn_SQL As SqlClient.SqlConnection) As Long

        Dim lngCount As Long = 0
        Dim blnCloseConn As Boolean = False
        Dim strSQL As String

        If Conn_SQL.State <> ConnectionState.Open Then
            Try
                Conn_SQL.Open()
                blnCloseConn = True
            Catch
                Return 0
            End Try
        End If

        ' The inner join with tblDragAndDropDocCategory means a DocCatID that has no category row
        ' counts 0 even if tblDragAndDrop rows carry it.
        strSQL = "SELECT Count(tblDragAndDrop.PrimaryKey) AS AnzahlvonPrimaryKey
        FROM tblDragAndDropDocCategory INNER JOIN tblDragAndDrop ON tblDragAndDropDocCategory.DocCatID = tblDragAndDrop.DocCatID
        WHERE (((tblDragAndDropDocCategory.DocCatID)=@ID))"

        Using Command_SQL As New SqlClient.SqlCommand(strSQL, Conn_SQL)
            Command_SQL.Parameters.AddWithValue("@ID", DocCatID)
            Using DR_SQL As SqlClient.SqlDataReader = Command_SQL.ExecuteReader
                If DR_SQL.Read Then
                    lngCount = DR_SQL.Item("AnzahlvonPrimaryKey")
                End If
            End Using
        End Using

        If blnCloseConn = True Then
            Conn_SQL.Close()
        End If

        Return lngCount

    End Function

    ''' <summary>
    ''' Returns the shell icon associated with the file at strActBackendPath as a WPF BitmapImage,
    ''' or Nothing on any failure, such as a missing file.
    ''' </summary>
    Public Shared Function GetWinIcon(ByVal strActBackendPath As String) As Windows.Media.Imaging.BitmapImage
        Dim ico As Icon
        Dim objPicture As System.Windows.Media.Imaging.BitmapImage
        Try
            ' ExtractAssociatedIcon needs an existing file path; it throws for invalid paths,
            ' which the Catch turns into Nothing.
            ico = Icon.ExtractAssociatedIcon(strActBackendPath)
            Using ico
                Using bmp As Bitmap = ico.ToBitmap
                    objPicture = ToBitmapImage(bmp)
                End Using
            End Using
            Return objPicture
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts a GDI+ image to a WPF BitmapImage by way of a PNG in memory, which keeps the
    ''' transparency of icons.
    ''' </summary>
    Private Shared Function ToBitmapImage(img As Image) As BitmapImage

        ' ms is not disposed here, because the returned BitmapImage keeps it as its StreamSource.
        Dim ms As New MemoryStream()
        Dim bi As New BitmapImage()

        ' Save leaves the stream positioned at its end; the BitmapImage is built from this same
        ' stream right after.
        img.Save(ms, ImageFormat.Png)

        bi.BeginInit()
        bi.StreamSource = ms
        bi.EndInit()

        Return bi
    End Function

End Class
