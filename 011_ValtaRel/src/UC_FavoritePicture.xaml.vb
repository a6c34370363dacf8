' Shows a favourite picture for a database object inside a clickable border, falling back to a
' bundled placeholder icon. SetImage first resets to the placeholder, then looks up the file path
' of the reference entry for the given numeric or string ID and area, and paints that file as the
' border's background brush. The found path is kept in a field that the double-click handler opens
' in Explorer, while a single click switches the active main page to its media tab.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports MahApps.Metro.Controls
Imports cyneren.base

Public Class UC_FavoritePicture
    ''' <summary>
    ''' Path of the picture currently shown; ResetImage empties it, so a double-click on the
    ''' placeholder opens nothing.
    ''' </summary>
    Private strActSource As String
    Private DefaultSource As New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Images/noimage_64px.png"))

    Private Sub ResetImage()
        brdImgFavorite.Background = clsThememanager.White
        ImgFavorite.Source = DefaultSource
        ' The margin scales with the control width, e.g. a width of 70 gives 10 on every side, so
        ' the placeholder icon sits smaller than the frame.
        ImgFavorite.Margin = New Thickness(Width / 7)
        strActSource = ""
    End Sub

    Private Sub SetTooltip()
        Dim sp = New StackPanel With {
            .Orientation = Orientation.Vertical,
            .Margin = New Thickness(10)}
        Dim lblTitle = New TextBlock With {
            .Text = "Favoritenbild",
            .FontSize = 13,
            .FontWeight = FontWeights.SemiBold,
            .TextAlignment = TextAlignment.Center}
        Dim lblText = New TextBlock With {
            .Text = "Das Favoritenbild kann über das Kontextmenü in dem Reiter 'Medien' festgelegt werden.",
            .TextAlignment = TextAlignment.Center,
            .TextWrapping = TextWrapping.Wrap,
            .FontSize = 13,
            .FontWeight = FontWeights.Normal,
            .Width = 200}
        sp.children.add(lblTitle)
        sp.children.add(lblText)
        brdImgFavorite.tooltip = sp
    End Sub

    Private Sub brdImgFavorite_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        Dim brd As Border = sender
        ' Dims the border almost at once on enter; MouseLeave restores full opacity more slowly,
        ' over 0.3 seconds.
        Dim AniOpacity = New Animation.DoubleAnimation(0.75, TimeSpan.FromSeconds(0.01))
        brd.BeginAnimation(OpacityProperty, AniOpacity)
    End Sub
    Private Sub brdImgFavorite_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        Dim brd As Border = sender
        Dim AniOpacity = New Animation.DoubleAnimation(1, TimeSpan.FromSeconds(0.3))
        brd.BeginAnimation(OpacityProperty, AniOpacity)
    End Sub

    Private Sub brdImgFavorite_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If e.ClickCount = 1 Then
            Dim strPageName As String = "mti_Media"
            ' Looks up the media tab among the logical children of the page registered for the
            ' active object, then finds its index in the parent tab control and selects that
            ' index; both loops stop at the first name match.
            For Each mtiFound In FindLogicalChildren(Of MetroTabItem)(DicMainPages(lngActDBObjectID))
                If mtiFound.Name = strPageName Then
                    Dim mtc As Object = mtiFound.parent
                    For intLoop = 0 To mtc.Items.Count - 1
                        If mtc.Items(intLoop).name = strPageName Then
                            mtc.SelectedIndex = intLoop
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
        ElseIf e.ClickCount >= 2 Then
            If Len(strActSource) > 0 Then
                ' The path is wrapped in double quotes so Explorer receives it as one argument
                ' even when it contains spaces.
                Dim arg As String = """" & strActSource & """"
                Process.Start("explorer", arg)
            End If
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Me 'For Toolip!
        SetTooltip()
    End Sub

    Public Async Sub SetImage(ID As Long, AreaID As Long, Optional strID As String = "", Optional BorderBrush As SolidColorBrush = Nothing)
        ResetImage()
        Dim SQLSelect As String = ""
        Dim strFullPath As String = ""
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Nothing is queried when ID is zero and strID is empty; ID 0 switches to the
            ' string-ID query, which passes strID as a parameter, while ID and AreaID are numbers
            ' concatenated into the text.
            If ID <> 0 Or Len(strID) > 0 Then
                If ID = 0 Then
                    ' The stored path is rebased: everything from '\KE\' onward, up to 300
                    ' characters, is appended to the smallest Backendpfad value in
                    ' tblDinobClientActual.
                    SQLSelect = "SELECT CONCAT(BE.Backendpfad,SUBSTRING(tblDragAndDrop.FullPath, CHARINDEX('\KE\',tblDragAndDrop.FullPath),300)) AS FilePath
                    FROM tblDragAndDrop
                    Cross Join (SELECT MIN(tblDinobClientActual.Backendpfad) AS Backendpfad FROM dbo.tblDinobClientActual) AS BE
                    WHERE StrID=@StrID AND AreaID=" & AreaID & " AND isReference=1"
                Else
                    SQLSelect = "SELECT CONCAT(BE.Backendpfad,SUBSTRING(tblDragAndDrop.FullPath, CHARINDEX('\KE\',tblDragAndDrop.FullPath),300)) AS FilePath
                    FROM tblDragAndDrop
                    Cross Join (SELECT MIN(tblDinobClientActual.Backendpfad) AS Backendpfad FROM dbo.tblDinobClientActual) AS BE
                    WHERE ID=" & ID & " AND AreaID=" & AreaID & " AND isReference=1"
                End If
                Using comm As New SqlClient.SqlCommand(SQLSelect, conn)
                    If ID = 0 Then
                        comm.Parameters.AddWithValue("@StrID", strID)
                    End If
                    Dim reader = Await comm.ExecuteReaderAsync()
                    If Await reader.ReadAsync() Then
                        strFullPath = Functions.Nz(reader("FilePath"), Nothing)
                    End If
                End Using
            End If
            ' Leaving here when no path was found also skips the border-brush assignment at the
            ' end, so the border keeps its previous brush.
            If Len(strFullPath) = 0 Then
                Exit Sub
            End If
            If Len(strFullPath) > 0 Then
                ' The placeholder source is cleared because the picture is drawn as the border
                ' background, filling it with UniformToFill cropping.
                ImgFavorite.Source = Nothing
                Dim imgActual = New Controls.Image With {.Source = SafeImageFromFile(strFullPath)}
                Dim ImageBrush = New ImageBrush(imgActual.Source) With {.Stretch = Stretch.UniformToFill}
                brdImgFavorite.Background = ImageBrush
                strActSource = strFullPath
            End If
        End Using
        If IsNothing(BorderBrush) Then
            brdImgFavorite.BorderBrush = clsThememanager.BorderLine_GrayLight
        Else
            brdImgFavorite.BorderBrush = BorderBrush
        End If
    End Sub

End Class
