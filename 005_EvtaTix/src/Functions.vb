Imports System.Windows
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.XtraReports.UI

''' <summary>
''' Globale Werte von EvtaTix: Startparameter, Verbindungsdaten, die Zuordnung ObjectID → Bericht
''' und die Schalter der Ribbon-Gruppe "Bericht".
''' </summary>
Public Module Functions

    Public MainWindow_Global As MainWindow

    ' Startparameter "report|module|view|user|year|client|reportID|openArgs"
    Public strPARReport As String = ""
    Public strPARModule As String = ""
    Public strPARViewName As String = ""
    Public strPARUser As String = ""
    Public intPARYear As Integer = Now.Year
    Public intPARClientID As Integer
    Public lngDBObjectID As Long
    Public strOpenArgs As String = ""
    Public lngActUserID As Long = -1

    ' Verbindung (server/database/backendpfad aus der ini, Passwort aus SQL.ini)
    Public strActServer As String = ""
    Public strActDatabase As String = "Dinob"
    Public strActBackendPath As String = ""
    Public strActSQLUser As String = "Dinob"
    Public strActSQLPassword As String = ""
    Public strReportConString As String = ""
    Public Property ReportconnectionParameters As DataConnectionParametersBase

    Public strApplicationTitle As String = "DINOB"

    ' ObjectID → Bericht
    Public DicMainReportsID As New Dictionary(Of Long, XtraReport)
    Public DicMainPictureReportsID As New Dictionary(Of Long, XtraReport)
    Public DicMainPDFReportsID As New Dictionary(Of Long, XtraReport)
    Public DicMainTimeReportsID As New Dictionary(Of Long, XtraReport)
    Public DicMainDrillDownReportsID As New Dictionary(Of Long, XtraReport)
    Public DicMainDuplexReportsID As New Dictionary(Of Long, XtraReport)

    ' Schalter der Ribbon-Gruppe "Bericht"
    Public bolDuplexdruck As Boolean
    Public bolUhrzeitformat As Boolean
    Public bolDetailsbands As Boolean
    Public bolShowPictures As Boolean
    Public bolLargePictures As Boolean
    Public bolOnlyLastPage As Boolean
    Public bolLohnBerechnung As Boolean

    <Flags>
    Public Enum ReportArt
        Keine = 0
        Bilder = 1
        PDF = 2
        Zeit = 4
        DrillDown = 8
        Duplex = 16
    End Enum

    ''' <summary>
    ''' ObjectID → Berichtsklasse und die Gruppen, in denen der Bericht steht. Die IDs sind die, die der
    ''' Code selbst nennt: Bildabfragen in subrptPictures (89/160/161 Objekt, 90/91 Auftrag/Unfall über
    ''' AuftragsErinnID, 96 Fahrzeug über Kennzeichen), Direkt-PDF 126 "Auftrag", die Prozeduren der
    ''' Tele-Berichte, 188 (Kartenbild in ValtaRel), Rechnung 999 und die Benutzerberichte 143/144 von
    ''' ValtaRel (Öffnungsargument "0;Monat;Jahr").
    ''' </summary>
    Public ReadOnly DicReportKlassen As New Dictionary(Of Long, (Klasse As Type, Art As ReportArt)) From {
        {89, (GetType(rptObject), ReportArt.Bilder Or ReportArt.Duplex)},
        {160, (GetType(rptObject), ReportArt.Bilder Or ReportArt.Duplex)},
        {161, (GetType(rptObject), ReportArt.Bilder Or ReportArt.Duplex)},
        {90, (GetType(rptAuftragsblatt), ReportArt.Bilder Or ReportArt.DrillDown Or ReportArt.Duplex)},
        {126, (GetType(rptAuftragsblatt), ReportArt.PDF)},
        {91, (GetType(rptUnfallblatt), ReportArt.Bilder Or ReportArt.DrillDown Or ReportArt.Duplex)},
        {96, (GetType(rptFahrzeugblatt), ReportArt.Bilder Or ReportArt.DrillDown)},
        {143, (GetType(rptLohndatenzusammenfassung), ReportArt.Zeit Or ReportArt.Duplex)},
        {144, (GetType(rptZeiterfassungÜbersicht), ReportArt.Keine)},
        {142, (GetType(rptTeleReportBy), ReportArt.Keine)},
        {173, (GetType(rptTeleReportBy), ReportArt.Keine)},
        {174, (GetType(rptTeleReportBy), ReportArt.Keine)},
        {175, (GetType(rptTeleReportBy), ReportArt.Keine)},
        {183, (GetType(rptTeleReportBy), ReportArt.Keine)},
        {179, (GetType(rptTeleReportSummationBy), ReportArt.Keine)},
        {180, (GetType(rptTeleReportSummationBy), ReportArt.Keine)},
        {181, (GetType(rptTeleReportSummationBy), ReportArt.Keine)},
        {182, (GetType(rptTeleReportSummationBy), ReportArt.Keine)},
        {188, (GetType(rptTeleReportPDF), ReportArt.Keine)},
        {999, (GetType(rptInvoice), ReportArt.Keine)}
    }

    ''' <summary>
    ''' Legt den Bericht der aktuellen ObjectID an und trägt ihn in die Dictionarys seiner Gruppen ein.
    ''' Nur dieser eine Bericht wird erzeugt, weil die Konstruktoren mancher Berichte schon Daten laden.
    ''' </summary>
    Public Sub FillDicReport()

        If Not DicReportKlassen.ContainsKey(lngDBObjectID) Then Exit Sub

        Dim eintrag = DicReportKlassen(lngDBObjectID)
        Dim report As XtraReport = CType(Activator.CreateInstance(eintrag.Klasse), XtraReport)

        DicMainReportsID(lngDBObjectID) = report
        If eintrag.Art.HasFlag(ReportArt.Bilder) Then DicMainPictureReportsID(lngDBObjectID) = report
        If eintrag.Art.HasFlag(ReportArt.PDF) Then DicMainPDFReportsID(lngDBObjectID) = report
        If eintrag.Art.HasFlag(ReportArt.Zeit) Then DicMainTimeReportsID(lngDBObjectID) = report
        If eintrag.Art.HasFlag(ReportArt.DrillDown) Then DicMainDrillDownReportsID(lngDBObjectID) = report
        If eintrag.Art.HasFlag(ReportArt.Duplex) Then DicMainDuplexReportsID(lngDBObjectID) = report

    End Sub

    ''' <summary>
    ''' Zeigt oder verbirgt die Ladeanzeige (brdLoading) des Hauptfensters.
    ''' </summary>
    Public Sub SetLoadingScreen(bolShow As Boolean)

        If MainWindow_Global Is Nothing Then Exit Sub

        MainWindow_Global.Dispatcher.Invoke(
            Sub()
                Dim vis As Visibility = If(bolShow, Visibility.Visible, Visibility.Collapsed)
                MainWindow_Global.brdLoading.Visibility = vis
                MainWindow_Global.ImgPage2.Visibility = vis
                MainWindow_Global.txtLoading.Visibility = vis
            End Sub)

    End Sub

    ''' <summary>
    ''' Schreibt den Berichtsnamen in die Titelzeile und den Fenstertitel.
    ''' </summary>
    Public Sub SetTitle(strTitle As String)

        If MainWindow_Global Is Nothing Then Exit Sub

        MainWindow_Global.TeBloTitle.Text = strTitle
        MainWindow_Global.Title = strApplicationTitle & " | " & strTitle

    End Sub

End Module
