' Builds WPF controls in code for screens laid out at runtime. Each factory takes text, name, tag,
' brushes, size, font size and margin, applies a shared look, and returns the new control without
' adding it to any parent. A Height or Width of zero or below leaves that dimension at WPF's
' automatic sizing. Text boxes and combo boxes also get MahApps focus-border and clear-button
' settings. Combo boxes are wired to the handlers below, which change font, border and drop-down
' state as focus moves and the list opens and closes, reaching the control through late-bound
' calls on sender.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports Colors = cyneren.base.Colors

Module ModCreateObjects
    ''' <summary>
    ''' Delegate with the same signature as a WPF key event handler, declared in the module so it
    ''' can be referred to as ModCreateObjects.KeyEventHandler.
    ''' </summary>
    Public Delegate Sub KeyEventHandler(ByVal sender As Object,
                                           ByVal e As System.Windows.Input.KeyEventArgs)

    ''' <summary>
    ''' Funktion zur Erstellung eines Buttons
    ''' </summary>
    ''' <returns>Gibt einen Button zurück</returns>
    Public Function CreateNewButton(ByVal Content As String, ByVal Name As String, ByVal Tag As String, ByVal Background As Brush, ByVal Foreground As Brush, ByVal Height As Double, ByVal Width As Double, ByVal Fontsize As Double, ByVal Margin As Thickness) As Button
        Dim B As New Button 'Button wird neu erstellt
        With B
            .Background = Background
            .Foreground = Foreground

            ' Only positive sizes are applied, so passing 0 keeps the default NaN and the button
            ' sizes to its content and layout; the same rule is used in every factory here.
            If Height > 0 Then
                .Height = Height
            End If

            If Width > 0 Then
                .Width = Width
            End If

            .FontFamily = New FontFamily("Segoe UI")
            .FontSize = Fontsize
            .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
            .VerticalContentAlignment = System.Windows.VerticalAlignment.Center
            ' With Focusable off, clicking the button doesn't take keyboard focus away from
            ' whatever control currently holds it.
            .Focusable = False
            .Content = Content
            .Name = Name
            .Tag = Tag
            .Margin = Margin

        End With
        CreateNewButton = B

    End Function


    ''' <summary>
    ''' Erstellung eines Toggle Switches
    ''' </summary>
    ''' <returns>Gibt einen ToggleButton zurück</returns>
    Public Function CreateNewToggleSwitchButton(ByVal Content As String, ByVal Name As String, ByVal Tag As String, ByVal Background As Brush, ByVal Foreground As Brush, ByVal Height As Double, ByVal Width As Double, ByVal Fontsize As Double, ByVal Margin As Thickness) As ToggleButton
        Dim B As New ToggleButton 'Button wird neu erstellt
        With B
            .Background = Background
            .Foreground = Foreground

            If Height > 0 Then
                .Height = Height
            End If

            If Width > 0 Then
                .Width = Width
            End If

            .FontFamily = New FontFamily("Segoe UI Light")

            ' WPF rejects a FontSize of zero, so 0 is raised to 1 here. The other factories pass
            ' Fontsize through unchanged.
            If Fontsize = 0 Then
                Fontsize = 1
            End If

            .FontSize = Fontsize
            .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
            .VerticalContentAlignment = System.Windows.VerticalAlignment.Center
            .Focusable = False
            .Name = Name
            .Tag = Tag
            .Margin = Margin

            ' Content sets the checked state and is not shown on the button: "Wahr" checks it,
            ' "Falsch" unchecks it, and any other string leaves IsChecked at its default.
            If Content = "Wahr" Then
                .IsChecked = True
            ElseIf Content = "Falsch" Then
                .IsChecked = False
            End If
        End With
        CreateNewToggleSwitchButton = B
    End Function

    ''' <summary>
    ''' Funktion zur Erstellung einer TextBox
    ''' </summary>
    ''' <returns>Gibt eine TextBox zurück</returns>
    Public Function CreateNewTextbox(ByVal Content As String, ByVal Name As String, ByVal Tag As String, ByVal Background As Brush, ByVal Foreground As Brush, ByVal Height As Double, ByVal Width As Double, ByVal Fontsize As Double, ByVal Margin As Thickness) As TextBox
        Dim TB As New TextBox 'TextBox wird neu erstellt
        With TB
            .Background = Background
            .Foreground = Foreground
            .BorderBrush = Foreground
            ' The Margin argument becomes the border thickness here; the TextBox itself gets no
            ' outer margin from this function.
            .BorderThickness = Margin

            ' Text boxes tagged "Platzhalter" skip the blue focus border, the clear button and the
            ' GotFocus handler, so they keep their plain look when focused.
            If Tag <> "Platzhalter" Then
                ' Colors is the cyneren.base.Colors alias, not System.Windows.Media.Colors.
                .SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, Colors.Default_Blue)
            End If

            .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
            .VerticalContentAlignment = System.Windows.VerticalAlignment.Center
            .TextWrapping = System.Windows.TextWrapping.Wrap
            If Height > 0 Then
                .Height = Height
            End If
            If Width > 0 Then
                .Width = Width
            End If
            .FontFamily = New FontFamily("Segoe UI Semibold")
            .FontSize = Fontsize
            .Text = Content
            .Name = Name
            .Tag = Tag

            If Tag <> "Platzhalter" Then
                .SetValue(MahApps.Metro.Controls.TextBoxHelper.ClearTextButtonProperty, True)
                ' The handler sets the border to two units on focus; nothing in this module sets
                ' it back for text boxes.
                AddHandler .GotFocus, AddressOf TbNewGotFocus
            End If
        End With
        CreateNewTextbox = TB
    End Function

    ''' <summary>
    ''' Funktion zur Erstellung einer Textblock
    ''' </summary>
    ''' <returns>Gibt einen Textblock zurück</returns>
    Public Function CreateNewTextblock(ByVal Text As String, ByVal Name As String, ByVal Tag As String, ByVal Background As Brush, ByVal Foreground As Brush, ByVal Height As Double, ByVal Width As Double, ByVal Fontsize As Double, ByVal Margin As Thickness) As TextBlock
        Dim TB As New TextBlock 'TextBlock wird neu erstellt
        With TB
            .Background = Background
            .Foreground = Foreground
            .TextAlignment = TextAlignment.Center
            .TextWrapping = TextWrapping.Wrap
            If Height > 0 Then
                .Height = Height
            End If

            If Width > 0 Then
                .Width = Width
            End If

            .FontFamily = New FontFamily("Segoe UI")
            .FontSize = Fontsize
            .Margin = Margin
            ' Because wrapping is on, the ellipsis only appears when a fixed Height cuts off the
            ' last visible line.
            .TextTrimming = TextTrimming.CharacterEllipsis
            .TextWrapping = TextWrapping.Wrap
            .Text = Text
            .Name = Name
            .Tag = Tag
        End With
        CreateNewTextblock = TB
    End Function

    ''' <summary>
    ''' Eventhandler zur Veränderung des Design
    ''' </summary>
    Public Sub TbNewGotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Late binding resolves borderthickness at run time, so this only works when sender is a
        ' control that has that property.
        sender.borderthickness = New Thickness(2)
    End Sub

    ''' <summary>
    ''' Funktion zur Erstellung einer Combobox
    ''' </summary>
    ''' <returns>Gibt eine Combobox zurück</returns>
    Public Function CreateNewCombobox(ByVal Content As String, ByVal Name As String, ByVal Tag As String, ByVal Itemsource As String, ByVal Displaymember As String, ByVal Background As Brush, ByVal Foreground As Brush, ByVal Height As Double, ByVal Width As Double, ByVal Fontsize As Double, ByVal Margin As Thickness) As ComboBox

        Dim TB As New ComboBox
        With TB
            .Background = Background
            .Foreground = Foreground
            .BorderBrush = Foreground
            ' As with the text box, Margin is used as the border thickness and not as the outer
            ' margin.
            .BorderThickness = Margin

            .SetValue(MahApps.Metro.Controls.ControlsHelper.FocusBorderBrushProperty, Colors.Default_Blue)

            If Height > 0 Then .Height = Height
            If Width > 0 Then .Width = Width

            .IsTextSearchEnabled = False
            .IsTextSearchCaseSensitive = True
            .VerticalContentAlignment = System.Windows.VerticalAlignment.Center
            .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
            .FontFamily = New FontFamily("Segoe UI Semibold")
            .FontSize = Fontsize
            ' With IsEditable on, the user can type free text, and Content is placed into that
            ' text further down.
            .IsEditable = True

            ' Appending vbNullString makes Nothing count as an empty string. Any non-empty
            ' Itemsource binds the list to the default view of a new DataTable, and items are
            ' shown through the Displaymember column path.
            If Len(Itemsource & vbNullString) > 0 Then
                Dim X As New DataTable
                .ItemsSource = X.DefaultView
                .DisplayMemberPath = Displaymember
            End If

            .Name = Name
            .Text = Content
            .Tag = Tag

            ' The clear button starts visible only when initial text is present. The
            ' DropDownClosed handler later repeats the same check against the current text.
            If Len(Content & vbNullString) > 0 Then
                .SetValue(MahApps.Metro.Controls.TextBoxHelper.ClearTextButtonProperty, True)
            Else
                .SetValue(MahApps.Metro.Controls.TextBoxHelper.ClearTextButtonProperty, False)
            End If
        End With

        CreateNewCombobox = TB

        ' The handlers are attached to each new combo box. They work together: GotFocus opens the
        ' list, Opened enlarges the font, Closed restores it, and LostFocus resets the border.
        AddHandler TB.DropDownOpened, AddressOf cboNewDropDownOpened
        AddHandler TB.DropDownClosed, AddressOf cboNewDropDownClosed
        AddHandler TB.GotFocus, AddressOf cboNewGotFocus
        AddHandler TB.LostFocus, AddressOf cboNewLostFocus
        AddHandler TB.PreviewMouseDown, AddressOf cboNewDropDown

    End Function


    ''' <summary>
    ''' Eventhandler zur Veränderung des Designs wenn das Dropdown offen ist
    ''' </summary>
    Public Sub cboNewDropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' While the list is open, the control switches to a 25-point regular font, which also
        ' enlarges the item rows.
        sender.FontFamily = New FontFamily("Segoe UI")
        sender.fontsize = 25
    End Sub

    Public Sub cboNewDropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The closed-state font is fixed at 14 Semibold, not the size given to CreateNewCombobox.
        ' A box created with Fontsize 18 shows 14 after its first open and close.
        sender.FontFamily = New FontFamily("Segoe UI Semibold")
        sender.fontsize = 14

        ' The clear button is shown only when text is present after the user picks or types, so an
        ' empty box shows no clear button.
        If Len(sender.text & vbNullString) > 0 Then
            sender.SetValue(MahApps.Metro.Controls.TextBoxHelper.ClearTextButtonProperty, True)
        Else
            sender.SetValue(MahApps.Metro.Controls.TextBoxHelper.ClearTextButtonProperty, False)
        End If
    End Sub

    Public Sub cboNewGotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        sender.borderthickness = New Thickness(2)
        ' Focusing the combo box, including by Tab, opens its list at once and thickens the border
        ' to two units.
        sender.IsDropDownOpen = True
    End Sub

    Public Sub cboNewLostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim CB As ComboBox = sender
        ' Both outcomes put the border back to one unit in Default_Black, undoing the two-unit
        ' focus border from cboNewGotFocus.
        If CB.SelectedIndex = -1 And Len(CB.Text & vbNullString) > 1 Then
            sender.borderbrush = Colors.Default_Black
            sender.borderthickness = New Thickness(1)
        Else
            sender.borderbrush = Colors.Default_Black
            sender.borderthickness = New Thickness(1)
        End If
    End Sub

    Public Sub cboNewDropDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim CB As ComboBox = sender
        ' The list opens only when the clicked element has an empty Name, so named parts of the
        ' template keep their own click behaviour. OriginalSource must be a FrameworkElement, or
        ' DirectCast throws.
        If Len(DirectCast(e.OriginalSource, FrameworkElement).Name & vbNullString) = 0 Then
            CB.IsDropDownOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Funktion zur Erstellung eines Labels
    ''' </summary>
    ''' <returns>Gibt ein Label zurück</returns>
    Public Function CreateNewLabel(ByVal Content As String, ByVal Name As String, ByVal Tag As String, ByVal Background As Brush, ByVal Foreground As Brush, ByVal Height As Double, ByVal Width As Double, ByVal Fontsize As Double, ByVal Margin As Thickness) As Label
        Dim B As New Label 'Label wird neu erstellt
        With B
            .Content = Content
            .Background = Background
            .Foreground = Foreground
            ' The label is centred inside its parent as well as its content being centred inside
            ' the label.
            .HorizontalAlignment = HorizontalAlignment.Center
            .VerticalAlignment = VerticalAlignment.Center
            .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
            .VerticalContentAlignment = System.Windows.VerticalAlignment.Center

            If Height > 0 Then
                .Height = Height
            End If

            If Width > 0 Then
                .Width = Width
            End If

            .Tag = Tag
            .Name = Name
            .Margin = Margin
            .FontFamily = New FontFamily("Segoe UI")
            .FontSize = Fontsize
        End With
        CreateNewLabel = B
    End Function

    ''' <summary>
    ''' Funktion zur Erstellung eines Stackpanels
    ''' </summary>
    ''' <returns>Gibt ein Stackpanel zurück</returns>
    Public Function CreateNewStackpanel(ByVal Name As String, ByVal Tag As String, ByVal Background As Brush, ByVal Height As Double, ByVal Width As Double) As StackPanel
        Dim SP As New StackPanel 'Stackpanel wird neu erstellt
        With SP
            .Background = Background
            .Name = Name
            .Tag = Tag
            If Height > 0 Then
                .Height = Height
            End If
            If Width > 0 Then
                .Width = Width
            End If
        End With
        CreateNewStackpanel = SP
    End Function

    ''' <summary>
    ''' Funktion zur Erstellung eines Rahmens
    ''' </summary>
    ''' <returns>Gibt einen Rahmen zurück</returns>
    Public Function CreateNewBorder(ByVal Name As String, ByVal Background As SolidColorBrush, ByVal Borderbrush As Brush, ByVal BorderThickness As Thickness, ByVal CornerRadius As CornerRadius, ByVal Height As Double, ByVal Width As Double, ByVal Margin As Thickness) As Border
        Dim BD As New Border
        With BD

            .Background = Background

            If Height > 0 Then
                .Height = Height
            End If
            If Width > 0 Then
                .Width = Width
            End If

            Try
                ' Spaces are removed so a name such as "Main Panel" becomes "MainPanel". If WPF
                ' still rejects the name, the exception is caught, the Border stays unnamed, and
                ' the remaining properties are still set.
                .Name = Replace(Name, " ", "")
            Catch ex As Exception

            End Try
            .Margin = Margin
            .BorderBrush = Borderbrush
            .BorderThickness = BorderThickness
            .CornerRadius = CornerRadius
        End With
        CreateNewBorder = BD
    End Function

    ''' <summary>
    ''' Funktion zur Erstellung einer Imagebrush
    ''' </summary>
    ''' <returns>Gibt eine Imagebrush zurück</returns>
    Public Function CreateNewImageBrush(ByVal ImgSource As BitmapImage, ByVal stretch As Stretch) As ImageBrush
        ' Callers pick the Stretch mode; for example, Uniform keeps the bitmap's aspect ratio when
        ' the brush fills a larger area.
        Dim IB As New ImageBrush 'ImageBrush wird neu erstellt
        With IB
            .ImageSource = ImgSource
            .Stretch = stretch
        End With
        CreateNewImageBrush = IB
    End Function
End Module
