' Fills a picture sub-report from SQL whose text depends on the shared lngDBObjectID. The
' constructor gives every SqlDataSource on the report the shared ReportconnectionParameters and a
' 600-second command timeout. DataSourceDemanded picks a query for the calling area, writes it
' into the first query and fills the source. Before printing, the report enlarges the picture box
' when the shared bolLargePictures flag is set, and the picture box reads its image path from the
' current row's PicturePath column.
Imports DevExpress.XtraReports.UI
Imports DevExpress.Data.Filtering
Imports System.ComponentModel
Imports DevExpress.DataAccess.Sql


Public Class subrptPictures

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' GetDataSources with False is called on the report itself, and any source that is not a
        ' SqlDataSource is skipped.
        For Each obj As Object In DevExpress.XtraReports.DataSourceManager.GetDataSources(Me, False)
            Dim ds = TryCast(obj, SqlDataSource)
            If ds IsNot Nothing Then
                ds.ConnectionParameters = ReportconnectionParameters
                ds.ConnectionOptions.DbCommandTimeout = 600
            End If
        Next

    End Sub

    ''' <summary>
    ''' Both the picture box and the detail band run this handler, so the URL is refreshed from each
    ''' row's PicturePath.
    ''' </summary>
    Private Sub XrPictureBox1_BeforePrint(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles XrPictureBox1.BeforePrint, DetailReport.BeforePrint
        XrPictureBox1.ImageUrl = CStr(GetCurrentColumnValue("PicturePath"))
    End Sub

    Private Sub subrptPictures_BeforePrint(sender As Object, e As CancelEventArgs) Handles Me.BeforePrint

        ' Large mode switches off multiple columns and doubles the box, so 100 by 80 becomes 200
        ' by 160.
        If bolLargePictures Then
            DetailReport.MultiColumn.Mode = MultiColumnMode.None
            XrPictureBox1.HeightF = XrPictureBox1.HeightF * 2
            XrPictureBox1.WidthF = XrPictureBox1.WidthF * 2
            DetailReport.HeightF = DetailReport.HeightF + 2
        End If

        ' The flag is cleared after one use, so later runs keep normal size unless it is set
        ' again.
        bolLargePictures = False

        Try
            ' Task areas scale by a further 1.5, so 200 by 160 becomes 300 by 240.
            If lngDBObjectID = 160 OrElse lngDBObjectID = 161 Then
                If XrPictureBox1.ImageUrl IsNot Nothing Then
                    XrPictureBox1.WidthF = XrPictureBox1.WidthF * 1.5

                    XrPictureBox1.HeightF = XrPictureBox1.HeightF * 1.5
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub subrptPictures_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        Dim strSQL As String = Nothing

        ' Set Connection parameters
        DataSource.ConnectionParameters = ReportconnectionParameters

        ' Each query aliases its path as PicturePath and its key as IDHerkunft; an unmatched ID
        ' leaves strSQL Nothing.
        Select Case lngDBObjectID
            Case "89" 'Kataster_Dokumente
                strSQL = "SELECT vw_Kataster_Dokumente.ObjectKontrollID As IDHerkunft, vw_Kataster_Dokumente.ZusammengesetzteSpalte As PicturePath"
                strSQL += " FROM vw_Kataster_Dokumente"
                strSQL += " WHERE (((vw_Kataster_Dokumente.isDeleted) = 0) And ((vw_Kataster_Dokumente.FileType) = 'Photo'))"

            Case "90", "91" 'Repairs, AfterSales
                strSQL = "SELECT tblDragAndDrop.FullPath AS PicturePath, tblDragAndDrop.Note, AE.AuftragsErinnID AS IDHerkunft"
                strSQL += " FROM tblAuftragserinnerung AS AE LEFT JOIN tblDragAndDrop ON AE.AuftragsErinnID = tblDragAndDrop.ID"
                strSQL += " WHERE tblDragAndDrop.FileType='Photo'"

            Case "96" 'Customers and Suppliers Address Window
                strSQL = "Select vw_DragAndDrop.FilePath As PicturePath, vw_DragAndDrop.Note, vw_DragAndDrop.strID As IDHerkunft"
                strSQL += " From dbo.vw_DragAndDrop"
                strSQL += " Where vw_DragAndDrop.AreaID = 2 And vw_DragAndDrop.FileType ='Photo'"
            Case "160", "161" 'Tasks in UserControlTaskDetail and UserControlTaskScheduler
                strSQL = "Select tblDragAndDrop.FullPath As PicturePath, tblDragAndDrop.Note, ID As IDHerkunft"
                strSQL += " From dbo.tblDragAndDrop"
                strSQL += " Where tblDragAndDrop.AreaID = 11 And tblDragAndDrop.FileType ='Photo'"
        End Select

        CType(DataSource.Queries(0), CustomSqlQuery).Sql = strSQL
        DataSource.Fill()
    End Sub
End Class
