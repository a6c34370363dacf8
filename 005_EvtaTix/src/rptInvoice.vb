' Prints one invoice per group of the main data source, keyed by InvoiceReportJobId. Each group
' header reads that invoice's settings from the current row, picks and configures a table
' subreport, applies captions loaded from SQL, and sets the logo for the page. Subreports that
' implement IInvoiceBruttoProvider report a gross amount, which is stored per job id. The group
' footer and the text placeholders later read that amount, and the footer uses it for an EPC
' payment QR code. A hidden marker label records which pages use logo mode 4, and those pages get
' a watermark image once the whole report has printed, so the header handler has to run before the
' subreport, the footer and the marker.
Option Compare Text

Imports System.ComponentModel
Imports DevExpress.DataAccess.Sql
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraPrinting.BarCode.EPC
Imports System.Data.SqlClient
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraReports.UI

Public Class rptInvoice

    ''' <summary>
    ''' Read only when _billingMode is 0; any value outside 0 to 4 falls back to the per-date
    ''' subreport.
    ''' </summary>
    Private _tableSubreportMode As Integer = 0    ' 0=Niederlassungsmode "Einzelpositionen pro Datum", 1=Niederlassungsmode "Einzelpositionen pro Personal zu Monatssumme", 2=_Niederlassungsmode Einzelpositionen pro Personal, 3=monatliche Gesamtsummen, 4=Priorität 0/1
    ''' <summary>
    ''' Page 2 is shown only when this is 1 and _staticPage2Text is not blank.
    ''' </summary>
    Private _staticPage2Mode As Integer = 0       ' 0=keine Seite 2, 1=Text
    Private _staticPage2Path As String = String.Empty
    Private _staticPage2Text As String
    Private _footerMode As Integer = 0             ' 0=kein Footer, 1=Custom Footer
    Private _footerContent As String = String.Empty
    Public _reportProfileID As Integer = 0              'Niederlassungs ID um die Captions aus der Reporting_InvoiceReportFieldCaption zu laden
    ''' <summary>
    ''' Replaced by LoadCaptionsFromSql each time a subreport is applied; while it is Nothing,
    ''' GetCaption returns the built-in defaults.
    ''' </summary>
    Public _captions As Dictionary(Of Integer, String)  ' Aktuelle verfügbare Captions zum Report
    Private _CurrentInvoiceReportJobId As Long
    Private _billingMode As Integer
    Private _CustomerBillingDetailMode As Integer
    Private _invoiceGroupId As String
    Private _invoiceGroupName As String
    Private _orderListSnapshot As String
    Private _ShowInvoiceQrCode As Integer = 0
    Public _VehicleReportDisplayMode As Integer = 0 'VehicleReportDisplayMode 0 -4
    Public _PersonnelReportDisplayMode As Integer = 0 'PersonnelReportDisplayMode 1=mit Personalnummer, 2=Personalanzahl, 0=ohne Personalnummer, 3= Personalname, 4=Psnr+Name
    ''' <summary>
    ''' A new instance is created in every group header, so parameters and handlers set on it belong
    ''' to one invoice only.
    ''' </summary>
    Private _tableSubreport As XtraReport
    ''' <summary>
    ''' Reset to 0 in every group header and filled from the subreport's gross amount; a value of 0
    ''' or less suppresses the QR code.
    ''' </summary>
    Private _transferAmount As Decimal = 0D
    Private _subreportBruttoHandlerAttached As Boolean = False
    Private _logoMode As Integer = 0
    Private _logoPath As String = String.Empty
    Private _followPageLogoMode As Integer = 0
    Private _followPageLogoPath As String = String.Empty
    ''' <summary>
    ''' Starts at -1 so that the first group header always counts as the start of a new invoice.
    ''' </summary>
    Private _lastInvoiceReportJobIdForHeader As Long = -1
    ''' <summary>
    ''' 0 for the first header printed for a job id, then 1, 2, ... for each further header print of
    ''' the same job id; ApplyLogoSettingsForCurrentGroupPage uses it to choose between the
    ''' first-page and follow-page logo.
    ''' </summary>
    Private _headerPrintIndexInInvoice As Integer = 0
    ''' <summary>
    ''' Page indices that need a watermark, grouped by logo path; the case-insensitive keys make
    ''' paths that differ only in letter case share one entry.
    ''' </summary>
    Private ReadOnly _watermarkPagesByPath As New Dictionary(Of String, List(Of Integer))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' One watermark object per logo path, reused for every page that shows that image.
    ''' </summary>
    Private ReadOnly _watermarkByPath As New Dictionary(Of String, XRWatermark)(StringComparer.OrdinalIgnoreCase)
    Private _calculatedBrutto As Decimal = 0D
    Private _hasCalculatedBrutto As Boolean = False
    Private _textAboveTable As String = String.Empty
    Private _textBelowTable As String = String.Empty
    Private _FreeText1 As String = String.Empty
    Private _FreeText2 As String = String.Empty
    ''' <summary>
    ''' Gross amount per invoice as reported by the subreports; entries stay for the whole print run
    ''' so footer and placeholder code can look them up by job id.
    ''' </summary>
    Private ReadOnly _bruttoByInvoiceReportJobId As New Dictionary(Of Long, Decimal)()
    Private _PaymentDueDays As Integer
    ''' <summary>
    ''' Points every SqlDataSource of the report at the shared connection parameters with a
    ''' 600-second command timeout, then presets and hides the two parameters so the report does not
    ''' prompt for them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' The members are set through Object, so they are resolved late at run time.
        For Each ds In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me)
            If TypeOf ds Is SqlDataSource Then
                CType(ds, Object).ConnectionParameters = ReportconnectionParameters
                CType(ds, Object).ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

        ' Each call throws if the report design has no parameter with this name.
        SetParameterValueIfExists("InvoiceReportJobId", 0)
        SetParameterValueIfExists("UserId", lngActUserID)
    End Sub
    ''' <summary>
    ''' Sets and hides a main-report parameter, and throws a plain Exception if the design lacks it.
    ''' </summary>
    Private Sub SetParameterValueIfExists(ByVal parameterName As String, ByVal value As Object)
        If Me.Parameters(parameterName) IsNot Nothing Then
            Me.Parameters(parameterName).Value = value
            Me.Parameters(parameterName).Visible = False
        Else
            ' Fehlende Parameter bewusst laut machen, damit das Reportdesign nicht still auseinanderlaeuft.
            Throw New Exception("Parameter '" & parameterName & "' wurde im Hauptreport nicht gefunden.")
        End If
    End Sub
    ''' <summary>
    ''' The order matters: settings must be loaded first, because the header index compares the new
    ''' _CurrentInvoiceReportJobId, ApplySettings reads the modes, and the logo choice depends on
    ''' the header index.
    ''' </summary>
    Private Sub GroupHeaderBand1_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupHeaderBand1.BeforePrint
        _transferAmount = 0D
        _subreportBruttoHandlerAttached = False
        LoadSettingsFromDataSource()    'Steuerparameter aus Datasource laden, jedes Mal bei neuer InvoiceReportJobId
        UpdateHeaderPrintIndex()        'Index um erkennen zu können, ob Logo angezeigt wird
        ApplySettings()                 'Settings anwenden (Logo, Textbausteine, FreeText1,...
        ApplyLogoSettingsForCurrentGroupPage()
    End Sub
    ''' <summary>
    ''' Every value comes from the current row of the main data source through
    ''' GetCurrentColumnValue, so it must be called while that row is the invoice being printed.
    ''' </summary>
    Private Sub LoadSettingsFromDataSource()
        'Eigenschaften werden beim Druck pro InvoiceReportJobId gefüllt.
        _CurrentInvoiceReportJobId = InvoiceReportHelper.ToLong(GetCurrentColumnValue("InvoiceReportJobId"))
        _billingMode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("BillingMode"))
        _CustomerBillingDetailMode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("CustomerBillingDetailMode"))
        _invoiceGroupId = InvoiceReportHelper.ToStr(GetCurrentColumnValue("InvoiceGroupId"))
        _invoiceGroupName = InvoiceReportHelper.ToStr(GetCurrentColumnValue("InvoiceGroupName"))
        _orderListSnapshot = InvoiceReportHelper.ToStr(GetCurrentColumnValue("OrderListSnapshot"))
        _ShowInvoiceQrCode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("ShowInvoiceQrCode"))
        _PaymentDueDays = InvoiceReportHelper.ToInt(GetCurrentColumnValue("PaymentDueDays"))

        _reportProfileID = InvoiceReportHelper.ToInt(GetCurrentColumnValue("InvoiceReportProfileId"))
        _VehicleReportDisplayMode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("VehicleDisplayMode"))
        _PersonnelReportDisplayMode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("PersonnelDisplayMode"))
        _tableSubreportMode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("TableSubreportMode"))
        _staticPage2Mode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("StaticPage2Mode"))
        _staticPage2Path = InvoiceReportHelper.ToStr(GetCurrentColumnValue("StaticPage2Path"))
        _staticPage2Text = InvoiceReportHelper.ToStr(GetCurrentColumnValue("StaticPage2Text"))
        _footerMode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("FooterMode"))
        _footerContent = InvoiceReportHelper.ToStr(GetCurrentColumnValue("FooterContent"))
        _logoMode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("LogoMode"))
        _logoPath = InvoiceReportHelper.ToStr(GetCurrentColumnValue("LogoPath"))
        _followPageLogoMode = InvoiceReportHelper.ToInt(GetCurrentColumnValue("FollowPageLogoMode"))
        _followPageLogoPath = InvoiceReportHelper.ToStr(GetCurrentColumnValue("FollowPageLogoPath"))

        _textAboveTable = InvoiceReportHelper.ToStr(GetCurrentColumnValue("TextAboveTable"))
        _textBelowTable = InvoiceReportHelper.ToStr(GetCurrentColumnValue("TextBelowTable"))
        _FreeText1 = InvoiceReportHelper.ToStr(GetCurrentColumnValue("FreeText1"))
        _FreeText2 = InvoiceReportHelper.ToStr(GetCurrentColumnValue("FreeText2"))
    End Sub
    Private Sub ApplySettings()
        ApplyTableSubreport()
        ApplyStaticPage2()
    End Sub
    ''' <summary>
    ''' Chooses the subreport from the billing mode and then from the detail mode. For example,
    ''' billing mode 0 with detail mode 7 gives the per-date report, and billing mode 1 with detail
    ''' mode 5 gives the collective cumulated report.
    ''' </summary>
    Private Sub ApplyTableSubreport()
        Select Case _billingMode
            Case 0 ' Einzelabrechnung
                Select Case _tableSubreportMode
                    Case 0 ' Einzelpositionen pro Datum
                        _tableSubreport = New subrptInvoiceDetailsByDate()
                    Case 1 ' Einzelpositionen pro Personal zu Monatssumme
                        _tableSubreport = New subrptInvoiceDetailsCumulated()
                    Case 2 ' Einzelpositionen pro Personal
                        _tableSubreport = New subrptInvoiceDetailsByProbNrWithDate()
                    Case 3 ' monatliche Gesamtsummen
                        _tableSubreport = New subrptInvoiceDetailsByProbNr()
                    Case 4 ' Priorität 0/1
                        _tableSubreport = New subrptInvoiceDetailsByRessource()
                    Case Else
                        _tableSubreport = New subrptInvoiceDetailsByDate()
                End Select

            Case 1 ' Sammelabrechnung
                Select Case _CustomerBillingDetailMode
                    Case 0 ' Einzelpositionen pro Personal
                        _tableSubreport = New subrptInvoiceCollectiveByRessource()
                    Case 1 ' Einzelpositionen pro Personal zu Monatssumme
                        _tableSubreport = New subrptInvoiceCollectiveCumulated()
                    Case 2 ' Einzelpositionen pro Auftrag
                        _tableSubreport = New subrptInvoiceCollectiveByOrder()
                    Case Else
                        _tableSubreport = New subrptInvoiceCollectiveCumulated()
                End Select


        End Select

        ' Returns here only while no subreport instance has been created yet.
        If _tableSubreport Is Nothing Then Return

        Dim reportProfileId As Integer = _reportProfileID
        ' Reloaded for every invoice because each invoice row can name a different report profile.
        _captions = LoadCaptionsFromSql(reportProfileId)

        ' Captions go to the main report's own labels as well as to the subreport's labels.
        ApplyCaptionsToReport(Me)
        ApplyCaptionsToReport(_tableSubreport)
        ' The handler captures this job id now, so a gross amount raised later during printing is
        ' stored under this invoice.
        AttachBruttoEventHandler(_tableSubreport, _CurrentInvoiceReportJobId)
        ApplySubreportParameters(_tableSubreport)
        ' Stops the subreport from showing its own parameter prompt.
        _tableSubreport.RequestParameters = False

        XrSubreport1.ReportSource = _tableSubreport
    End Sub
    ''' <summary>
    ''' Passes the invoice job id and both display modes; SetReportParameter throws if the subreport
    ''' lacks any of them.
    ''' </summary>
    Private Sub ApplySubreportParameters(ByVal report As XtraReport)
        If report Is Nothing Then Return

        SetReportParameter(report, "InvoiceReportJobId", _CurrentInvoiceReportJobId)
        SetReportParameter(report, "VehicleDisplayMode", _VehicleReportDisplayMode)
        SetReportParameter(report, "PersonnelDisplayMode", _PersonnelReportDisplayMode)
    End Sub
    ''' <summary>
    ''' Shows the page break, panel and label together or hides them together. For example, mode 1
    ''' with text "  " counts as blank, so page 2 is hidden and the label text is cleared.
    ''' </summary>
    Private Sub ApplyStaticPage2()
        Dim showSecondPage As Boolean = (_staticPage2Mode = 1) AndAlso Not String.IsNullOrWhiteSpace(_staticPage2Text)
        XrPageBreakStaticPage2.Visible = showSecondPage
        PanelStaticPage2.Visible = showSecondPage
        XrLabelStaticPage2Text.Visible = showSecondPage

        If Not showSecondPage Then
            XrLabelStaticPage2Text.Text = String.Empty
            Return
        End If

        XrLabelStaticPage2Text.Text = _staticPage2Text
    End Sub
    ''' <summary>
    ''' AfterPrint fires once all pages exist, so the page indices collected during printing can be
    ''' matched against Pages.
    ''' </summary>
    Private Sub rptInvoice_AfterPrint(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AfterPrint
        ApplyWatermarksToGeneratedPages()
        SetLoadingScreen(False)
    End Sub
    ''' <summary>
    ''' labelMap links a control name to a FieldType number, the key used both in
    ''' Reporting_InvoiceReportFieldCaption and in defaultCaptions. Every FieldType in labelMap has
    ''' a default, so the default lookup cannot miss.
    ''' </summary>
    Private Sub ApplyCaptionsToReport(ByVal report As XtraReport)
        ' LabelName -> FieldType
        Dim labelMap As New Dictionary(Of String, Integer) From {
            {"lblDatum", 1},
            {"lblMenge", 2},
            {"lblArtikel", 3},
            {"lblEinzelpreis", 4},
            {"lblGesamtpreis", 5},
            {"lblNettopreis", 6},
            {"lblMwSt", 7},
            {"lblBruttopreis", 8},
            {"lblZwischensumme", 9},
            {"lblRechnungsüberschrift", 10}
        }

        ' Default-Captions
        Dim defaultCaptions As New Dictionary(Of Integer, String) From {
            {1, "Datum"},
            {2, "Menge"},
            {3, "Artikel"},
            {4, "E-Preis"},
            {5, "Gesamtpreis"},
            {6, "Nettopreis"},
            {7, "MwSt"},
            {8, "Bruttopreis"},
            {9, "Zwischensumme"},
            {10, "Rechnung Nr."}
        }

        ' Starts the recursive walk at every band so labels nested in panels or tables are reached
        ' too.
        For Each band As Band In report.Bands
            ApplyCaptionsToControls(band.Controls, labelMap, defaultCaptions)
        Next
    End Sub

    ''' <summary>
    ''' Walks the controls depth-first. The name lookup in labelMap uses the dictionary's default
    ''' comparer, so a label is handled only when its name matches exactly.
    ''' </summary>
    Private Sub ApplyCaptionsToControls(controls As XRControlCollection, ByVal labelMap As Dictionary(Of String, Integer), ByVal defaultCaptions As Dictionary(Of Integer, String))
        For Each ctrl As XRControl In controls
            Dim lbl As XRLabel = TryCast(ctrl, XRLabel)
            If lbl IsNot Nothing Then
                If labelMap.ContainsKey(lbl.Name) Then
                    Dim fieldType As Integer = labelMap(lbl.Name)
                    ' Falls back to the default when the loaded captions have no usable entry for
                    ' this field type.
                    Dim caption As String = GetCaption(fieldType, defaultCaptions(fieldType))

                    ' Sonderbehandlung MwSt und Rechnung Nr.
                    Select Case lbl.Name
                        Case "lblMwSt"
                            ApplyMwStCaption(lbl, caption)
                        Case "lblRechnungsüberschrift"
                            ApplyInvoiceCaption(lbl, caption)
                        Case Else
                            ApplyNormalCaption(lbl, caption)
                    End Select
                End If
            End If

            ' Rekursiv Unter-Controls
            If ctrl.Controls IsNot Nothing AndAlso ctrl.Controls.Count > 0 Then
                ApplyCaptionsToControls(ctrl.Controls, labelMap, defaultCaptions)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A stored caption that is blank or whitespace is ignored. For example, a stored "" for field
    ''' type 4 yields "E-Preis".
    ''' </summary>
    Private Function GetCaption(fieldType As Integer, ByVal defaultCaption As String) As String
        If _captions IsNot Nothing AndAlso _captions.ContainsKey(fieldType) AndAlso Not String.IsNullOrWhiteSpace(_captions(fieldType)) Then
            Return _captions(fieldType)
        End If
        Return defaultCaption
    End Function
    ''' <summary>
    ''' Reads all captions for one profile into a dictionary keyed by FieldType. The profile id is
    ''' passed as a SQL parameter.
    ''' </summary>
    Private Function LoadCaptionsFromSql(ByVal reportProfileId As Integer) As Dictionary(Of Integer, String)
        Dim result As New Dictionary(Of Integer, String)()

        Dim sql As String
        sql = "SELECT FieldType, Caption FROM Reporting_InvoiceReportFieldCaption WHERE ReportProfileId = @ReportProfileId"

        Using conn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1)
            Using cmd As New SqlCommand(sql, conn)
                cmd.Parameters.AddWithValue("@ReportProfileId", reportProfileId)

                conn.Open()
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim fieldType As Integer = Convert.ToInt32(reader("FieldType"))
                        Dim caption As String = Convert.ToString(reader("Caption"))
                        ' If a field type appears more than once, the first row read wins; the
                        ' query has no ORDER BY, so that row is not fixed by the query.
                        If Not result.ContainsKey(fieldType) Then
                            result.Add(fieldType, caption)
                        End If
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' When the label text contains the placeholder, only the placeholder is replaced, so
    ''' "#Caption#:" with "Datum" becomes "Datum:"; otherwise the whole text is replaced with the
    ''' caption.
    ''' </summary>
    Private Sub ApplyNormalCaption(label As XRLabel, ByVal caption As String)
        If label.Text IsNot Nothing AndAlso label.Text.Contains("#Caption#") Then
            label.Text = label.Text.Replace("#Caption#", caption)
        Else
            label.Text = caption
        End If
    End Sub
    ''' <summary>
    ''' Replaces any existing bindings with one expression evaluated at BeforePrint. For example,
    ''' caption "MwSt" with AuftrMwSt 19 prints "MwSt (19 %):".
    ''' </summary>
    Private Sub ApplyMwStCaption(label As XRLabel, ByVal caption As String)
        ' MwSt Label bekommt immer Bindung [AuftrMwSt], UnitSign bleibt statisch "%"
        label.ExpressionBindings.Clear()
        label.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text",
                                                           "Concat('" & EscapeExpressionText(caption) & " (', [AuftrMwSt], ' %):')"))
    End Sub
    ''' <summary>
    ''' Replaces any existing bindings. For example, caption "Rechnung Nr." with invoice number 1001
    ''' prints "Rechnung Nr. 1001".
    ''' </summary>
    Private Sub ApplyInvoiceCaption(label As XRLabel, ByVal caption As String)
        label.ExpressionBindings.Clear()
        label.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text",
                                                           "Concat('" & EscapeExpressionText(caption) & " ', [InvoiceNumber])"))
    End Sub
    ''' <summary>
    ''' Doubles single quotes so that a caption cannot end the quoted literal inside the expression
    ''' string early; for example, "Kunde's" becomes "Kunde''s".
    ''' </summary>
    Private Function EscapeExpressionText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Sets the parameters again from the row being printed just before the subreport renders.
    ''' Printing of the subreport is cancelled when it has no report source.
    ''' </summary>
    Private Sub XrSubreport1_BeforePrint(sender As Object, e As CancelEventArgs) Handles XrSubreport1.BeforePrint
        Dim subReport As XtraReport = DirectCast(sender, XRSubreport).ReportSource
        If subReport Is Nothing Then
            e.Cancel = True
            Return
        End If

        SetReportParameter(subReport, "InvoiceReportJobId", InvoiceReportHelper.ToLong(GetCurrentColumnValue("InvoiceReportJobId")))
        SetReportParameter(subReport, "VehicleDisplayMode", InvoiceReportHelper.ToInt(GetCurrentColumnValue("VehicleDisplayMode")))
        SetReportParameter(subReport, "PersonnelDisplayMode", InvoiceReportHelper.ToInt(GetCurrentColumnValue("PersonnelDisplayMode")))

        subReport.RequestParameters = False
    End Sub

    ''' <summary>
    ''' Throws ArgumentNullException for a missing report, and a plain Exception naming the
    ''' subreport when the parameter is absent.
    ''' </summary>
    Private Sub SetReportParameter(ByVal report As XtraReport, ByVal parameterName As String, ByVal value As Object)
        If report Is Nothing Then Throw New ArgumentNullException(NameOf(report))

        If report.Parameters(parameterName) Is Nothing Then
            Throw New Exception(String.Format("Parameter '{0}' wurde im Subreport '{1}' nicht gefunden.", parameterName, report.Name))
        End If

        report.Parameters(parameterName).Value = value
        report.Parameters(parameterName).Visible = False
    End Sub

    ''' <summary>
    ''' Takes the stored gross amount only when the subreport has already reported one for this job
    ''' id; otherwise _transferAmount keeps its current value.
    ''' </summary>
    Private Sub GroupFooterBand1_BeforePrint(sender As Object, e As CancelEventArgs) Handles GroupFooterBand1.BeforePrint
        ' Bruttobetrag der aktuellen InvoiceReportJobId verwenden, der durch CalculateBrutto des verwendeten Subreports berechnet wurde.
        Dim currentJobId As Long = InvoiceReportHelper.ToLong(GetCurrentColumnValue("InvoiceReportJobId"))

        If currentJobId > 0 AndAlso _bruttoByInvoiceReportJobId.ContainsKey(currentJobId) Then
            _transferAmount = _bruttoByInvoiceReportJobId(currentJobId)
        End If

        'Bankverbindung für QR Code bereitstellen.
        Dim invoiceNumber As String = InvoiceReportHelper.ToStr(GetCurrentColumnValue("InvoiceNumber"))
        ' Beneficiary, IBAN and BIC are set in code rather than read from the row; only the
        ' remittance text depends on the invoice.
        Dim strBeneficiaryName As String = "Muster GmbH"
        Dim strIban As String = "DE02120300000000202051"
        Dim strBic As String = "BYLADEM1001"
        Dim strRemittanceInformation As String = "Rechnung " & invoiceNumber

        strBeneficiaryName = strBeneficiaryName.Trim()
        ' Spaces are removed because the payment payload expects unbroken account codes; for
        ' example, "AB12 3456" becomes "AB123456".
        strIban = strIban.Trim().Replace(" ", "")
        strBic = strBic.Trim().Replace(" ", "")
        strRemittanceInformation = strRemittanceInformation.Trim()

        ' SEPA-QR-Code nur erzeugen, wenn die benötigten Daten fachlich korrekt vorhanden sind.
        If Not CanCreatePaymentQrCode(_transferAmount, _ShowInvoiceQrCode, strIban, strBeneficiaryName, strRemittanceInformation) Then
            ' All three controls are hidden so that a QR code set up for an earlier invoice does
            ' not appear on this one.
            XrBarCodePayment.Visible = False
            XrLabelPayment.Visible = False
            XrLabelPaymentInfo.Visible = False
            Return
        End If

        XrBarCodePayment.Visible = True
        XrLabelPayment.Visible = True
        XrLabelPaymentInfo.Visible = True

        ' The converter builds the EPC payment payload from these fields. Its amount property is a
        ' Double, so the Decimal amount is converted.
        Dim epcConverter As New EPCDataConverter()
        epcConverter.BIC = strBic
        epcConverter.BeneficiaryName = strBeneficiaryName
        epcConverter.IBAN = strIban
        epcConverter.TransferAmount = Convert.ToDouble(_transferAmount)
        epcConverter.RemittanceInformation = strRemittanceInformation

        ' The EPC QR symbology encodes the converter's payload string; the raw payload is not
        ' printed as text.
        XrBarCodePayment.Symbology = New DevExpress.XtraPrinting.BarCode.QRCodeEPCGenerator()
        XrBarCodePayment.Text = epcConverter.StringData
        XrBarCodePayment.ShowText = False
        XrBarCodePayment.AutoModule = True

        ' No padding; the last argument gives the DPI at which the padding values are read.
        XrBarCodePayment.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 96.0F)
        ' The BIC line is left out when the BIC is blank. The amount uses the current culture's N2
        ' format, so 1234.5 prints as "1.234,50" under a German culture.
        XrLabelPaymentInfo.Text = "Zahlung per SEPA-Überweisung" & Environment.NewLine &
                                "Empfänger: " & strBeneficiaryName & Environment.NewLine &
                                "IBAN: " & strIban & Environment.NewLine &
                                If(String.IsNullOrWhiteSpace(strBic), "", "BIC: " & strBic & Environment.NewLine) &
                                "Betrag: " & _transferAmount.ToString("N2") & " EUR" & Environment.NewLine &
                                "Verwendungszweck: " & strRemittanceInformation

    End Sub

    ''' <summary>
    ''' Returns False as soon as one requirement fails. For example, the QR flag set with an amount
    ''' of 0 gives False.
    ''' </summary>
    Private Function CanCreatePaymentQrCode(ByVal transferAmount As Decimal, ByVal showInvoiceQrCode As Integer,
                                            ByVal iban As String,
                                            ByVal beneficiaryName As String, ByVal remittanceInformation As String) As Boolean
        If showInvoiceQrCode = 0 Then Return False
        If transferAmount <= 0D Then Return False
        If String.IsNullOrWhiteSpace(iban) Then Return False
        If String.IsNullOrWhiteSpace(beneficiaryName) Then Return False
        If String.IsNullOrWhiteSpace(remittanceInformation) Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Only subreports that implement IInvoiceBruttoProvider report a gross amount; for any other
    ''' subreport, nothing is stored and the footer and the #Bruttobetrag# placeholder have no
    ''' amount for that invoice.
    ''' </summary>
    Private Sub AttachBruttoEventHandler(ByVal report As XtraReport, ByVal currentJobId As Long)
        Dim provider As IInvoiceBruttoProvider = TryCast(report, IInvoiceBruttoProvider)
        If provider Is Nothing Then Return

        AddHandler provider.BruttoCalculated, Sub(brutto) HandleSubreportBruttoCalculated(currentJobId, brutto)
    End Sub
    ''' <summary>
    ''' Job ids of 0 or less are ignored, and a later event for the same job id overwrites the
    ''' earlier amount. The current-invoice fields are updated only if the event belongs to the
    ''' invoice whose header was printed last.
    ''' </summary>
    Private Sub HandleSubreportBruttoCalculated(ByVal currentJobId As Long, ByVal brutto As Decimal)
        If currentJobId <= 0 Then Return

        If _bruttoByInvoiceReportJobId.ContainsKey(currentJobId) Then
            _bruttoByInvoiceReportJobId(currentJobId) = brutto
        Else
            _bruttoByInvoiceReportJobId.Add(currentJobId, brutto)
        End If

        If currentJobId = _CurrentInvoiceReportJobId Then
            _transferAmount = brutto
            _calculatedBrutto = brutto
            _hasCalculatedBrutto = True
        End If
    End Sub
    ''' <summary>
    ''' Resets the picture box first so that modes which return early, or which show no logo, leave
    ''' no image behind from the previous invoice.
    ''' </summary>
    Private Sub ApplyLogoSettingsForMode(ByVal logoMode As Integer, ByVal logoPath As String)

        XrPictureBox1.Visible = False
        XrPictureBox1.ImageUrl = String.Empty

        ' Kein Logo hinterlegt oder Modus 0 -> nichts anzeigen
        If logoMode = 0 OrElse String.IsNullOrWhiteSpace(logoPath) Then
            Return
        End If

        Select Case logoMode
            Case 1 ' Links oben
                XrPictureBox1.Visible = True
                XrPictureBox1.ImageUrl = logoPath
                XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
                XrPictureBox1.LeftF = 0
                XrPictureBox1.TopF = 0
                XrPictureBox1.WidthF = 50
                XrPictureBox1.HeightF = 30

            Case 2 ' Rechts oben
                XrPictureBox1.Visible = True
                XrPictureBox1.ImageUrl = logoPath
                XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
                XrPictureBox1.WidthF = 50
                XrPictureBox1.HeightF = 30
                XrPictureBox1.TopF = 0
                ' Right-aligns the logo in the panel; for example, a panel width of 500 gives a
                ' left position of 450.
                XrPictureBox1.LeftF = XrPanel1.WidthF - XrPictureBox1.WidthF

            Case 3 ' Breit oben zentriert
                XrPictureBox1.Visible = True
                XrPictureBox1.ImageUrl = logoPath
                XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
                XrPictureBox1.LeftF = 0
                XrPictureBox1.TopF = 0
                XrPictureBox1.WidthF = XrPanel1.WidthF
                XrPictureBox1.HeightF = 30

            ' Mode 4 shows nothing in the picture box; pages with this mode get a watermark
            ' through the marker label instead.
            Case 4 ' kein Logo
                XrPictureBox1.Visible = False
                XrPictureBox1.ImageUrl = String.Empty

            Case Else
                XrPictureBox1.Visible = False
                XrPictureBox1.ImageUrl = String.Empty
        End Select
    End Sub
    ''' <summary>
    ''' The first header of an invoice uses the main logo settings, and any later header print of
    ''' the same invoice uses the follow-page settings. Mode and path are also written into the
    ''' marker label so the page can be identified when it prints.
    ''' </summary>
    Private Sub ApplyLogoSettingsForCurrentGroupPage()
        Dim logoMode As Integer
        Dim logoPath As String

        If _headerPrintIndexInInvoice = 0 Then
            logoMode = _logoMode
            logoPath = _logoPath
        Else
            logoMode = _followPageLogoMode
            logoPath = _followPageLogoPath
        End If

        XrLabelWatermarkMarker.Text = BuildWatermarkMarkerText(logoMode, logoPath)
        ApplyLogoSettingsForMode(logoMode, logoPath)
    End Sub
    ''' <summary>
    ''' The path is Base64-encoded so that a "|" or any other character in it cannot upset the split
    ''' in TryReadWatermarkMarkerText. For example, mode 4 with a blank path gives "4|".
    ''' </summary>
    Private Function BuildWatermarkMarkerText(ByVal logoMode As Integer, ByVal logoPath As String) As String
        If String.IsNullOrWhiteSpace(logoPath) Then
            Return logoMode.ToString() & "|"
        End If

        Dim logoPathBase64 As String = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(logoPath))
        Return logoMode.ToString() & "|" & logoPathBase64
    End Function

    ''' <summary>
    ''' Reverses BuildWatermarkMarkerText. A blank second part returns True with an empty path,
    ''' while a non-numeric mode or invalid Base64 returns False. Parts after the second are
    ''' ignored.
    ''' </summary>
    Private Function TryReadWatermarkMarkerText(ByVal markerText As String, ByRef logoMode As Integer, ByRef logoPath As String) As Boolean
        logoMode = 0
        logoPath = String.Empty

        If String.IsNullOrWhiteSpace(markerText) Then
            Return False
        End If

        Dim parts As String() = markerText.Split("|"c)
        If parts.Length < 2 Then
            Return False
        End If

        If Not Integer.TryParse(parts(0), logoMode) Then
            Return False
        End If

        If String.IsNullOrWhiteSpace(parts(1)) Then
            Return True
        End If

        Try
            Dim logoPathBytes As Byte() = Convert.FromBase64String(parts(1))
            logoPath = System.Text.Encoding.UTF8.GetString(logoPathBytes)
            Return True
        Catch
            logoPath = String.Empty
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Job ids 17, 17, 18 in successive headers give the indices 0, 1, 0.
    ''' </summary>
    Private Sub UpdateHeaderPrintIndex()
        Dim currentJobId As Long = _CurrentInvoiceReportJobId

        If currentJobId <> _lastInvoiceReportJobIdForHeader Then
            _lastInvoiceReportJobIdForHeader = currentJobId
            _headerPrintIndexInInvoice = 0
        Else
            _headerPrintIndexInInvoice += 1
        End If
    End Sub
    ''' <summary>
    ''' Only paths of existing files are recorded, and each page index is stored once per path.
    ''' </summary>
    Private Sub RegisterWatermarkPage(ByVal logoPath As String, ByVal pageIndex As Integer)
        If String.IsNullOrWhiteSpace(logoPath) Then Return
        If Not System.IO.File.Exists(logoPath) Then Return

        If Not _watermarkPagesByPath.ContainsKey(logoPath) Then
            _watermarkPagesByPath.Add(logoPath, New List(Of Integer)())
        End If

        If Not _watermarkPagesByPath(logoPath).Contains(pageIndex) Then
            _watermarkPagesByPath(logoPath).Add(pageIndex)
        End If
    End Sub
    ''' <summary>
    ''' The id counts up with the cache size (wm_0, wm_1, ...). The image is stretched behind the
    ''' page content with no transparency.
    ''' </summary>
    Private Function GetOrCreateWatermark(ByVal logoPath As String) As XRWatermark
        If _watermarkByPath.ContainsKey(logoPath) Then
            Return _watermarkByPath(logoPath)
        End If

        Dim watermark As New XRWatermark()
        watermark.Id = "wm_" & _watermarkByPath.Count.ToString()
        watermark.ImageSource = ImageSource.FromFile(logoPath)
        watermark.ImageViewMode = ImageViewMode.Stretch
        watermark.ImageTiling = False
        watermark.ImagePosition = WatermarkPosition.Behind
        watermark.ImageTransparency = 0

        _watermarkByPath.Add(logoPath, watermark)
        Return watermark
    End Function
    ''' <summary>
    ''' Page indices outside the range of the generated pages are skipped.
    ''' </summary>
    Private Sub ApplyWatermarksToGeneratedPages()
        For Each kvp As KeyValuePair(Of String, List(Of Integer)) In _watermarkPagesByPath
            Dim logoPath As String = kvp.Key
            Dim watermark As XRWatermark = GetOrCreateWatermark(logoPath)
            For Each pageIndex As Integer In kvp.Value
                If pageIndex >= 0 AndAlso pageIndex < Pages.Count Then
                    Pages(pageIndex).AssignWatermark(watermark)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' e.PageIndex is the page on which this marker prints, so only pages printed under logo mode 4
    ''' are recorded for a watermark.
    ''' </summary>
    Private Sub XrLabelWatermarkMarker_PrintOnPage(ByVal sender As Object, ByVal e As PrintOnPageEventArgs) Handles XrLabelWatermarkMarker.PrintOnPage
        Dim markerText As String = DirectCast(sender, XRLabel).Text

        Dim logoMode As Integer = 0
        Dim logoPath As String = String.Empty

        If TryReadWatermarkMarkerText(markerText, logoMode, logoPath) AndAlso logoMode = 4 Then
            RegisterWatermarkPage(logoPath, e.PageIndex)
        End If
    End Sub
    ''' <summary>
    ''' Fills the three placeholders from the current row and the stored values; blank input gives
    ''' an empty string. For example, "Zahlbar in #Zahlungsziel# Tagen" with 14 days gives "Zahlbar
    ''' in 14 Tagen".
    ''' </summary>
    Private Function ReplaceInvoiceVariables(text As String) As String
        If String.IsNullOrWhiteSpace(text) Then Return String.Empty

        Return text.Replace("#Rechnungsnummer#", InvoiceReportHelper.ToStr(GetCurrentColumnValue("InvoiceNumber"))).
               Replace("#Bruttobetrag#", GetBruttoText()).
               Replace("#Zahlungsziel#", CStr(_PaymentDueDays))
    End Function
    ''' <summary>
    ''' Uses the job id of the row, or the header's job id if that is 0 or less. It returns an empty
    ''' string while no gross amount has been reported for the invoice, and otherwise something like
    ''' "1.234,50 €" under a German culture.
    ''' </summary>
    Private Function GetBruttoText() As String
        Dim currentJobId As Long = InvoiceReportHelper.ToLong(GetCurrentColumnValue("InvoiceReportJobId"))
        If currentJobId <= 0 Then currentJobId = _CurrentInvoiceReportJobId

        If Not _bruttoByInvoiceReportJobId.ContainsKey(currentJobId) Then
            Return String.Empty
        End If

        Return _bruttoByInvoiceReportJobId(currentJobId).ToString("N2") & " €"
    End Function


    ''' <summary>
    ''' Each free-text label takes its stored template and fills in the placeholders at the moment
    ''' it prints, so the gross amount depends on whether the subreport has reported yet.
    ''' </summary>
    Private Sub lblTextBelowTable_BeforePrint(sender As Object, e As CancelEventArgs) Handles lblTextBelowTable.BeforePrint
        lblTextBelowTable.Text = ReplaceInvoiceVariables(_textBelowTable)
    End Sub
    Private Sub lblTextAboveTable_BeforePrint(sender As Object, e As CancelEventArgs) Handles lblTextAboveTable.BeforePrint
        lblTextAboveTable.Text = ReplaceInvoiceVariables(_textAboveTable)
    End Sub
    Private Sub lblFreeText1_BeforePrint(sender As Object, e As CancelEventArgs) Handles lblFreeText1.BeforePrint
        lblFreeText1.Text = ReplaceInvoiceVariables(_FreeText1)
    End Sub
    Private Sub lblFreeText2_BeforePrint(sender As Object, e As CancelEventArgs) Handles lblFreeText2.BeforePrint
        lblFreeText2.Text = ReplaceInvoiceVariables(_FreeText2)
    End Sub
End Class
