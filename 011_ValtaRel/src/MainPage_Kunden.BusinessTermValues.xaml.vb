' Keeps dated customer business term values in tbl_Kunden_businessTerms and fills billing-address
' fields on the customer page. ValidateCynerenKundeBusinessTermValue finds the row valid on a
' given date. It then hands off to the delete, update or insert routine, and all of them run on
' the caller's open SqlConnection. Each write sends one batch that loads a single row into a
' table-type variable and passes it to a stored procedure. Database errors are shown in a message
' box and not rethrown, so callers carry on after a failed step. The click handlers copy the name
' and split a combined postcode-and-city text into separate fields.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.SqlServer.Types
Imports MahApps.Metro.Controls
Imports cyneren.base

Partial Public Class MainPage_Kunden
    Inherits Page


    ''' <summary>
    ''' Decides between delete, update and insert for one customer and term. Only the row whose
    ''' validFrom..validTo range, bounds included, contains ActDate counts as existing. An empty
    ''' Value on an existing row deletes it, and any other Value updates it. With no matching row,
    ''' only a non-empty Value is inserted, so an empty value for a missing term does nothing.
    ''' </summary>
    Private Sub ValidateCynerenKundeBusinessTermValue(Kundennummer As Long, BT As String, Value As String, ClientID As Long, ActDate As Date, ValidFrom As Date, ValidTo As Date, SQLConn As SqlConnection)
        Dim strSQL As String
        Dim btId As SqlHierarchyId

        Try
            strSQL = "SELECT *
            FROM tbl_Kunden_businessTerms 
            WHERE businessTerm=@BT
            AND Kundennummer=@Kundennummer
            AND validFrom <= @ValidDate
            AND validTo >= @ValidDate"
            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@Kundennummer", Kundennummer)
                SQLCommand.Parameters.AddWithValue("@BT", BT)
                SQLCommand.Parameters.AddWithValue("@ValidDate", Functions.FormatDateToSQLDate(ActDate))
                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader()
                    If SQLReader.HasRows Then
                        ' If several rows overlap ActDate, the loop leaves btId holding the last
                        ' row read, and only that row is updated or deleted.
                        While SQLReader.Read
                            btId = SQLReader("btId")
                        End While
                        ' --- update busienssTermValue, else delete it ----------
                        If Len(Value) = 0 Then
                            ' The existing row is identified by its btId, and the period sent with
                            ' it is ValidFrom/ValidTo, not ActDate.
                            Call DeleteKundenBusinessTermValue(btId, BT, Kundennummer, ActDate, ValidFrom, ValidTo, SQLConn)
                        Else
                            Call UpdateKundenBusinessTermValue(Value, btId, BT, Kundennummer, ActDate, ValidFrom, ValidTo, SQLConn)
                        End If
                    Else
                        ' --- insert busienssTermValue, if there is a value
                        If Len(Value) > 0 Then
                            ' --- insertKundenBusinessTerm if it was not there
                            Call InsertKundenBusinessTermValue(BT, Value, Kundennummer, ActDate, ValidFrom, ValidTo, SQLConn)
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Swallowing the exception here means a failed lookup produces no insert, update or
            ' delete.
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub InsertKundenBusinessTermValue(BT As String, Value As String, Kundennummer As Long, ActDate As Date, ValidFrom As Date, ValidTo As Date, SQLConn As SqlConnection)
        Dim strSQL As String

        Try
            ' Everything runs in one batch so the btId returned by Kunden_businessTerm_getNextBtId
            ' for this customer and term can go straight into the table-type row. The client never
            ' sees or supplies the new id.
            strSQL = "
            DECLARE @btId HIERARCHYID;
            DECLARE @KundenBusinessTermsToInsert [dbo].[tblt_Kunden_businessTerm_Values];

            EXEC [dbo].Kunden_businessTerm_getNextBtId 
            @Kundennummer = @Kundennummer,
            @businessTerm = @businessTerm,
            @nextBtId = @btId OUTPUT;

            INSERT INTO @KundenBusinessTermsToInsert (
                Kundennummer, btId, businessTerm, businessTermValue, validFrom, validTo
            ) VALUES (
                @Kundennummer, @btId, @businessTerm, @businessTermValue, @ValidFrom, @ValidTo
            );

            EXEC [dbo].Kunden_insert_businessTerms 
            @KundenBusinessTermsToInsert = @KundenBusinessTermsToInsert;
            "
            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@Kundennummer", Kundennummer)
                SQLCommand.Parameters.AddWithValue("@businessTerm", BT)
                ' No hierarchyid parameter is needed here because the id is generated inside the
                ' batch.
                SQLCommand.Parameters.AddWithValue("@businessTermValue", Value)
                SQLCommand.Parameters.AddWithValue("@ValidFrom", Functions.FormatDateToSQLDate(ValidFrom))
                SQLCommand.Parameters.AddWithValue("@ValidTo", Functions.FormatDateToSQLDate(ValidTo))
                SQLCommand.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Sub UpdateKundenBusinessTermValue(Value As String, HierarchyID As SqlHierarchyId, BT As String, Kundennummer As Long, ActDate As Date, ValidFrom As Date, ValidTo As Date, SQLConn As SqlConnection)
        Dim strSQL As String

        Try
            ' Sends the existing btId with the new value and period to Kunden_update_businessTerms
            ' as a one-row table-type variable. Before that, it creates an empty session temp
            ' table with the columns of tblt_Kunden_businessTerms_ValidateResult.
            strSQL = "
            DECLARE @KundenBusinessTermsToUpdate [dbo].[tblt_Kunden_businessTerm_Values];
            DECLARE @tmpBtInsertRes tblt_Kunden_businessTerms_ValidateResult;

            INSERT INTO @KundenBusinessTermsToUpdate (
                Kundennummer, btId, businessTerm, businessTermValue, validFrom, validTo
            ) VALUES (
                @Kundennummer, @HierarchyID, @businessTerm, @businessTermValue, @ValidFrom, @ValidTo
            );

            IF OBJECT_ID('tempdb..#Kunden_update_businessTermsResults') IS NOT NULL
                DROP TABLE #Kunden_update_businessTermsResults;

            SELECT * INTO #Kunden_update_businessTermsResults FROM @tmpBtInsertRes;

            EXECUTE [dbo].Kunden_update_businessTerms 
                @KundenBusinessTermsToUpdate = @KundenBusinessTermsToUpdate;
            "
            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@Kundennummer", Kundennummer)
                SQLCommand.Parameters.AddWithValue("@businessTerm", BT)
                SQLCommand.Parameters.AddWithValue("@businessTermValue", Value)
                SQLCommand.Parameters.AddWithValue("@ValidFrom", Functions.FormatDateToSQLDate(ValidFrom))
                SQLCommand.Parameters.AddWithValue("@ValidTo", Functions.FormatDateToSQLDate(ValidTo))
                ' A hierarchyid has to travel as a UDT parameter that names its SQL type, so this
                ' parameter is built by hand instead of through AddWithValue.
                Dim sqlParam As SqlParameter = New SqlParameter("@HierarchyID", SqlDbType.Udt)
                sqlParam.UdtTypeName = "HIERARCHYID"
                sqlParam.Value = HierarchyID
                SQLCommand.Parameters.Add(sqlParam)
                SQLCommand.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub DeleteKundenBusinessTermValue(HierarchyID As SqlHierarchyId, BT As String, Kundennummer As Long, ActDate As Date, ValidFrom As Date, ValidTo As Date, SQLConn As SqlConnection)
        Dim strSQL As String

        Try
            ' Mirrors the update batch, but sends NULL as businessTermValue. The row to remove is
            ' identified by btId together with customer, term and period.
            strSQL = "
            DECLARE @KundenBusinessTermsToDelete [dbo].[tblt_Kunden_businessTerm_Values];
            DECLARE @tmpBtInsertRes tblt_Kunden_businessTerms_ValidateResult;

            INSERT INTO @KundenBusinessTermsToDelete (
                Kundennummer, btId, businessTerm, businessTermValue, validFrom, validTo
            ) VALUES (
                @Kundennummer, @HierarchyID, @businessTerm, NULL, @ValidFrom, @ValidTo
            );

            IF OBJECT_ID('tempdb..#Kunden_delete_businessTermsResults') IS NOT NULL
                DROP TABLE #Kunden_delete_businessTermsResults;

            SELECT * INTO #Kunden_delete_businessTermsResults FROM @tmpBtInsertRes;

            EXEC [dbo].Kunden_delete_businessTerms
            @KundenBusinessTermsToDelete = @KundenBusinessTermsToDelete;"

            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@Kundennummer", Kundennummer)
                SQLCommand.Parameters.AddWithValue("@businessTerm", BT)
                SQLCommand.Parameters.AddWithValue("@ValidFrom", Functions.FormatDateToSQLDate(ValidFrom))
                SQLCommand.Parameters.AddWithValue("@ValidTo", Functions.FormatDateToSQLDate(ValidTo))
                Dim sqlParam As SqlParameter = New SqlParameter("@HierarchyID", SqlDbType.Udt)
                sqlParam.UdtTypeName = "HIERARCHYID"
                sqlParam.Value = HierarchyID
                SQLCommand.Parameters.Add(sqlParam)
                SQLCommand.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value valid on ActDate as a string, or "" when no row matches or the query
    ''' fails. The function has no declared return type, so callers receive it as Object. If several
    ''' rows match, only the first one read is returned.
    ''' </summary>
    Private Function GetKundenBusinessTermValue(BT As String, Kundennummer As Long, ActDate As Date, SQLConn As SqlConnection)
        Dim strValue As String = ""
        Dim strSQL As String

        Try
            strSQL = "SELECT businessTermValue
            FROM tbl_Kunden_businessTerms 
            WHERE businessterm=@BT
            AND Kundennummer=@Kundennummer
            AND validFrom <= @ValidDate
            AND validTo >= @ValidDate"
            Using SQLCommand As New SqlCommand(strSQL, SQLConn)
                SQLCommand.Parameters.AddWithValue("@Kundennummer", Kundennummer)
                SQLCommand.Parameters.AddWithValue("@BT", BT)
                SQLCommand.Parameters.AddWithValue("@ValidDate", Functions.FormatDateToSQLDate(ActDate))
                Using SQLReader As SqlDataReader = SQLCommand.ExecuteReader()
                    If SQLReader.Read Then
                        strValue = SQLReader("businessTermValue")
                    End If
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return strValue
    End Function


    Private Sub btnGetNameRG_Click(sender As Object, e As RoutedEventArgs)
        ' Organisations, judged by the salutation text, get the company name. Anyone else gets
        ' first and last name joined by a space, for example "Anna" and "Meier" give "Anna Meier".
        If IsOrganisation(TeBlo_Anrede.Text) = True Then
            UC_BT_Name.Content.children(0).text = UC_Name.Content.children(0).text
        Else
            UC_BT_Name.Content.children(0).text = UC_Vorname.Content.children(0).text & " " & UC_NachName.Content.children(0).text
        End If
    End Sub
    ''' <summary>
    ''' Both the postcode and city buttons run the same split, so either one fills both fields.
    ''' </summary>
    Private Sub btnGetPLZ_Click(sender As Object, e As RoutedEventArgs)
        UpdatePlzOrtFromCombined()
    End Sub

    Private Sub btnGetStadt_Click(sender As Object, e As RoutedEventArgs)
        UpdatePlzOrtFromCombined()
    End Sub

    ''' <summary>
    ''' Example: "  12345   Berlin, Deutschland " collapses to "12345 Berlin, Deutschland". The
    ''' first pattern then gives plz "12345" and ort "Berlin, Deutschland", and the suffix strip
    ''' leaves "Berlin". "Wien 1010" fails the first pattern and matches the second, giving plz
    ''' "1010" and ort "Wien".
    ''' </summary>
    Private Sub UpdatePlzOrtFromCombined()
        Dim fullText As String = ""
        ' The whitespace check keeps a Nothing text from reaching Trim.
        If Not String.IsNullOrWhiteSpace(UC_PLZundOrt.Content.children(0).text) Then
            fullText = UC_PLZundOrt.Content.children(0).text
        End If
        fullText = System.Text.RegularExpressions.Regex.Replace(fullText.Trim(), "\s+", " ")
        ' Empty or whitespace-only input leaves every field unchanged.
        If fullText = "" Then Exit Sub
        Dim match As System.Text.RegularExpressions.Match =
        System.Text.RegularExpressions.Regex.Match(
            fullText, "^(?<plz>\d{4,5})\s+(?<ort>.+)$",
            System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' The postcode-first form is tried first, and the city-first form is only a fallback.
        If Not match.Success Then
            match = System.Text.RegularExpressions.Regex.Match(
                fullText, "^(?<ort>.+?)\s+(?<plz>\d{4,5})$",
                System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If
        ' Text without a 4 or 5 digit postcode at either end changes nothing.
        If Not match.Success Then Exit Sub
        Dim plz As String = match.Groups("plz").Value.Trim()
        Dim ort As String = match.Groups("ort").Value.Trim()
        ort = System.Text.RegularExpressions.Regex.Replace(ort, "\s+", " ")
        ' Strips a trailing ", DE" or ", Deutschland" in any letter case, so the country name does
        ' not end up in the city field.
        ort = System.Text.RegularExpressions.Regex.Replace(
            ort, "(\s*,\s*(DE|Deutschland))\s*$", "",
            System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        UC_BT_Postleitzahl.Content.children(0).text = plz
        UC_BT_Stadt.Content.children(0).text = ort
        ' Four-digit codes are left-padded before the country check, so "1010" is tested as
        ' "01010". The unpadded plz is what goes into the field.
        Dim normalizedPLZ As String = plz.PadLeft(5, "0"c)
        If IstPLZInDeutschland(normalizedPLZ) Then
            Dim cb = DirectCast(UC_BT_Land.Content.children(0), ComboBox)
            ' The country is set to "DE" only when the combo box has no selected index, no
            ' selected value and no typed text, so a country already chosen is never overwritten.
            If cb.SelectedIndex < 0 AndAlso
           (cb.SelectedValue Is Nothing OrElse CStr(cb.SelectedValue) = "") AndAlso
           String.IsNullOrWhiteSpace(cb.Text) Then
                cb.SelectedValue = "DE"
            End If
        End If
    End Sub


    ''' <summary>
    ''' Configures the passed descriptor through late binding and returns the same object. The
    ''' geometry is described as a Geography-type column of tblKunden keyed by Kundennummer, with no
    ''' X/Y or geostring columns and no coordinate conversion.
    ''' </summary>
    Function Set_clsPOIInformations(clsInfos)
        clsInfos.HasXY = False
        clsInfos.HasGeostring = False
        clsInfos.HasGeotype = True
        clsInfos.MustXYUmrechnen = False

        ' The table and key-field names are plain strings, so a renamed table or column must be
        ' changed here as well.
        clsInfos.strMainTable = "tblKunden"
        clsInfos.strMainIDField = "Kundennummer"

        clsInfos.strTableField_Y = ""
        clsInfos.strTableField_X = ""
        clsInfos.strTableField_Geostring = ""
        clsInfos.strTableField_GeoType = "Geography"
        Return clsInfos
    End Function


End Class
