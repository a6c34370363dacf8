' Highlights Border elements on hover and switches tabs on click. Entering animates a new
' background brush from the white resource color to the theme's light blue, and leaving animates
' it back; a mouse down maps the Border's name to a tab index in the tab control of the page
' stored under the current object ID.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class UC_DetLeistungserfassung
    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)
        ' Plays once over 0.1 seconds; the light blue stays until MouseLeave assigns another
        ' brush.
        Dim onlyRed = New System.Windows.Media.Animation.ColorAnimation() With {
            .Duration = New Duration(TimeSpan.FromSeconds(0.1)),
            .AutoReverse = False,
            .From = FindResource("Color_ConstantWhite"),
            .To = clsThememanager.Color_Default_Blue_Light3
        }

        Dim c As Border = sender
        Dim myBrush As New SolidColorBrush()


        ' Each event gets its own brush, so no earlier animation keeps driving the visible
        ' background.
        myBrush.BeginAnimation(SolidColorBrush.ColorProperty, onlyRed)
        c.Background = myBrush
    End Sub

    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)
        Dim onlyRed = New System.Windows.Media.Animation.ColorAnimation() With {
            .Duration = New Duration(TimeSpan.FromSeconds(0.15)),
            .AutoReverse = False,
            .From = clsThememanager.Color_Default_Blue_Light3,
            .To = FindResource("Color_ConstantWhite")
        }

        Dim c As Border = sender
        Dim myBrush As New SolidColorBrush()


        myBrush.BeginAnimation(SolidColorBrush.ColorProperty, onlyRed)
        c.Background = myBrush
    End Sub

    Private Sub Border_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim mtc As MahApps.Metro.Controls.MetroAnimatedTabControl = Mod_Funktionen.DicMainPages(Mod_Funktionen.lngActDBObjectID).GetMTC

        ' A name not listed matches no case and leaves the selected tab unchanged.
        Select Case sender.name
            Case "brd_Haupt" : mtc.SelectedIndex = 0
            Case "brd_Personal" : mtc.SelectedIndex = 1
            Case "brd_Fahrzeuge" : mtc.SelectedIndex = 2
            Case "brd_Fremd" : mtc.SelectedIndex = 3
            Case "brd_Material" : mtc.SelectedIndex = 4
        End Select


    End Sub

End Class
