' Sidebar handlers of the planner grid control: one scrolls the grid sideways to a chosen day
' column, and one exports the grid's data to Excel. Day columns are named by day and month padded
' to two digits each, followed by lngYear. Each name is resolved through GetColumnIndex and passed
' to ScrollInView. The jump handler picks its target from the clicked control's Tag. The export
' handler disables its menu item and shows a loading overlay around a background call to
' SetExcelReport.
Imports Syncfusion.Windows.Controls.Grid
Imports Syncfusion.UI.Xaml.Grid
Imports System.Data.SqlClient
Imports Syncfusion.Licensing
Imports Syncfusion.XlsIO
Imports Syncfusion.UI.Xaml.Grid.Cells
Imports ArcGIS.Core.Geometry
Imports cyneren.base.Controls
Imports cyneren.base.Layouts
Imports cyneren.base.Model
Imports cyneren.base.Model.Planer
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro
Imports cyneren.base.Model.Admin
Imports cyneren.base.BaseObjects
Imports Syncfusion.UI.Xaml.Grid.Helper
Imports System.Windows
Imports System.Windows.Threading
Imports System.ComponentModel.Composition
Imports Syncfusion.UI.Xaml.Diagram
Imports Syncfusion.XlsIO.FileFormats
Imports Syncfusion.UI.Xaml.Grid.Converter
Imports System.Windows.Media.Media3D
Imports System.Windows.Markup
Imports Syncfusion.Windows.Tools
Imports Syncfusion.UI.Xaml.Diagram.Controls
Imports System.Windows.Shell
Imports System.Windows.Interop
Imports Syncfusion.SfGrid.WPF
Imports System.Data.DataTableExtensions
Imports ValtaRel.Mod_Funktionen

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl
    Implements IComponentConnector


#Region "Sidebar"

#Region "ControlItems"

    Private Async Sub JumpToMonth(sender As Object, e As RoutedEventArgs) 'Monatssprung

        ' The Tag selects the jump: "0" is the year's first column, "13" its last, "+1" and "-1"
        ' scroll 500 pixels, "-2" goes to today, "-3" asks for a date, and any other value is read
        ' as a month number.
        Dim strMonat = sender.tag

        If strMonat = "0" Then
            ScrollInView(0, GetColumnIndex("0101" & lngYear))
        ElseIf strMonat = "13" Then
            ScrollInView(0, GetColumnIndex("3112" & lngYear))
        ElseIf strMonat = "+1" Then
            ' Relative scroll from the current horizontal offset, independent of column widths.
            Dim dblScrollH = DGMain_ScrollView.HorizontalOffset + 500

            DGMain_ScrollView.ScrollToHorizontalOffset(dblScrollH)


        ElseIf strMonat = "-1" Then
            Dim dblScrollH = DGMain_ScrollView.HorizontalOffset - 500
            DGMain_ScrollView.ScrollToHorizontalOffset(dblScrollH)
        ElseIf strMonat = "-2" Then
            Dim strColumnName As String
            ScrollInView(0, GetColumnIndex("3112" & lngYear))
            ' Pads day and month, then appends lngYear instead of the current year, so today's day
            ' and month are looked up in the loaded year.
            strColumnName = AddLeadingZero(Now.Day) & AddLeadingZero(Now.Month) & lngYear
            ScrollInView(0, GetColumnIndex(strColumnName))
        ElseIf strMonat = "-3" Then
            Dim settings As New LoginDialogSettings With {
                .AffirmativeButtonText = "Weiter",
                .NegativeButtonText = "Abbrechen",
                .AnimateHide = False,
                .AnimateShow = False,
                .DefaultText = Now.Date.ToShortDateString(),
                .NegativeButtonVisibility = Visibility.Visible
            }

            ' Returns Nothing when the dialog is cancelled; the Case Nothing branch then does
            ' nothing.
            Dim result As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Tag wählen",
                                                                     "Tragen Sie bitte das Datum ein, zu dem Sie springen möchten.",
                                                                     settings)


            Select Case result
                Case Nothing
                    'pass, user canceled dialog
                Case Else
                    Dim strResult = result

                    ' Digit-only input is turned into a date string by DatePicker.GetDate through
                    ' a temporary TextBox; strResult is replaced only if the outcome is a valid
                    ' date.
                    If IsNumeric(strResult) Then
                        Dim strTemp = DatePicker.GetDate(New System.Windows.Controls.TextBox With {.Text = strResult})

                        If IsDate(strTemp) Then strResult = strTemp

                    End If

                    ' To reach the scroll, the text must pass both IsNumeric and IsDate; any other
                    ' text gets a format error.
                    If Not IsNumeric(strResult) Then
                        Await ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Zahlenformat")
                    Else
                        If IsDate(strResult) Then
                            If strResult <= 0 Then
                                Await ShowMessageBox(CurrentWindow, "Fehler", "Der Wert muss > 0 sein.")
                            Else
                                ScrollInView(0, GetColumnIndex("3112" & lngYear)) 'Dezember soll vorher ebenfalls sichtbar sein
                                ' Removing the dots turns dd.MM.yyyy into ddMMyyyy, the column
                                ' name format; the year comes from the input, not from lngYear.
                                ScrollInView(0, GetColumnIndex(Replace(strResult, ".", "")))
                            End If
                        Else
                            Await ShowMessageBox(CurrentWindow, "Formatfehler", "Falsches Zahlenformat")
                        End If
                    End If
            End Select
        Else
            ScrollInView(0, GetColumnIndex("3112" & lngYear)) 'Dezember soll vorher ebenfalls sichtbar sein
            ' A month Tag such as "3" becomes "0103" followed by lngYear, the first day of that
            ' month.
            ScrollInView(0, GetColumnIndex("01" & AddLeadingZero(sender.tag) & lngYear))
        End If

    End Sub

#End Region

#End Region


    Private Async Sub MI_SourceToExcel_Click(sender As Object, e As RoutedEventArgs)

        brdLoadingAsync.Visibility = Visibility.Visible
        MI_SourceToExcel.IsEnabled = False
        MI_SourceToExcel.Header = "laden..."
        ' With zero visible columns the cache is reloaded once and the count checked again; if it
        ' is still zero, nothing is exported.
        If ByteVisibleSpalten = 0 Then ReloadCache()

        If ByteVisibleSpalten = 0 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", "Spaltenanzahl 0!")

        Else
            ' Task.Run moves the report off the UI thread, so the overlay stays responsive while
            ' SetExcelReport runs.
            Await Task.Run(Function() SetExcelReport(ByteVisibleSpalten))
        End If

        ' Runs after either branch, so the menu item is always re-enabled and the overlay hidden.
        MI_SourceToExcel.IsEnabled = True
        MI_SourceToExcel.Header = "Daten nach Excel"
        brdLoadingAsync.Visibility = Visibility.Collapsed
    End Sub


End Class
