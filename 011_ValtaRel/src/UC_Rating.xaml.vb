' Builds a star-rating form for the current module, with one row of stars per rating category, and
' saves the chosen ratings as a row in tblFieldValue. Page_Initialized creates the rows and seeds
' DicRatingStars with a default of 1 per category. Image_MouseDown colors and locks the stars of
' one row and writes that row's value into DicRatingStars, while the hover handlers recolor only
' stars that are not locked. Button_Click serializes DicRatingStars and inserts it; Abort asks the
' user and inserts an empty rating only on a negative answer. Both end by calling SwitchLockScreen
' with this control's path.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports cyneren.base

Public Class UC_Rating
    ''' <summary>
    ''' Liste der fixierten Images
    ''' </summary>
    Dim lstLockedImages As New List(Of System.Windows.Controls.Image)

    ''' <summary>
    ''' Liste der Bewertungsbereiche
    ''' </summary>
    Dim lstRatingKategorien As List(Of String)
    ''' <summary>
    ''' Maps each category name to its current rating, which is the clicked star index plus one, so
    ''' values run from 1 to 6; Button_Click serializes exactly this content.
    ''' </summary>
    Dim DicRatingStars As Dictionary(Of String, Byte)


    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        TeBloModul.Text = "'" & strActModul & "'"
        lstRatingKategorien = New List(Of String)
        lstRatingKategorien.Add("Bedienbarkeit")
        lstRatingKategorien.Add("Darstellung")
        lstRatingKategorien.Add("Übersichtlichkeit")
        lstRatingKategorien.Add("Filtermöglichkeiten")
        lstRatingKategorien.Add("Auswertemöglichkeiten")


        DicRatingStars = New Dictionary(Of String, Byte)

        SPRating.Children.Clear()

        ' Each category becomes one horizontal row inside SPRating, built in list order.
        For i1 = 0 To lstRatingKategorien.Count - 1

            Dim sp = New StackPanel
            sp.Orientation = Orientation.Horizontal
            sp.Margin = New Thickness(0, 0, 0, 10)

            ' Six images per row with indexes 0 to 5; the label TextBlock is added first, so image
            ' i2 is child i2 + 1 of the row.
            For i2 = 0 To 5
                If i2 = 0 Then
                    Dim te = New TextBlock
                    te.Text = lstRatingKategorien(i1)
                    te.VerticalAlignment = VerticalAlignment.Center
                    te.FontSize = 16
                    te.Width = 175
                    te.FontWeight = FontWeights.SemiBold
                    te.Foreground = clsThememanager.Default_Black
                    te.Margin = New Thickness(0, 0, 10, 0)
                    sp.Children.Add(te)
                End If
                Dim img As System.Windows.Controls.Image
                ' Star 0 starts yellow and gets no hover handlers, so every row always shows at
                ' least one yellow star and the lowest rating is 1.
                If i2 = 0 Then
                    img = New System.Windows.Controls.Image
                    ' The tag "Category|index" is the only link from a clicked image back to its
                    ' row and position; Image_MouseDown splits it at the pipe.
                    img.Tag = lstRatingKategorien(i1) & "|" & i2
                    img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstaryellow_32px.png"))
                    img.Margin = New Thickness(5)
                    img.Height = 30
                    img.Width = 30
                    img.HorizontalAlignment = HorizontalAlignment.Stretch
                    img.Stretch = Stretch.Uniform

                    AddHandler img.MouseDown, AddressOf Image_MouseDown
                Else
                    img = New System.Windows.Controls.Image
                    img.Tag = lstRatingKategorien(i1) & "|" & i2
                    img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstargray_32px.png"))
                    img.Margin = New Thickness(5)
                    img.Height = 30
                    img.Width = 30
                    img.HorizontalAlignment = HorizontalAlignment.Stretch
                    img.Stretch = Stretch.Uniform

                    AddHandler img.MouseEnter, AddressOf Image_MouseEnter
                    AddHandler img.MouseLeave, AddressOf Image_MouseLeave
                    AddHandler img.MouseDown, AddressOf Image_MouseDown
                End If

                ' Only the first image of a row passes this check, so each category starts with
                ' the value 1 (index 0 plus one).
                If Not DicRatingStars.ContainsKey(lstRatingKategorien(i1)) Then
                    DicRatingStars.Add(lstRatingKategorien(i1), i2 + 1)
                End If

                sp.Children.Add(img)
            Next

            SPRating.Children.Add(sp)

        Next
    End Sub

    Private Sub Image_MouseDown(sender As Object, e As MouseEventArgs)
        ' Unlocks every star of the clicked row first, so a new click replaces the row's earlier
        ' selection instead of adding to it.
        lstLockedImages.RemoveAll(Function(x) x.Parent Is DirectCast(sender, System.Windows.Controls.Image).Parent)
        Dim strKategorie = Split(sender.tag, "|")(0)
        Dim lngStars As Byte = Split(sender.tag, "|")(1)
        Dim sp As StackPanel = sender.parent

        For i1 = 0 To sp.Children.Count - 1
            ' Skips the label TextBlock, which has no tag to split.
            If sp.Children(i1).GetType.Name = "Image" Then
                Dim img As System.Windows.Controls.Image = sp.Children(i1)
                'SetColor
                If CByte(Split(img.Tag, "|")(1)) <= lngStars Then
                    img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstaryellow_32px.png"))

                    If Not lstLockedImages.Contains(sender) Then
                        lstLockedImages.Add(img)
                    Else
                        lstLockedImages.Remove(img)
                    End If
                Else
                    img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstargray_32px.png"))
                    If lstLockedImages.Contains(sender) Then
                        lstLockedImages.Remove(img)
                    End If
                End If
            End If
        Next

        ' Removing before adding keeps one entry per category; in the example above, the stored
        ' value is 4.
        If DicRatingStars.ContainsKey(strKategorie) Then
            DicRatingStars.Remove(strKategorie)
        End If
        DicRatingStars.Add(strKategorie, lngStars + 1)

    End Sub

    ''' <summary>
    ''' Unlocked stars preview yellow while hovered; locked stars keep the color set by the last
    ''' click.
    ''' </summary>
    Private Sub Image_MouseEnter(sender As Object, e As MouseEventArgs)
        If lstLockedImages.Contains(sender) Then Exit Sub

        DirectCast(sender, System.Windows.Controls.Image).Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstaryellow_32px.png"))
    End Sub

    ''' <summary>
    ''' Returns an unlocked star to gray, undoing the preview from Image_MouseEnter.
    ''' </summary>
    Private Sub Image_MouseLeave(sender As Object, e As MouseEventArgs)
        If lstLockedImages.Contains(sender) Then Exit Sub

        DirectCast(sender, System.Windows.Controls.Image).Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/ratingstargray_32px.png"))
    End Sub

    ''' <summary>
    ''' Categories the user never clicked are sent with their default of 1.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        Dim strOut As String = ""
        ' Produces text such as "Bedienbarkeit=4|Darstellung=1", one name=value pair per
        ' dictionary entry joined by pipes.
        For i1 = 0 To DicRatingStars.Count - 1
            If i1 = 0 Then
                strOut = DicRatingStars.Keys(i1) & "=" & DicRatingStars.Values(i1)
            Else
                strOut = strOut & "|" & DicRatingStars.Keys(i1) & "=" & DicRatingStars.Values(i1)
            End If
        Next

        Using connDB = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            ' Values are inserted as written, so text values carry their own single quotes while
            ' the user and client IDs are passed unquoted.
            Dim dicFields As New Dictionary(Of String, String)
            dicFields.Add("FieldValue", "'" & strOut & "'")
            dicFields.Add("FieldIdentity", lngActUserID)
            dicFields.Add("Group", "'Modulbewertung'")
            dicFields.Add("ClientID", lngActClientID)
            dicFields.Add("SecondFieldValue", "'" & Now.ToString & "'")
            dicFields.Add("ThirdFieldValue", "'" & lngActDBObjectID & "'")
            ' Takes the text of the first child of UC_Beschreibung's content and doubles its
            ' single quotes so it stays inside the quoted literal.
            dicFields.Add("fourthFieldValue", "'" & Replace(CStr(UC_Beschreibung.Content.children(0).text), "'", "''") & "'")
            SQL.InsertInto("tblFieldValue", dicFields, connDB)
        End Using

        'LockScreen
        SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_Rating.xaml", False)
    End Sub

    ''' <summary>
    ''' Awaits a yes/no prompt that asks whether the user wants to be asked for a rating again
    ''' later.
    ''' </summary>
    Private Async Sub Abort(sender As Object, e As RoutedEventArgs)

        Dim result = Await ShowMessageBox(CurrentWindow, "Keine Bewertung abgegeben", "Möchten Sie später noch einmal nach Ihrer Meinung gefragt werden?", "Ja", "Nein", "", "", 0)

        ' A row is written only when the prompt returns False; it has an empty FieldValue but the
        ' same other fields as Button_Click. A True answer writes nothing, and SwitchLockScreen is
        ' called in both cases.
        If Not result Then
            Using connDB = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                Dim dicFields As New Dictionary(Of String, String)
                dicFields.Add("FieldValue", "''")
                dicFields.Add("FieldIdentity", lngActUserID)
                dicFields.Add("Group", "'Modulbewertung'")
                dicFields.Add("ClientID", lngActClientID)
                dicFields.Add("SecondFieldValue", "'" & Now.ToString & "'")
                dicFields.Add("ThirdFieldValue", "'" & lngActDBObjectID & "'")
                dicFields.Add("fourthFieldValue", "'" & Replace(CStr(UC_Beschreibung.Content.children(0).text), "'", "''") & "'")
                SQL.InsertInto("tblFieldValue", dicFields, connDB)
            End Using
        End If

        'LockScreen
        SwitchLockScreen(strActModul, "/ValtaRel;component/UserControls/Allgemein/UC_Rating.xaml", False)
    End Sub
End Class
