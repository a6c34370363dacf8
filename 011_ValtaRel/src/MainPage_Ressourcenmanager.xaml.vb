' Code-behind for a WPF page that binds four combo boxes to lookup tables, wires change handlers
' on its input controls and builds a flexible data grid when the page's grid initializes.
' Initialization runs in a fixed order: shared start parameters, field lists, temp table, type and
' field loading, then combo binding, handler wiring and the grid. The combo boxes get their
' sources before any handler is attached, and two flags are set during binding and reset
' afterwards. CheckType reads a one-letter type code for the current free-stock record into a
' shared variable.
Imports cyneren.base
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Syncfusion.Data
Imports Syncfusion.Windows.Controls.Grid
Imports Syncfusion.UI.Xaml.Grid
Imports MahApps.Metro.Controls
Imports LiveCharts.Wpf

Partial Public Class MainPage_Ressourcenmanager
    Inherits Page

    ''' <summary>
    ''' Holds the page's fixed source and area IDs and its key column; the same instance goes to
    ''' PageLoadStartParameter and PageVisibleChange_ToVisible, and its lngDBObjectID feeds
    ''' UC_Flexi.BuildGrid.
    ''' </summary>
    Public MainPagePropertys As New clsMainPagePropertys(1) With {.lngSourceID = 1, .lngAreaID = 19, .strTableIDField = "FUGID", .ObjPage = Me}
    Private strModulNavigationForNew As String = "/ValtaRel;component/Module/Ressourcenmanager/SubPage_Ressourcenmanager_Neu.xaml"
    Public boolShowLockScreen As Boolean = False
    Private strSaveTablename As String = "tbl?"
    Private timerSearchNow As DispatcherTimer
    Private listAllFieldObjects As List(Of Object)
    Private boolFieldsEditable As Boolean = True
    Private ReadOnly timerFillWithNew As DispatcherTimer
    Private boolElementFromList As Boolean  '## für Info, ob FillWithelement oder Dataset
    Private boolPendingChange As Boolean = False
    Private boolFromNew As Boolean = False
    Private boolOnlyInfo = True
    Private boolMaterialBlock As Boolean = False
    Private strInfoText As String = ""
    Private boolSelectionChange As Boolean
    Private boolError As Boolean
    Private lngBuchPK As Long
    Private boolBlocked As Boolean = False
    Private rowValues As IEnumerable, rowValuesLocal As IEnumerable

    Public ActBorderLock_Ressourcenmanager As Border
    Public ActBorderSmallCenter_Ressourcenmanager As Border
    Public ActFrameSmallCenter_Ressourcenmanager As Frame

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
    End Sub

    Private Sub Grid_Page_Initialized(sender As Object, e As EventArgs) Handles Grid_Page.Initialized
        ' Publishes this instance globally before any other setup runs.
        MainPage_Global_Ressourcenmanager = Me
        PageLoadStartParameter(MainPagePropertys, txtStartmenuUser, Grid_Page, Nothing, UC_Search.Content.children(0), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, True, Nothing, 0L, Nothing, False)
        Call FillObjectLists()
        Call FillTempTable()
        If boolOpenOnlyOne Then SPPageNotch.Visibility = Visibility.Collapsed
        ActBorderLock_Ressourcenmanager = ActBorderLock
        ActBorderSmallCenter_Ressourcenmanager = ActBorderSmallCenter
        ActFrameSmallCenter_Ressourcenmanager = ActFrameSmallCenter
        LoadType()
        Call LoadFields()

        ' The flag stays raised while the combo boxes are bound and their handlers attached, and
        ' is cleared at the end of the binding block.
        boolSelectionChange = True
        ' Each combo box is given its DataView, a pipe-separated Tag, a display column and a value
        ' column before its SelectionChanged handler is attached, so these assignments do not
        ' reach SomethingChanged.
        cb_Auftrag.Content.children(0).ItemsSource = dtAuftrID.DefaultView
        cb_Auftrag.Content.children(0).Tag = "Beschreibung|Text"
        cb_Auftrag.Content.children(0).DisplayMemberPath = "Beschreibung"
        cb_Auftrag.Content.children(0).SelectedValuePath = "AuftragsErinnID"
        cb_Empfänger.Content.children(0).ItemsSource = dtEmpfänger.DefaultView
        cb_Empfänger.Content.children(0).Tag = "Name|Text"
        cb_Empfänger.Content.children(0).DisplayMemberPath = "Name"
        cb_Empfänger.Content.children(0).SelectedValuePath = "Kundennummer"
        cb_Herausgeber.Content.children(0).ItemsSource = dtHerausgeber.DefaultView
        cb_Herausgeber.Content.children(0).Tag = "Name|Text"
        cb_Herausgeber.Content.children(0).DisplayMemberPath = "Name"
        ' The brackets are WPF property-path indexer syntax, needed because the column name
        ' contains a space.
        cb_Herausgeber.Content.children(0).SelectedValuePath = "[Pers Nr]"
        cb_Ressource.Content.children(0).ItemsSource = dtRessource.DefaultView
        cb_Ressource.Content.children(0).Tag = "Bezeichnung|Text"
        cb_Ressource.Content.children(0).DisplayMemberPath = "Bezeichnung"
        ' Display and value paths are the same column, so SelectedValue is the shown text itself.
        cb_Ressource.Content.children(0).SelectedValuePath = "Bezeichnung"
        ' Three date pickers share UC_Date_SelectedDateChanged, while text boxes and combo boxes
        ' go to SomethingChanged; quantity and resource get their own handlers.
        AddHandler CType(UC_Date.Content.children(0), DatePicker).SelectedDateChanged, AddressOf UC_Date_SelectedDateChanged
        AddHandler CType(cb_RückgabeAm.Content.children(0), DatePicker).SelectedDateChanged, AddressOf UC_Date_SelectedDateChanged
        AddHandler CType(tb_Einheit.Content.children(0), TextBox).TextChanged, AddressOf SomethingChanged

        With CType(tb_Menge.Content.children(0), TextBox)
            AddHandler .TextChanged, AddressOf Tb_Menge_Changed
            AddHandler .PreviewTextInput, AddressOf Tb_Menge_PreviewTextInput
        End With
        AddHandler CType(tb_EPreis.Content.children(0), TextBox).TextChanged, AddressOf SomethingChanged
        AddHandler CType(tb_geplRückgabe.Content.children(0), TextBox).TextChanged, AddressOf SomethingChanged
        AddHandler CType(tb_geplRückgabeDatum.Content.children(0), DatePicker).SelectedDateChanged, AddressOf UC_Date_SelectedDateChanged
        AddHandler CType(cb_Auftrag.Content.children(0), ComboBox).SelectionChanged, AddressOf SomethingChanged
        AddHandler CType(cb_Empfänger.Content.children(0), ComboBox).SelectionChanged, AddressOf SomethingChanged
        AddHandler CType(cb_Herausgeber.Content.children(0), ComboBox).SelectionChanged, AddressOf SomethingChanged
        AddHandler CType(cb_Ressource.Content.children(0), ComboBox).SelectionChanged, AddressOf Ressource_SelectionChanged

        boolSelectionChange = False
        ' Clearing the flag last lets the page start with no pending change after setup.
        boolPendingChange = False

        BlockUnblockFields(False)
        ' BuildGrid has to run before GetDGMain and GetDT so that the grid and table exist when
        ' the selection handler is attached and the layout is applied.
        UC_Flexi.BuildGrid(strActModul, lngActSourceID, MainPagePropertys.lngDBObjectID, True, -1L, -1L, 0L, False)
        DGFlexi = UC_Flexi.GetDGMain()
        DTFlexi = UC_Flexi.GetDT()
        AddHandler DGFlexi.SelectionChanged, AddressOf DGrid_Flexi_SelectionChanged
        SetDGMainIndividualLayout(DTFlexi, DGFlexi)
        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0.0, True)
    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Only the change to visible is handled; hiding the page does nothing.
        If e.NewValue Then
            Call PageVisibleChange_ToVisible(MainPagePropertys)
        End If
    End Sub

    Private Sub Grid_Page_Loaded(sender As Object, e As RoutedEventArgs) Handles Grid_Page.Loaded
    End Sub

    Private Sub FillObjectLists()
        ' Most entries are the wrapper controls, but the date field is added as its inner child
        ' control.
        Me.listAllFieldObjects = New List(Of Object) From {cb_Ressource, tb_EPreis, tb_Einheit, cb_Herausgeber, cb_Empfänger, tb_geplRückgabe, tb_geplRückgabeDatum, cb_Auftrag, UC_Date.Content.children(0), cb_RückgabeAm, check_SollZurück, tb_Menge, btnEditAuftrag}
    End Sub

    Private Sub Cb_Date_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles cb_RückgabeAm.MouseDoubleClick

    End Sub

    Private Sub CheckType()
        Using sqlConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
            ' Yields 'M' when Kennzeichen and Artikel are both NULL (whatever Material holds), 'F'
            ' when only Kennzeichen is set and Artikel and Material are NULL, and 'A' otherwise.
            strSQL = "SELECT IIF(Kennzeichen IS NULL AND Artikel IS NULL, 'M', IIF(Artikel IS NULL AND Material IS NULL, 'F', 'A'))"
            strSQL = strSQL & " FROM dbo.tblfreieLagerausgabe"
            strSQL = strSQL & " WHERE FreieLagerID=@FreieLagerID"
            Dim sqlCommand As New SqlClient.SqlCommand(strSQL, sqlConnection)
            ' A null ID is sent as DBNull; the comparison with NULL then matches no row.
            sqlCommand.Parameters.AddWithValue("@FreieLagerID", If(strFreieLagerID, DBNull.Value))
            ' ExecuteReader runs outside the Try, so a failure there propagates rather than
            ' falling back.
            Dim myReader As SqlClient.SqlDataReader = sqlCommand.ExecuteReader()
            Try
                ' With no row, Read returns False and GetValue throws, so a missing or null ID
                ' ends in the "M" fallback.
                myReader.Read()
                strType = myReader.GetValue(0)
            Catch ex As Exception
                strType = "M"
            Finally
                ' Closing the reader in Finally frees the connection before the Using block
                ' disposes it.
                myReader.Close()
            End Try
        End Using
    End Sub

End Class
