' Shows the documents of a drag-and-drop table in a grid and, for the selected row, a media
' preview and a panel of detail tiles. Selecting a row stores its key in
' MainPagePropertys.lngActID, looks up its AreaID and re-arms TimerSetData; GoSetData stops that
' timer, queues the media search and loads the details. The details query runs on a worker thread,
' and its result is applied on the UI thread only if the selection has not moved on meanwhile.
' lngActID must be set before GetAreaID and before the detail load, because both query by it.
Imports MahApps.Metro.Controls
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows.Media
Imports cyneren.base.SQL
Imports cyneren.base.Functions


''' <summary>
''' Interaktionslogik für MainPage_Dokumentenmanager.xaml
''' </summary>
Partial Public Class MainPage_Dokumentenmanager
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Page state handed to the shared page routines and read by every method here: current and
    ''' previous ID, key column name, grid reference and the selection flags.
    ''' </summary>
    Public MainPagePropertys As clsMainPagePropertys = New clsMainPagePropertys(100)

    ''' <summary>
    ''' AreaID of the selected record, set on each selection and passed to UC_Media.SearchMedia; it
    ''' keeps its last value when the selection becomes empty.
    ''' </summary>
    Private lngActAreaID As Long

    ''' <summary>
    ''' Handed to PageLoadStartParameter and re-armed through SetPagePrecedureTimer on each
    ''' selection change; GoSetData stops it, so each arming leads to one data load.
    ''' </summary>
    Private TimerSetData As DispatcherTimer = New DispatcherTimer With {.Tag = "Start"}

    Public Sub New()
        ' These values are set before InitializeComponent because the Initialized event can fire
        ' inside it, and Page_Initialized already passes MainPagePropertys to the shared setup.
        MainPagePropertys.lngSourceID = 31
        MainPagePropertys.lngAreaID = 0
        ' Column name used to read the ID from the selected grid row; it matches the PrimaryKey
        ' column that GetAreaID and LoadDetailsData filter on.
        MainPagePropertys.strTableIDField = "PrimaryKey"
        MainPagePropertys.ObjPage = Me
        ' Variablen für das Anzeigen der Seite festlegen
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#Region "Page"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        ' Hands the page's controls, its state object and the timer to the shared setup routine in
        ' one call.
        PageLoadStartParameter(Me.MainPagePropertys, txtStartmenuUser, Grid_Page, Me.UC_Flexi, Nothing, MTC, TabControl_More, btnClosePage, btnRefresh, btnNotchIn, btnNotchOut, btnFavorite, False, True, TimerSetData, 0, DDB_Help, True)

        SetLoadingMainWindow(False, "Daten werden geladen...", 30, False, 0, True)

    End Sub

    Public Sub SetPageSettings()

        ' Loads the stored settings for the module in strActModul.
        LoadPageSettings(strActModul)

    End Sub

    ''' <summary>
    '''  Diese Prozedur wird immer aufgerufen, wenn sich die Sichtkbarkeit ändert. 
    '''  Wird für die Anzeige der Arbeitsfläche verwendet ==> Link zum Startmenü fehlt: wird angezeigt , wenn die Seite aktiv (sichtbar) , und nicht angezeigt, wenn die seite nicht aktiv ist
    ''' </summary>
    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' NewValue is a boxed Boolean, and only the change to visible is handled; hiding the page
        ' does nothing here.
        If e.NewValue Then

            PageVisibleChange_ToVisible(MainPagePropertys)

        End If

    End Sub
#End Region



    ''' <summary>
    '''  Das Ereignis wird ausgelöst, wenn die Selektion im DataGrid geändert wurde.
    ''' </summary>
    Public Sub DGrid_Flexi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        ' Wird benötigt, damit nicht gleich 2 mal das selectionchanged Ereignis ausgelöst wird (Sind 2 Dataggrids vorhanden erfolgt das Triggern bereits über das Activechanged Ereignis im Flexi Usercontrol)
        MainPagePropertys.boolAllowChanges = True

        ' While boolDontAllowSelectionChange is set, neither the stored ID nor the timer changes.
        ' boolAllowChanges is still reset to False at the end.
        If Not MainPagePropertys.boolDontAllowSelectionChange Then

            ' ID speichern
            If Not IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then

                ' The selected row is indexed by the configured key column name. lngOldID gets the
                ' same value, so both hold the new selection.
                MainPagePropertys.lngActID = MainPagePropertys.DGFlexi.SelectedItem(MainPagePropertys.strTableIDField)
                MainPagePropertys.lngOldID = MainPagePropertys.lngActID

                ' Must follow the line above, because GetAreaID queries by lngActID.
                lngActAreaID = GetAreaID()

            End If

            ' This runs even when nothing is selected, so a load can start with the previous
            ' lngActID.
            SetPagePrecedureTimer(TimerSetData)

        End If

        MainPagePropertys.boolAllowChanges = False

    End Sub

#Region "Funktionen"

    ''' <summary>
    ''' Opens its own connection and reads every matching row, so the last row's AreaID wins; with
    ''' no matching row the result stays 0.
    ''' </summary>
    Private Function GetAreaID() As Long

        ' Nothing assigned to a Long is 0, which is the value returned when no row matches.
        GetAreaID = Nothing

        Dim strSQL As String = "SELECT AreaID FROM tblDragAndDrop WHERE PrimaryKey=@Key"

        ' neue Verbindung erstellen
        Using sqlConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using SqlComm As New SqlCommand(strSQL, sqlConn)

                ' AddWithValue infers bigint from the Long value.
                SqlComm.Parameters.AddWithValue("@Key", MainPagePropertys.lngActID)

                ' SQL ausführen
                Using myReader As SqlDataReader = SqlComm.ExecuteReader

                    ' Datensätze durchlaufen
                    While myReader.Read

                        GetAreaID = myReader.Item("AreaID")

                    End While

                End Using

            End Using

        End Using

    End Function

    ''' <summary>
    ''' Runs on a worker thread through Task.Run. The ID is a parameter rather than a read of
    ''' lngActID, so the query uses the ID as it was when the load started; the rows are also
    ''' filtered by the global client ID. Returns one DokumentDetails per row, or an empty list.
    ''' </summary>
    Private Function LoadDetailsData(actID As Long) As List(Of DokumentDetails)

        Dim detailsList As New List(Of DokumentDetails)

        Dim strSQL As String = "
        SELECT Note, relativPath, Bezeichnung, Extension, FileType, FilePath, createDate, Username, isReference
        FROM vw_DragAndDrop
        WHERE PrimaryKey = @ID
          AND ClientID = @ClientID"

        Using sqlConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SqlComm As New SqlCommand(strSQL, sqlConn)
                SqlComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SqlComm.Parameters.Add("@ID", SqlDbType.BigInt).Value = actID

                Using myReader As SqlDataReader = SqlComm.ExecuteReader

                    While myReader.Read
                        ' Nz turns a database NULL into an empty string, so the path check below
                        ' can rely on a string.
                        Dim filePathValue As String = Nz(myReader.Item("FilePath"), "").ToString

                        Dim fileSize As String = ""
                        ' Any error while inspecting the file leaves the size empty, which later
                        ' suppresses the size tile. The check runs here on the worker thread, so a
                        ' slow network path does not block the UI.
                        Try
                            If filePathValue <> "" Then
                                Dim fi As New System.IO.FileInfo(filePathValue)
                                If fi.Exists Then
                                    ' Bytes to megabytes, rounded to two places: 1,572,864 bytes
                                    ' gives 1.5. ToString uses the current culture, so a German
                                    ' system shows "1,5".
                                    fileSize = Math.Round(fi.Length / 1024 / 1024, 2).ToString
                                End If
                            End If
                        Catch
                        End Try

                        ' All values are converted to display strings here, so the UI thread only
                        ' places them. Username falls back to "?", and isReference falls back to
                        ' False.
                        detailsList.Add(New DokumentDetails With {
                        .Note = Nz(myReader.Item("Note"), "").ToString,
                        .RelativPath = Nz(myReader.Item("relativPath"), "").ToString,
                        .Bezeichnung = Nz(myReader.Item("Bezeichnung"), "").ToString,
                        .Extension = Nz(myReader.Item("Extension"), "").ToString,
                        .FileType = Nz(myReader.Item("FileType"), "").ToString,
                        .FilePath = filePathValue,
                        .CreateDate = Nz(myReader.Item("createDate"), "").ToString,
                        .Username = Nz(myReader.Item("Username"), "?").ToString,
                        .IsReference = CBool(Nz(myReader.Item("isReference"), False)),
                        .FileSizeMB = fileSize
                    })
                    End While

                End Using
            End Using
        End Using

        Return detailsList
    End Function

    ''' <summary>
    ''' Adds one tile to SP_Details. An empty imageSource collapses the image, which only the file
    ''' size tile uses.
    ''' </summary>
    Private Sub AddDetail(title As String, subTitle As String, imageSource As String)

        Dim df As New UC_ElementAssigned

        df.UC_Title = title
        df.UC_SubTitle = subTitle
        df.UC_IsBorderVisibility = Windows.Visibility.Collapsed

        df.UC_IsImageVisibility = If(imageSource = "", Windows.Visibility.Collapsed, Windows.Visibility.Visible)
        df.UC_ImageSource = imageSource
        df.UC_ImageHeight = 16

        df.Margin = New Thickness(5, 2.5, 5, 2.5)

        Me.SP_Details.Children.Add(df)

    End Sub

    ''' <summary>
    ''' Builds the same tiles synchronously on the UI thread while the reader is still open, and
    ''' clears the panel first. It uses lngActID rather than a parameter.
    ''' </summary>
    Private Sub LoadDetails()

        SP_Details.Children.Clear()

        Dim strSQL As String = "SELECT Note,relativPath,Bezeichnung,Extension,FileType,FilePath,createDate,Username,isReference  FROM vw_DragAndDrop WHERE PrimaryKey=@ID and ClientID=@ClientID"

        ' neue Verbindung erstellen
        Using sqlConn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            Using SqlComm As New SqlCommand(strSQL, sqlConn)

                SqlComm.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngActClientID
                SqlComm.Parameters.AddWithValue("@ID", MainPagePropertys.lngActID)

                ' SQL ausführen
                Using myReader As SqlDataReader = SqlComm.ExecuteReader

                    ' Datensätze durchlaufen
                    While myReader.Read

                        ' An exception in any step abandons the remaining tiles of that record.
                        ' Tiles already added stay in the panel, and the loop moves on to the next
                        ' row.
                        Try

                            Dim df As New UC_ElementAssigned

                            df.UC_Title = "Dateiname"
                            df.UC_SubTitle = myReader.Item("Note")
                            df.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df.UC_IsImageVisibility = Visibility.Visible
                            df.UC_ImageSource = "/Medien/Images/filename_gray_24px.png"
                            df.UC_ImageHeight = 16

                            df.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df)

                            Dim df1 As New UC_ElementAssigned

                            df1.UC_Title = "Kategorie"
                            df1.UC_SubTitle = myReader.Item("relativPath")
                            df1.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df1.UC_IsImageVisibility = Visibility.Visible
                            df1.UC_ImageSource = "/Medien/Images/category_gray_24px.png"
                            df1.UC_ImageHeight = 16

                            df1.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df1)

                            Dim df2 As New UC_ElementAssigned

                            df2.UC_Title = "Bezeichnung"
                            df2.UC_SubTitle = myReader.Item("Bezeichnung")
                            df2.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df2.UC_IsImageVisibility = Visibility.Visible
                            df2.UC_ImageSource = "/Medien/Images/bezeichnung_gray_24px.png"
                            df2.UC_ImageHeight = 16

                            df2.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df2)

                            Dim df3 As New UC_ElementAssigned

                            df3.UC_Title = "Format"
                            df3.UC_SubTitle = myReader.Item("Extension")
                            df3.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df3.UC_IsImageVisibility = Visibility.Visible
                            df3.UC_ImageSource = "/Medien/Images/format_gray_24px.png"
                            df3.UC_ImageHeight = 16

                            df3.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df3)

                            Dim df4 As New UC_ElementAssigned

                            df4.UC_Title = "Typ"
                            df4.UC_SubTitle = myReader.Item("FileType")
                            df4.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df4.UC_IsImageVisibility = Visibility.Visible
                            df4.UC_ImageSource = "/Medien/Images/type_gray_24px.png"
                            df4.UC_ImageHeight = 16

                            df4.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df4)

                            Dim df5 As New UC_ElementAssigned

                            df5.UC_Title = "Dateipfad"
                            df5.UC_SubTitle = myReader.Item("FilePath")
                            df5.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df5.UC_IsImageVisibility = Visibility.Visible
                            df5.UC_ImageSource = "/Medien/Images/folder1_gray_24px.png"
                            df5.UC_ImageHeight = 16

                            df5.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df5)

                            Dim df6 As New UC_ElementAssigned

                            df6.UC_Title = "Einfügedatum"
                            df6.UC_SubTitle = myReader.Item("createDate")
                            df6.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df6.UC_IsImageVisibility = Visibility.Visible
                            df6.UC_ImageSource = "/Medien/Icons/calendar_24px.png"
                            df6.UC_ImageHeight = 16

                            df6.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df6)

                            Dim df7 As New UC_ElementAssigned

                            df7.UC_Title = "Eingefügt von"
                            df7.UC_SubTitle = Nz(myReader.Item("Username"), "?")
                            df7.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df7.UC_IsImageVisibility = Visibility.Visible
                            df7.UC_ImageSource = "/Medien/Images/account_gray_24px.png"
                            df7.UC_ImageHeight = 16

                            df7.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df7)

                            Dim df8 As New UC_ElementAssigned

                            df8.UC_Title = "Als Favorit markiert"
                            ' The Boolean's text form "True" or "False" is replaced by "Ja" or
                            ' "Nein".
                            df8.UC_SubTitle = Replace(Replace(myReader.Item("isReference"), "False", "Nein"), "True", "Ja")
                            df8.UC_IsBorderVisibility = Windows.Visibility.Collapsed
                            df8.UC_IsImageVisibility = Visibility.Visible
                            df8.UC_ImageSource = "/Medien/Icons/star_32px.png"
                            df8.UC_ImageHeight = 16

                            df8.Margin = New Thickness(5, 2.5, 5, 2.5)

                            Me.SP_Details.Children.Add(df8)

                            ' Datei-Größe abfragen => kann bei Netzwerkzugriff länger dauern und Programm hängt sich auf. Deshalb nur anzeigen wenn DAtei gefunden wird
                            ' ==> Funktioniert nicht da immer neu aufgerufen

                            Dim fi As New System.IO.FileInfo(myReader.Item("FilePath"))

                            ' The size tile is added only when the file is found, and it has no
                            ' image.
                            If fi.Exists Then

                                Dim df9 As New UC_ElementAssigned

                                df9.UC_Title = "Dateigröße (MB)"
                                df9.UC_SubTitle = Math.Round(fi.Length / 1024 / 1024, 2)
                                df9.UC_IsBorderVisibility = Windows.Visibility.Collapsed

                                df9.Margin = New Thickness(5, 2.5, 5, 2.5)

                                Me.SP_Details.Children.Add(df9)

                            End If


                        Catch

                        End Try

                    End While

                End Using

            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Carries one row from the worker thread to the UI thread. Every display value is preformatted
    ''' as a string, except IsReference.
    ''' </summary>
    Private Class DokumentDetails
        Public Property Note As String
        Public Property RelativPath As String
        Public Property Bezeichnung As String
        Public Property Extension As String
        Public Property FileType As String
        Public Property FilePath As String
        Public Property CreateDate As String
        Public Property Username As String
        Public Property IsReference As Boolean
        Public Property FileSizeMB As String
    End Class


#End Region

#Region "Definitionen für Benutzer-Info"

    ''' <summary>
    '''  Funktion um die Defininitionen für die Nutzerinfo zurückzugeben
    ''' </summary>
    Public Function GetUC_Flexi() As UC_Flexi

        Return Me.UC_Flexi

    End Function

    Public Function GetUC_Map() As UC_Map
        ' This page has no map, so callers get Nothing.
        Return Nothing
    End Function

    Public Function GetDGFlexi() As DataGrid
        ' Returns the grid reference stored in the page state, not a control looked up by name.
        Return MainPagePropertys.DGFlexi
    End Function

#End Region

    Public Sub RefreshPage()

    End Sub

    Private Sub MI_Help_Notes_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the own-note function for this page's database object ID.
        MakeFunction(Function_Enum.FU_OwnNote, MainPagePropertys.lngDBObjectID)
    End Sub

    ''' <summary>
    ''' Async Sub so it can be used as an event handler. Exceptions from the awaited load are not
    ''' returned to any caller.
    ''' </summary>
    Public Async Sub GoSetData(sender As Object, e As EventArgs)

        ' Stopping the timer here keeps it from firing again until a new selection re-arms it.
        If TimerSetData.IsEnabled = True Then

            TimerSetData.Stop()

        End If

        ' Queued on the dispatcher and not awaited, so the media search runs independently of the
        ' detail load. The lambda reads lngActAreaID and lngActID when it runs, not when it is
        ' queued.
        Dispatcher.InvokeAsync(Sub() Me.UC_Media.SearchMedia(lngActAreaID, MainPagePropertys.lngActID, Nothing, Nothing, True, False, False))

        Await LoadDetailsAsync(MainPagePropertys.lngActID)

    End Sub

    ''' <summary>
    ''' Example: select record 10, then record 11 before the query for 10 returns. When the load for
    ''' 10 completes, actID is 10 but lngActID is 11, so it returns and the panel waits for the load
    ''' of 11.
    ''' </summary>
    Private Async Function LoadDetailsAsync(actID As Long) As Task
        Dim details = Await Task.Run(Function() LoadDetailsData(actID))
        ' If the selection moved on while loading, the data of the older document is discarded.
        If actID <> MainPagePropertys.lngActID Then Return
        ' The panel is cleared only after the data has arrived and passed the check above, so the
        ' previous tiles stay visible while loading.
        SP_Details.Children.Clear()
        For Each detail In details
            ' Each record yields nine tiles in fixed order, plus a tenth for the size.
            AddDetail("Dateiname", detail.Note, "/Medien/Images/filename_gray_24px.png")
            AddDetail("Kategorie", detail.RelativPath, "/Medien/Images/category_gray_24px.png")
            AddDetail("Bezeichnung", detail.Bezeichnung, "/Medien/Images/bezeichnung_gray_24px.png")
            AddDetail("Format", detail.Extension, "/Medien/Images/format_gray_24px.png")
            AddDetail("Typ", detail.FileType, "/Medien/Images/type_gray_24px.png")
            AddDetail("Dateipfad", detail.FilePath, "/Medien/Images/folder1_gray_24px.png")
            AddDetail("Einfügedatum", detail.CreateDate, "/Medien/Icons/calendar_24px.png")
            AddDetail("Eingefügt von", detail.Username, "/Medien/Images/account_gray_24px.png")
            AddDetail("Als Favorit markiert", If(detail.IsReference, "Ja", "Nein"), "/Medien/Icons/star_32px.png")
            ' An empty size means no path, a missing file or an error during the check; in each
            ' case the size tile is left out.
            If detail.FileSizeMB <> "" Then
                AddDetail("Dateigröße (MB)", detail.FileSizeMB, "")
            End If
        Next
    End Function

    Private Async Sub btnPageSettings_Click(sender As Object, e As RoutedEventArgs)
        ' Shows a one-button dialog saying this page has no page settings.
        Await ShowMessageBox(CurrentWindow, "Seiteneinstellungen", "Für diese Seite gibt es aktuell keine Seiteneinstellungen.", "Ok", "", "", "", 0)
    End Sub
End Class ' MainPage_Dokumentenmanager
