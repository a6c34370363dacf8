' ModExcel (011): the ClosedXML export writes the Flexi table below one header per exported column.
' The module is Friend, so its writer is reached by reflection, as ExportFlexiToExcel_ClosedXml calls it.
Imports System.Reflection
Imports ClosedXML.Excel

Public Class ModExcelTests

    Private Shared Sub WriteTable(dt As DataTable, ws As IXLWorksheet, cols As List(Of ValtaRel.FlexiColumnDetails))
        Dim modExcel As Type = GetType(ValtaRel.FlexiColumnDetails).Assembly.GetType("ValtaRel.ModExcel", True)
        Dim writer As MethodInfo = modExcel.GetMethod("FastDtToExcel_ClosedXml", BindingFlags.NonPublic Or BindingFlags.Static)
        writer.Invoke(Nothing, New Object() {dt, ws, 2, 1, cols})
    End Sub

    <Fact>
    Public Sub ClosedXmlExport_KeepsValuesUnderTheirHeaders()
        Dim dt As New DataTable()
        dt.Columns.Add("Kennzeichen", GetType(String))
        dt.Columns.Add("Preis", GetType(Decimal))
        dt.Columns.Add("Datum", GetType(String))
        dt.Rows.Add("B-AB 12", 12.5D, "2025-02-03")
        dt.Rows.Add("00123", 7D, "kein Datum")

        ' "Fehlt" has a header but no column in the table: the next value must still sit under "Preis".
        Dim cols As New List(Of ValtaRel.FlexiColumnDetails) From {
            New ValtaRel.FlexiColumnDetails With {.ColumnName = "[Kennzeichen]", .ColumnType = "Text"},
            New ValtaRel.FlexiColumnDetails With {.ColumnName = "Fehlt", .ColumnType = "Text"},
            New ValtaRel.FlexiColumnDetails With {.ColumnName = "Preis", .ColumnType = "Zahl"},
            New ValtaRel.FlexiColumnDetails With {.ColumnName = "Datum", .ColumnType = "Datum"}}

        Using wb As New XLWorkbook()
            Dim ws = wb.Worksheets.Add("Flexi")
            WriteTable(dt, ws, cols)

            Assert.Equal("B-AB 12", ws.Cell(2, 1).GetString())
            Assert.True(ws.Cell(2, 2).IsEmpty())
            Assert.Equal(12.5D, ws.Cell(2, 3).GetValue(Of Decimal)())
            Assert.Equal(New Date(2025, 2, 3), ws.Cell(2, 4).GetDateTime())
            ' Numeric-looking text stays text (leading zeros), an unparsable date stays as written.
            Assert.Equal("00123", ws.Cell(3, 1).GetString())
            Assert.Equal("@", ws.Cell(3, 1).Style.NumberFormat.Format)
            Assert.Equal("kein Datum", ws.Cell(3, 4).GetString())
        End Using
    End Sub
End Class
