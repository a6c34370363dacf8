' Code-behind for a user control whose bordered tiles act as navigation buttons. Hovering fades a
' tile's background between the white theme resource and a light blue. Clicking a tile selects the
' matching tab in the tab control of the page stored under lngActDBObjectID. Each hover event
' builds a fresh brush, so leaving mid-fade restarts from the fixed light blue.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Public Class UC_DetLeistungserfassung_Mobile

    Private Sub Border_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim brd As Border = sender

        Dim newBrush = New SolidColorBrush()

        Dim a As ColorAnimation
        a = New ColorAnimation() With {
        .Duration = New Duration(TimeSpan.FromSeconds(0.1)),
        .AutoReverse = False,
        .From = FindResource("Color_ConstantWhite"),
        .To = clsThememanager.Color_Default_Blue_Light3
        }

        ' Entering fades in 0.1 s, while leaving takes 0.15 s.
        newBrush.BeginAnimation(SolidColorBrush.ColorProperty, a)

        brd.Background = newBrush
    End Sub

    Private Sub Border_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim brd As Border = sender

        Dim newBrush = New SolidColorBrush()

        Dim a As ColorAnimation
        a = New ColorAnimation() With {
        .Duration = New Duration(TimeSpan.FromSeconds(0.15)),
        .AutoReverse = False,
        .From = clsThememanager.Color_Default_Blue_Light3,
        .To = FindResource("Color_ConstantWhite")
        }

        newBrush.BeginAnimation(SolidColorBrush.ColorProperty, a)

        brd.Background = newBrush
    End Sub

    Private Sub Border_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

        Dim tc As MahApps.Metro.Controls.MetroAnimatedTabControl = DicMainPages(lngActDBObjectID).GetMTC

        ' The match uses the sender's Name through late binding, so a border with any other name
        ' leaves the tab unchanged. Indexes 0 to 4 must follow the tab order.
        Select Case sender.name
            Case "brd_Haupt"
                tc.SelectedIndex = 0
            Case "brd_Personal"
                tc.SelectedIndex = 1
            Case "brd_Fahrzeuge"
                tc.SelectedIndex = 2
            Case "brd_Fremd"
                tc.SelectedIndex = 3
            Case "brd_Material"
                tc.SelectedIndex = 4
        End Select
    End Sub
End Class
