' Drives a three-column report browser. The columns show the top-level report categories from the
' local SQLite table tblDBReports, the reports under the chosen category, and a details pane with
' a preview image and a data grid that UC_Flexi builds for the chosen report's source. Clicking a
' category rebuilds the report list. Clicking a report looks up its object IDs, primary-key column
' and preview, then rebuilds the grid; the open button passes the stored report object to
' ClsDynamicFunctions. Per-user favourites live in the SQL Server table tblDBUserFavReports, which
' startup creates when it is absent, and category 11 lists them. Two search boxes filter both
' lists after a short timer delay.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Esri.ArcGISRuntime
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports Esri.ArcGISRuntime.Security
Imports Esri.ArcGISRuntime.Symbology
Imports Esri.ArcGISRuntime.UI
Imports Syncfusion.Windows.Controls.Grid
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Configuration.ConfigurationSettings
Imports System.Windows.Threading
Imports System.Security.Cryptography
Imports Esri.ArcGISRuntime.Edit
Imports System.Data.SQLite
Imports System.Web
Imports System.Runtime.InteropServices
Imports EInvoiceValidator
Imports System.Linq
Imports cyneren.base
Imports cyneren.base.SQL
Imports cyneren.base.ClsConnection
Imports cyneren.base.ClsCreationDB

''' <summary>
''' Page state is split between MainPagePropertys, which the shared page helpers receive, and
''' module-wide values such as lngActSourceID, strActModul and lngActUserID, which these methods
''' read and write.
''' </summary>
Public Class Page_ReportFlexi

    Inherits Page


    ''' <summary>
    ''' strTableIDField starts empty, which keeps DGrid_Flexi_SelectionChanged inert until
    ''' CreateReportsDetails has found a primary-key column. ObjPage points back to this page for
    ''' the helpers that receive this object.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(168) With {.lngSourceID = 0, .lngAreaID = 0, .strTableIDField = "", .ObjPage = Me}

    ''' <summary>
    ''' Handed to PageLoadStartParameter and re-armed by every accepted grid selection; GoSetData
    ''' only stops it.
    ''' </summary>
    Private TimerSetData As New DispatcherTimer With {.Tag = "Start"}

    ''' <summary>
    ''' Inner text boxes of the two search controls, taken from their content in
    ''' ExecStartUpProcedures. Search checks them for Nothing because they are unset until that
    ''' runs.
    ''' </summary>
    Private TxtSearch_Categories As TextBox
    Private TxtSearch_Reports As TextBox

    ''' <summary>
    ''' Delay timer shared by both search boxes; each keystroke stops it and replaces it with a new
    ''' instance, so only the latest one reaches SearchFields.
    ''' </summary>
    Private TimerSearchFlexiFields As New DispatcherTimer
    ''' <summary>
    ''' Set by UC_Reports_Click from the clicked report's row; btnOpenReport_Click reads the report
    ''' object ID to look up the title and open the report.
    ''' </summary>
    Public lngActSelectedDBObjectID_Report As Long
    Public lngActSelectedDBObjectID_Modul As Long

#Region "Standard"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        ' Runs first so that tblDBUserFavReports exists before CreateCategoriesMenu counts
        ' favourites in it, and so that the search boxes are wired before any list is filled.
        ExecStartUpProcedures()
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, Nothing, Nothing, Nothing, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)
        CreateCategoriesMenu()

        ' Stops TimerSetData if it is running; no report has been chosen yet, so nothing is loaded
        ' here.
        GoSetData(Nothing, Nothing)

        ' Clears the main window's loading state, passing False, once the category list has been
        ' built.
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)
    End Sub
    Private Sub ExecStartUpProcedures()
        'Tabelle zum Speichern von UserFav-Berichten anlegen, wenn nicht vorhanden
        ExecuteSQLString("IF NOT EXISTS (SELECT * FROM sysobjects WHERE name='tblDBUserFavReports' AND xtype='U')
        BEGIN
        CREATE TABLE tblDBUserFavReports (
        ReportPosition INT,
        ReportName NVARCHAR(255),
        UserID INT,
        DBUserFavReportID INT IDENTITY(1,1) PRIMARY KEY,
        DBReportID INT);
        END", MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False, True, Nothing, -1), 0, Nothing)

        ' Late-bound: takes the first child of the search control's content and assigns it as a
        ' TextBox, so that child must be the text box.
        TxtSearch_Categories = TeBoSearch_Categories.Content.children(0)
        AddHandler TxtSearch_Categories.TextChanged, AddressOf TxtSearch_Categories_TextChanged
        TxtSearch_Reports = TeBoSearch_Reports.Content.children(0)
        AddHandler TxtSearch_Reports.TextChanged, AddressOf TxtSearch_Reports_TextChanged
    End Sub
    Sub SetPageSettings()

    End Sub
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the change to visible is handled; hiding the page does nothing here.
        If e.NewValue Then
            PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub
    Sub RefreshPage()
        ' Refreshing rebuilds only the category column, which also puts the no-data overlays over
        ' reports and details and disables the open button.
        CreateCategoriesMenu()
    End Sub
#End Region

#Region "Public Functions"

    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Without a primary-key column name the selected row's ID cannot be read, so the handler
        ' does nothing until CreateReportsDetails has set one.
        If Len(MainPagePropertys.strTableIDField) = 0 Then Exit Sub

        ' boolAllowChanges is raised only for the duration of this handler and dropped again at
        ' its end.
        MainPagePropertys.boolAllowChanges = True
        If MainPagePropertys.boolDontAllowSelectionChange = False Then
            If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) = False Then
                ' Reads the primary-key column named in strTableIDField from the selected row. For
                ' a key column OrderID and a selected row whose OrderID is 57, lngActID and
                ' lngOldID both become 57.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID
            End If

            ' Re-arms TimerSetData even when the selection was cleared, in which case lngActID
            ' keeps its previous value.
            SetPagePrecedureTimer(TimerSetData)
        End If
        MainPagePropertys.boolAllowChanges = False
    End Sub
    Sub GoSetData(sender As Object, e As EventArgs)
        ' Only stops the data timer; it loads nothing.
        If TimerSetData.IsEnabled = True Then TimerSetData.Stop()
    End Sub
    ''' <summary>
    ''' Give other code access to the page's grid control and to the DataGrid held in
    ''' MainPagePropertys.
    ''' </summary>
    Function GetUC_Flexi() As UC_Flexi
        Return UC_Flexi
    End Function
    Function GetDGFlexi() As DataGrid
        Return MainPagePropertys.DGFlexi
    End Function
#End Region

#Region "Diagramm"

#End Region

#Region "Help"
    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs) Handles MI_Help_Notes.Click
        ' Opens the own-note function for this page's database object ID.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub
    ''' <summary>
    ''' Always answers that this module has no page settings.
    ''' </summary>
    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        Await ShowMessageBox(CurrentWindow, "Einstellungen", "Zu diesem Modul gibt es zurzeit keine Seiteneinstellungen!", "Ok", "", "", "", 0)
    End Sub
#End Region

#Region "Kategorie Menü"
    Private Sub CreateCategoriesMenu()
        ' Resets to an empty state: overlays cover all three columns, and the open button stays
        ' disabled until a report's details load.
        UC_NoData_Flexi.Visibility = Visibility.Visible
        UC_NoData_Reports.Visibility = Visibility.Visible
        UC_NoData_ReportDetails.Visibility = Visibility.Visible
        brdReportDetails_Image.Visibility = Visibility.Collapsed
        TeBloReportsTitle.Text = "Berichte"
        TeBloReportsDetailsTitle.Text = "Berichtsdetails"
        btnOpenReport.IsEnabled = False
        ' The report column is not cleared here; its old entries stay under the no-data overlay
        ' until a category is clicked.
        SP_Categories.Children.Clear()

        Using Conn_SQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            ' Rows with ParentID 0 are the categories. Hidden and admin-only rows are left out,
            ' and Position sets the order.
            Dim strSQL As String = "SELECT * FROM tblDBReports
            WHERE Visible=1 AND OnlyAdminMode=0 AND ParentID=0
            ORDER BY Position"
            Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
                Using Dt_DBReports As SQLiteDataReader = Cmd.ExecuteReader()

                    While Dt_DBReports.Read()
                        Dim intDBReportID As Long = Dt_DBReports("DBReportID")

                        ' Each category shows the row's icon and name, with a count subtitle set
                        ' below.
                        Dim Neu As New UC_ElementAssigned With {
                                                                .UC_Title = Dt_DBReports("Name"),
                                                                .UC_IsBorderVisibility = Visibility.Collapsed,
                                                                .Margin = New Thickness(0, 2.5, 0, 2.5),
                                                                .UC_ShowMouseOverEffect = True,
                                                                .UC_ImageSource = Nz(Dt_DBReports("Icon"), Nothing),
                                                                .UC_IsImageVisibility = Visibility.Visible,
                                                                .UC_ImageHeight = 20
                                                        }
                        ' Category 11 counts the current user's favourites on SQL Server. Every
                        ' other ID, 10 and 12 included, goes through GetReportAnzahl, which has
                        ' its own case for 10.
                        Select Case intDBReportID
                            Case 10
                                Neu.UC_SubTitle = "Verfügbare Berichte: " & GetReportAnzahl(intDBReportID, Conn_SQLite)
                            Case 11
                                Neu.UC_SubTitle = "Verfügbare Berichte: " & GetAnzahlFavorites()
                            Case 12
                                Neu.UC_SubTitle = "Verfügbare Berichte: " & GetReportAnzahl(intDBReportID, Conn_SQLite)
                            Case Else
                                Neu.UC_SubTitle = "Verfügbare Berichte: " & GetReportAnzahl(intDBReportID, Conn_SQLite)
                        End Select

                        ' Tag layout shared with CreateReportsMenu: 0 DBReportID, 1
                        ' DBObjectID_Report, 2 FlexiSourceID, 3 ParentID, all stored as strings.
                        ' The click handlers read only index 0 and convert it back to Long.
                        Dim Tag_Hinweis As New List(Of String)
                        Tag_Hinweis.Add(intDBReportID)
                        Tag_Hinweis.Add(Dt_DBReports("DBObjectID_Report"))
                        Tag_Hinweis.Add(Dt_DBReports("FlexiSourceID"))
                        Tag_Hinweis.Add(Dt_DBReports("ParentID"))
                        Neu.Tag = Tag_Hinweis
                        AddHandler Neu.MouseUp, AddressOf UC_Categories_Click
                        SP_Categories.Children.Add(Neu)
                    End While
                End Using
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Returns the number of visible, non-admin child rows for a category; the result stays 0 if
    ''' the reader yields no row.
    ''' </summary>
    Private Function GetReportAnzahl(ReportID As Long, Conn_SQLite As SQLiteConnection) As Integer
        Dim intResult As Integer
        Dim strSQL As String = ""

        Select Case ReportID
            ' Category 10 counts every child report whatever its parent, which matches the list
            ' CreateReportsMenu builds for 10. @DBReportID is still bound below, but this text
            ' does not use it.
            Case 10
                strSQL = "SELECT COUNT(*) AS ChildCount
                FROM tblDBReports
                WHERE ParentID <> 0 AND Visible = 1 AND OnlyAdminMode = 0"

            Case 11
                strSQL = "SELECT COUNT(*) AS ChildCount
                FROM tblDBReports
                WHERE ParentID = @DBReportID AND Visible = 1 AND OnlyAdminMode = 0"
            Case 12
                strSQL = "SELECT COUNT(*) AS ChildCount
                FROM tblDBReports
                WHERE ParentID = @DBReportID AND Visible = 1 AND OnlyAdminMode = 0"
            Case Else
                'Params: @DBReportID
                strSQL = "SELECT COUNT(*) AS ChildCount
                FROM tblDBReports
                WHERE ParentID = @DBReportID AND Visible = 1 AND OnlyAdminMode = 0"

        End Select

        ' Runs on the caller's connection while CreateCategoriesMenu still holds an open reader on
        ' it.
        Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            Cmd.Parameters.AddWithValue("@DBReportID", ReportID)
            Using Dt_ChildMenuCount As SQLiteDataReader = Cmd.ExecuteReader()
                If Dt_ChildMenuCount.Read Then
                    intResult = Dt_ChildMenuCount("ChildCount")
                End If
            End Using
        End Using
        Return intResult
    End Function
    Private Sub UC_Categories_Click(sender As Object, e As RoutedEventArgs)

        ' The sender is the clicked UC_ElementAssigned, whose Tag list was filled in
        ' CreateCategoriesMenu.
        Dim myUC As UC_ElementAssigned = sender
        ' Clearing every mark before marking the clicked element keeps at most one category
        ' marked, which RefreshFavoritesAndMarkedCategory relies on to find it.
        ResetUCs(SP_Categories)
        MarkUC(myUC)
        Dim lngReportID As Long = myUC.Tag(0)
        CreateReportsMenu(lngReportID)
        ' Choosing a category hides any earlier report selection: the grid and details go back
        ' behind their overlays, and CreateReportsMenu has already disabled the open button.
        UC_NoData_Flexi.Visibility = Visibility.Visible
        UC_NoData_ReportDetails.Visibility = Visibility.Visible
        brdReportDetails_Image.Visibility = Visibility.Collapsed
    End Sub
    Private Sub UC_Reports_Click(sender As Object, e As RoutedEventArgs)

        Dim myUC As UC_ElementAssigned = sender
        ResetUCs(SP_Reports)
        MarkUC(myUC)
        Dim lngReportID As Long = myUC.Tag(0)
        Using Conn_SQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            ' Stores both object IDs before the details are built; btnOpenReport_Click later reads
            ' the report object ID. When no row matches, both stay 0.
            lngActSelectedDBObjectID_Report = GetDBObjectID_Report(lngReportID, Conn_SQLite)
            lngActSelectedDBObjectID_Modul = GetDBObjectID_Modul(lngReportID, Conn_SQLite)
        End Using
        CreateReportsDetails(lngReportID)
    End Sub

#End Region

#Region "Report Menu"
    ''' <summary>
    ''' Every child of the panel must be a UC_ElementAssigned, because the loop variable is typed
    ''' that way.
    ''' </summary>
    Private Sub ResetUCs(SP As StackPanel)
        For Each UC As UC_ElementAssigned In SP.Children
            UC.UC_BorderBrush = clsThememanager.BorderLine_GrayLight
            UC.UC_IsLeftHinweisBorderVisibility = Visibility.Collapsed
        Next
    End Sub
    ''' <summary>
    ''' The visible left border also serves as the selection marker that
    ''' RefreshFavoritesAndMarkedCategory searches for.
    ''' </summary>
    Private Sub MarkUC(UC As UC_ElementAssigned)
        UC.UC_BorderBrush = clsThememanager.Default_Blue
        UC.UC_IsLeftHinweisBorderVisibility = Visibility.Visible
        UC.UC_LeftHinweisBorderBackground = clsThememanager.Default_Blue
    End Sub

    Private Sub CreateReportsMenu(ReportID As Long)
        TeBloReportsTitle.Text = "Berichte"
        TeBloReportsDetailsTitle.Text = "Berichtsdetails"
        btnOpenReport.IsEnabled = False

        SP_Reports.Children.Clear()
        Using Conn_SQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)

            ' The title carries the category name; for a category named Favoriten it reads
            ' 'Berichte (Favoriten)', and an unknown ID gives 'Berichte ()'.
            TeBloReportsTitle.Text = "Berichte (" & GetReportName(ReportID, Conn_SQLite) & ")"
            Dim strSQL As String

            Select Case ReportID
                ' 10 lists every child report, 11 the current user's favourites by ID, and any
                ' other ID the direct children of that category.
                Case 10
                    strSQL = "SELECT * FROM tblDBReports
                    WHERE Visible=1 AND OnlyAdminMode=0 AND ParentID<>0
                    ORDER BY Position"
                Case 11
                    ' The favourite IDs come from SQL Server while tblDBReports is in SQLite, so
                    ' they cannot be joined in one query and are placed into the IN list as text.
                    Dim strUserFavReportIDs As String = GetFavoriteDBReportIDs()
                    strSQL = "SELECT * FROM tblDBReports
                    WHERE Visible=1 AND OnlyAdminMode=0 AND DBReportID IN (" & strUserFavReportIDs & ")
                    ORDER BY Position"
                Case Else
                    strSQL = "SELECT * FROM tblDBReports
                    WHERE Visible=1 AND OnlyAdminMode=0 AND ParentID=@DBReportID
                    ORDER BY Position"
            End Select

            Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
                ' Bound in every case, although only the last query text refers to it.
                Cmd.Parameters.AddWithValue("@DBReportID", ReportID)

                Using Dt_DBReport As SQLiteDataReader = Cmd.ExecuteReader()
                    While Dt_DBReport.Read()
                        ' Unlike categories, report entries show the row's Description as subtitle
                        ' and expose an edit drop-down for the favourite action.
                        Dim UC As New UC_ElementAssigned With
                            {
                                .UC_Title = Dt_DBReport("Name"),
                                .UC_SubTitle = Nz(Dt_DBReport("Description"), Nothing),
                                .UC_IsBorderVisibility = Visibility.Collapsed,
                                .Margin = New Thickness(0, 2.5, 0, 2.5),
                                .UC_ShowMouseOverEffect = True,
                                .UC_ImageSource = Nz(Dt_DBReport("Icon"), Nothing),
                                .UC_IsImageVisibility = Visibility.Visible,
                                .UC_ImageHeight = 20,
                                .UC_IsEditDDBVisibility = Visibility.Visible
                            }

                        ' ObjDDB is the element's drop-down button; its menu receives one
                        ' favourite action per row.
                        Dim DDBLeftMenu As MahApps.Metro.Controls.DropDownButton = UC.ObjDDB
                        ' In the favourites list every row is a favourite, so the star is always
                        ' shown and the action removes the row. In other lists the action adds the
                        ' report, and IsFavorite decides whether the star appears.
                        If ReportID = 11 Then
                            UC.UC_IsImageRightVisibility = Visibility.Visible
                            UC.UC_ImageRightHeight = 16

                            Dim delMenuItem As New MenuItem With {
                                .Header = "Favorit entfernen",
                                .Tag = Dt_DBReport("DBReportID"),
                                .Icon = "Medien\Icons\star_32px.png",
                                .Template = Me.FindResource("Template_DDBMenuItem")
                            }
                            DDBLeftMenu.Items.Add(delMenuItem)
                            AddHandler delMenuItem.Click, AddressOf MI_DeleteFav_Click
                        Else
                            ' Menüeinträge für Favoriten hinzufügen
                            Dim addMenuItem As New MenuItem With {
                                .Header = "Als Favorit speichern",
                                .Tag = Dt_DBReport("DBReportID"),
                                .Icon = "Medien\Icons\star_32px.png",
                                .Template = Me.FindResource("Template_DDBMenuItem")
                            }
                            DDBLeftMenu.Items.Add(addMenuItem)

                            AddHandler addMenuItem.Click, AddressOf MI_AddToFavorite_Click

                            ' Costs one SQL Server query per listed report.
                            If IsFavorite(Dt_DBReport("DBReportID")) = True Then
                                UC.UC_IsImageRightVisibility = Visibility.Visible
                                UC.UC_ImageRightHeight = 16
                            End If
                        End If


                        Dim Tag_Hinweis As New List(Of String)
                        Tag_Hinweis.Add(Dt_DBReport("DBReportID"))
                        Tag_Hinweis.Add(Dt_DBReport("DBObjectID_Report"))
                        Tag_Hinweis.Add(Dt_DBReport("FlexiSourceID"))
                        Tag_Hinweis.Add(Dt_DBReport("ParentID"))
                        UC.Tag = Tag_Hinweis
                        AddHandler UC.MouseUp, AddressOf UC_Reports_Click
                        SP_Reports.Children.Add(UC)
                    End While
                End Using
            End Using
        End Using

        ' An empty result, such as a category without children, shows the no-data overlay instead
        ' of a blank list.
        If SP_Reports.Children.Count = 0 Then
            UC_NoData_Reports.Visibility = Visibility.Visible
        Else
            UC_NoData_Reports.Visibility = Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string when no row matches the ID.
    ''' </summary>
    Private Function GetReportName(ReportID As Long, Conn_SQLite As SQLiteConnection) As String
        Dim strResult As String = ""
        'Params: @DBReportID
        Dim strSQL As String = "SELECT [Name]
        FROM tblDBReports
        WHERE DBReportID = @DBReportID"

        Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            Cmd.Parameters.AddWithValue("@DBReportID", ReportID)
            Using Dt_DBReport As SQLiteDataReader = Cmd.ExecuteReader()
                If Dt_DBReport.Read Then
                    strResult = Dt_DBReport("Name")
                End If
            End Using
        End Using
        Return strResult
    End Function
    ''' <summary>
    ''' The order matters: the source ID is needed to find the primary-key column, and that column
    ''' must be known before the grid is built and selections can be read.
    ''' </summary>
    Private Sub CreateReportsDetails(ReportID As Long)
        Dim lngSourceID As Long

        Using Conn_SQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            lngSourceID = GetSourceID(ReportID, Conn_SQLite)
            TeBloReportsDetailsTitle.Text = "Berichtsdetails (" & GetReportName(ReportID, Conn_SQLite) & ")"
        End Using

        ' lngActSourceID is module-wide state that UC_Flexi.BuildGrid receives below.
        ' strTableIDField is cleared so that a key from an earlier report cannot remain if this
        ' lookup finds none.
        lngActSourceID = lngSourceID
        MainPagePropertys.strTableIDField = ""

        'TableIDField ermitteln:
        Dim strSQL As String = "SELECT * FROM tblFlexiColumns WHERE FlexiSourceID=@FlexiSourceID and PrimaryKey=1"
        Using Conn_SQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
                Cmd.Parameters.AddWithValue("@FlexiSourceID", lngActSourceID)
                Using Dt_FlexiColumns As SQLiteDataReader = Cmd.ExecuteReader()
                    ' Only the first row flagged as primary key is used; a source with none leaves
                    ' the field empty.
                    If Dt_FlexiColumns.Read() Then
                        MainPagePropertys.strTableIDField = Dt_FlexiColumns("ColumnName")
                    End If
                End Using
            End Using
        End Using

        ' Returns before the loading indicator is shown or the grid changes, leaving the grid and
        ' the open button as they were.
        If Len(MainPagePropertys.strTableIDField) = 0 Then
            MsgBox("strTableIDField leer")
            Exit Sub
        End If

        ' The mini loading indicator is switched on here and off again at the end of this method.
        SetLoadingMainWindowMini(True, "Daten werden geladen...", 30, True)

        strSQL = "SELECT PreviewPicture FROM tblDBReports WHERE DBReportID = @DBReportID"
        Using Conn_SQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
                Cmd.Parameters.AddWithValue("@DBReportID", ReportID)
                Using Dt_Report As SQLiteDataReader = Cmd.ExecuteReader()
                    ' Appending an empty string turns a DBNull picture into an empty string, so a
                    ' missing picture clears the image. AndAlso skips the column read when no row
                    ' exists.
                    If Dt_Report.Read() AndAlso Len(Dt_Report("PreviewPicture") & "") > 0 Then
                        ' The stored value must form an absolute URI for the Uri constructor, such
                        ' as a full file path.
                        ReportDetails_Image.Source = New BitmapImage(New Uri(Dt_Report("PreviewPicture")))
                    Else
                        ReportDetails_Image.Source = Nothing
                    End If
                End Using
            End Using
        End Using

        ' Builds the grid for the report's data source; strActModul and lngActDBObjectID are
        ' module-wide values that this page does not change.
        UC_Flexi.BuildGrid(strActModul, lngActSourceID, lngActDBObjectID, False, -1, -1, 0, False)

        'Anzeigen der Daten:
        UC_NoData_Reports.Visibility = Visibility.Collapsed
        ' The overlays are lifted only after the grid is built, and the open button is enabled
        ' only on this success path.
        UC_NoData_Flexi.Visibility = Visibility.Collapsed
        UC_NoData_ReportDetails.Visibility = Visibility.Collapsed
        brdReportDetails_Image.Visibility = Visibility.Visible
        btnOpenReport.IsEnabled = True

        SetLoadingMainWindowMini(False, "Daten werden geladen...", 30, True)
    End Sub
    ''' <summary>
    ''' Returns 0 when no row matches the report ID.
    ''' </summary>
    Private Function GetDBObjectID_Report(ReportID As Long, Conn_SQLite As SQLiteConnection) As Long
        Dim lngResult As Integer
        'Params: @DBReportID
        Dim strSQL As String = "SELECT DBObjectID_Report
        FROM tblDBReports
        WHERE DBReportID = @DBReportID"

        Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            Cmd.Parameters.AddWithValue("@DBReportID", ReportID)
            Using Dt_DBReport As SQLiteDataReader = Cmd.ExecuteReader()
                If Dt_DBReport.Read Then
                    lngResult = Nz(Dt_DBReport("DBObjectID_Report"), Nothing)
                End If
            End Using
        End Using
        Return lngResult
    End Function
    ''' <summary>
    ''' Read for the chosen report alongside its report object ID and stored in
    ''' lngActSelectedDBObjectID_Modul; returns 0 when no row matches.
    ''' </summary>
    Private Function GetDBObjectID_Modul(ReportID As Long, Conn_SQLite As SQLiteConnection) As Long
        Dim lngResult As Integer
        'Params: @DBReportID
        Dim strSQL As String = "SELECT DBObjectID_Modul
        FROM tblDBReports
        WHERE DBReportID = @DBReportID"

        Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            Cmd.Parameters.AddWithValue("@DBReportID", ReportID)
            Using Dt_DBReport As SQLiteDataReader = Cmd.ExecuteReader()
                If Dt_DBReport.Read Then
                    lngResult = Nz(Dt_DBReport("DBObjectID_Modul"), Nothing)
                End If
            End Using
        End Using
        Return lngResult
    End Function
    ''' <summary>
    ''' Returns the display title of a database object from tblDBObject, or an empty string when the
    ''' ID has no row.
    ''' </summary>
    Private Function GetDBObjectTitle(DBObjectID As Long, Conn_SQLite As SQLiteConnection) As String
        Dim strResult As String = ""
        'Params: @DBObjectID
        Dim strSQL As String = "SELECT ObjectTitle
        FROM tblDBObject
        WHERE DBObjectID = @DBObjectID"

        Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            Cmd.Parameters.AddWithValue("@DBObjectID", DBObjectID)
            Using Dt_DBObject As SQLiteDataReader = Cmd.ExecuteReader()
                If Dt_DBObject.Read Then
                    strResult = Nz(Dt_DBObject("ObjectTitle"), Nothing)
                End If
            End Using
        End Using
        Return strResult
    End Function
    ''' <summary>
    ''' Returns 0 when no row matches the report ID.
    ''' </summary>
    Private Function GetSourceID(ReportID As Long, Conn_SQLite As SQLiteConnection) As Long
        Dim lngResult As Integer
        'Params: @DBReportID
        Dim strSQL As String = "SELECT FlexiSourceID
        FROM tblDBReports
        WHERE DBReportID = @DBReportID"

        Using Cmd As New SQLiteCommand(strSQL, Conn_SQLite)
            Cmd.Parameters.AddWithValue("@DBReportID", ReportID)
            Using Dt_DBReport As SQLiteDataReader = Cmd.ExecuteReader()
                If Dt_DBReport.Read Then
                    lngResult = Dt_DBReport("FlexiSourceID")
                End If
            End Using
        End Using
        Return lngResult
    End Function

    ''' <summary>
    ''' Builds the comma list for CreateReportsMenu's IN clause. Rows 3, 7 and 12 give '3,7,12,',
    ''' and the trailing comma is then cut to leave '3,7,12'.
    ''' </summary>
    Private Function GetFavoriteDBReportIDs() As String
        Dim strReportIDs As String = ""

        Dim strSQL As String = "SELECT DBReportID FROM tblDBUserFavReports WHERE UserID=@UserID"

        Using Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using Cmd As New SqlCommand(strSQL, Conn_SQL)
                Cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                Using Dt_UC As SqlDataReader = Cmd.ExecuteReader
                    While Dt_UC.Read
                        strReportIDs = strReportIDs & Dt_UC("DBReportID") & ","
                    End While
                End Using
            End Using
        End Using

        ' Trims only when at least one ID was appended; with no favourites the result is an empty
        ' string.
        If Len(strReportIDs) > 0 Then strReportIDs = Left(strReportIDs, Len(strReportIDs) - 1)

        Return strReportIDs
    End Function
    Private Sub MI_AddToFavorite_Click(sender As Object, e As RoutedEventArgs)
        Using Conn_SQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            ' Tag holds the DBReportID set when the menu item was created; it is read late-bound
            ' and converted to Long.
            Dim menuID As Long = sender.tag
            Dim strReportName As String = GetReportName(menuID, Conn_SQLite)
            ' Not awaited: when the report is already a favourite, this handler returns while the
            ' message box is still open.
            AddReportToFavorite(menuID, strReportName)
        End Using
    End Sub
    Private Async Sub AddReportToFavorite(MenuID As Long, strReportName As String)
        ' The query text goes into the shared field strSQL of Mod_Ressourcenmanager_Funktionen and
        ' replaces whatever that field held.
        Mod_Ressourcenmanager_Funktionen.strSQL = "SELECT DBUserFavReportID FROM tblDBUserFavReports WHERE DBReportID=@DBReportID AND UserID=@UserID"
        Using Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using Cmd As New SqlCommand(Mod_Ressourcenmanager_Funktionen.strSQL, Conn_SQL)
                Cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                Cmd.Parameters.AddWithValue("@DBReportID", MenuID)
                Using Dt_UC As SqlDataReader = Cmd.ExecuteReader
                    ' A second entry for the same user and report is refused with a message, and
                    ' no row is inserted.
                    If Dt_UC.HasRows = True Then
                        Await ShowMessageBox(CurrentWindow, "Favorit bereits vorhanden", strReportName & " ist bereits in Ihrem Favoritenmenü vorhanden.", "Ok", "", "", "", 0)
                        Exit Sub
                    End If
                End Using
            End Using
        End Using

        Using Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' Finds the highest position among this user's favourites; with positions 1 and 2
            ' stored, the new row is inserted with position 3.
            Dim strSQLMaxPosition As String = "SELECT Max(tblDBUserFavReports.ReportPosition) AS MaxvonReportPosition
            FROM tblDBUserFavReports
            GROUP BY tblDBUserFavReports.UserID
            HAVING (((tblDBUserFavReports.UserID)=@UserID))"
            Dim lngMaxPosition As Long
            Using Cmd As New SqlCommand(strSQLMaxPosition, Conn_SQL)
                Cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                lngMaxPosition = Cmd.ExecuteScalar()
            End Using

            ' The report name is stored in the row together with the ID and user.
            Using Cmd As New SqlCommand("INSERT INTO tblDBUserFavReports (DBReportID, ReportName, UserID, ReportPosition) VALUES (@DBReportID, @ReportName, @UserID, @ReportPosition)", Conn_SQL)
                Cmd.Parameters.AddWithValue("@DBReportID", MenuID)
                Cmd.Parameters.AddWithValue("@ReportName", strReportName)
                Cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                Cmd.Parameters.AddWithValue("@ReportPosition", lngMaxPosition + 1)
                Cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Updates the favourites count and the marked category's list so the new star shows up.
        RefreshFavoritesAndMarkedCategory()

        ShowStatusInfo("Als Favorit gespeichert", "Green", 1, False)
    End Sub
    Private Async Sub MI_DeleteFav_Click(sender As Object, e As RoutedEventArgs)
        ' Nothing is deleted unless the confirmation returns True for 'Ja'.
        If Await ShowMessageBox(CurrentWindow, "Bericht aus Favoriten entfernen", "Möchten Sie diesen Bericht wirklich aus den Favoriten entfernen?", "Ja", "Nein", "", "", 0) Then
            Using Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using Cmd As New SqlCommand("DELETE FROM tblDBUserFavReports WHERE DBReportID=@DBReportID AND UserID=@UserID", Conn_SQL)
                    ' sender.tag is the DBReportID stored on the 'Favorit entfernen' menu item.
                    Cmd.Parameters.AddWithValue("@DBReportID", sender.tag)
                    Cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                    Cmd.ExecuteNonQuery()
                End Using
            End Using

            RefreshFavorites()
            ' Rebuilds the favourites list directly, because the remove action appears only in
            ' that list (ID 11).
            CreateReportsMenu(11)
            ShowStatusInfo("Aus Favoriten entfernt", "Green", 1, False)
        End If
    End Sub
    ''' <summary>
    ''' After confirmation, removes every favourite of the current user, then updates the count and
    ''' the marked category's list so that stars and rows disappear.
    ''' </summary>
    Private Async Sub MI_DeleteAllFav_Click(sender As Object, e As RoutedEventArgs)
        If Await ShowMessageBox(CurrentWindow, "Gesamte Favoritenliste leeren", "Möchten Sie wirklich die gesamte Favoritenliste leeren?", "Ja", "Nein", "", "", 0) Then
            Using Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using Cmd As New SqlCommand("DELETE FROM tblDBUserFavReports WHERE UserID=@UserID", Conn_SQL)
                    Cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                    Cmd.ExecuteNonQuery()
                End Using
            End Using

            RefreshFavoritesAndMarkedCategory()
        End If
    End Sub
    ''' <summary>
    ''' Updates the favourites count, then rebuilds the report list of the currently marked
    ''' category.
    ''' </summary>
    Private Sub RefreshFavoritesAndMarkedCategory()
        RefreshFavorites()

        ' Finds the marked category through the left-border visibility set by MarkUC; when none is
        ' marked, no list is rebuilt.
        For Each UC As UC_ElementAssigned In SP_Categories.Children
            If UC.UC_IsLeftHinweisBorderVisibility = Visibility.Visible Then
                CreateReportsMenu(UC.Tag(0))
                Exit For
            End If
        Next
    End Sub
    Private Sub RefreshFavorites()
        For Each UC As UC_ElementAssigned In SP_Categories.Children
            ' Matches the category by its title text from tblDBReports, so a favourites category
            ' stored under a different name is not updated.
            If UC.UC_Title = "Favoriten" Then
                UC.UC_SubTitle = "Verfügbare Berichte: " & GetAnzahlFavorites()
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns True when any row exists for this user and report; each call is one SQL Server
    ''' query.
    ''' </summary>
    Private Function IsFavorite(ReportID As Long) As Boolean
        Dim boolAlreadyExists As Boolean = False
        Dim strSQL As String = "SELECT DBReportID FROM tblDBUserFavReports WHERE UserID=@UserID and DBReportID=@DBReportID"
        Using Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using Cmd As New SqlCommand(strSQL, Conn_SQL)
                Cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                Cmd.Parameters.AddWithValue("@DBReportID", ReportID)
                Using Dt_UC As SqlDataReader = Cmd.ExecuteReader
                    If Dt_UC.HasRows = True Then boolAlreadyExists = True
                End Using
            End Using
        End Using
        Return boolAlreadyExists
    End Function
    ''' <summary>
    ''' Counts the current user's rows in tblDBUserFavReports for the favourites subtitle; the
    ''' result stays 0 if no row is read.
    ''' </summary>
    Private Function GetAnzahlFavorites() As Integer
        Dim intReportIDs As Integer
        Dim strSQL As String = "SELECT COUNT(*) As Count FROM tblDBUserFavReports Where UserID = @UserID"
        Using Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using Cmd As New SqlCommand(strSQL, Conn_SQL)
                Cmd.Parameters.AddWithValue("@UserID", lngActUserID)
                Using Dt_UC As SqlDataReader = Cmd.ExecuteReader
                    If Dt_UC.Read Then intReportIDs = Dt_UC("Count")
                End Using
            End Using
        End Using
        Return intReportIDs
    End Function
    Private Sub btnOpenReport_Click(sender As Object, e As RoutedEventArgs)
        Dim Controller As New ClsDynamicFunctions

        Dim strReportTitle As String = ""

        Using Conn_SQLite As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            ' Uses the report object ID stored by UC_Reports_Click; the button is enabled only
            ' after CreateReportsDetails has finished for a report.
            strReportTitle = GetDBObjectTitle(lngActSelectedDBObjectID_Report, Conn_SQLite)
        End Using

        ' Passes title and ID in one string separated by a pipe, so title 'Sales' and ID 42 become
        ' 'Sales|42'.
        Controller.OpenReport(strReportTitle & "|" & lngActSelectedDBObjectID_Report)
    End Sub
#End Region

#Region "Suche"
    Private Sub TxtSearch_Categories_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Stopping the pending timer before replacing it means only the last keystroke's timer
        ' survives to tick.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        ' Clearing the box filters at once with a zero interval, while typed text waits one second
        ' after the last keystroke.
        If Len(TxtSearch_Categories.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
            }

        End If

        TimerSearchFlexiFields.Start()
        ' The handler is attached to the fresh instance, so each timer carries exactly one
        ' handler.
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' Same delay as the category box and the same timer, so typing in one box cancels a pending
    ''' search started from the other; Search filters both lists anyway.
    ''' </summary>
    Private Sub TxtSearch_Reports_TextChanged(sender As Object, e As TextChangedEventArgs)
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        If Len(TxtSearch_Reports.Text & "") = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 1)
            }

        End If

        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    Private Sub SearchFields(sender As Object, e As EventArgs)
        ' Stops the timer so that it fires once per pause instead of repeating every interval.
        If TimerSearchFlexiFields IsNot Nothing Then TimerSearchFlexiFields.Stop()

        Search()
    End Sub
    Private Sub Search()
        ' Both lists are filtered on every run, whichever box changed.
        If IsNothing(TxtSearch_Categories) = False Then
            For Each Uc As UC_ElementAssigned In SP_Categories.Children
                ' Case-insensitive substring match on title or subtitle. InStr returns a 1-based
                ' position, so > 0 means found, and an empty search text matches every entry.
                ' Category subtitles are always set in CreateCategoriesMenu, so no null guard is
                ' used here.
                If InStr(Uc.UC_Title.ToLower, TxtSearch_Categories.Text.ToLower) > 0 Or InStr(Uc.UC_SubTitle.ToLower, TxtSearch_Categories.Text.ToLower) > 0 Then
                    Uc.Visibility = Visibility.Visible
                Else
                    Uc.Visibility = Visibility.Collapsed
                End If
            Next
        End If

        If IsNothing(TxtSearch_Reports) = False Then
            For Each Uc As UC_ElementAssigned In SP_Reports.Children
                ' Report subtitles come from Description and may be unset, hence the appended
                ' empty string before ToLower.
                If InStr(Uc.UC_Title.ToLower, TxtSearch_Reports.Text.ToLower) > 0 Or InStr((Uc.UC_SubTitle & "").ToLower, TxtSearch_Reports.Text.ToLower) > 0 Then
                    Uc.Visibility = Visibility.Visible
                Else
                    Uc.Visibility = Visibility.Collapsed
                End If
            Next
        End If
    End Sub
#End Region

End Class
