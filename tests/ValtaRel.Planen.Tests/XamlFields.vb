' The named controls that WPF generates from each page's XAML (011's obj/*.g.vb), typed with the stand-ins; XamlStandIn
' creates them from the XAML file when the page is constructed.

Partial Public Class UC_PlanerGrid
    ''' <summary>
    ''' Load receives the control itself and the name of its XAML file. The fields below are Friend
    ''' so that tests in this assembly can read them, as ZeiterfassungTests does with DGMain.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "UC_PlanerGrid.xaml")
    End Sub
    Friend GrMain As System.Windows.Controls.Grid
    Friend RD_1 As System.Windows.Controls.RowDefinition
    Friend btnJumpToMonth_First As System.Windows.Controls.Button
    Friend btnJumpToMonth_Previous As System.Windows.Controls.Button
    Friend TeBloJahr As System.Windows.Controls.TextBlock
    Friend btnJumpToMonth_Next As System.Windows.Controls.Button
    Friend btnJumpToMonth_Last As System.Windows.Controls.Button
    Friend btnCalendar As System.Windows.Controls.Button
    Friend btnShowWarnings As System.Windows.Controls.Button
    Friend btnOptional As System.Windows.Controls.Button
    Friend ImgOptional As System.Windows.Controls.Image
    Friend TeBloCounter As System.Windows.Controls.TextBlock
    Friend DDB2 As MahApps.Metro.Controls.DropDownButton
    Friend cb_Info As System.Windows.Controls.CheckBox
    Friend MI_OpenRahmenarbeitszeiten As System.Windows.Controls.MenuItem
    Friend MI_OpenArbeitszeiten As System.Windows.Controls.MenuItem
    Friend MI_SourceToExcel As System.Windows.Controls.MenuItem
    Friend GrDG As System.Windows.Controls.Grid
    ''' <summary>
    ''' This is the planner grid. The tests mark cells through its selection (GetSelectedCells,
    ''' SelectCell) and find columns by MappingName, such as the person's "Name" column.
    ''' </summary>
    Friend DGMain As Syncfusion.UI.Xaml.Grid.SfDataGrid
    ''' <summary>
    ''' Stacked header rows belong to the SfDataGrid's header definition rather than its visual
    ''' tree, yet they are declared by name here next to the visual controls.
    ''' </summary>
    Friend SHR_Holidays As Syncfusion.UI.Xaml.Grid.StackedHeaderRow
    Friend SHR_KW As Syncfusion.UI.Xaml.Grid.StackedHeaderRow
    Friend BrdVertical As System.Windows.Controls.Border
    Friend BrdHorizontal As System.Windows.Controls.Border
    Friend BrdHorizontal2 As System.Windows.Controls.Border
    Friend brdLoadingAsync As System.Windows.Controls.Border
    Friend brdReadOnly As System.Windows.Controls.Border
    Friend TeBloReadOnly As System.Windows.Controls.TextBlock
    Friend brdLoadBuchung As System.Windows.Controls.Border
    Friend TeBloStatusMessage As System.Windows.Controls.TextBlock
    Friend brdCellInfo As System.Windows.Controls.Border
    Friend btnCloseCellInfo As System.Windows.Controls.Button
    Friend TabControl_More As MahApps.Metro.Controls.MetroAnimatedTabControl
    ''' <summary>
    ''' Despite the TeBlo prefix this is typed as UC_TabItemHaeder, not TextBlock, and code using it
    ''' must go by this type; the same holds for TeBloErrors.
    ''' </summary>
    Friend TeBloZelleninfo As UC_TabItemHaeder
    Friend UC_Info_NoData As UC_ElementNotAssigned
    Friend SV_Info As System.Windows.Controls.ScrollViewer
    Friend SP_Info As System.Windows.Controls.VirtualizingStackPanel
    Friend TeBloErrors As UC_TabItemHaeder
    Friend UC_Errors_NoData As UC_ElementNotAssigned
    Friend SP_Errors As System.Windows.Controls.VirtualizingStackPanel
    Friend btnDeleteAllCellInfo As System.Windows.Controls.Button
    Friend brdLegende As System.Windows.Controls.Border
    Friend SPLegende As System.Windows.Controls.StackPanel
    Friend SP_Legende_Default1 As System.Windows.Controls.StackPanel
    Friend SP_Legende_Default2 As System.Windows.Controls.StackPanel
    Friend SP_Legende_Default3 As System.Windows.Controls.StackPanel
    Friend SP_Legende As System.Windows.Controls.StackPanel
End Class

Partial Public Class SubPage_Zeiterfassung_Korrektur
    Inherits Page
    ''' <summary>
    ''' Load is the constructor's only step, so the fields are set as soon as New returns. The
    ''' correction test sets the end time and invokes btnSave_Click right after construction.
    ''' </summary>
    Public Sub New()
        XamlStandIn.Load(Me, "SubPage_Zeiterfassung_Korrektur.xaml")
    End Sub
    Friend Grid_Page As System.Windows.Controls.Grid
    Friend TeBloTitle As System.Windows.Controls.TextBlock
    Friend Dat As System.Windows.Controls.TextBlock
    Friend brdUserImage2 As System.Windows.Controls.Border
    Friend Person As System.Windows.Controls.TextBlock
    Friend brdAZ As System.Windows.Controls.Border
    Friend TeBloAZ As System.Windows.Controls.TextBlock
    Friend brdRAZ As System.Windows.Controls.Border
    Friend TeBloRAZ As System.Windows.Controls.TextBlock
    Friend IV_ID As System.Windows.Controls.TextBox
    Friend IV_PersID As System.Windows.Controls.TextBox
    Friend IV_Dat As System.Windows.Controls.TextBox
    ''' <summary>
    ''' With a person's day marked in the grid, the tests find one StackPanel here. Its second child
    ''' is the end-time row, and that row's second child is the UC_TimePicker.
    ''' </summary>
    Friend SPMain As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' UC_Von and UC_Bis are declared as fields, while the correction test reaches the end-time
    ''' picker through SPMain's children instead.
    ''' </summary>
    Friend UC_Von As UC_TimePicker
    Friend UC_Bis As UC_TimePicker
    Friend btnAbort As System.Windows.Controls.Button
    Friend btnSave As System.Windows.Controls.Button
    Friend brdLoading As System.Windows.Controls.Border
    Friend TeBloSpeichern As System.Windows.Controls.TextBlock
End Class

Partial Public Class SubPage_UrlaubÜberstunden
    Inherits Page
    Public Sub New()
        ' The file name is written without the Ü that the class name carries; Load is given this
        ' string as it stands.
        XamlStandIn.Load(Me, "SubPage_Urlaub_berstunden.xaml")
    End Sub
    Friend Grid_Page As System.Windows.Controls.Grid
    Friend TeBloTitle As System.Windows.Controls.TextBlock
    Friend UC_Urlaub As UC_TextboxNumbers
    Friend UC_Überstunden As UC_TextboxNumbers
    Friend UC_Bemerkungen As UC_TextboxText
    Friend btnAbort As System.Windows.Controls.Button
    Friend btnSave As System.Windows.Controls.Button
End Class

Partial Public Class SubPage_Zeiterfassung_Wochensummen
    Inherits Page
    ''' <summary>
    ''' ZeiterfassungTests creates this page inside a Dispatcherfolge and calls Abarbeiten before
    ''' reading KW and SPMain, so their content is checked only after the queued dispatcher work has
    ''' run.
    ''' </summary>
    Public Sub New()
        ' The name differs in case from the class name ("subpage_"), and Load receives it as
        ' written.
        XamlStandIn.Load(Me, "subpage_Zeiterfassung_Wochensummen.xaml")
    End Sub
    Friend Grid_Page As System.Windows.Controls.Grid
    Friend TeBloTitle As System.Windows.Controls.TextBlock
    Friend Dat As System.Windows.Controls.TextBlock
    ''' <summary>
    ''' The tests expect this to read "KW " followed by tblKalenderdetails.KW for the marked day's
    ''' date.
    ''' </summary>
    Friend KW As System.Windows.Controls.TextBlock
    Friend RB_All As System.Windows.Controls.RadioButton
    Friend RB_OK As System.Windows.Controls.RadioButton
    Friend RB_Minus As System.Windows.Controls.RadioButton
    Friend RB_Plus As System.Windows.Controls.RadioButton
    ''' <summary>
    ''' With one person's day marked, this holds a single UC_ElementAssigned whose subtitle shows
    ''' the hours as hours and minutes: 8.5 hours reads "Arbeitsstunden: 08:30".
    ''' </summary>
    Friend SPMain As System.Windows.Controls.StackPanel
    Friend brdLoading As System.Windows.Controls.Border
    Friend TeBloSpeichern As System.Windows.Controls.TextBlock
End Class
