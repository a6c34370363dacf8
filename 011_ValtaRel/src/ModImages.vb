' Finds the photo stored for an area and record ID in tblDragAndDrop and turns it into a WPF
' ImageBrush background, a file path, or a placeholder. SetImage, SetImageToObject and
' GetUserImage each run the same photo query first and only ask DragAndDrop.GetMedia for file
' entries when a row exists. SafeImageFromFile does the actual bitmap loading for the first two.
' SearchAndSetImage runs the full cycle of picking a file, checking it, calling DeleteImage,
' calling SaveMedia and then calling SetImageToObject. Target objects are passed as Object and
' their members are called late-bound, so the module relies on Option Strict Off.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows.Media
Imports System.Windows
Imports cyneren.base
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32

Module ModImages

    ''' <summary>
    ''' Paints Obj with the record's photo or a fallback. A UC_User object is driven through
    ''' UC_Background and UC_Kuerzel, and any other object through Background plus the optional
    ''' ObjKuerzel text element.
    ''' </summary>
    Public Sub SetImage(ByVal Obj As Object, ByVal lngAreaID As Long, ByVal ID As Long, ByVal NTUser As String, Optional ByVal ObjKuerzel As Object = Nothing)

        Dim _ImageSource As ImageSource = Nothing

        ' Only HasRows is read from this query. It serves as an existence check before the file
        ' entries are fetched.
        Dim strSQL As String = "SELECT tblDragAndDrop.PrimaryKey
        FROM tblDragAndDrop
        WHERE (((tblDragAndDrop.ID)=" & ID & ") AND ((tblDragAndDrop.AreaID)=" & lngAreaID & ")) AND ((tblDragAndDrop.FileType)='Photo')"

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As SqlCommand = New SqlCommand(strSQL, conn)

                Using reader As SqlDataReader = cmd.ExecuteReader()

                    If reader.HasRows() Then


                        ' GetMedia is handed a freshly built connection rather than conn, which
                        ' still has the reader open on it.
                        Dim photos As List(Of String) = DragAndDrop.GetMedia(lngAreaID, ID, Nothing,
                                                    strActBackendPath, lngActClientID, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), -1, False)

                        For Each photo In photos

                            ' Each entry is pipe-delimited. Field 0 is used as the file path,
                            ' field 2 in the name swap below and field 4 as the extension. Entries
                            ' with fewer than five fields are skipped.
                            Dim strFile As String() = Split(photo, "|")

                            If strFile.Length > 4 Then

                                ' The extension is uppercased, so "jpg" and "Jpg" are both
                                ' accepted.
                                Select Case strFile(4).ToUpperInvariant

                                    Case "JPG", "JPEG", "PNG"

                                        Dim strImage As String = strFile(0)
                                        If Obj.GetType().Name = "UC_User" Then
                                            ' For UC_User the file name is switched to its L
                                            ' variant. If field 2 is "X", a path ending "\XO.jpg"
                                            ' becomes "\XL.jpg".
                                            strImage = Replace(strImage, strFile(2) & "O", strFile(2) & "L")
                                        End If
                                        _ImageSource = SafeImageFromFile(strImage)

                                        ' The first file that loads wins. An unreadable file
                                        ' yields Nothing and the loop moves on to the next entry.
                                        If _ImageSource IsNot Nothing Then
                                            Exit For
                                        End If

                                End Select


                            End If

                        Next

                    End If

                End Using
            End Using
        End Using

        ' There are three outcomes: the photo as a stretched brush, a neutral brush with the
        ' user's abbreviation, or the bundled 128px placeholder.
        If _ImageSource IsNot Nothing Then
            Dim _brush As New ImageBrush With {.ImageSource = _ImageSource, .Stretch = Stretch.Fill}
            If Obj.GetType().Name = "UC_User" Then
                Obj.UC_Background = _brush
                Obj.UC_Kuerzel = ""
            Else
                Obj.Background = _brush
                If ObjKuerzel IsNot Nothing Then
                    ObjKuerzel.Text = ""
                End If
            End If
        Else
            If ObjKuerzel IsNot Nothing Then
                ' FindResource throws if the key is missing. TryCast gives Nothing if the resource
                ' exists but is not a Brush.
                Dim objBrush As Brush = TryCast(Application.Current.FindResource("Default_WhiteSmoke"), Brush)
                Dim strUserKuezel As String = GetValues.GetUserKuerzel(NTUser)
                If Obj.GetType().Name = "UC_User" Then
                    Obj.UC_Background = objBrush
                    Obj.UC_Kuerzel = strUserKuezel
                Else
                    Obj.Background = objBrush
                    ObjKuerzel.Text = strUserKuezel
                End If
            Else

                ' Without a text element the placeholder is always assigned to Background, even
                ' when Obj is a UC_User.
                Dim _BitmapImage As New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/userimage_128px.png"))
                Obj.Background = New ImageBrush With {.ImageSource = _BitmapImage, .Stretch = Stretch.Fill}
            End If


        End If

    End Sub

    ''' <summary>
    ''' Removes every photo row for the area and ID along with its file on the backend. The path is
    ''' rebuilt as backend\KE\client\Bilder\relativPath\ followed by the key padded to six digits,
    ''' then "O." and the extension. For example, key 42, extension jpg and relativPath "A" give
    ''' "...\Bilder\A\000042O.jpg".
    ''' </summary>
    Public Sub DeleteImage(ByVal AreaID As Long, ByVal ID As Long)

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQL As String = "SELECT tblDragAndDrop.PrimaryKey, tblDragAndDrop.Extension, tblDragAndDrop.relativPath
            FROM tblDragAndDrop
            WHERE (((tblDragAndDrop.ID)=" & ID & ") AND ((tblDragAndDrop.AreaID)=" & AreaID & ")) AND ((tblDragAndDrop.FileType)='Photo')"

            Using cmd As SqlCommand = New SqlCommand(strSQL, conn)

                Using sqlDataReader As SqlDataReader = cmd.ExecuteReader()

                    While sqlDataReader.Read()

                        If sqlDataReader.HasRows() Then
                            'Datei vom Server löschen
                            Dim del As String = strActBackendPath & "KE\" & strActClientname & "\Bilder\" & sqlDataReader(2) & "\" & Right("000000" & sqlDataReader(0), 6) & "O." & sqlDataReader(1)
                            ' The same connection that holds the open reader is passed to
                            ' DeleteMedia.
                            DragAndDrop.DeleteMedia(CLng(sqlDataReader(0)), False, del, conn)
                        End If
                    End While

                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Loads the first photo entry for the area and ID and puts it on ImgObject.Background with
    ''' UniformToFill.
    ''' </summary>
    Public Sub SetImageToObject(ByVal AreaID As Long, ByVal ID As Long, ByVal ImgObject As Object)

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim strSQL As String = "SELECT tblDragAndDrop.PrimaryKey
            FROM tblDragAndDrop
            WHERE (((tblDragAndDrop.ID)=" & ID & ") AND ((tblDragAndDrop.AreaID)=" & AreaID & ")) AND ((tblDragAndDrop.FileType)='Photo')"


            Using cmd As SqlCommand = New SqlCommand(strSQL, conn)

                Using sqlDataReader As SqlDataReader = cmd.ExecuteReader()

                    If sqlDataReader.HasRows() Then
                        Dim photos As List(Of String) = DragAndDrop.GetMedia(AreaID, ID, Nothing,
                                                    strActBackendPath, lngActClientID, conn, -1, False)

                        Dim img As New System.Windows.Controls.Image()
                        Dim imgBrush As New ImageBrush()

                        ' Only the first entry is used, and its extension is compared exactly as
                        ' returned, without uppercasing.
                        Dim strFile As String = Split(photos(0), "|")(4)

                        Select Case strFile

                            Case "JPG", "JPEG", "PNG"

                                img.Source = SafeImageFromFile(Split(photos(0), "|")(0))
                                imgBrush.Stretch = Stretch.UniformToFill

                        End Select
                        ' If the extension did not match, img.Source is still Nothing. Background
                        ' is then replaced by a brush with no image.
                        imgBrush.ImageSource = img.Source

                        ImgObject.Background = imgBrush

                    End If

                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Loads a bitmap fully into memory. OnLoad decodes during EndInit, so the stream can be closed
    ''' right away and the file is not kept open afterwards. Any exception, such as a missing or
    ''' undecodable file, returns Nothing.
    ''' </summary>
    Public Function SafeImageFromFile(strPath As String) As BitmapImage

        Dim img As BitmapImage = Nothing

        Try
            ' FileMode.Open throws when the file does not exist, and the catch below turns that
            ' into Nothing.
            Using fs = New FileStream(strPath, FileMode.Open, FileAccess.Read)
                Dim image = New BitmapImage()

                image.BeginInit()
                image.StreamSource = fs
                image.CacheOption = BitmapCacheOption.OnLoad
                image.EndInit()
                fs.Close()
                img = image
            End Using
        Catch

        End Try

        Return img
    End Function

    ''' <summary>
    ''' Returns a path for the record's photo, or the 32px or 128px placeholder when none is found.
    ''' With ResultWithApplicationPath the placeholder gets the pack URI prefix, so it works as an
    ''' absolute URI. A photo path replaces the placeholder as returned by GetMedia, without that
    ''' prefix.
    ''' </summary>
    Public Function GetUserImage(ByVal lngAreaID As Long, ByVal ID As Long, Optional ByVal bool128Pixel As Boolean = False, Optional ByVal ResultWithApplicationPath As Boolean = False, Optional ByVal boolUseOriginalImage As Boolean = False) As String
        Dim strImage As String = ""
        Dim strApplicationPath As String = ""
        If ResultWithApplicationPath Then
            strApplicationPath = "pack://application:,,,"
        End If
        If bool128Pixel Then
            strImage = strApplicationPath & "/ValtaRel;component/Medien/Images/userimage_128px.png"
        Else
            strImage = strApplicationPath & "/ValtaRel;component/Medien/Images/userimage_32px.png"
        End If

        Dim strSQL As String = "SELECT tblDragAndDrop.PrimaryKey
        FROM tblDragAndDrop
        WHERE (((tblDragAndDrop.ID)=" & ID & ") AND ((tblDragAndDrop.AreaID)=" & lngAreaID & ")) AND ((tblDragAndDrop.FileType)='Photo')"

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As SqlCommand = New SqlCommand(strSQL, conn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.HasRows() Then

                        Dim Media As List(Of String) = DragAndDrop.GetMedia(lngAreaID, ID, Nothing,
                                            strActBackendPath, lngActClientID, SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), -1, False)

                        ' Only the first entry counts, and the extension must match exactly as
                        ' returned.
                        If Media.Count > 0 Then
                            Select Case Split(Media(0), "|")(4)
                                Case "JPG", "JPEG", "PNG"
                                    Dim strPath As String = Split(Media(0), "|")(0)
                                    ' By default the L variant of the file name is returned, as in
                                    ' SetImage. boolUseOriginalImage keeps the O file.
                                    If boolUseOriginalImage = False Then
                                        strPath = Replace(strPath, Split(Media(0), "|")(2) & "O", Split(Media(0), "|")(2) & "L")
                                    End If

                                    strImage = strPath
                            End Select
                        End If

                    End If

                End Using
            End Using
        End Using

        Return strImage

    End Function

    ''' <summary>
    ''' Lässt den Benutzer ein Bild auswählen, speichert es und bindet es an ein übergebenes Objekt an
    ''' </summary>
    ''' <param name="AreaID">Area-ID des Bildes</param>
    ''' <param name="ID">Primary-Key des Datensatzes</param>
    ''' <param name="ImgObject">Container mit Background-Eigenschaft, in dem das Bild angebunden werden soll</param>
    Public Async Sub SearchAndSetImage(ByVal AreaID As Long, ByVal ID As Long, ByVal ImgObject As Object)

        Dim dialog As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()
        ' Several files can be selected, but only FileNames(0) is used.
        dialog.Multiselect = True
        Dim result? As Boolean = dialog.ShowDialog()

        If result = True Then
            Dim fi As New IO.FileInfo(dialog.FileNames(0))

            ' Size is measured in decimal megabytes. 6,000,000 bytes gives 6 and is rejected, and
            ' 5,000,000 bytes gives exactly 5 and passes. The message shows the size rounded to
            ' two decimals.
            If (fi.Length / 1000000) > 5 Then
                Await ShowMessageBox(CurrentWindow, "Datei zu groß", "Das Bild (" & Math.Round(fi.Length / 1000000, 2, MidpointRounding.AwayFromZero) & " MB), welches Sie einfügen möchten ist zu groß!" & vbNewLine & "Die Dateigröße darf 1,5 MB nicht überschreiten.", "Ok", "", "", "", 0)
            Else
                ' The lowercased extension is looked up as a substring of the allowed list. ".png"
                ' is found at position 10 and passes, while ".gif" returns 0 and is rejected.
                If InStr(".jpg,.jpeg,.png", fi.Extension.ToLower) = 0 Then
                    Await ShowMessageBox(CurrentWindow, "falsches Format", "Das Format ist für das Favoritenbild leider nicht erlaubt!" & vbNewLine & "Versuchen Sie ein Bild mit den Endungen 'jpg','jpeg' oder 'png' zu finden und versuchen es dann erneut.", "Ok", "", "", "", 0)
                Else
                    ' The old photo rows and files are removed before the new file is saved.
                    ' SetImageToObject then reads back whatever the table holds for this area and
                    ' ID.
                    DeleteImage(AreaID, ID)
                    DragAndDrop.SaveMedia(AreaID, ID, Nothing, dialog.FileNames(0),
                                                            strActBackendPath, lngActClientID, lngActUserID, strActUsername,
                                                             SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1),
                                                           0, 0, -1, 0, True)
                    SetImageToObject(AreaID, ID, ImgObject)
                End If
            End If

        End If

    End Sub

End Module
