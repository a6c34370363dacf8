Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

''' <summary>
''' Bausteine für die Layouts der Tele-Berichte, deren Designer-Teil fehlt (Einheit mm, Dpi 25.4,
''' A4 quer wie rptTeleReportBy).
''' </summary>
Friend Module ReportLayout

    ''' <summary>
    ''' With Dpi 25.4, one layout unit is one millimetre, since an inch is 25.4 mm.
    ''' </summary>
    Friend Const LayoutDpi As Single = 25.4!
    ''' <summary>
    ''' Default table width: the 297 mm page less the 5 and 5.5 side margins set in SeiteEinrichten
    ''' leaves 286.5, so 286 fits.
    ''' </summary>
    Friend Const LayoutBreite As Single = 286.0!
    Friend ReadOnly HeaderFarbe As Color = Color.FromArgb(25, 112, 189)

    ''' <summary>
    ''' Zelle mit festem Text oder, wenn feld angegeben ist, mit der Bindung [feld]. Ist zelle Nothing (ein
    ''' noch leeres Feld des Berichts), wird sie angelegt und dem Feld zugewiesen.
    ''' </summary>
    Friend Function NeueZelle(ByRef zelle As XRTableCell, name As String, Optional text As String = "", Optional feld As String = Nothing) As XRTableCell
        ' zelle is ByRef, so a cell created here is also written back into the caller's report
        ' field. NummerierteZellen passes Nothing, so each call there makes a new cell.
        If zelle Is Nothing Then zelle = New XRTableCell()
        zelle.Name = name
        zelle.Dpi = LayoutDpi
        zelle.Text = text
        ' All cells get weight 1, so a row shares its width equally: five cells in a 286 mm table
        ' are 57.2 mm each.
        zelle.Weight = 1.0R
        zelle.Multiline = True
        ' Half a millimetre of padding left and right, none at the top and bottom.
        zelle.Padding = New PaddingInfo(0.5!, 0.5!, 0.0!, 0.0!, LayoutDpi)
        If feld IsNot Nothing Then
            ' The column name is wrapped in brackets, so feld "7" gives the expression [7].
            zelle.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[" & feld & "]"))
        End If
        Return zelle
    End Function

    ''' <summary>
    ''' Zellen namePrefix1..n, gebunden an die nummerierten Spalten [ersteSpalte] bis [ersteSpalte+anzahl-1]
    ''' (siehe ReportHelpers.BuildNumberedSelect).
    ''' </summary>
    Friend Function NummerierteZellen(namePrefix As String, ersteSpalte As Integer, anzahl As Integer) As XRTableCell()
        Dim result As New List(Of XRTableCell)
        ' For ersteSpalte 4 and anzahl 3 with prefix "txtWert", this makes cells txtWert1 to
        ' txtWert3 bound to [4], [5] and [6]. An anzahl of 0 or less gives an empty array.
        For i As Integer = 0 To anzahl - 1
            result.Add(NeueZelle(Nothing, namePrefix & (i + 1).ToString, "", (ersteSpalte + i).ToString))
        Next
        Return result.ToArray
    End Function

    ''' <summary>
    ''' Each call adds the one row it is given, so a second call on the same table appends another
    ''' row. The cells then split breite by their weights.
    ''' </summary>
    Friend Sub NeueTabelle(tabelle As XRTable, name As String, zeile As XRTableRow, zeilenName As String, zellen As XRTableCell(),
                           x As Single, y As Single, Optional breite As Single = LayoutBreite, Optional hoehe As Single = 5.0!)
        zeile.Name = zeilenName
        zeile.Dpi = LayoutDpi
        zeile.Weight = 1.0R
        ' The cells go into the row before the row goes into the table.
        zeile.Cells.AddRange(zellen)
        tabelle.Name = name
        tabelle.Dpi = LayoutDpi
        tabelle.LocationFloat = New DevExpress.Utils.PointFloat(x, y)
        tabelle.SizeF = New SizeF(breite, hoehe)
        tabelle.Borders = BorderSide.All
        tabelle.BorderColor = Color.LightGray
        tabelle.Font = New DevExpress.Drawing.DXFont("Arial", 7.0!)
        tabelle.Rows.Add(zeile)
    End Sub

    Friend Sub NeuesLabel(label As XRLabel, name As String, text As String, x As Single, y As Single, breite As Single, hoehe As Single,
                          Optional groesse As Single = 9.0!, Optional fett As Boolean = False)
        label.Name = name
        label.Dpi = LayoutDpi
        label.Text = text
        label.LocationFloat = New DevExpress.Utils.PointFloat(x, y)
        label.SizeF = New SizeF(breite, hoehe)
        ' Bold only when fett is True; otherwise regular.
        label.Font = New DevExpress.Drawing.DXFont("Arial", groesse, If(fett, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXFontStyle.Regular))
    End Sub

    ''' <summary>
    ''' Seitenfuß wie bei den anderen Tele-Berichten: Datum links, Text (Platzhalter "strFuß") Mitte, Seite rechts.
    ''' </summary>
    Friend Sub NeuerSeitenfuss(band As BottomMarginBand, datum As XRPageInfo, text As XRLabel, seite As XRPageInfo)
        band.Name = "BottomMargin"
        band.Dpi = LayoutDpi
        ' 9.52 matches the bottom margin set in SeiteEinrichten, so the footer fills that margin.
        band.HeightF = 9.52!
        datum.Name = "lblDatumFußzeile"
        datum.Dpi = LayoutDpi
        datum.PageInfo = PageInfo.DateTime
        datum.TextFormatString = "{0:dd.MM.yyyy}"
        datum.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 1.0!)
        datum.SizeF = New SizeF(40.0!, 5.0!)
        ' Size 7, not bold. The middle label spans 45 to 241 mm, between the date and the page
        ' number.
        NeuesLabel(text, "txtFußzeile", "strFuß", 45.0!, 1.0!, 196.0!, 5.0!, 7.0!)
        text.TextAlignment = TextAlignment.MiddleCenter
        seite.Name = "lblSeiteFußzeile"
        seite.Dpi = LayoutDpi
        seite.TextFormatString = "Seite {0} von {1}"
        ' The page label runs from 246 to 286 mm, so its right edge is at LayoutBreite. The date
        ' runs from 0 to 40 mm.
        seite.LocationFloat = New DevExpress.Utils.PointFloat(246.0!, 1.0!)
        seite.SizeF = New SizeF(40.0!, 5.0!)
        seite.TextAlignment = TextAlignment.MiddleRight
        ' The three controls print only once they are in the band.
        band.Controls.AddRange(New XRControl() {datum, text, seite})
    End Sub

    ''' <summary>
    ''' Seite A4 quer, Ränder wie rptTeleReportBy.
    ''' </summary>
    Friend Sub SeiteEinrichten(report As XtraReport, datenquelle As DevExpress.DataAccess.Sql.SqlDataSource, dataMember As String)
        report.DataSource = datenquelle
        ' dataMember names the query in datenquelle whose rows drive the detail band.
        report.DataMember = dataMember
        ' Keeping the data source in ComponentStorage stores it together with the report when the
        ' layout is saved.
        report.ComponentStorage.Add(datenquelle)
        report.Dpi = LayoutDpi
        report.Landscape = True
        ' The margins are left, right, top and bottom. The bottom value equals the footer band
        ' height.
        report.Margins = New DevExpress.Drawing.DXMargins(5.0!, 5.5!, 8.2!, 9.52!)
        ' Landscape A4: height 210 and width 297, matching Landscape = True above.
        report.PageHeightF = 210.0!
        report.PageWidthF = 297.0!
        report.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        report.ReportUnit = ReportUnit.TenthsOfAMillimeter
        report.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        report.Version = "25.1"
    End Sub

End Module
