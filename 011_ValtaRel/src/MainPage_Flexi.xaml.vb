' Lets the user pick a Flexi module from a SQLite list and builds that module's grid in the
' embedded UC_Flexi control. Page_Initialized fills two combo boxes from tblFlexiSource through
' SetSource. The first choice is made in the open combo inside brdOpen, which copies its index
' into the main combo. The main combo's SelectionChanged handler sets strActModul,
' strActFlexiModul and lngActSourceID, which are declared outside this class, and then calls
' BuildGrid. When open arguments name a module, a zero-interval timer selects it after
' initialization returns.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports cyneren.base
Imports MahApps.Metro.Controls.Dialogs
Public Class MainPage_Flexi
    ''' <summary>
    ''' Created with lngActDBObjectID as the page is constructed, with ObjPage set to Me so the
    ''' helper routines that receive it can reach this page.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(lngActDBObjectID) With {
            .lngSourceID = 0,
            .lngAreaID = 0,
            .strTableIDField = "",
            .ObjPage = Me
        }

    Dim DGFlexi As DataGrid
    Dim CboModulauswahl As ComboBox
    Dim CboModulauswahlOpen As ComboBox

    Dim TimerLoadDataFromOpenArgs As New DispatcherTimer
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Dim booHasOpenArgs As Boolean = False
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page)

        ' Open arguments count as present only with at least two entries, because element 1 holds
        ' the module name to select.
        If Not IsNothing(ClsDynamicFunctions.lstOpenArgs) Then
            If ClsDynamicFunctions.lstOpenArgs.Length > 1 Then
                booHasOpenArgs = True
            End If
        End If

        If (boolOpenOnlyOne = True) Then
            SPPageNotch.Visibility = Visibility.Collapsed
        End If

        ' Without open arguments, the page shows only the open selector and clears the module and
        ' source ID.
        If booHasOpenArgs = False Then
            brdOpen.Visibility = Visibility.Visible
            UC_Modulauswahl.Visibility = Visibility.Collapsed
            strActModul = ""
            lngActSourceID = 0
        End If

        ' Both combos must be fetched before SetSource runs, because SetSource binds and reads
        ' them.
        CboModulauswahl = UC_Modulauswahl.content.children(0)
        CboModulauswahlOpen = UC_ModulauswahlOpen.content.children(0)
        SetSource()

        CboModulauswahl.setvalue(MahApps.Metro.Controls.TextBoxHelper.WatermarkProperty, "Modulauswahl")
        CboModulauswahlOpen.setvalue(MahApps.Metro.Controls.TextBoxHelper.WatermarkProperty, "Modulauswahl")
        CboModulauswahlOpen.IsDropDownOpen = True
        CboModulauswahlOpen.Focus()

        AddHandler CboModulauswahl.SelectionChanged, AddressOf CBOModulauswahl_SelectionChanged
        AddHandler CboModulauswahlOpen.SelectionChanged, AddressOf CBOModulauswahlOpen_SelectionChanged

        If booHasOpenArgs = True Then
            ' Element 0 of each row is the Modul column, so the first row whose name equals
            ' lstOpenArgs(1) wins. The row index is carried in the timer's Tag, and a zero
            ' interval defers the selection to a later dispatcher pass, after this handler has
            ' finished.
            For i = 0 To CboModulauswahlOpen.items.count - 1
                If CboModulauswahlOpen.Items(i).row.itemarray(0) = ClsDynamicFunctions.lstOpenArgs(1) Then
                    TimerLoadDataFromOpenArgs = New DispatcherTimer With {.Tag = i}
                    TimerLoadDataFromOpenArgs.Interval = New TimeSpan(0)
                    AddHandler TimerLoadDataFromOpenArgs.Tick, AddressOf LoadDataFromOpenArgs
                    TimerLoadDataFromOpenArgs.Start()
                    Exit For
                End If
            Next
        End If
        SetLoadingMainWindow(False)
    End Sub
    Private Sub LoadDataFromOpenArgs(sender As Object, e As EventArgs)
        ' Stopping the timer first makes it fire only once.
        sender.stop()
        ' This raises CBOModulauswahlOpen_SelectionChanged, which passes the choice on to the main
        ' combo.
        CboModulauswahlOpen.SelectedIndex = sender.tag
    End Sub
    Private Sub SetSource()
        Dim dbConnectionPrimary As System.Data.SQLite.SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase)

        strSQL = "SELECT Modul, FlexiSourceID FROM tblFlexiSource
        ORDER BY Modul"

        Dim sqlCom As New System.Data.SQLite.SQLiteCommand(strSQL, dbConnectionPrimary)

        Dim sqlDR As System.Data.SQLite.SQLiteDataReader
        sqlDR = sqlCom.ExecuteReader()
        Dim dt As New DataTable
        dt.Load(sqlDR)
        sqlDR.Close()
        dbConnectionPrimary.Close()

        ' The current index, or the typed text when nothing is selected, is saved before the
        ' ItemsSource is replaced, so the choice can be restored afterwards. For example, index 2
        ' is restored as index 2, while typed text is matched against the Modul column.
        Dim lngAuswahl As Long = CboModulauswahl.SelectedIndex
        Dim strText As String = ""

        If lngAuswahl = -1 Then
            If Len(CboModulauswahl.Text & "") > 0 Then
                strText = CboModulauswahl.Text
            End If
        End If


        ' Both combos bind the same DefaultView, so the same index points to the same row in each.
        CboModulauswahl.ItemsSource = dt.DefaultView
        CboModulauswahl.Tag = "Modul|Text"

        CboModulauswahl.DisplayMemberPath = "Modul"
        CboModulauswahl.SelectedValuePath = "FlexiSourceID"

        CboModulauswahlOpen.ItemsSource = dt.DefaultView
        CboModulauswahlOpen.Tag = "Modul|Text"

        CboModulauswahlOpen.DisplayMemberPath = "Modul"
        CboModulauswahlOpen.SelectedValuePath = "FlexiSourceID"


        If lngAuswahl >= 0 Then
            CboModulauswahl.SelectedIndex = lngAuswahl
        Else
            If Len(strText) > 0 Then
                For i = 0 To CboModulauswahl.Items.Count - 1
                    If CboModulauswahl.Items(i).row.itemarray(0) = strText Then
                        CboModulauswahl.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub CBOModulauswahlOpen_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If CboModulauswahlOpen.SelectedIndex >= 0 Then
            CType(sender, ComboBox).IsDropDownOpen = False

            SetLoadingMainWindow(True)

            brdOpen.Visibility = Visibility.Collapsed
            ' Because the rows are shared, copying the index selects the same module and triggers
            ' CBOModulauswahl_SelectionChanged, which builds the grid.
            CboModulauswahl.SelectedIndex = CboModulauswahlOpen.SelectedIndex
            UC_Modulauswahl.Visibility = Visibility.Visible
            SetLoadingMainWindow(False)
        End If
    End Sub
    Private Sub CBOModulauswahl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If CboModulauswahl.SelectedIndex >= 0 Then
            SetLoadingMainWindow(True)

            CboModulauswahl.IsDropDownOpen = False
            strActModul = "Flexi"
            lngActSourceID = 2

            ' Column 0 is Modul and column 1 is FlexiSourceID, following the order of the SELECT.
            strActFlexiModul = CboModulauswahl.Items(CboModulauswahl.SelectedIndex).row.itemarray(0)
            lngActSourceID = CboModulauswahl.Items(CboModulauswahl.SelectedIndex).row.itemarray(1)

            Cursor = Cursors.Wait
            brdLeft.Visibility = Visibility.Collapsed
            brdRight.Visibility = Visibility.Collapsed

            ' The watermark reads "laden..." while BuildGrid runs and is restored once the grid is
            ' ready.
            CboModulauswahl.setvalue(MahApps.Metro.Controls.TextBoxHelper.WatermarkProperty, "laden...")
            CboModulauswahl.Text = ""

            UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID)

            ' DGFlexi is read only after BuildGrid, so it holds the newly built grid.
            DGFlexi = UC_Flexi.GetDGMain()

            CboModulauswahl.SetValue(MahApps.Metro.Controls.TextBoxHelper.WatermarkProperty, "Modulauswahl")
            txtStartmenuUser.Text = "FLEXI | " & strActFlexiModul.ToUpper
            SetPageTitle("Flexi", txtStartmenuUser, lngActSourceID, MainPagePropertys.lngDBObjectID, False)

            brdLeft.Visibility = Visibility.Visible
            brdRight.Visibility = Visibility.Visible
            Cursor = Cursors.Arrow

            SetLoadingMainWindow(False)
        End If
    End Sub
    Public Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' lngActSourceID is shared beyond this page, so it is taken again from the current
        ' selection each time the page becomes visible. With no selection, an index of -1 throws,
        ' the error is swallowed and the value stays unchanged.
        If CBool(e.NewValue) Then
            PageVisibleChange_ToVisible(MainPagePropertys)
            Try
                lngActSourceID = CboModulauswahl.Items(CboModulauswahl.SelectedIndex).row.itemarray(1)
            Catch
            End Try
        End If
    End Sub
    Private Sub BtnRefresh_Click(sender As Object, e As RoutedEventArgs)
        ' Rebuilds with whatever strActModul and lngActSourceID currently hold.
        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID)
    End Sub
    Private Sub BtnNotch_Click(sender As Object, e As RoutedEventArgs)
        ' The button's name chooses the direction, and notching in passes the button's Tag.
        Select Case sender.name
            Case "btnNotchOut"
                NotchPageOut(MainWindow_Global.TabControl_Main.SelectedItem, Nothing)
            Case "btnNotchIn"
                NotchPageIn(sender.tag, Nothing)
        End Select
    End Sub
    Private Sub BtnClosePage_Click(sender As Object, e As RoutedEventArgs)
        RemoveTabItem()
    End Sub
End Class
