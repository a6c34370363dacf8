' Code-behind for a WPF resource-manager page that shows a grid from UC_Flexi. It loads lookup
' tables for orders, staff, customers, cost categories, cost centres and resources into
' module-level DataTables, and it builds a temporary stock-issue table that the export query then
' reads. All queries go through the shared strSQL variable and the current client ID. For that
' reason FillTempTable must run before PrepareExportTable. The grid and table references held here
' are renewed only when the grid is refreshed.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports cyneren.base
Imports E_Invoice = cyneren.base.ClsMain.E_Invoice
Imports MahApps.Metro.Controls
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Windows

Partial Public Class MainPage_Ressourcenmanager
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Set from UC_Flexi on refresh, so GetDGFlexi returns whatever grid the last refresh stored.
    ''' </summary>
    Dim DGFlexi As DataGrid
    Dim DTFlexi As DataTable



























#Region " Routine Section "

    Private Sub Border_MouseDown(sender As Object, e As MouseButtonEventArgs)

        ' When the order combo is disabled, a double-click does nothing.
        If cb_Auftrag.IsEnabled = False Then Exit Sub

        ' Only a double-click starts a new order. Publisher, recipient and date are placed in
        ' module fields before the lock screen opens its page.
        If e.ClickCount = 2 Then
            Mod_Ressourcenmanager_Funktionen.boolSpecialNewAuftrag = True
            Mod_Ressourcenmanager_Funktionen.strNEWHerausgeberID = cb_Herausgeber.Content.children(0).SelectedValue
            Mod_Ressourcenmanager_Funktionen.strNEWEmpfängerID = cb_Empfänger.Content.children(0).SelectedValue
            Mod_Ressourcenmanager_Funktionen.datNEWDate = UC_Date.Content.children(0)
            Mod_LockScreen.SwitchLockScreen(strActModul, "Page_RM_01.xaml", True)
        End If

    End Sub

    Private Sub BrdAbort_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim selectedIndex As Long = DGFlexi.SelectedIndex
        ' The pending-change flag is cleared before the selection is moved.
        boolPendingChange = False

        ' Index -1 means no row is selected, so only the fields are cleared. Otherwise the
        ' selection moves to another row and back, so the grid raises SelectionChanged again for
        ' the same row.
        If selectedIndex = -1 Then
            ClearFields()
            Exit Sub
        ElseIf selectedIndex = 0 Then
            ' Row 0 uses row 1 as the temporary stop, for example 0 → 1 → 0. Every other row uses
            ' row 0, for example 3 → 0 → 3.
            DGFlexi.SelectedIndex = 1
            DGFlexi.SelectedIndex = selectedIndex
        Else
            DGFlexi.SelectedIndex = 0
            DGFlexi.SelectedIndex = selectedIndex
        End If
    End Sub

    ' Methode zum Exportieren der Daten zu Excel
    Public Sub ExcelExport()
        ModExcel.ExportFlexiToExcelHelper(UC_Flexi)
    End Sub

    Private Sub BtnClosePage_Click(sender As Object, e As RoutedEventArgs)
        RemoveTabItem()
    End Sub

    Private Sub BtnNotch_Click(sender As Object, e As RoutedEventArgs)

        ' Dispatch depends on the button's name. Notch-out passes the currently selected main tab,
        ' and notch-in passes the button's Tag.
        Select Case sender.name
            Case Is = "btnNotchOut"
                NotchPageOut(MainWindow_Global.TabControl_Main.SelectedItem, Nothing)
            Case Is = "btnNotchIn"
                NotchPageIn(sender.tag, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' One handler serves all three radio buttons, and each button's Tag carries the type code that
    ''' LoadType expects ("M", "F" or "A"). Clicks are ignored unless the fields are editable and
    ''' material is not blocked.
    ''' </summary>
    Private Sub RB_M_Checked(sender As Object, e As RoutedEventArgs) Handles RB_M.Checked, RB_F.Checked, RB_A.Checked

        If boolFieldsEditable = True AndAlso Not boolMaterialBlock Then
            Mod_Ressourcenmanager_Funktionen.strType = sender.tag
            SetType()
        End If

    End Sub

#End Region

#Region " Funktions Section "

    Public Function GetUC_Flexi() As UC_Flexi

        GetUC_Flexi = Me.UC_Flexi
    End Function

    Public Function GetDGFlexi() As DataGrid
        GetDGFlexi = DGFlexi
    End Function

    Private Sub BtnRefresh_Click(sender As Object, e As RoutedEventArgs)
        Dim selectedIndex As Long = DGFlexi.SelectedIndex

        ' After the rebuild, the grid and table are fetched again so the layout applies to the
        ' ones now shown.
        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True)
        DGFlexi = UC_Flexi.GetDGMain()
        DTFlexi = UC_Flexi.GetDT

        Mod_Ressourcenmanager_Funktionen.SetDGMainIndividualLayout(DTFlexi, DGFlexi)
        ' The index captured before the rebuild is restored. If rows were added or removed, it may
        ' now point to a different record.
        DGFlexi.SelectedIndex = selectedIndex

    End Sub

    Public Sub FillTempTable()

        ' All three statements run on one connection, which the Using block disposes at the end.
        Using SQLCon = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
            ' Tempor?re Tabelle l?schen, falls sie existiert
            strSQL = "IF OBJECT_ID('tmptblFreieLagerausgabe') IS NOT NULL
            DROP TABLE tmptblFreieLagerausgabe;"

            SQL.ExecuteSQLString(strSQL, SQLCon)

            ' Tempor?re Tabelle erneut erstellen
            strSQL = My.Resources.SQLFillTempTable
            ' Replace swaps every occurrence of the placeholder 1001001 in the resource script for
            ' the current client ID.
            strSQL = Replace(strSQL, "1001001", lngActClientID)

            SQL.ExecuteSQLString(strSQL, SQLCon)

            ' Neue Spalte blockedFlag zur tmptblFreieLagerausgabe hinzuf?gen und aktualisieren
            strSQL = "UPDATE Table_A"
            ' Rows whose FreieLagerID also appears in tblAbrechnBerichte are marked 'gebl'. Other
            ' rows keep whatever blockedFlag the creation script gave them.
            strSQL += " SET Table_A.blockedFlag = 'gebl'"
            strSQL += " FROM tmptblFreieLagerausgabe AS Table_A"
            strSQL += " INNER JOIN tblAbrechnBerichte AS Table_B"
            strSQL += " ON Table_A.FreieLagerID = Table_B.FreieLagerID;"

            SQL.ExecuteSQLString(strSQL, SQLCon)

        End Using
    End Sub

    ' Prepare the table for export
    Public Sub PrepareExportTable()

        ' The module's where clause is written only here: "ShowAll" exports every row, any other
        ' value only the blocked ones.
        strSQLWhere_Flexi = If(strShowAbgerechnet = "ShowAll", "", " AND (blockedFlag LIKE '%gebl%')")

        ' The line total is computed in SQL; for example, EPreis 2.50 × Menge 4 gives a
        ' Gesamtpreis of 10.00.
        strSQL = "SELECT strMonthName, Datdate, Herausgeber, Empfänger, Ressource, Menge, Einheit, EPreis, (EPreis * Menge) AS Gesamtpreis, SollZurück, RückgabeAm"
        strSQL += " FROM dbo.tmptblFreieLagerausgabe"
        ' "1=1" lets the optional filter start with AND whether or not it is empty. The query
        ' reads the table that FillTempTable creates.
        strSQL += " WHERE 1=1" & strSQLWhere_Flexi

        ' Execute the SQL command
        Dim SQLCon As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
        ' If the reader fails, dtExport keeps its previous contents. Finally disposes the
        ' connection whether or not an error occurred.
        Try
            Dim objCmd As New SqlCommand(strSQL, SQLCon)
            Dim objDR As SqlDataReader = objCmd.ExecuteReader

            dtExport = New DataTable
            dtExport.Load(objDR)
            objDR.Close()
        Catch ex As Exception
            MessageBox.Show("Fehler beim Abrufen der Daten(ExportTable). " & ex.Message)
        Finally
            SQLCon.Dispose()
        End Try
    End Sub

    Public Sub LoadType()

        ' For "A", each label joins article, unit and price; for example, article X, unit Stk and
        ' price 1.20 give "X (Stk | 1.20 €)". For "F", vehicles are filtered by intYear.
        Select Case strType
            Case "M"
                strSQL = "SELECT Material AS Bezeichnung FROM dbo.tblMaterial WHERE ClientID = " & lngActClientID & " AND KraftstoffID=0 and [Delete]=0 ORDER BY Material asc"
            Case "A"
                strSQL = "SELECT DISTINCT CONCAT(Artikel,' (',Einheit,' | ',EPreis,' €)') AS Bezeichnung FROM dbo.tblfreieLagerausgabe WHERE Artikel IS NOT NULL AND ClientID=" & lngActClientID & " AND DeleteTimeStampArtikel IS NULL ORDER BY CONCAT(Artikel,' (',Einheit,' | ',EPreis,' €)') ASC"
            Case "F"
                strSQL = "SELECT Kennzeichen AS Bezeichnung FROM dbo.tblFahrzeugeundGeräte WHERE Year = " & intYear & " AND ClientID=" & lngActClientID & " and Löschen=0 ORDER BY Kennzeichen ASC"
        End Select

        Try
            ' The nested Using blocks close the reader, command and connection. On an error,
            ' dtRessource keeps its previous table.
            Using SQLCon = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using objCmd = New SqlCommand(strSQL, SQLCon)
                    Using objDR = objCmd.ExecuteReader
                        dtRessource = New DataTable
                        dtRessource.Load(objDR)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MsgBox("Fehler beim Abrufen der Ressource. " & ex.Message)
        End Try

    End Sub

    Public Sub LoadAufträge()
        ' L?dt die Aufträge aus der Datenbank und setzt sie in die ComboBox

        Try

            ' Each description has the form "ID | Auftrag", and only rows with AuftrUnterscheid
            ' 1000 are included.
            strSQL = "SELECT AuftragsErinnID,CONCAT(AuftragsErinnID,' | ',Auftrag) AS Beschreibung FROM dbo.tblAuftragserinnerung WHERE ClientID = " & lngActClientID & " AND AuftrUnterscheid  = 1000"

            Using SQLCon = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
                Using objCmd = New SqlCommand(strSQL, SQLCon)
                    Using objDR = objCmd.ExecuteReader
                        dtAuftrID = New DataTable
                        dtAuftrID.Load(objDR)
                        ' The combo's first child is bound to the view, so it lists the rows of
                        ' dtAuftrID.
                        cb_Auftrag.Content.children(0).ItemsSource = dtAuftrID.DefaultView
                    End Using
                End Using
            End Using

        Catch ex As Exception
            MessageBox.Show("Fehler beim Abrufen der Daten.(LoadAufträge) " & ex.Message)

        End Try

    End Sub

    Public Sub LoadFields()
        ' L?dt die Daten aus der Datenbank und setzt sie in die entsprechenden Felder
        Dim SQLCon As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

        ' LoadAufträge opens its own connection. The queries after it share SQLCon in sequence,
        ' and each reader is closed before the next ExecuteReader, because one SqlConnection
        ' serves only one open reader at a time.
        Try

            '=== Daten f?r die Auftr?ge ANFANG ===

            LoadAufträge()

            '=== Daten f?r die Empf?nger ANFANG ===

            strSQL = "SELECT [Pers Nr],CONCAT(Name,' ',Vorname) as Name FROM dbo.[tbl Personaldaten] WHERE ClientID = " & lngActClientID & " AND Year = YEAR(CURRENT_TIMESTAMP) AND Löschen=0 ORDER BY CONCAT(Name,' ',Vorname)"

            ' Staff are filtered by the database server's current calendar year, not by intYear.
            ' The result fills dtHerausgeber.
            Dim objCmd As New SqlCommand(strSQL, SQLCon)
            Dim objDR As SqlDataReader = objCmd.ExecuteReader
            dtHerausgeber = New DataTable
            dtHerausgeber.Load(objDR)
            objDR.Close()

            ' SQL-Befehl
            strSQL = "SELECT Kundennummer, Name
            FROM tblKunden
            WHERE (ClientID = " & lngActClientID & ") AND (NOT (Name IS NULL))
            ORDER BY Name"

            ' Customers with a null name are left out; the result fills dtEmpfänger.
            objCmd = New SqlCommand(strSQL, SQLCon)
            objDR = objCmd.ExecuteReader
            dtEmpfänger = New DataTable
            dtEmpfänger.Load(objDR)
            objDR.Close()

            '=== Daten f?r die Empf?nger Ende ===

            '=== Daten für die Verwendungshauptklassen ANFANG ===

            'SQL-Befehl 

            strSQL = "SELECT VerwHauhsID,CONCAT(VerwCode,' | ',VerwBeschreib) AS Beschreibung FROM dbo.tblVerwKategorie WHERE ClientID = " & lngActClientID & " AND year = " & Mod_Ressourcenmanager_Funktionen.intYear & " AND VerwEbene = 4 AND isDeleted=0 ORDER BY CONCAT(VerwCode,' | ',VerwBeschreib)"

            ' Only level-4 categories of intYear that are not deleted are loaded.
            objCmd = New SqlCommand(strSQL, SQLCon)
            objDR = objCmd.ExecuteReader
            dtKostenträger = New DataTable
            dtKostenträger.Load(objDR)
            objDR.Close()

            '=== Daten für die Verwendungshauptklassen ENDE ===

            '=== Daten für die Kostenstellen ANFANG ===

            strSQL = "SELECT VerwKostenstID, CONCAT(VerwKostenstCode,' | ',VerwKostenstBeschreib) AS Beschreibung FROM dbo.tblVerwKostenstelle WHERE ClientID=" & lngActClientID & " AND Year = " & Mod_Ressourcenmanager_Funktionen.intYear & " AND(Art<>2 OR Art IS NULL) AND IsDeleted=0 ORDER BY CONCAT(VerwKostenstCode,' | ',VerwKostenstBeschreib)"

            ' "Art IS NULL" is needed because Art<>2 alone would drop rows with a NULL Art in SQL.
            objCmd = New SqlCommand(strSQL, SQLCon)
            objDR = objCmd.ExecuteReader
            dtKostenstelle = New DataTable
            dtKostenstelle.Load(objDR)
            objDR.Close()
            '=== Daten für die Kostenstellen ENDE ===

        Catch ex As Exception
            ' An error stops the remaining queries. Tables loaded before it are renewed, and later
            ' ones keep their old values.
            MessageBox.Show("Fehler beim Abrufen der Daten.(LoadFields) " & ex.Message)
        End Try

        ' Close and Dispose come after the Try block, so they also run after an error has been
        ' reported.
        SQLCon.Close()
        SQLCon.Dispose()


    End Sub

    ''' <summary>
    ''' Both tab controls share SetMTCForecolor for their selection handling.
    ''' </summary>
    Private Sub TabControl_More_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    Private Sub btnEditAuftrag_Click(sender As Object, e As RoutedEventArgs)
        ' Opening an existing order clears the new-order flag and sets the direct-open flag before
        ' the page switch.
        Mod_Ressourcenmanager_Funktionen.boolSpecialNewAuftrag = False
        Mod_Ressourcenmanager_Funktionen.boolOpenAuftragDirect = True
        SwitchLockScreen(strActModul, "/ValtaRel;component/Module/Ressourcenmanager/SubPage_Ressourcenmanager_Neu.xaml", True)
    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' The note is attached to the page's current database object ID.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

#End Region

End Class
