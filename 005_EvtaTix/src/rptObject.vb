' Fills a report with control records for the objects in the current user's module filter, read
' from a per-client view. It titles the header and footer by report kind and records the pages
' where the header prints. When duplex printing is on, it inserts blank pages after rendering so
' each header page lands on an odd page. It also names the export file after the printed object
' numbers and swaps numeric picture IDs for media paths. Option Compare Text makes the "=" checks
' on the report kind case-insensitive.
Option Compare Text
Imports cyneren.base
Imports DevExpress.XtraReports.UI
Imports System.ComponentModel
Imports DevExpress.XtraPrinting
Imports System.Data.SqlClient
Imports DevExpress.Data.Filtering
Imports DevExpress.Drawing.Printing

Public Class rptObject
    ''' <summary>
    ''' One-based page numbers on which lblHeader printed. Entries may repeat until AfterPrint
    ''' removes duplicates.
    ''' </summary>
    Private lstReportBreaks As List(Of Integer)
    ''' <summary>
    ''' Object numbers as printed, added once per PrintOnPage call. Each text is converted to
    ''' Integer when it is added.
    ''' </summary>
    Private lstObjectNumbers As List(Of Integer)

    Public Sub New()
        InitializeComponent()
        ' Both lists start empty for each report instance, and AfterPrint reads them once
        ' rendering has finished.
        lstReportBreaks = New List(Of Integer)
        lstObjectNumbers = New List(Of Integer)
    End Sub

    Private Sub rptObject_DataSourceDemanded(sender As Object, e As EventArgs) Handles Me.DataSourceDemanded
        Me.DataSource.ConnectionParameters = Functions.ReportconnectionParameters
        Dim rptSQL As String

        ' The view name is built from the view and the client ID. The inner join on
        ' tmptblFlexiFilterIDUser keeps only objects in this user's filter for the module. The
        ' person is matched on PersNr and the year of KontrollDatum, so the staff record of that
        ' year is used. The left joins keep rows that have no control type, person or delete user.
        rptSQL = "SELECT vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".ObjectID, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".externObjectID AS Objectnummer, " &
            "tblObjectKontrolle.Generation, " &
            "tblObjectKontrolle.createDate, " &
            "tblUser.NTUser AS CreateFrom, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Objectart, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Abschnitt AS NKAbschnitt, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Kilometer, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Letzte_Kontrolle AS [Letzte Kontrolle], " &
            "tblFieldValue.FieldValue AS KontrollArt, " &
            "Pers.[Name] +', '+ Pers.[Vorname] AS Kontrolleur, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Nächste_Kontrolle AS [Nächste Kontrolle], " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Laenge AS Länge, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Breite, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Rechts, " &
            "vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".Hoch, " &
            "tblObjectKontrolle.KontrollDatum, " &
            "tblObjectKontrolle.ObjectKontrollID, " &
            "tblObject.deleteDate, " &
            "tblUser_1.NTUser AS DeleteUser" &
            " From tblUser" &
            " INNER Join tblObjectKontrolle ON tblUser.UserID=tblObjectKontrolle.createUserID" &
            " INNER Join vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & " ON tblObjectKontrolle.ObjectID=vw_Flexi" & Functions.strPARViewName & "_" & Functions.intPARClientID & ".ObjectID" &
            " Left JOIN tblFieldValue ON tblObjectKontrolle.ObjectKontrollArtID=tblFieldValue.FieldValueID" &
            " Left JOIN(Select [Pers Nr], [tbl Personaldaten].Name, Vorname, ClientID, Year" &
            " FROM [tbl Personaldaten]" &
            " WHERE ClientID = " & Functions.intPARClientID & ") AS Pers ON tblObjectKontrolle.PersNr=Pers.[Pers Nr] And Pers.Year=YEAR(tblObjectKontrolle.KontrollDatum)" &
            " INNER Join tmptblFlexiFilterIDUser ON tblObjectKontrolle.ObjectID=tmptblFlexiFilterIDUser.FlexiFilterPK" &
            " INNER Join tblObject ON tblObjectKontrolle.ObjectID=tblObject.ObjectID" &
            " Left JOIN tblUser AS tblUser_1 ON tblObject.deleteUserID=tblUser_1.UserID" &
            " WHERE (tmptblFlexiFilterIDUser.UserID = " & Functions.lngActUserID & ") " &
            " And (tmptblFlexiFilterIDUser.FlexiFilterModul='" & Replace(Functions.strPARModule, "'", "''") & "')"

        ' The SQL replaces the text of the first query, which must be a CustomSqlQuery for the
        ' cast to work. Fill then runs it with the connection set above.
        CType(Me.DataSource.Queries(0), DevExpress.DataAccess.Sql.CustomSqlQuery).Sql = rptSQL
        Me.DataSource.Fill()
    End Sub

    Private Sub rptObject_BeforePrint(sender As Object, e As CancelEventArgs) Handles Me.BeforePrint
        ' If the report kind is neither value, both labels keep their designer text. The footer
        ' text must contain "Objektblatt" for Replace to change it.
        If Functions.strPARReport = "Objekthistorie" Then
            Me.lblHeader.Text = "Objekthistorie | " & Functions.strPARViewName
            Me.lblFußzeile.Text = Replace(Me.lblFußzeile.Text, "Objektblatt", "Objekthistorie | " & Functions.strPARViewName)
        End If
        If Functions.strPARReport = "Objektblatt" Then
            Me.lblHeader.Text = "Objektblatt | " & Functions.strPARViewName
            Me.lblFußzeile.Text = Replace(Me.lblFußzeile.Text, "Objektblatt", "Objektblatt | " & Functions.strPARViewName)
            Me.lblKontrolledaten.Visible = False
        End If
    End Sub

    Private Sub lblHeader_PrintOnPage(sender As Object, e As PrintOnPageEventArgs) Handles lblHeader.PrintOnPage
        ' PageIndex is zero-based, so adding 1 gives the page number.
        lstReportBreaks.Add(e.PageIndex + 1)
    End Sub

    Private Sub rptObject_AfterPrint(sender As Object, e As EventArgs) Handles Me.AfterPrint
        If Functions.bolDuplexdruck Then
            Dim newPages As Integer = 0
            ' Padding assumes the breaks are in ascending page order, because newPages shifts each
            ' later break by the blank pages already inserted. For example, with breaks 1, 4 and
            ' 7: 1 is skipped, 4 is even so a blank goes to index 3, and 7+1=8 is even so a blank
            ' goes to index 7. The sections then start on pages 5 and 9.
            lstReportBreaks = lstReportBreaks.Distinct().ToList() 'unique list

            For Each intBreak In lstReportBreaks
                ' Page 1 is already odd.
                If intBreak = 1 Then Continue For
                If (intBreak + newPages) Mod 2 = 0 Then 'Page must be uneven
                    Dim rptBlankPage As New rptBlankPage
                    rptBlankPage.CreateDocument(False)
                    Me.Pages.Insert(intBreak - 1 + newPages, rptBlankPage.Pages(0))
                    newPages = newPages + 1
                End If
            Next
        End If

        With Me.PrintingSystem.ExportOptions
            Dim fileName As String
            ' Count includes every print of the text box, not just distinct numbers. Any count
            ' other than one gives the generic name.
            If lstObjectNumbers.Count <> 1 Then
                fileName = Functions.strPARReport & "_" & Functions.strPARViewName & "_Objektauswahl"
            Else
                fileName = Functions.strPARReport & "_" & Functions.strPARViewName & "_ObjektNr_" & lstObjectNumbers(0)
            End If
            .PrintPreview.DefaultFileName = fileName
        End With

        ' The loading screen is closed only after pages and export options are final.
        Functions.SetLoadingScreen(False)
    End Sub

    Private Sub picStandardbild_BeforePrint(sender As Object, e As CancelEventArgs) Handles picStandardbild.BeforePrint
        Try
            ' On entry, ImageUrl holds a numeric media ID that CLng converts. If several entries
            ' have "True" in their seventh field, the last one's first field wins. If none match,
            ' or any step throws, the URL stays unchanged.
            Dim pic As XRPictureBox = CType(sender, XRPictureBox)

            Using Connection As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(Functions.strActServer, Functions.strActDatabase, Functions.strActSQLUser, Functions.strActSQLPassword, 5, False, True, Nothing, -1)
                Connection.Open()
                For Each strMedia As String In DragAndDrop.GetMedia(0, CLng(pic.ImageUrl), String.Empty, Functions.strActBackendPath,
                        Functions.intPARClientID, Connection, -1, False)
                    If Split(strMedia, "|")(6) = "True" Then
                        pic.ImageUrl = Split(strMedia, "|")(0)
                    End If
                Next
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Private Sub XrSubreport1_BeforePrint(sender As Object, e As CancelEventArgs) Handles XrSubreport1.BeforePrint
        ' The subreport is shown or hidden on each print, based on the current value of
        ' bolShowPictures.
        Me.XrSubreport1.Visible = Functions.bolShowPictures
    End Sub

    Private Sub txtObjectnummer_PrintOnPage(sender As Object, e As PrintOnPageEventArgs) Handles txtObjectnummer.PrintOnPage
        ' The collected numbers feed the default file name chosen in AfterPrint.
        lstObjectNumbers.Add(Me.txtObjectnummer.Text)
    End Sub
End Class
