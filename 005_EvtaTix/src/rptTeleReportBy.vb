' Declares the fields of a DevExpress report class that derives from XtraReport. The fields are a
' SQL data source, three detail report bands, report and group header bands, a group footer band,
' labels, five XRTable controls and their cells, and a few private string and integer fields. The
' class is Partial, so every part sharing its name compiles into one class with access to these
' fields. The table fields are declared in blocks. Each block has a table, then one row, then a
' run of 26 cells.
Imports DevExpress.XtraReports.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptTeleReportBy
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' SqlDataSource from DevExpress.DataAccess.Sql runs SQL queries and exposes their results as
    ''' data members that reports and bands can bind to. Because it is declared WithEvents, any part
    ''' of this class can handle its events with a Handles clause.
    ''' </summary>
    Friend WithEvents SqlDataSource1 As DevExpress.DataAccess.Sql.SqlDataSource
    ''' <summary>
    ''' These two cells stand apart from the numbered runs of 26 below. They are declared before any
    ''' band, so their position here says nothing about which table owns them.
    ''' </summary>
    Friend WithEvents XrTableCell73 As XRTableCell
    Friend WithEvents XrTableCell74 As XRTableCell
    ''' <summary>
    ''' A DetailReportBand prints its DetailBand once per record of its own data member. This lets
    ''' the report show a second record set inside the main report. DetailReport1 and Detail2 form
    ''' one such pair, and DetailReport2 and Detail3 form the next.
    ''' </summary>
    Friend WithEvents DetailReport1 As DetailReportBand
    Friend WithEvents Detail2 As DetailBand
    Friend WithEvents DetailReport2 As DetailReportBand
    Friend WithEvents Detail3 As DetailBand
    ''' <summary>
    ''' A ReportHeaderBand prints once, at the start of the report it belongs to.
    ''' </summary>
    Friend WithEvents ReportHeader2 As ReportHeaderBand
    ''' <summary>
    ''' XrTableGroups and XrTableRow4 are followed by the 26 cells numbered 75 through 100.
    ''' </summary>
    Friend WithEvents XrTableGroups As XRTable
    Friend WithEvents XrTableRow4 As XRTableRow
    Friend WithEvents XrTableCell75 As XRTableCell
    Friend WithEvents XrTableCell76 As XRTableCell
    Friend WithEvents XrTableCell77 As XRTableCell
    Friend WithEvents XrTableCell78 As XRTableCell
    Friend WithEvents XrTableCell79 As XRTableCell
    Friend WithEvents XrTableCell80 As XRTableCell
    Friend WithEvents XrTableCell81 As XRTableCell
    Friend WithEvents XrTableCell82 As XRTableCell
    Friend WithEvents XrTableCell83 As XRTableCell
    Friend WithEvents XrTableCell84 As XRTableCell
    Friend WithEvents XrTableCell85 As XRTableCell
    Friend WithEvents XrTableCell86 As XRTableCell
    Friend WithEvents XrTableCell87 As XRTableCell
    Friend WithEvents XrTableCell88 As XRTableCell
    Friend WithEvents XrTableCell89 As XRTableCell
    Friend WithEvents XrTableCell90 As XRTableCell
    Friend WithEvents XrTableCell91 As XRTableCell
    Friend WithEvents XrTableCell92 As XRTableCell
    Friend WithEvents XrTableCell93 As XRTableCell
    Friend WithEvents XrTableCell94 As XRTableCell
    Friend WithEvents XrTableCell95 As XRTableCell
    Friend WithEvents XrTableCell96 As XRTableCell
    Friend WithEvents XrTableCell97 As XRTableCell
    Friend WithEvents XrTableCell98 As XRTableCell
    Friend WithEvents XrTableCell99 As XRTableCell
    Friend WithEvents XrTableCell100 As XRTableCell
    ''' <summary>
    ''' XrTableData and XrTableRow5 are followed by the 26 cells numbered 47 through 72. That gives
    ''' this block the same count of cells as the other tables.
    ''' </summary>
    Friend WithEvents XrTableData As XRTable
    Friend WithEvents XrTableRow5 As XRTableRow
    Friend WithEvents XrTableCell47 As XRTableCell
    Friend WithEvents XrTableCell48 As XRTableCell
    Friend WithEvents XrTableCell49 As XRTableCell
    Friend WithEvents XrTableCell50 As XRTableCell
    Friend WithEvents XrTableCell51 As XRTableCell
    Friend WithEvents XrTableCell52 As XRTableCell
    Friend WithEvents XrTableCell53 As XRTableCell
    Friend WithEvents XrTableCell54 As XRTableCell
    Friend WithEvents XrTableCell55 As XRTableCell
    Friend WithEvents XrTableCell56 As XRTableCell
    Friend WithEvents XrTableCell57 As XRTableCell
    Friend WithEvents XrTableCell58 As XRTableCell
    Friend WithEvents XrTableCell59 As XRTableCell
    Friend WithEvents XrTableCell60 As XRTableCell
    Friend WithEvents XrTableCell61 As XRTableCell
    Friend WithEvents XrTableCell62 As XRTableCell
    Friend WithEvents XrTableCell63 As XRTableCell
    Friend WithEvents XrTableCell64 As XRTableCell
    Friend WithEvents XrTableCell65 As XRTableCell
    Friend WithEvents XrTableCell66 As XRTableCell
    Friend WithEvents XrTableCell67 As XRTableCell
    Friend WithEvents XrTableCell68 As XRTableCell
    Friend WithEvents XrTableCell69 As XRTableCell
    Friend WithEvents XrTableCell70 As XRTableCell
    Friend WithEvents XrTableCell71 As XRTableCell
    Friend WithEvents XrTableCell72 As XRTableCell
    ''' <summary>
    ''' DetailReport3 pairs with the DetailBand named DetailSummary. It is followed by
    ''' XrTableSummary and XrTableRow6 with the 26 cells numbered 101 through 126.
    ''' </summary>
    Friend WithEvents DetailReport3 As DetailReportBand
    Friend WithEvents DetailSummary As DetailBand
    Friend WithEvents XrTableSummary As XRTable
    Friend WithEvents XrTableRow6 As XRTableRow
    Friend WithEvents XrTableCell101 As XRTableCell
    Friend WithEvents XrTableCell102 As XRTableCell
    Friend WithEvents XrTableCell103 As XRTableCell
    Friend WithEvents XrTableCell104 As XRTableCell
    Friend WithEvents XrTableCell105 As XRTableCell
    Friend WithEvents XrTableCell106 As XRTableCell
    Friend WithEvents XrTableCell107 As XRTableCell
    Friend WithEvents XrTableCell108 As XRTableCell
    Friend WithEvents XrTableCell109 As XRTableCell
    Friend WithEvents XrTableCell110 As XRTableCell
    Friend WithEvents XrTableCell111 As XRTableCell
    Friend WithEvents XrTableCell112 As XRTableCell
    Friend WithEvents XrTableCell113 As XRTableCell
    Friend WithEvents XrTableCell114 As XRTableCell
    Friend WithEvents XrTableCell115 As XRTableCell
    Friend WithEvents XrTableCell116 As XRTableCell
    Friend WithEvents XrTableCell117 As XRTableCell
    Friend WithEvents XrTableCell118 As XRTableCell
    Friend WithEvents XrTableCell119 As XRTableCell
    Friend WithEvents XrTableCell120 As XRTableCell
    Friend WithEvents XrTableCell121 As XRTableCell
    Friend WithEvents XrTableCell122 As XRTableCell
    Friend WithEvents XrTableCell123 As XRTableCell
    Friend WithEvents XrTableCell124 As XRTableCell
    Friend WithEvents XrTableCell125 As XRTableCell
    Friend WithEvents XrTableCell126 As XRTableCell
    ''' <summary>
    ''' ReportHeader1 and XrLabel3 are a second report header band and a label. Only their types are
    ''' set here.
    ''' </summary>
    Friend WithEvents ReportHeader1 As ReportHeaderBand
    Friend WithEvents XrLabel3 As XRLabel
    ''' <summary>
    ''' A GroupHeaderBand prints each time the value of its group fields changes between records.
    ''' The table block after it, XrTableGroupsSummary with XrTableRow7 and cells 127 through 152,
    ''' again has 26 cells.
    ''' </summary>
    Friend WithEvents GroupHeaderSummary As GroupHeaderBand
    Friend WithEvents XrTableGroupsSummary As XRTable
    Friend WithEvents XrTableRow7 As XRTableRow
    Friend WithEvents XrTableCell127 As XRTableCell
    Friend WithEvents XrTableCell128 As XRTableCell
    Friend WithEvents XrTableCell129 As XRTableCell
    Friend WithEvents XrTableCell130 As XRTableCell
    Friend WithEvents XrTableCell131 As XRTableCell
    Friend WithEvents XrTableCell132 As XRTableCell
    Friend WithEvents XrTableCell133 As XRTableCell
    Friend WithEvents XrTableCell134 As XRTableCell
    Friend WithEvents XrTableCell135 As XRTableCell
    Friend WithEvents XrTableCell136 As XRTableCell
    Friend WithEvents XrTableCell137 As XRTableCell
    Friend WithEvents XrTableCell138 As XRTableCell
    Friend WithEvents XrTableCell139 As XRTableCell
    Friend WithEvents XrTableCell140 As XRTableCell
    Friend WithEvents XrTableCell141 As XRTableCell
    Friend WithEvents XrTableCell142 As XRTableCell
    Friend WithEvents XrTableCell143 As XRTableCell
    Friend WithEvents XrTableCell144 As XRTableCell
    Friend WithEvents XrTableCell145 As XRTableCell
    Friend WithEvents XrTableCell146 As XRTableCell
    Friend WithEvents XrTableCell147 As XRTableCell
    Friend WithEvents XrTableCell148 As XRTableCell
    Friend WithEvents XrTableCell149 As XRTableCell
    Friend WithEvents XrTableCell150 As XRTableCell
    Friend WithEvents XrTableCell151 As XRTableCell
    Friend WithEvents XrTableCell152 As XRTableCell
    ''' <summary>
    ''' XrTable4Summary with XrTableRow8 and cells 153 through 178 is the fifth block of 26 cells.
    ''' </summary>
    Friend WithEvents XrTable4Summary As XRTable
    Friend WithEvents XrTableRow8 As XRTableRow
    Friend WithEvents XrTableCell153 As XRTableCell
    Friend WithEvents XrTableCell154 As XRTableCell
    Friend WithEvents XrTableCell155 As XRTableCell
    Friend WithEvents XrTableCell156 As XRTableCell
    Friend WithEvents XrTableCell157 As XRTableCell
    Friend WithEvents XrTableCell158 As XRTableCell
    Friend WithEvents XrTableCell159 As XRTableCell
    Friend WithEvents XrTableCell160 As XRTableCell
    Friend WithEvents XrTableCell161 As XRTableCell
    Friend WithEvents XrTableCell162 As XRTableCell
    Friend WithEvents XrTableCell163 As XRTableCell
    Friend WithEvents XrTableCell164 As XRTableCell
    Friend WithEvents XrTableCell165 As XRTableCell
    Friend WithEvents XrTableCell166 As XRTableCell
    Friend WithEvents XrTableCell167 As XRTableCell
    Friend WithEvents XrTableCell168 As XRTableCell
    Friend WithEvents XrTableCell169 As XRTableCell
    Friend WithEvents XrTableCell170 As XRTableCell
    Friend WithEvents XrTableCell171 As XRTableCell
    Friend WithEvents XrTableCell172 As XRTableCell
    Friend WithEvents XrTableCell173 As XRTableCell
    Friend WithEvents XrTableCell174 As XRTableCell
    Friend WithEvents XrTableCell175 As XRTableCell
    Friend WithEvents XrTableCell176 As XRTableCell
    Friend WithEvents XrTableCell177 As XRTableCell
    Friend WithEvents XrTableCell178 As XRTableCell
    Friend WithEvents XrLabel4 As XRLabel
    ''' <summary>
    ''' GroupHeaderProdukt is a second group header band. GroupFooterBand1 prints when a group ends,
    ''' and XrLabel5 is the last label declared.
    ''' </summary>
    Friend WithEvents GroupHeaderProdukt As GroupHeaderBand
    Friend WithEvents GroupFooterBand1 As GroupFooterBand
    Friend WithEvents XrLabel5 As XRLabel

    ''' <summary>
    ''' A class-level Dim is Private, so these four strings are visible only inside this class and
    ''' its other partial parts. They hold Nothing until something assigns them.
    ''' </summary>
    Dim strTableName1 As String
    Dim strTableName2 As String
    Dim strTableName3 As String
    Dim strTableName4 As String

    ''' <summary>
    ''' These two integers are Private and start at 0. Any part of the class that reads them before
    ''' setting them gets 0.
    ''' </summary>
    Dim _summaryRowIndex As Integer
    Dim _summaryRowCount As Integer
    ''' <summary>
    ''' strStoredProcedure is a Private string that starts as Nothing, like the table-name fields
    ''' above.
    ''' </summary>
    Dim strStoredProcedure As String

End Class
