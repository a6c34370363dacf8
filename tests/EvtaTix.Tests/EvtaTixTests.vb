' 005's report jobs that run without WPF: which report class each ObjectID of the launch argument reaches.
Public Class EvtaTixTests

    ''' <summary>
    ''' Sets the ObjectID before FillDicReport runs and empties all six registries first, so each
    ''' test sees only what that one ID registered; it gives the report stored under the ID, or
    ''' Nothing when none was stored.
    ''' </summary>
    Private Shared Function Fuelle(lngID As Long) As DevExpress.XtraReports.UI.XtraReport
        Functions.lngDBObjectID = lngID
        For Each dic In {Functions.DicMainReportsID, Functions.DicMainPictureReportsID, Functions.DicMainPDFReportsID,
                         Functions.DicMainTimeReportsID, Functions.DicMainDrillDownReportsID, Functions.DicMainDuplexReportsID}
            ' The dictionaries are shared state in Functions, so entries left by an earlier test
            ' would otherwise pass the ContainsKey checks below and break the empty-registry test.
            dic.Clear()
        Next
        Functions.FillDicReport()
        ' The ContainsKey guard is needed because indexing a missing key would throw, so an
        ' unknown ID yields Nothing instead.
        Return If(Functions.DicMainReportsID.ContainsKey(lngID), Functions.DicMainReportsID(lngID), Nothing)
    End Function

    <Fact>
    Public Sub FillDicReport_Objektblatt_mit_Bildern_und_Duplex()
        Dim rpt = Fuelle(89)
        Assert.IsType(Of rptObject)(rpt)
        ' Assert.Same checks that the picture and duplex registries hold the very instance from
        ' the main registry, not a second report.
        Assert.Same(rpt, Functions.DicMainPictureReportsID(89))
        Assert.Same(rpt, Functions.DicMainDuplexReportsID(89))
        ' The object sheet carries pictures and duplex, but it is not registered for direct PDF.
        Assert.False(Functions.DicMainPDFReportsID.ContainsKey(89))
    End Sub

    <Fact>
    Public Sub FillDicReport_Auftrag_126_geht_direkt_ins_PDF()
        Assert.IsType(Of rptAuftragsblatt)(Fuelle(126))
        Assert.True(Functions.DicMainPDFReportsID.ContainsKey(126))
    End Sub

    ' The vehicle sheet loads the drill-down arrows from My.Resources.
    <Fact>
    Public Sub FillDicReport_Fahrzeugblatt_96_mit_Bildern_und_Detailbaendern()
        Assert.IsType(Of rptFahrzeugblatt)(Fuelle(96))
        Assert.True(Functions.DicMainPictureReportsID.ContainsKey(96))
        Assert.True(Functions.DicMainDrillDownReportsID.ContainsKey(96))
    End Sub

    <Fact>
    Public Sub FillDicReport_Benutzerbericht_143_ist_Lohndaten_mit_Zeit_und_Duplexschaltern()
        Assert.IsType(Of rptLohndatenzusammenfassung)(Fuelle(143))
        Assert.True(Functions.DicMainTimeReportsID.ContainsKey(143))
        Assert.True(Functions.DicMainDuplexReportsID.ContainsKey(143))
    End Sub

    <Fact>
    Public Sub FillDicReport_unbekannte_ID_bleibt_leer()
        ' 4711 is an ID that FillDicReport registers no report for, so the main registry must stay
        ' empty too.
        Assert.Null(Fuelle(4711))
        Assert.Empty(Functions.DicMainReportsID)
    End Sub

    ' rptInvoice sets these three parameters on every table subreport it picks and throws when one is missing.
    <Fact>
    Public Sub Rechnungstabellen_tragen_die_Parameter_und_melden_Brutto()
        For Each rpt As DevExpress.XtraReports.UI.XtraReport In {New subrptInvoiceDetailsByDate(), New subrptInvoiceDetailsCumulated(), New subrptInvoiceDetailsByProbNrWithDate(),
                New subrptInvoiceDetailsByProbNr(), New subrptInvoiceDetailsByRessource(), New subrptInvoiceCollectiveByRessource(),
                New subrptInvoiceCollectiveCumulated(), New subrptInvoiceCollectiveByOrder()}
            Assert.IsAssignableFrom(Of IInvoiceBruttoProvider)(rpt)
            For Each strName In {"InvoiceReportJobId", "VehicleDisplayMode", "PersonnelDisplayMode"}
                Assert.NotNull(rpt.Parameters(strName))
            Next
        Next
    End Sub

    <Fact>
    Public Sub HideLastColumns_leert_die_letzten_Zellen_und_laesst_nur_die_Unterkante()
        Dim tabelle As New DevExpress.XtraReports.UI.XRTable()
        Dim zeile As New DevExpress.XtraReports.UI.XRTableRow()
        For i = 1 To 4
            ' All four cells start with text and full borders, so the checks can tell the changed
            ' cells from the unchanged one.
            zeile.Cells.Add(New DevExpress.XtraReports.UI.XRTableCell With {.Text = "Spalte " & i, .Borders = DevExpress.XtraPrinting.BorderSide.All})
        Next
        tabelle.Rows.Add(zeile)

        ' With 3 on a four-cell row, the last three cells (1 to 3) are cleared and cell 0 keeps
        ' its text and borders.
        ReportHelpers.HideLastColumns_HorizontalSingle_NoVertical(tabelle, 3)

        Assert.Equal("Spalte 1", zeile.Cells(0).Text)
        Assert.Equal(DevExpress.XtraPrinting.BorderSide.All, zeile.Cells(0).Borders)
        For i = 1 To 3
            ' Each cleared cell keeps only its Bottom border and a Transparent back colour, so the
            ' horizontal line runs on beneath it while the vertical lines vanish.
            Assert.Equal("", zeile.Cells(i).Text)
            Assert.Equal(DevExpress.XtraPrinting.BorderSide.Bottom, zeile.Cells(i).Borders)
            Assert.Equal(Color.Transparent, zeile.Cells(i).BackColor)
        Next
    End Sub

End Class
