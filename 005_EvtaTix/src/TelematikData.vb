' Loads report data for one TeleEinsatzID by calling a stored procedure with a table-valued
' parameter and keeping up to three returned result sets in the public properties. LoadTeleData
' builds the one-row parameter table, GetMultipleRecordSets runs the procedure and collects every
' result set, and RoundColumnToDecimals then rounds data columns in place. The first result set
' drives which data columns are rounded and to how many places. Properties whose result set is not
' returned keep their earlier values.
Imports System.Data.SqlClient
Imports cyneren.base

Public Class TelematikData


    Public Property dtReportColumns As DataTable
    Public Property dtReportHeader As DataTable
    Public Property dtReportData As DataTable


    Public Sub LoadTeleData(intTeleEinsatzId As Integer)

        ' Create a DataTable for TVP
        Dim tvpParameter As DataTable = New DataTable()
        ' The single Integer column must match the shape of the server table type passed as
        ' tvpTypeName, or the call fails.
        tvpParameter.Columns.Add("TeleEinsatzID", GetType(Integer)) ' Define a schema with required columns
        tvpParameter.Rows.Add(intTeleEinsatzId)


        ' Connection String
        Dim connectionString As String = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 600L, False, True, Nothing, -1).ConnectionString

        Dim storedProcedureName As String = "teleGetReportData"
        Dim tvpTypeName As String = "dbo.tblt_teleEinsatzIds"

        ' Result sets are expected in a fixed order: column definitions, header, then data.
        Dim recordSets As List(Of DataTable) = GetMultipleRecordSets(connectionString, storedProcedureName, tvpParameter, tvpTypeName)


        ' Process results
        If recordSets.Count > 0 Then
            Me.dtReportColumns = recordSets(0)
        End If

        If recordSets.Count > 1 Then
            Me.dtReportHeader = recordSets(1)
        End If

        If recordSets.Count > 2 Then
            Me.dtReportData = recordSets(2)
        End If

        ' RoundColumnToDecimals depending on type
        If Me.dtReportData Is Nothing OrElse Me.dtReportColumns Is Nothing Then Exit Sub
        ' Strecke is always rounded to 3 places first; if a column-definition row also names it,
        ' that row's places are applied afterwards.
        RoundColumnToDecimals(Me.dtReportData, "Strecke", 3)

        For Each dataRowColumn As DataRow In Me.dtReportColumns.Rows

            ' Each definition row gives a data column name and its DezimalStellen; names absent
            ' from the data table are only reported and skipped.
            RoundColumnToDecimals(Me.dtReportData, dataRowColumn("GeraetGrpID_TeleKennzahlStandardID_TeleKennzahlClientID").ToString(), CInt(dataRowColumn("DezimalStellen")))

        Next


    End Sub


    Public Function GetMultipleRecordSets(connectionString As String, storedProcedureName As String, tvpParameter As DataTable, tvpTypeName As String) As List(Of DataTable)
        Dim recordSets As New List(Of DataTable)()

        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()

                Using command As New SqlCommand(storedProcedureName, connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.CommandTimeout = 120

                    ' Add the TVP parameter
                    Dim tvpSqlParameter As SqlParameter = command.Parameters.AddWithValue("@teleEinsatzIds", tvpParameter)
                    ' Structured plus TypeName makes ADO.NET send the DataTable as a table-valued
                    ' parameter of that server type.
                    tvpSqlParameter.SqlDbType = SqlDbType.Structured
                    tvpSqlParameter.TypeName = tvpTypeName

                    Using reader As SqlDataReader = command.ExecuteReader()
                        ' Process each result set
                        While Not reader.IsClosed
                            ' DataTable.Load moves the reader to the next result set and closes it
                            ' after the last, so each pass adds one table per result set.
                            Dim dataTable As New DataTable()
                            dataTable.Load(reader) ' Load the result set into a DataTable
                            recordSets.Add(dataTable)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Errors are logged and passed on to the caller.
            Console.WriteLine($"Error: {ex.Message}")
            ' A bare Throw keeps the original stack trace; the partly filled list is not returned.
            Throw
        End Try

        Return recordSets
    End Function


    Public Sub RoundColumnToDecimals(dataTable As DataTable, columnName As String, decimalPlaces As Integer)
        ' Check if the column exists in the DataTable
        If Not dataTable.Columns.Contains(columnName) Then
            Console.WriteLine($"Column '{columnName}' not found in the DataTable.")
            Exit Sub
        End If

        ' Loop through all rows in the DataTable
        For Each row As DataRow In dataTable.Rows
            Try
                ' Ensure the column value is not null
                If Not row.IsNull(columnName) Then
                    ' Parse the value as Decimal and round it
                    Dim value As Decimal
                    ' The value is parsed from its string form; Math.Round uses banker's rounding,
                    ' so 1.2345 at 3 places becomes 1.234.
                    If Decimal.TryParse(row(columnName).ToString(), value) Then
                        Dim roundedValue As Decimal = Math.Round(value, decimalPlaces)
                        ' A failed write here is caught below, so only this row is left unrounded.
                        row(columnName) = roundedValue ' Update the value in the row
                    Else
                        Console.WriteLine($"Unable to parse value in column '{columnName}' as Decimal.")
                    End If
                End If
            Catch ex As Exception
                Console.WriteLine($"Error processing row: {ex.Message}")
            End Try
        Next
    End Sub

End Class
