' Runs the startup of an operations manager page and creates contractor invoices from the selected
' grid rows. On initialization, Page_Initialized first runs ExecStartUpProcedures against the SQL
' database. It then sets source, area and module by lngActDBObjectID, fills the grid through
' PageLoadStartParameter and selects or loads an entry. Invoice creation writes an InProgress
' marker and the filter IDs, runs a procedure on a late-bound object, and removes the marker in
' Finally. Two menu handlers pass the clicked item's Tag on to a sub page or to auftrag creation.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports cyneren.base
Imports ValtaRel.ServerModule
Imports System.Windows.Interop
Imports Newtonsoft.Json.Linq
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Windows.Media
Imports System.Net.Mail
Imports Color = System.Windows.Media.Color
Imports ClosedXML.Excel
Imports OsmSharp
Imports Syncfusion.UI.Xaml.ScrollAxis
Imports Syncfusion.Windows.Controls.Grid
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows.Controls.Primitives
Imports EInvoiceValidator
Imports DotSpatial.Data
Imports System.Reflection
Imports System.Windows.Threading
Imports System.ComponentModel
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports DotSpatial.Projections
Imports Syncfusion.Data.Extensions

Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page

#Region "Invoice"
    ''' <summary>
    ''' Returns without any dialog when GetAccessObject yields Nothing. Otherwise it asks for
    ''' confirmation, gathers the selected rows' TeleEinsatzID values, then runs
    ''' "docTelematikRechnung" on the returned object.
    ''' </summary>
    Public Async Sub InteropFremdunternehmerRechnung()
        Dim strFilter As String
        Dim access As Object = GetAccessObject(strActFrontendPath)
        If access Is Nothing Then Return
        ' The awaited dialog returns False for "Nein", which ends the procedure before any
        ' database write.
        Dim answer As Boolean = Await ShowMessageBox(CurrentWindow, "Fremdunternehmerrechnung", "Sollen die Rechnungen jetzt generiert werden?" & vbNewLine & "Beachten Sie eventuelle Hinweise und Meldungen im grünen DINOB.", "Ja", "Nein", "", "", 0)
        '  Die Prozedur wird beendet
        If answer = False Then
            Return
        End If

        For i As Integer = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
            ' strFilter starts as Nothing, which VB compares equal to "", so a comma goes only
            ' before the second and later IDs; rows with IDs 5 and 8 give "5,8".
            If strFilter <> "" Then
                strFilter += ","
            End If
            strFilter &= MainPagePropertys.DGFlexi.SelectedItems(i).row("TeleEinsatzID")
        Next
        Using dcConnect = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' Deleting before setting replaces any InProgress marker left by an earlier run, so
            ' one fresh marker exists for this client and user.
            DeleteFieldValue(0, "InProgress", "", lngActClientID, lngActUserID, "", "ValtaRel_TelematikRechnung", "", "", dcConnect)
            SetFieldValue("InProgress", "", lngActClientID, lngActUserID, "", "ValtaRel_TelematikRechnung", "", "", dcConnect)
            ' Stores the grid's IDs for the current user while this connection is still open,
            ' before the external run starts.
            WriteInFlexiFilterIDUser(MainPagePropertys.strTableIDField, MainPagePropertys.DGFlexi, dcConnect, True)
        End Using
        Try
            ' Exceptions from the late-bound call are shown as a message and do not leave the
            ' method.
            access.run("docTelematikRechnung", True, True)
        Catch ex As Exception
            MsgBox(ex.Message)

        Finally
            ' Finally clears the marker whether the run succeeded or threw; a new connection is
            ' opened because the first one was disposed at End Using.
            access = Nothing
            Using dcConnect = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
                DeleteFieldValue(0, "InProgress", "", lngActClientID, lngActUserID, "", "ValtaRel_TelematikRechnung", "", "", dcConnect)
            End Using
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Order matters here: startup settings are read first, then page properties are set, then the
    ''' grid is loaded, and only after that is an entry selected or loaded.
    ''' </summary>
    Private Async Sub Page_Initialized(sender As Object, e As EventArgs)
        ExecStartUpProcedures()
        Dim strOpenArgs As String = ""
        If Len(strActOpenArgs) > 0 Then
            strOpenArgs = strActOpenArgs
            ' Terminal mode hides the title row and splitters and moves the map and profile
            ' button.
            If boolTerminal Then
                brdUeberschrift.Visibility = Visibility.Collapsed
                Row_Title.Height = New GridLength(0)
                UC_Map.Margin = New Thickness(5, -2.5, 5, 35)
                btn_LoadEinsatz.Height = 40
                brdTerminal.Visibility = Visibility.Visible
                DDB_Profile.HorizontalAlignment = HorizontalAlignment.Center
                DDB_Profile.Margin = New Thickness(5, 25, 5, -20)
                MainWindow_Global.SP_InfoMain.IsHitTestVisible = False
                GrSplit_Horizontal.Visibility = Visibility.Hidden
                GrSplit_Vertical.Visibility = Visibility.Hidden
            End If
        End If
        MainPagePropertys.lngDBObjectID = lngActDBObjectID
        ' Raised around PageLoadStartParameter and cleared right after it, while the grid is being
        ' filled.
        boolDontAllowSelectionChange = True
        Select Case lngActDBObjectID
            ' Source ID 6 is overridden in sequence, so the last matching check wins: a terminal
            ' in Bavaria with module 195 access ends with 52, not 42.
            Case 64
                MainPagePropertys.lngSourceID = 6
                MainPagePropertys.lngAreaID = 36
                MainPagePropertys.strModulname = "Telematik"
                strActModul = "Telematik"
                If boolTerminal Then
                    MainPagePropertys.lngSourceID = 42
                End If
                If boolLandBayern AndAlso CheckIsModulAccess(195) Then
                    MainPagePropertys.lngSourceID = 52
                End If
                boolStramot = False
                mti_Schaeden.Visibility = Visibility.Collapsed
            ' Hides the kilometre statistics and lets the hours text and chart span both columns,
            ' columns 0 and 1.
            Case 73
                MainPagePropertys.lngSourceID = 21
                MainPagePropertys.lngAreaID = 11
                strActModul = "Streckenkontrolle"
                boolStramot = True
                TeBlo_Statistik_KM.Visibility = Visibility.Collapsed
                Chart_Statistik_KM.Visibility = Visibility.Collapsed
                TeBlo_Statistik_Std.SetValue(System.Windows.Controls.Grid.ColumnProperty, 0)
                TeBlo_Statistik_Std.SetValue(System.Windows.Controls.Grid.ColumnSpanProperty, 2)
                Chart_Statistik_Std.SetValue(System.Windows.Controls.Grid.ColumnProperty, 0)
                Chart_Statistik_Std.SetValue(System.Windows.Controls.Grid.ColumnSpanProperty, 2)
                FillSchadenInfo()
                FillAuftragsstatus()
        End Select
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, UC_Flexi, Nothing, Nothing, Nothing, btnClosePage, Nothing, btnNotchIn, btnNotchOut, btnFavorite, False, True, Nothing, 0, DDB_Help, False)
        boolDontAllowSelectionChange = False
        If MainPagePropertys.DGFlexi.Items.Count = 0 Then
            If boolTerminal Then
                MainWindow_Global.brdLoadingStart.Visibility = Visibility.Visible
            End If
            ' With an empty grid in terminal mode, the loading border is shown and, after the
            ' message, the user change is triggered.
            Await ShowMessageBox(CurrentWindow, "Keine Daten gefunden", "Es konnten keine Einsatzdaten gefunden werden.", "Ok", "", "", "", 0)
            If boolTerminal Then
                MainWindow_Global.MI_ChangeUser_Click(Nothing, Nothing)
            End If
        End If
        If MainPagePropertys.DGFlexi.Items.Count > 0 Then
            ' Setting -1 before 0 forces a selection change even if index 0 was already selected.
            MainPagePropertys.DGFlexi.SelectedIndex = -1
            MainPagePropertys.DGFlexi.SelectedIndex = 0
        End If
        If Len(strOpenArgs) > 0 Then
            Try
                ' A non-numeric open argument is ignored. A numeric one focuses that ID, loads it,
                ' draws its chart and scrolls it into view.
                If IsNumeric(strOpenArgs) Then
                    UC_Flexi.SetFocusonID(strOpenArgs, 0, "", True)
                    LoadEinsatz()
                    SetLineChart(MainPagePropertys.lngActID)
                    Dim dgMain = UC_Flexi.GetDGMain()
                    dgMain.ScrollIntoView(dgMain.SelectedItem, dgMain.Columns(0))
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Else
            ' Together these branches load when the direct flag is set or when not in terminal
            ' mode; a terminal without the flag does not load automatically.
            If boolLoadEinsatzDirect Then
                LoadEinsatz()
            ElseIf Not boolTerminal And Not boolLoadEinsatzDirect Then
                LoadEinsatz()
            End If
        End If
        strOpenArgs = ""
        ' Hides the statistics placeholder when rows exist, otherwise shows the general no-data
        ' element.
        If MainPagePropertys.DGFlexi.Items.Count > 0 Then
            UC_NoData_Statistik.Visibility = Visibility.Collapsed
        Else
            UC_NoData.Visibility = Visibility.Visible
        End If
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub

    ''' <summary>
    ''' Contains no Await, so it runs to completion before Page_Initialized continues, even though
    ''' it is called without Await.
    ''' </summary>
    Private Async Sub ExecStartUpProcedures()
        Try
            Using dcConnect = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                ' Writes the default "Station" when no value exists, so indexing (0) on the next
                ' read does not fail on an empty list.
                If GetFieldValue("", "", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", dcConnect).Count = 0 Then
                    SetFieldValue("", "Station", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", dcConnect)
                End If
                Stationierungsbezeichnung = GetFieldValue("", "", lngActClientID, 0, "", "Stationierungsbezeichnung", "", "", dcConnect)(0)
                Dim lstLoadDirect = GetFieldValue_Settings(lngActUserID, "", lngActClientID, lngActDBObjectID, "", "ValtaRel_LoadEinsatzDirect", "", "", dcConnect)
                If lstLoadDirect.Count > 0 Then
                    ' Column 0 of the first settings row holds the flag; with no row,
                    ' boolLoadEinsatzDirect keeps its previous value.
                    boolLoadEinsatzDirect = CBool(lstLoadDirect(0)(0))
                End If
                Dim lstStandzeiten = GetFieldValue_Settings(lngActUserID, "", lngActClientID, lngActDBObjectID, "", "ValtaRel_ShowEinsatzStandzeiten", "", "", dcConnect)
                If lstStandzeiten.Count > 0 Then
                    boolShowStandzeiten = CBool(lstStandzeiten(0)(0))
                    ' Column 8 holds the stand time; Nz turns a null into 3.
                    lngStandzeit = CLng(Nz(lstStandzeiten(0)(8), 3))
                End If
                ' These repair and update calls all share the one open connection.
                RepairTeleEinsatzzeiten(dcConnect)
                Telematik.UpdateTele_NZ(lngActYear, lngActClientID, dcConnect)
                Telematik.UpdateTele_ProbNr(dcConnect)
                Telematik.UpdateTeleEinsatz_AliasStreets(dcConnect)
            End Using
            If boolAdminMode Then
                GetAllBrokenEinsatzIDs()
            End If
            If strActGISVersion = "GalriTix|Lite" Then
                brdLockGISLicense.Visibility = Visibility.Visible
            End If
            ' The search box is taken as the first child of UC_Search's content, and its handler
            ' is attached here.
            TxtSearch = UC_Search.Content.children(0)
            AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged
            ' Sets the application-wide grid row height resource to 140.
            Application.Current.Resources("Sizes_GridRowHeight") = 140.0
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Async Sub MIChangeErgaenzungen_Click(sender As Object, e As RoutedEventArgs)
        ' The menu item's Tag travels to the sub page through the shared strActOpenArgs.
        strActOpenArgs = sender.tag
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Telematik/Einsatzmanager/SubPage_Einsatzmanager_ChangeErgaenzungen.xaml", True)
    End Sub

    Private Async Sub MIAddAuftrag_Click(sender As Object, e As RoutedEventArgs)
        ' CLng throws if the Tag is not convertible to a number.
        CreateAuftragFromSchaden(CLng(sender.tag))
    End Sub
End Class
