' Fills a wrap panel with tiles for the media attached to the selected record each time the page
' becomes visible. Two lookups on tblGISKartenInfos pick a module name, and that name chooses the
' query that yields folder rows. Each row's file type and relative path are joined onto the
' backend path and client name to form a folder, and the files in it are sorted into picture and
' document lists. Those lists become 120×120 bordered tiles, and double-clicking a picture tile
' opens it through Explorer. The work relies on shared state set elsewhere: ActSelectedID,
' conn_SQL, strActBackendPath and strActClient.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports cyneren.base

Public Class Page_Media

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Publishes this instance in Member_Page_Media so code outside the page can reach its
        ' controls.
        Member_Page_Media = Me
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Runs only when the page switches to visible (NewValue True); hiding the page leaves the
        ' current tiles in place.
        If e.NewValue Then

            Dim lngSelectedID = ActSelectedID
            Dim strSQL As String
            ' Stays empty until a query below sets it; if both lookups find nothing, it falls back
            ' to Telematik further down.
            Dim strModul As String = ""
            Dim reader As SqlDataReader
            ' Holds full file paths from every branch; the Contains checks keep each file listed
            ' once, even when several rows point at the same folder.
            Dim lstPictures = New List(Of String)
            Dim lstDocuments = New List(Of String)

            'Druch Modul bekommt man den Pfad 
            'als vorerst ist noch ein Query notwendig um alle Modul abzuarbeiten
            strSQL =
                "SELECT tblGISKartenInfos.Modul
            FROM tblGISKartenInfos
            WHERE (((tblGISKartenInfos.KartInfoID)=@SelectedID))
            GROUP BY tblGISKartenInfos.Modul"
            Dim command1 As New SqlCommand(strSQL, conn_SQL)
            command1.Parameters.AddWithValue("@SelectedID", lngSelectedID)
            reader = command1.ExecuteReader
            ' Any returned group marks the ID as OwnPOI, whatever its Modul value; the column
            ' itself is not read here.
            While reader.Read()
                strModul = "OwnPOI"
            End While
            reader.Close()

            'Wenn leer dann schauen Ob Foreign Key noch was hat
            strSQL =
                "SELECT tblGISKartenInfos.Modul
            FROM tblGISKartenInfos
            WHERE (((tblGISKartenInfos.ForeignKey)=@SelectedID))
            GROUP BY tblGISKartenInfos.Modul"
            Dim command9 As New SqlCommand(strSQL, conn_SQL)
            command9.Parameters.AddWithValue("@SelectedID", lngSelectedID)
            reader = command9.ExecuteReader
            ' Runs after the first lookup, so a hit here overrides OwnPOI; when several groups
            ' come back, the last one read wins.
            While reader.Read()
                strModul = reader.GetValue(0)
            End While
            reader.Close()

            ' Cleared before any branch runs, so tiles from the previously shown record never mix
            ' with the new ones.
            WPMedia.Children.Clear()

            ' Example: no row has KartInfoID or ForeignKey equal to the ID, so strModul stays
            ' empty and the Telematik branch is used.
            If Len(strModul) = 0 Then strModul = "Telematik"


            ' Only Telematik, Aufträge and Kataster load files; any other module value leaves both
            ' lists empty, and the page shows the no-media text.
            Select Case strModul
                Case "OwnModul"

                Case "Telematik"
                    ' Column order matters: GetValue(0) is PrimaryKey, 1 is the relative path and
                    ' 2 is the file type; Extension is selected but not read.
                    strSQL = "SELECT tblDragAndDrop.PrimaryKey, tblDragAndDrop.relativPath, tblDragAndDrop.FileType, tblDragAndDrop.Extension
                    FROM tblDragAndDrop
                    WHERE (((tblDragAndDrop.ID)=@SelectedID) AND ((tblDragAndDrop.AreaID)=11))"
                    Dim command22 As New SqlCommand(strSQL, conn_SQL)
                    command22.Parameters.AddWithValue("@SelectedID", lngSelectedID)
                    reader = command22.ExecuteReader
                    ' The Finally closes the reader even when a cast, path or file-system call
                    ' throws, so conn_SQL is free for the next command.
                    Try
                    While reader.Read
                        Dim strFullPath As String = ""
                        Dim strFileFullPath As String = ""
                        Dim strExtension As String = ""
                        Dim lngPrimaryKey As Long = 0

                        strFullPath = reader.GetValue(1)
                        ' Despite the variable name, this holds FileType rather than a path; it is
                        ' mapped to a folder name below.
                        strFileFullPath = reader.GetValue(2)

                        lngPrimaryKey = reader.GetValue(0)

                        Dim strFolder As String = ""

                        'Daraus den Foldernamen separieren
                        Select Case strFileFullPath
                            ' Photo and Document map to the folder names Bilder and Dokumente; any
                            ' other type is used unchanged as the folder name.
                            Case "Photo"
                                strFileFullPath = "Bilder"
                            Case "Document"
                                strFileFullPath = "Dokumente"
                        End Select

                        ' Example: backend path C:\Data\, client Stadt Nord, type Photo and
                        ' relative path Job5\Site give C:\Data\KE\StadtNord\Bilder\Job5\Site.
                        ' Spaces are removed from the client name only.
                        strFolder = strActBackendPath & "KE\" & Replace(strActClient, " ", "") & "\" & strFileFullPath & "\" & strFullPath

                        'Dan ober schauen ob es ein ordner ist
                        If IO.Directory.Exists(strFolder) Then

                            'Datein im ordner auflisten
                            For Each sFile In My.Computer.FileSystem.GetFiles(strFolder)
                                'Dateien durchlaufen bis der jewaillige check durchgelassen wird
                                If System.Text.RegularExpressions.Regex.IsMatch(Split(sFile, "\")(Split(sFile, "\").Count - 1), "(?<!\d)0*" & lngPrimaryKey & "(?!\d)") Then
                                    ' Only reached when the file name contains the PrimaryKey as
                                    ' a whole number (zero-padded as DragAndDrop names the files),
                                    ' so key 12 matches "000012H.jpg" but not "000112H.jpg". The
                                    ' extension keeps its dot: for "4711H.jpg" this is ".jpg".
                                    strExtension = Microsoft.VisualBasic.Right(sFile.ToString, Len(sFile.ToString) - InStrRev(sFile.ToString, ".") + 1)

                                    Select Case strFileFullPath
                                        Case "Bilder"
                                            ' Keeps only pictures whose base name ends in H. For
                                            ' 4711H.jpg, taking one extra character from the right
                                            ' gives H.jpg, and removing .jpg leaves H. For
                                            ' 4711.jpg the result is 1, so the file is skipped.
                                            If Replace(Microsoft.VisualBasic.Right(sFile.ToString, Len(sFile.ToString) - InStrRev(sFile.ToString, ".") + 2), strExtension, "") = "H" Then
                                                If Not lstPictures.Contains(sFile) Then lstPictures.Add(sFile)
                                            End If
                                        Case "Dokumente"
                                            ' Documents need no suffix, so every key-matching file
                                            ' in the folder is listed.
                                            If Not lstDocuments.Contains(sFile) Then lstDocuments.Add(sFile)
                                    End Select
                                End If
                            Next
                        End If
                    End While
                    Finally
                        reader.Close()
                    End Try
                Case "Aufträge"
                    ' The join means only DragAndDrop rows whose ID equals an AuftragsErinnID in
                    ' tblAuftragserinnerung are read, and only those with AreaID 3.
                    strSQL = "SELECT tblDragAndDrop.PrimaryKey, tblDragAndDrop.relativPath, tblDragAndDrop.FileType, tblDragAndDrop.Extension
                    FROM tblDragAndDrop INNER JOIN tblAuftragserinnerung ON tblDragAndDrop.ID = tblAuftragserinnerung.AuftragsErinnID
                    WHERE (((tblAuftragserinnerung.AuftragsErinnID)=@SelectedID) AND ((tblDragAndDrop.AreaID)=3))"
                    Dim command23 As New SqlCommand(strSQL, conn_SQL)
                    command23.Parameters.AddWithValue("@SelectedID", lngSelectedID)
                    reader = command23.ExecuteReader
                    ' Uses the same folder building, key filter and H-suffix rule as the Telematik
                    ' branch.
                    While reader.Read
                        Dim strFullPath As String = ""
                        Dim strExtension As String = ""
                        Dim strFileName As String = ""
                        Dim lngPrimaryKey As Long = 0

                        strFullPath = reader.GetValue(1)
                        strFileName = reader.GetValue(2)
                        lngPrimaryKey = reader.GetValue(0)

                        Dim strFolder As String = ""

                        'Daraus den Foldernamen separieren
                        Select Case strFileName
                            Case "Photo"
                                strFileName = "Bilder"
                            Case "Document"
                                strFileName = "Dokumente"
                        End Select

                        strFolder = strActBackendPath & "KE\" & Replace(strActClient, " ", "") & "\" & strFileName & "\" & strFullPath
                        'Dan ober schauen ob es ein ordner ist
                        If IO.Directory.Exists(strFolder) Then

                            'Datein im ordner auflisten
                            For Each sFile In My.Computer.FileSystem.GetFiles(strFolder)

                                'Dateien durchlaufen bis der jewaillige check durchgelassen wird
                                If System.Text.RegularExpressions.Regex.IsMatch(Split(sFile, "\")(Split(sFile, "\").Count - 1), "(?<!\d)0*" & lngPrimaryKey & "(?!\d)") Then
                                    strExtension = Microsoft.VisualBasic.Right(sFile.ToString, Len(sFile.ToString) - InStrRev(sFile.ToString, ".") + 1)

                                    Select Case strFileName
                                        Case "Bilder"
                                            If Replace(Microsoft.VisualBasic.Right(sFile.ToString, Len(sFile.ToString) - InStrRev(sFile.ToString, ".") + 2), strExtension, "") = "H" Then
                                                If Not lstPictures.Contains(sFile) Then lstPictures.Add(sFile)
                                            End If
                                        Case "Dokumente"
                                            If Not lstDocuments.Contains(sFile) Then lstDocuments.Add(sFile)
                                    End Select
                                End If
                            Next
                        End If
                    End While
                    reader.Close()
                Case "TelePOI"

                Case "Kataster"
                    ' Collects photo rows for every control record linked to the object; the GROUP
                    ' BY on all four columns drops duplicate rows produced by the joins.
                    strSQL = "SELECT tblObjectPhoto.ObjectPhotoID, tblObjectPhoto.relativPath, tblObjectPhoto.FileType, tblObjectPhoto.Extension
                FROM (tblObject INNER JOIN tblObjectKontrolle ON tblObject.ObjectID = tblObjectKontrolle.ObjectID) INNER JOIN tblObjectPhoto ON tblObjectKontrolle.ObjectKontrollID = tblObjectPhoto.ObjectKontrollID
                WHERE (((tblObject.ObjectID)=@SelectedID))
                GROUP BY tblObjectPhoto.ObjectPhotoID, tblObjectPhoto.relativPath, tblObjectPhoto.FileType, tblObjectPhoto.Extension"
                    Dim command24 As New SqlCommand(strSQL, conn_SQL)
                    command24.Parameters.AddWithValue("@SelectedID", lngSelectedID)
                    reader = command24.ExecuteReader
                    While reader.Read
                        Dim strFullPath As String = ""
                        Dim strFileFullPath As String = ""
                        Dim strFolder As String = ""
                        Dim strExtension As String = ""

                        strFullPath = reader.GetValue(1)
                        strFileFullPath = reader.GetValue(2)

                        If strFileFullPath = "Photo" Then
                            strFileFullPath = "Bilder"
                        ElseIf strFileFullPath = "Document" Then
                            strFileFullPath = "Dokumente"
                        End If

                        strFolder = strActBackendPath & "KE\" & Replace(strActClient, " ", "") & "\" & strFileFullPath & "\" & strFullPath
                        If IO.Directory.Exists(strFolder) Then
                            ' Unlike the other branches, there is no key filter here: every file
                            ' in the folder is taken, though pictures still need the H suffix.
                            For Each sFile In My.Computer.FileSystem.GetFiles(strFolder)
                                strExtension = Microsoft.VisualBasic.Right(sFile.ToString, Len(sFile.ToString) - InStrRev(sFile.ToString, ".") + 1)

                                Select Case strFileFullPath
                                    Case "Bilder"
                                        If Replace(Microsoft.VisualBasic.Right(sFile.ToString, Len(sFile.ToString) - InStrRev(sFile.ToString, ".") + 2), strExtension, "") = "H" Then
                                            If Not lstPictures.Contains(sFile) Then lstPictures.Add(sFile)
                                        End If
                                    Case "Dokumente"
                                        If Not lstDocuments.Contains(sFile) Then lstDocuments.Add(sFile)
                                End Select
                            Next
                        End If
                    End While
                    reader.Close()
            End Select

            ' When nothing is found, a single centred text replaces the tiles; FindResource throws
            ' if the Default_SlateGray key is missing from the resources in scope.
            If lstPictures.Count = 0 And lstDocuments.Count = 0 Then
                Dim TB As New TextBlock
                TB.Text = "Keine Medien gefunden"
                TB.Margin = New Thickness(0, 0, 0, 0)
                TB.FontSize = 18
                TB.Foreground = FindResource("Default_SlateGray")

                WPMedia.VerticalAlignment = VerticalAlignment.Center
                WPMedia.Children.Add(TB)
            Else
                ' Tiles flow from the top. Pictures are added first, then documents, each in the
                ' order the query and folder listing produced them.
                WPMedia.VerticalAlignment = VerticalAlignment.Top

                For i = 0 To lstPictures.Count - 1
                    Dim B As New Border
                    B.CornerRadius = New CornerRadius(5)
                    B.BorderThickness = New Thickness(1)
                    B.BorderBrush = Default_LightGray1
                    B.Margin = New Thickness(10)
                    B.Height = 120
                    B.Width = 120

                    Dim ImgBrush As New ImageBrush
                    ' The file is loaded as the tile background. New Uri needs an absolute path,
                    ' so the folder built from strActBackendPath must be absolute. UniformToFill
                    ' crops the image rather than distorting it.
                    ImgBrush.ImageSource = New BitmapImage(New Uri(lstPictures(i)))
                    ImgBrush.Stretch = Stretch.UniformToFill
                    ' Tag carries the full path that OpenMedia passes to Explorer.
                    B.Tag = lstPictures(i)
                    B.Background = ImgBrush

                    ' Only picture tiles get this handler; document tiles below show a black face
                    ' and do nothing when clicked.
                    AddHandler B.MouseLeftButtonDown, AddressOf OpenMedia

                    WPMedia.Children.Add(B)
                Next

                For i = 0 To lstDocuments.Count - 1
                    Dim B As New Border
                    B.CornerRadius = New CornerRadius(5)
                    B.BorderThickness = New Thickness(1)
                    B.BorderBrush = Default_DarkGray
                    B.Margin = New Thickness(10)
                    B.Height = 120
                    B.Width = 120
                    B.Tag = lstDocuments(i)

                    B.Background = Default_Black

                    WPMedia.Children.Add(B)
                Next

            End If
        End If
    End Sub

    Private Sub OpenMedia(sender As Object, e As MouseButtonEventArgs)
        ' Acts only on a left-button double click; a single press has ClickCount 1 and falls
        ' through.
        If e.ChangedButton.ToString = "Left" AndAlso e.ClickCount = 2 Then
            ' The path is wrapped in quotes so Explorer receives it as one argument even when it
            ' contains spaces; sender is late-bound to the Border's Tag.
            Process.Start("explorer.exe", """" & sender.tag & """")
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("Settings", "", True)
    End Sub

End Class
