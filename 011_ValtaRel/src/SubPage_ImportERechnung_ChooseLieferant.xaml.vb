' A page that lets the user pick one record and hands its ID back through ReturnedValue. The ID
' can be picked from the grid built into UCFlexiMini or from an element in SP_Elements chosen
' through its edit menu item. Both routes write the shared lngActID, which BtnSave_Click then
' reads. Text typed into the search box is held back by a timer and then filters the visible
' SP_Elements children. Both saving and aborting close the window held in MainSubWindow_Global.
Imports System.Windows.Threading

Public Class SubPage_ImportERechnung_ChooseLieferant


    ''' <summary>
    ''' Stays 0 until a row or element is chosen, and while it is 0 DG_SelectionChanged keeps the
    ''' save button disabled.
    ''' </summary>
    Private lngActID As Long
    Private lngInvoiceXMLID As Long
    Private strRechnung As String
    Private strRechnungsPath As String

    Private TxtSearch As TextBox
    Private TimerSearchFlexiFields As New DispatcherTimer

    Private DGFlexiMini As DataGrid

    '##############################################################################################################################################################################################################################################################

    Private _returnValue As New List(Of String)
    ''' <summary>
    ''' After the window closes the caller reads this list: Nothing means aborted, otherwise it
    ''' holds the chosen ID as a string.
    ''' </summary>
    Public Property ReturnedValue() As List(Of String)
        Get
            Return _returnValue
        End Get
        Set(ByVal value As List(Of String))
            _returnValue = value
        End Set
    End Property

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Expects the search control's content to be a panel whose first child is a TextBox, or
        ' the cast throws.
        TxtSearch = CType(UC_Search.Content.children(0), TextBox)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
        ' Deferring through the dispatcher lets the page finish initializing before the grid is
        ' built.
        Dispatcher.InvokeAsync(Sub() LoadElements())
    End Sub

    Private Sub LoadElements()
        'Build DG
        UCFlexiMini.BuildGrid_Mini(44, Nothing, False)
        DGFlexiMini = UCFlexiMini.DGMain
        AddHandler DGFlexiMini.SelectionChanged, AddressOf DG_SelectionChanged
    End Sub

    Private Sub DG_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If IsNothing(DGFlexiMini) = False Then
            If DGFlexiMini.SelectedItems.Count > 0 Then
                ' With no selected row, lngActID keeps its previous value.
                lngActID = DGFlexiMini.SelectedItem("ID")
            End If
        End If
        If lngActID > 0 Then
            'Btn Save enable
            btnSave.IsEnabled = True
        Else
            btnSave.IsEnabled = False
        End If
    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ReturnedValue = Nothing
        DirectCast(MainSubWindow_Global, Window).Close()
    End Sub

    Private Sub Page_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        ' Enter only triggers saving when a valid ID has already enabled the button.
        If e.Key.ToString = "Return" Then
            If btnSave.IsEnabled Then
                BtnSave_Click(sender, e)
            End If
        End If
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        'Timer starten
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        ' Every keystroke stops the old timer and starts a new one, so only the last one fires:
        ' typing "abc" quickly runs Search once, one second after "c". Clearing the box uses a
        ' zero interval so all elements reappear at once.
        If Len(TxtSearch.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 0)}
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {.Tag = sender, .Interval = New TimeSpan(0, 0, 1)}
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields

    End Sub

    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stopping keeps one tick from repeating the search.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()
        Search()
    End Sub

    Private Sub Search()
        If IsNothing(TxtSearch) = False Then
            For Each oUC_FF As UC_ElementAssigned In SP_Elements.Children
                'Search in elements
                If InStr(oUC_FF.UC_Title.ToLower, TxtSearch.Text.ToLower) > 0 Or InStr(oUC_FF.UC_SubTitle.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    ' 0 is Visibility.Visible.
                    oUC_FF.Visibility = 0
                Else
                    oUC_FF.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    Private Async Sub MI_Open_Click(sender As Object, e As RoutedEventArgs)
        Dim strPath As String = sender.Tag.ToString
        ' The path comes from the menu item's Tag and is quoted so paths with spaces stay one
        ' argument.
        Process.Start("explorer.exe", """" & strPath & """")
    End Sub


    Private Async Sub MI_Edit_Click(sender As Object, e As RoutedEventArgs)
        btnSave.IsEnabled = True
        For Each oUC As UC_ElementAssigned In SP_Elements.Children
            ' Only the element whose Tag matches the clicked menu item is highlighted and becomes
            ' the chosen ID; all others are reset to the default look.
            If oUC.Tag = sender.tag Then
                oUC.UC_IsLeftHinweisBorderVisibility = Visibility.Visible
                oUC.UC_TitleForeground = clsThememanager.Default_Blue
                lngActID = sender.tag
            Else
                oUC.UC_IsLeftHinweisBorderVisibility = Visibility.Collapsed
                oUC.UC_TitleForeground = clsThememanager.Default_Black
            End If
        Next
    End Sub

#Region "Save, Abort, Copy, etc..."

    'Save
    Private Async Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        ' The Long is converted implicitly to a string when it is added.
        Me._returnValue.Add(lngActID)
        Me.ReturnedValue = Me.ReturnedValue

        'Close Blue Edge
        DirectCast(MainSubWindow_Global, Window).Close()
    End Sub

#End Region

End Class
