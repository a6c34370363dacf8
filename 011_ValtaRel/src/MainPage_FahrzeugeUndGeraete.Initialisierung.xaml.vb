' Page initialization for a vehicles-and-equipment page. For one client name it shows a
' compatibility message and removes the tab. For any other client it runs the startup procedures,
' passes the page's controls to a shared load routine, and wires the search boxes. It then sets
' the cost labels, loads the data and hides the loading indicator.
Imports System.Windows.Controls
Imports System.Data.Common
Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports System.Windows.Markup
Imports Syncfusion.UI.Xaml.Grid
Imports System.Data.SQLite
Imports Esri.ArcGISRuntime.UI
Imports Syncfusion.Windows.Reports
Imports System.Windows.Controls.DataVisualization.Charting
Imports Esri.ArcGISRuntime.Symbology
Imports System.Windows.Markup.Primitives
Imports System.Windows.Baml2006
Imports System.Data.SqlTypes

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page

    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)

        ' boolOpen stays True for the whole setup and is set back to False only at the end of the
        ' Else branch.
        boolOpen = True
        If strActClientname = "Beispielkreis Nordtal" Then

            ' Awaiting the message means the tab is removed only after the user closes the dialog.
            Await ShowMessageBox(CurrentWindow,
                                 "Plausibilitätskonflikt",
                                 "Leider ist die neue Kundenmaske nicht mehr kompatibel mit dem Friedhofsmodul! Bitte nutzen Sie daher die alte Kunden-Maske im DINOB!",
                                 "Ok",
                                 "",
                                 "",
                                 "",
                                 0)

            RemoveTabItem()

        Else
            'Hinweis: Damit alle Elemente instanziert werden, müssen die Seiten aufgebaut werden

            ExecStartUpProcedures()


            ' The shared routine receives the toolbar buttons, the timer and the jump target, so
            ' it has to run after the startup procedures have built those elements.
            PageLoadStartParameter(MainPagePropertys,
                                   txtStartmenuUser,
                                   Grid_Page,
                                   UC_Flexi,
                                   UC_Search.Content.children(0),
                                   MTC,
                                   TabControl_More,
                                   btnClosePage,
                                   btnRefresh,
                                   btnNotchIn,
                                   btnNotchOut,
                                   btnFavorite,
                                   False,
                                   True,
                                   TimerSetData,
                                   GetJumpToID(False),
                                   DDB_Help,
                                   True)


            ' Both casts expect the first child of each search control's content to be a TextBox,
            ' or initialization fails with an InvalidCastException.
            AddHandler CType(UC_Search_Ersatzteile.Content.children(0), TextBox).TextChanged, AddressOf Search_Ersatzteile_TextChanged
            AddHandler CType(UC_Search_Reparaturen.Content.children(0), TextBox).TextChanged, AddressOf Search_Reparaturen_TextChanged


            ' Each text field gets a string Tag that other code can compare against.
            txtExtern = UC_Extern.Content.children(0)
            txtExtern.Tag = "extern"

            txtDifferenz = UC_txtProzente.Content.children(0)
            txtDifferenz.Tag = "diff"


            ' Both labels read "Gesamtkosten", then the current year value, then a colon.
            TeBloGK.Text = "Gesamtkosten " & lngActYear & ":"
            TeBloGK_Tankungen.Text = "Gesamtkosten " & lngActYear & ":"


            ' The data load is called directly as an event handler, with Nothing for both the
            ' sender and the arguments.
            GoSetData(Nothing, Nothing)

            CreateToolTip_Abschreibung()

            SetLoadingMainWindow(False, "Daten werden geladen...", 30)

            boolOpen = False
        End If
    End Sub

End Class
