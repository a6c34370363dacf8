' Holds the state of the page that manages the TeleEinsatz records, and repairs their stored
' duration, distance and standstill totals from their recorded time segments.
' RepairTeleEinsatzzeiten runs one T-SQL batch on a connection supplied by the caller. It
' recomputes the totals of tblTeleEinsatz from the GPS timestamps joined to tblTeleEinsatzZeit.
' The fields hold timers, map graphics, chart bindings and lookup dictionaries, which are created
' together with the page.
Imports System.Threading
Imports System.Windows.Controls.Primitives
Imports ClosedXML.Excel
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports Esri.ArcGISRuntime.Data
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports LiveCharts
Imports LiveCharts.Wpf
Imports Microsoft.Win32
Imports Syncfusion.Windows.Tools.Controls
Imports System.Windows.Media
Imports System.Data.SqlClient
Imports NetTopologySuite.Operation.Valid

Partial Public Class MainPage_Einsatzmanager
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' The shared page settings name TeleEinsatzID as the table's ID field and keep a reference
    ''' back to this page through ObjPage.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(0) With {.lngSourceID = Nothing, .lngAreaID = Nothing, .strTableIDField = "TeleEinsatzID", .ObjPage = Me}
    Private TimerShowGeodatenWithFlexi As Windows.Threading.DispatcherTimer = New Windows.Threading.DispatcherTimer
    Public boolAllowChanges As Boolean
    Public boolDontAllowSelectionChange As Boolean
    Private ActGeometry As Esri.ArcGISRuntime.Geometry.Geometry
    ''' <summary>
    ''' This list is created together with the page, so it is never Nothing. Code can add to it
    ''' without checking it first.
    ''' </summary>
    Public lstMerkliste As New List(Of Long)
    Private TxtSearch As TextBox

    Private DT_LastSensorik As DataTable

    ''' <summary>
    ''' Speichert zwischen nach welchem Auftrag in relation zur Teleinfo sortiert wird.
    ''' Bsp.: dictTeleInfo(lngTeleinfoID, 2)
    ''' </summary>
    ''' <remarks>Geprüft: Ja</remarks>
    Public DicTeleInfo_Neu As New Dictionary(Of Long, List(Of String))

    Private strActChartProfil As String

    ''' <summary>
    ''' SeriesCollection, Labels and YFormatter are the LiveCharts bindings. YFormatter turns each
    ''' Long axis value into its label text.
    ''' </summary>
    Public Property SeriesCollection As SeriesCollection

    Public Property Labels() As String()

    Public Property YFormatter() As System.Func(Of Long, String)

    Private TimerDrive As Windows.Threading.DispatcherTimer = New Windows.Threading.DispatcherTimer
    Private TimerShowTimestampLabel As Windows.Threading.DispatcherTimer = New Windows.Threading.DispatcherTimer
    Private TimerStartSlider As Windows.Threading.DispatcherTimer = New Windows.Threading.DispatcherTimer
    Public lstMappoints_Drive As New List(Of Graphic)
    Public boolChangeSliderValue As Boolean
    Private Stationierungsbezeichnung As String
    Private MarkedAuftrag As UC_ElementAufträge
    Private TimerSearchFlexiFields As Windows.Threading.DispatcherTimer = New Windows.Threading.DispatcherTimer
    Private DicAuftraegeStatus As New Dictionary(Of String, SolidColorBrush)
    Private DicSchadenInfos As New Dictionary(Of Long, List(Of SchadenInfo))
    Private ActSelectedSchadenBorder As UC_ElementAssigned
    Public boolLoadEinsatzDirect As Boolean = False
    Public boolShowStandzeiten As Boolean = False
    Public lngStandzeit As Long = 3
    ''' <summary>
    ''' Unlike the other collections, this list is not created here. It stays Nothing until some
    ''' code assigns it.
    ''' </summary>
    Private lstBrokenEinsatzIDs As List(Of Long)
    Private DicStationsbereich As New Dictionary(Of Long, String)
    Private DicSchadort As New Dictionary(Of Long, String)


    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' SQLConn must already be open, because ExecuteNonQuery needs an open connection. The caller
    ''' keeps ownership of the connection, and this method does not close it.
    ''' </summary>
    Private Sub RepairTeleEinsatzzeiten(ByVal SQLConn As SqlConnection)

        ' The whole repair is skipped when boolStramot is set, so nothing is sent to the database
        ' in that case.
        If Not boolStramot Then

            ' If no transaction is open, the batch starts and commits its own. Inside an outer
            ' transaction it sets only a savepoint, named by a GUID without dashes, so a failure
            ' undoes just this batch. It ignores segments whose start and end timestamps are a
            ' year or more apart. Each record's segments are summed: two segments of 120 s and 300
            ' s give Dauer 420, and Bis is set to Von plus 420 seconds. A record is skipped when
            ' its summed distance or summed duration is not above zero. Only records whose stored
            ' Dauer, Distanz or Standzeit differ from the sums are written. On error the CATCH
            ' block rolls back according to XACT_STATE and then rethrows.
            Dim strFixTimings As String = "DECLARE @transactionName NVARCHAR(32) = REPLACE(NEWID(), '-', '');
        DECLARE @tranCount INT;

        SET @tranCount = @@trancount;

        BEGIN TRY
            -- no outer Transaction
            IF @tranCount = 0
                BEGIN TRANSACTION;
            -- there is an outer transaction. Therefore only create a savepoint to rollback everything done in this procedure.
            ELSE
                SAVE TRANSACTION @transactionName;

            UPDATE
                teleEin
            SET
                teleEin.Bis = DATEADD(SECOND, sumTeleEinsatzZeit.sumDauer, teleEin.Von)
               ,teleEin.Dauer = sumTeleEinsatzZeit.sumDauer
               ,teleEin.Distanz = sumTeleEinsatzZeit.sumDistanz
            ,teleEin.Standzeit = sumTeleEinsatzZeit.sumStandzeit
            FROM
                dbo.tblTeleEinsatz teleEin
            INNER JOIN
                (
                SELECT
                     teleEinsatzZeitTimeDiffFiltered.TeleEinsatzID
                    ,SUM(teleEinsatzZeitTimeDiffFiltered.Distanz) AS sumDistanz
           ,SUM(teleEinsatzZeitTimeDiffFiltered.Standzeit) AS sumStandzeit
                    ,SUM(DATEDIFF(
                             SECOND, teleEinsatzZeitTimeDiffFiltered.vonZeitstempel
                            ,teleEinsatzZeitTimeDiffFiltered.bisZeitstempel
                         )
                     ) AS sumDauer
                FROM (
                    SELECT
                        teleEinsatzZeit.TeleEinsatzID
                       ,teleEinsatzZeit.Distanz AS Distanz
              ,teleEinsatzZeit.Standzeit
                       ,teleGpsVon.Zeitstempel vonZeitstempel
                       ,teleGpsBis.Zeitstempel bisZeitstempel
                    FROM
                        dbo.tblTeleEinsatzZeit teleEinsatzZeit
                    INNER JOIN
                        dbo.tblTeleGPS AS teleGpsBis
                    ON
                        teleGpsBis.[TeleGPSID] = teleEinsatzZeit.BisTeleGPSID
                        AND teleGpsBis.TeleEinsatzID = teleEinsatzZeit.TeleEinsatzID
                    INNER JOIN
                        dbo.tblTeleGPS teleGpsVon
                    ON
                        teleEinsatzZeit.VonTeleGPSID = teleGpsVon.TeleGPSID
                        AND teleEinsatzZeit.TeleEinsatzID = teleGpsVon.TeleEinsatzID
                    WHERE
                        teleGpsBis.Zeitstempel < DATEADD(YEAR, 1, teleGpsVon.Zeitstempel) AND teleGpsVon.Zeitstempel < DATEADD(YEAR, 1, teleGpsBis.Zeitstempel)
                ) teleEinsatzZeitTimeDiffFiltered
                GROUP BY
                     teleEinsatzZeitTimeDiffFiltered.TeleEinsatzID
                HAVING -- Havin-Klausel um fehlerhafte Datenpunkte auszuschließen
                     SUM(teleEinsatzZeitTimeDiffFiltered.Distanz) > 0
                     AND SUM(DATEDIFF(
                                 SECOND, teleEinsatzZeitTimeDiffFiltered.vonZeitstempel
                                ,teleEinsatzZeitTimeDiffFiltered.bisZeitstempel
                             )
                         ) > 0
            ) sumTeleEinsatzZeit
            ON
                sumTeleEinsatzZeit.TeleEinsatzID = teleEin.TeleEinsatzID
                -- Update nur fuer Zeilen ausfuehren die auch unterschiedlich sind.
                AND (
                    teleEin.Dauer != sumTeleEinsatzZeit.sumDauer
                    OR teleEin.Distanz != sumTeleEinsatzZeit.sumDistanz
           OR teleEin.Standzeit != sumTeleEinsatzZeit.sumStandzeit
                );

            IF @tranCount = 0
                COMMIT TRANSACTION;
        END TRY
        BEGIN CATCH

            IF XACT_STATE() = -1
                ROLLBACK;
            ELSE IF XACT_STATE() = 1
                    AND @tranCount = 0
                ROLLBACK;
            ELSE IF XACT_STATE() != -1
                    AND @tranCount > 0
                ROLLBACK TRANSACTION @transactionName;

            THROW;
        END CATCH;"
            ' The error rethrown by THROW reaches the client as an exception and is caught here.
            ' Because of this, a failed repair never stops the caller.
            Try
                ' The Using block disposes only the command, not the connection.
                Using com As New SqlClient.SqlCommand(strFixTimings, SQLConn)
                    com.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                ' The only trace of a failure is this message box. Execution then continues after
                ' the If block.
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the current value of lngActTeleGPSID, so that other code can read it without access
    ''' to the field.
    ''' </summary>
    Public Function GetActTeleGPSID() As Long
        Return lngActTeleGPSID
    End Function
End Class
