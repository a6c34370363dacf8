' Two helpers nested in the report. HeaderCellHelper styles header cells from a template cell and
' turns a (field, group, sort) tuple into one whose third item is a label read from a lookup of
' header rows. GeraetRowFilter keeps a three-part tuple and matches data rows against it.
Option Compare Text

Imports System.Drawing
Imports System.Linq
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Partial Public Class rptEinsatzbericht
    Inherits DevExpress.XtraReports.UI.XtraReport

    Partial Friend NotInheritable Class HeaderCellHelper

        Public HeaderBorderColor As System.Drawing.Color
        Public WithHeader As Boolean
        ''' <summary>
        ''' Keyed by (group, sort). A missing key gives an empty sequence, so FirstOrDefault yields
        ''' Nothing instead of throwing.
        ''' </summary>
        Public HeadersByGroupSort As System.Linq.ILookup(Of (System.String, System.Int32), System.Data.DataRow)

        ''' <summary>
        ''' Font, colors, padding and width follow src, but alignment, borders and border color are
        ''' forced so all header cells match.
        ''' </summary>
        Friend Sub CopyCellStyle(src As XRTableCell, ByVal dst As XRTableCell)
            dst.StyleName = src.StyleName
            dst.Font = src.Font
            dst.ForeColor = src.ForeColor
            dst.BackColor = src.BackColor
            dst.Padding = src.Padding
            dst.TextAlignment = TextAlignment.MiddleCenter
            dst.Borders = BorderSide.All
            dst.BorderColor = HeaderBorderColor
            dst.BorderWidth = src.BorderWidth
        End Sub

        ''' <summary>
        ''' Falls back to the field name when headers are off, no row matches, or Kennzahl is
        ''' DBNull. For example, ("A","G",2) with WithHeader False returns ("A","G","A").
        ''' </summary>
        Friend Function WithKennzahlLabel(x As ValueTuple(Of String, String, Integer)) As (FieldName As String, Grp As String, Cat As String)
            Dim kennzahl = x.Item1
            If WithHeader Then
                Dim row = HeadersByGroupSort((x.Item2, x.Item3)).FirstOrDefault
                If row IsNot Nothing AndAlso Not IsDBNull(row("Kennzahl")) Then
                    kennzahl = CStr(row("Kennzahl"))
                End If
            End If

            Return (x.Item1, x.Item2, kennzahl)
        End Function

    End Class

    Friend NotInheritable Class GeraetRowFilter

        Public Geraet As (System.String, System.String, System.Int32)

        Public Sub New(other As GeraetRowFilter)
            ' Without a source, Geraet keeps its default: Nothing, Nothing, 0.
            If other IsNot Nothing Then
                Geraet = other.Geraet
            End If
        End Sub

        Friend Function IsGeraetRow(r As System.Data.DataRow) As Boolean
            ' Only the first tuple item is compared, and Option Compare Text makes the match
            ' case-insensitive.
            Return r.Field(Of System.String)("GeraetGrpID_TeleKennzahlStandardID_TeleKennzahlClientID") = Geraet.Item1
        End Function

    End Class
End Class
