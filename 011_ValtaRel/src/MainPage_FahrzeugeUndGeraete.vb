' Code-behind for a page of vehicles and equipment. It computes a residual value through a SQL
' table function and checks for open inspection dates before a deletion. It also bulk-saves prices
' across the selected grid rows, colours hover indicators for the cost inputs, and derives an
' external price or a percentage difference. Methods share state through MainPagePropertys (the
' DGFlexi grid, the pending-change list lstCheckChanges and the object ID) and the global
' connection settings, plus strDeletedFZ, strSQL and boolAllowChangePreise. The form fields are
' also shared: Nachrechnen writes values into them before each save, so the save call reads what
' was just written.
Imports System.Globalization
Imports System.Windows.Media.Effects
Imports ClosedXML.Excel
Imports cyneren.base
Imports cyneren.base.Functions
Imports cyneren.base.SQL
Imports cyneren.base.GetValues
Imports cyneren.base.Log
Imports ValtaRel.clsThememanager
Imports Syncfusion
Imports Syncfusion.UI.Xaml.Grid
Imports Syncfusion.UI.Xaml.ScrollAxis
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.IO.Compression
Imports Syncfusion.DataSource.Extensions
Imports Syncfusion.Data.Extensions.Internal

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Reads acquisition date, price and service life from the input fields and passes them to the
    ''' SQL table function getFzAbschreibung for the current year. If the date field is empty, the
    ''' function result is never assigned and the Double default 0 is returned.
    ''' </summary>
    Private Function GetRestwert(Kennzeichen As String) As Double
        Dim dblRestwert As Double = 0
        If UC_Anschaffungsdatum.Content.children(0).text <> "" Then
            Dim strDate = FormatDateToSQLDate(CDate(UC_Anschaffungsdatum.Content.children(0).text))
            Dim Anschaffungspreis As Double = Nz(UC_Anschaffungspreis.Content.children(0).text, 0)
            Dim Nutzungsdauer As Double = Nz(UC_NutzungsdauerJahre.Content.children(0).text, 0)
            Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' Price and duration are turned into text in the current culture, so a German
                ' 1234,5 becomes "1234,5"; replacing the comma gives "1234.5", which SQL reads as
                ' a decimal number.
                Dim dtAbschreibungTable = GetValuesFromSQLDT($"SELECT * FROM [dbo].[getFzAbschreibung] ('{Replace(Anschaffungspreis, ",", ".")}'," & Replace(Nutzungsdauer, ",", ".") & ",'" & strDate & "'," & lngActYear & ")", SQLConn, 0)
                If Not IsNothing(dtAbschreibungTable) Then
                    If dtAbschreibungTable.Rows.Count > 0 Then
                        Dim RowItems = dtAbschreibungTable.Rows(0).ItemArray
                        ' The residual value is taken from the second column of the first row;
                        ' with no table or no rows, dblRestwert stays 0.
                        dblRestwert = RowItems(1)
                    End If
                End If
            End Using
            GetRestwert = dblRestwert
        End If
    End Function

    Public Function GetUC_Media() As UC_Media
        Return Me.UC_Media
    End Function

    Public Function GetUC_Flexi() As UC_Flexi
        Return Me.UC_Flexi
    End Function

    ''' <summary>
    ''' This page has no map control, so callers of this getter must handle Nothing.
    ''' </summary>
    Public Function GetUC_Map() As UC_Map
        Return Nothing
    End Function

    Public Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(Function_Enum.FU_OwnNote, CStr(MainPagePropertys.lngDBObjectID))
    End Sub

    ''' <summary>
    ''' Returns True only when the record is marked for deletion among the pending changes and
    ''' CheckOffenePrüftermine finds open dates. In that case the record's Kennzeichen is added to
    ''' strDeletedFZ. Any exception is swallowed and leaves the result False.
    ''' </summary>
    Private Function FindPrueftermineBeforeDelete(FUGID As Long) As Boolean
        FindPrueftermineBeforeDelete = False
        Try
            Dim ChangedValues As String = ""
            Dim Changes = GetSaveValues(MainPagePropertys.lstCheckChanges, FUGID, 0, 0, "", Date.MinValue, False)
            ' Joins every change fragment collected for this ID into one string, so a single
            ' substring search can cover all of them.
            For I = 0 To Changes.Count - 1
                ChangedValues += Changes(I)
            Next
            ' Drops the final character of the joined string; the guard prevents Left with a
            ' negative length when nothing changed.
            If Len(ChangedValues) > 0 Then ChangedValues = Left(ChangedValues, Len(ChangedValues) - 1)
            ' The deletion marker is detected textually by the exact fragment 'Löschen','1', so a
            ' different quoting or value would not match.
            If InStr(ChangedValues, "'Löschen','1'") > 0 Then
                Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    Dim blnDeleteisOK = CheckOffenePrüftermine(FUGID, SQLConn)
                    If blnDeleteisOK = True Then
                        ' Kennzeichen values build up one per line across calls; the first entry
                        ' gets no leading line break.
                        If Len(strDeletedFZ) > 0 Then
                            strDeletedFZ += vbNewLine & GetKennzeichen(FUGID, SQLConn)
                        Else
                            strDeletedFZ += GetKennzeichen(FUGID, SQLConn)
                        End If
                        FindPrueftermineBeforeDelete = True
                    End If
                End Using
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' True as soon as the view holds at least one row for this FuGID whose Prüfstatus is 'offen'.
    ''' It uses the caller's open connection and does not close it. Errors give False.
    ''' </summary>
    Private Function CheckOffenePrüftermine(FuGID As Long, SQLConn As SqlClient.SqlConnection) As Boolean
        CheckOffenePrüftermine = False
        Try
            Dim strSQL = "SELECT PrüfTerminID FROM vw_Prüftermine WHERE FuGID=@FuGID AND Prüfstatus=@Status"
            Using PrueftageCMD As New SqlClient.SqlCommand(strSQL, SQLConn)
                PrueftageCMD.Parameters.AddWithValue("@FuGID", FuGID)
                PrueftageCMD.Parameters.AddWithValue("@Status", "offen")
                Using Reader = PrueftageCMD.ExecuteReader
                    If Reader.HasRows = True Then
                        CheckOffenePrüftermine = True
                    End If
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' True if any row for the ID has both Preis and Extern equal to 0; with no matching row it
    ''' stays False.
    ''' </summary>
    Private Function MustShowPreisMessage(ID As Long) As Boolean
        MustShowPreisMessage = False
        ' strSQL is not declared here, so this assignment overwrites a shared field that other
        ' code may also use.
        strSQL = "SELECT Preis,Extern FROM vw_FahrzeugundGeräte WHERE FuGID=@FUGID"
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using FillCMD As New SqlClient.SqlCommand(strSQL, SQLConn)
                FillCMD.Parameters.AddWithValue("@FUGID", ID)
                Using Reader = FillCMD.ExecuteReader
                    While Reader.Read
                        Dim dblPreisIntern As Double = Reader("Preis")
                        Dim dblPreisExtern As Double = Reader("Extern")
                        If dblPreisIntern = 0 And dblPreisExtern = 0 Then
                            MustShowPreisMessage = True
                        End If
                    End While
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Applies the same internal, external and percentage values to every selected grid row. Each
    ''' value is written into the form fields and then SQL_SaveOrUpdate is called for that row's ID,
    ''' so the save picks up these field contents.
    ''' </summary>
    Public Sub Nachrechnen(Intern As Decimal, extern As Decimal, proz As Decimal)
        Dim lngID As Long
        For I = 0 To MainPagePropertys.DGFlexi.SelectedItems.Count - 1
            ' After the loop lngID holds the last selected row's ID; with no selection it stays 0,
            ' which selects the "not saved" branch below.
            lngID = MainPagePropertys.DGFlexi.SelectedItems(I).row(MainPagePropertys.strTableIDField)
            UC_Preis.Content.children(0).text = Intern
            UC_Extern.Content.children(0).text = extern
            UC_txtProzente.Content.children(0).text = proz
            SQL_SaveOrUpdate(lngID, lngActYear)
        Next
        ' The collected changes must reach CheckMessageChangePreise before the list is cleared on
        ' the next line, otherwise it would receive nothing.
        CheckMessageChangePreise(New List(Of Long) From {-598490967, -1760513098}, MainPagePropertys.lstCheckChanges)
        MainPagePropertys.lstCheckChanges.Clear()
        ' Locks the fields again and hides the save buttons now that all rows have been written.
        SetFields_LockVisibility(Visibility.Collapsed, Me)
        ShowPageSaveButton(False, Me, False, btnAbort, btnSave, btnNew, btnSaveAndNext, Me.UC_Flexi, 0)
        If lngID > 0 Then
            Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                WriteIntoCynerenErrorLog("Die Eingaben zum Preise ändern wurden bestätigt", strActUsername, lngActUserID, strActModul, lngActDBObjectID, "", SQLConn)
            End Using
            ' Rebuilds the grid with the last saved ID passed in, whereas the failure branch
            ' passes the grid's SelectedIndex instead.
            Me.UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, lngID, -1, 0, False)
            ShowStatusInfo("Datensatz gespeichert", "Green", 1, False)
        Else
            Me.UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, False, MainPagePropertys.DGFlexi.SelectedIndex, -1, 0, False)
            ShowStatusInfo("Datensatz nicht gespeichert!", "Red", 2, False)
        End If
    End Sub

    Private Sub SetPreisermittlung_Click(sender As Object, e As RoutedEventArgs)
        CheckPreisermittlung()
    End Sub

    ''' <summary>
    ''' With Show True, each of six named indicator panels is made visible and marked green or red,
    ''' depending on whether its input is non-zero. If any input is zero or can't be compared, the
    ''' internal and external price boxes turn light red; otherwise they turn light green. With Show
    ''' False, everything is reset to hidden and white.
    ''' </summary>
    Private Sub ShowPreisermittlungInfo(Show As Boolean)
        Dim MustShow As Boolean = True
        Dim col As SolidColorBrush
        If Show = True Then
            Preisinfo.Visibility = Visibility.Visible
            MustShow = True
            For Each sp As StackPanel In FindLogicalChildren(Of StackPanel)(Me)
                If sp.Name = "SP_PreisermittlungInfo_UC_Anschaffungsdatum" Then
                    sp.Visibility = Visibility.Visible
                    Try
                        ' A non-numeric text such as "abc" compared with 0 throws a cast
                        ' exception, which the Catch treats the same as a missing value.
                        If Nz(UC_Anschaffungsdatum.Content.children(0).text, 0) = 0 Then
                            SetSP_PreisermittlungInfo(False, sp)
                            MustShow = False
                        Else
                            SetSP_PreisermittlungInfo(True, sp)
                        End If
                    Catch ex As Exception
                        SetSP_PreisermittlungInfo(False, sp)
                        MustShow = False
                    End Try
                End If
                If sp.Name = "SP_PreisermittlungInfo_UC_Anschaffungspreis" Then
                    sp.Visibility = Visibility.Visible
                    Try
                        If Nz(UC_Anschaffungspreis.Content.children(0).text, 0) = 0 Then
                            SetSP_PreisermittlungInfo(False, sp)
                            MustShow = False
                        Else
                            SetSP_PreisermittlungInfo(True, sp)
                        End If
                    Catch ex As Exception
                        SetSP_PreisermittlungInfo(False, sp)
                        MustShow = False
                    End Try
                End If
                If sp.Name = "SP_PreisermittlungInfo_UC_Nutzungsdauer" Then
                    sp.Visibility = Visibility.Visible
                    Try
                        If Nz(UC_NutzungsdauerJahre.Content.children(0).text, 0) = 0 Then
                            MustShow = False
                            SetSP_PreisermittlungInfo(False, sp)
                        Else
                            SetSP_PreisermittlungInfo(True, sp)
                        End If
                    Catch ex As Exception
                        SetSP_PreisermittlungInfo(False, sp)
                        MustShow = False
                    End Try
                End If
                If sp.Name = "SP_PreisermittlungInfo_UC_BetriebsstdJahr" Then
                    sp.Visibility = Visibility.Visible
                    Try
                        If Nz(UC_BetriebsstdJahr.Content.children(0).text, 0) = 0 Then
                            MustShow = False
                            SetSP_PreisermittlungInfo(False, sp)
                        Else
                            SetSP_PreisermittlungInfo(True, sp)
                        End If
                    Catch ex As Exception
                        SetSP_PreisermittlungInfo(False, sp)
                        MustShow = False
                    End Try
                End If
                If sp.Name = "SP_PreisermittlungInfo_UC_BetriebsstoffeStd" Then
                    sp.Visibility = Visibility.Visible
                    Try
                        If Nz(UC_BetriebsstoffeStd.Content.children(0).text, 0) = 0 Then
                            MustShow = False
                            SetSP_PreisermittlungInfo(False, sp)
                        Else
                            SetSP_PreisermittlungInfo(True, sp)
                        End If
                    Catch ex As Exception
                        SetSP_PreisermittlungInfo(False, sp)
                        MustShow = False
                    End Try
                End If
                If sp.Name = "SP_PreisermittlungInfo_UC_ReparaturJahr" Then
                    sp.Visibility = Visibility.Visible
                    Try
                        If Nz(UC_ReparaturJahr.Content.children(0).text, 0) = 0 Then
                            MustShow = False
                            SetSP_PreisermittlungInfo(False, sp)
                        Else
                            SetSP_PreisermittlungInfo(True, sp)
                        End If
                    Catch ex As Exception
                        SetSP_PreisermittlungInfo(False, sp)
                        MustShow = False
                    End Try
                End If
            Next
            ' Green comes from a resource lookup on this page, while red is read from
            ' Default_Red_Light1 directly.
            col = Nothing
            If MustShow = True Then
                col = Me.FindResource("Default_Green_Light1")
            Else
                col = Default_Red_Light1
            End If
            UC_Preis.Content.children(0).background = col
            UC_Extern.Content.children(0).background = col
        Else
            Preisinfo.Visibility = Visibility.Collapsed
            UC_Preis.Content.children(0).background = White
            UC_Extern.Content.children(0).background = White
            For Each sp As StackPanel In FindLogicalChildren(Of StackPanel)(Me)
                ' 23 is the length of the prefix "SP_PreisermittlungInfo_", so all indicator
                ' panels are collapsed, not only those checked above.
                If Left(sp.Name, 23) = "SP_PreisermittlungInfo_" Then
                    sp.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Expects the panel's first child to be a Border and its second an Image; any other layout
    ''' makes these casts throw.
    ''' </summary>
    Private Sub SetSP_PreisermittlungInfo(Ok As Boolean, SP As StackPanel)
        Dim bdr As Border = SP.Children(0)
        Dim Imginfo As Image = SP.Children(1)
        If Ok = True Then
            bdr.Background = Default_Green
            ' Pack URIs load the icons embedded in the ValtaRel assembly.
            Imginfo.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/check_green_24px.png"))
        Else
            bdr.Background = Default_Red
            Imginfo.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/warning_red_24px.png"))
        End If
    End Sub


    ''' <summary>
    ''' The indicators appear only while the mouse is over the button and are removed on leave.
    ''' </summary>
    Private Sub btnPreisermittlung_MouseEnter(sender As Object, e As MouseEventArgs)
        ShowPreisermittlungInfo(True)
    End Sub

    Private Sub btnPreisermittlung_MouseLeave(sender As Object, e As MouseEventArgs)
        ShowPreisermittlungInfo(False)
    End Sub

    ''' <summary>
    ''' Parses the percentage in the current culture with currency style; if parsing fails nothing
    ''' is calculated. The text box's Tag selects the direction: "extern" computes the difference
    ''' percent, and "diff" computes the external price from the percentage.
    ''' </summary>
    Private Sub btnCalcExtern_Click(sender As Object, e As RoutedEventArgs)
        Dim ProzTextBox As TextBox = UC_txtProzente.Content.children(0)
        Dim dblProzExtern As Decimal = 0
        If Decimal.TryParse(ProzTextBox.Text, NumberStyles.Currency, CultureInfo.CurrentCulture, dblProzExtern) = True Then
            Dim ConvPreisIntern As Decimal = Nz(UC_Preis.Content.Children(0).Text, 0)
            Dim ConvPreisExtern As Decimal = Nz(txtExtern.Text, 0)
            ' boolAllowChangePreise is False while the text boxes are written. It is set back to
            ' True afterwards in every case, because exceptions are caught inside.
            boolAllowChangePreise = False
            Try
                If ProzTextBox.Tag.ToString = "extern" Then
                    ' Example: internal 200, external 250 gives ((250-200)/200)*100 = 25. An
                    ' internal price of 0 throws a Decimal division error, which is caught and
                    ' leaves txtDifferenz unchanged.
                    txtDifferenz.Text = Math.Round(((ConvPreisExtern - ConvPreisIntern) / ConvPreisIntern) * 100, 2, MidpointRounding.AwayFromZero)
                ElseIf ProzTextBox.Tag.ToString = "diff" Then
                    ' Example: internal 200 with 10 percent gives 200 + (200*10)/100 = 220,
                    ' formatted by GetDeziNumber into txtExtern.
                    txtExtern.Text = GetDeziNumber(ConvPreisIntern + ((ConvPreisIntern * dblProzExtern) / 100))
                End If
            Catch ex As Exception

            End Try
            boolAllowChangePreise = True
        End If
    End Sub

    ''' <summary>
    ''' Both buttons hand a fixed numeric function code with no argument to MakeFunction.
    ''' </summary>
    Private Sub btnVerwPrueftermine_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(132, "")
    End Sub

    Private Sub btnVerwErsatzteile_Click(sender As Object, e As RoutedEventArgs)
        MakeFunction(137, "")
    End Sub

End Class
