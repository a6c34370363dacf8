#Region "Imports"

Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports ClosedXML.Excel
Imports cyneren.base
Imports DotSpatial.Projections
Imports Esri.ArcGISRuntime.Geometry
Imports LiveCharts.Wpf.Charts.Base

#End Region ' Imports

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits Page

#Region "Funktionen"

#Region "SaveOrUpdate"
    ''' <summary>
    ''' Saves the changed fields of the current record in one batch, using the insert procedure when
    ''' lngID is 0 and the update procedure otherwise. It returns the ID from the procedure's "ok"
    ''' message, or 0 when nothing usable came back.
    ''' </summary>
    Private Async Function SQL_SaveOrUpdate(lngID As Long, Year As Long) As Task(Of Long)

        ' Prüfe auf Plausibilisierungen
        Dim strSQLError As String = ""
        Dim strSQLErrorMsg As String = ""

        Dim currentID As Long

        Dim sqlQuery As String = ""

        Dim values As String = ""

        ' Objekt an Funktion übergeben
        Dim lstValues As List(Of String)
        If lngID = 0 Then
            ' Only a new record passes client, year, user name and the current time in addition to
            ' the changed fields.
            lstValues = GetSaveValues(Me.MainPagePropertys.lstCheckChanges, lngID, Mod_Funktionen.lngActClientID, Year, strActUserName, Now())
        Else
            lstValues = GetSaveValues(Me.MainPagePropertys.lstCheckChanges, lngID)
        End If

        ' The entries are joined as they are, with no separator added here.
        For i As Integer = 0 To lstValues.Count - 1
            values = values & lstValues(i)
        Next


        ' Cuts off the last character of the joined text, e.g. "(a),(b)," becomes "(a),(b)". The
        ' Len check keeps Left from getting a negative length, which would throw, when nothing was
        ' joined.
        If Len(values) > 0 Then
            values = Microsoft.VisualBasic.Left(values, Len(values) - 1)
        End If

        ' The values fill a table variable of a database table type, which goes to the stored
        ' procedure with the current user ID. The update type has an extra FuGID column.
        If lngID = 0 Then
            sqlQuery =
                "DECLARE @valToInsert dbo.tblt_FahrzeugUndGeraete_ValuesToInsert
            INSERT INTO  @valToInsert(fugColumnName, fugValue)
            VALUES " & values & "
	        EXEC dbo.FahrzeugUndGeraete_INSERT 
		    @fugValuesToInsert  = @valToInsert, @userID  = " & lngActUserID
        Else
            sqlQuery =
                "DECLARE @valToUpdate dbo.tblt_FahrzeugUndGeraete_Values;
            INSERT INTO  @valToUpdate(FuGID, fugColumnName, fugValue)
            VALUES " & values & "
            EXEC dbo.FahrzeugUndGeraete_Update 
	        @fugValuesToUpdate = @valToUpdate, @userID  = " & lngActUserID
        End If

        ' BeginTransaction below needs this connection to be open already.
        Dim sqlConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

        Using sqlConnection

            ' The procedure call and its commit or rollback all run inside this read-committed
            ' transaction.
            Dim transaction As SqlTransaction = sqlConnection.BeginTransaction(IsolationLevel.ReadCommitted)

            Using cmd = New SqlCommand(sqlQuery, sqlConnection, transaction)
                Try
                    ' The procedure returns message rows with msgNumber, msgType and msgText.
                    ' strSQLError is overwritten on every row, so the type of the last row decides
                    ' the outcome below.
                    Using sqlReader As SqlDataReader = cmd.ExecuteReader()

                        While sqlReader.Read()

                            Dim msgNumber As String = CStr(sqlReader("msgNumber"))
                            strSQLError = CStr(sqlReader("msgType"))

                            Select Case strSQLError.ToLower
                                Case "ok"
                                    ' On "ok", msgText holds the record ID. Non-numeric text
                                    ' leaves currentID at 0.
                                    If IsNumeric(sqlReader("msgText")) Then
                                        currentID = CLng(sqlReader("msgText"))
                                    End If

                                ' Warning rows are read and ignored.
                                Case "warning"

                                Case "error"
                                    ' Stellt Fehler dar
                                    If Len(strSQLErrorMsg) = 0 Then
                                        strSQLErrorMsg = CStr(sqlReader("msgText"))
                                    Else
                                        strSQLErrorMsg = strSQLErrorMsg & vbNewLine & sqlReader("msgText")
                                    End If

                            End Select

                        End While

                    End Using

                    ' Commit runs after all rows are read, even when error rows came back. Only an
                    ' exception leads to the rollback.
                    transaction.Commit()

                Catch ex As Exception

                    ' An exception replaces any collected messages with its own text and marks the
                    ' result as an error.
                    strSQLError = "Error"
                    strSQLErrorMsg = ex.Message
                    transaction.Rollback()

                End Try

            End Using

        End Using

        ' The comparison ignores case. A last row of "warning", or no rows at all, ends in 0
        ' without a message.
        Select Case strSQLError.ToLower
            Case "ok"
                Return currentID
            Case "error"

                Await ShowMessageBox(CurrentWindow, "Plausibilitätskonflikt", strSQLErrorMsg)

            Case Else

        End Select

        Return 0

    End Function
#End Region ' SaveOrUpdate

#End Region ' Funktionen

#Region "Tasks"

#Region "Anbaugeräte"
    ''' <summary>
    ''' Opens the implement-assignment input for the selected record. It is refused for an unsaved
    ''' new record, for a year other than the current calendar year, and when more than one row is
    ''' selected.
    ''' </summary>
    Private Async Sub btnAddAnbaugeräte_Click(sender As Object, e As RoutedEventArgs)

        If MainPagePropertys.boolNew = True Then
            Await ShowMessageBox(CurrentWindow, "Kein selektierter Datensatz", "Diese Funktionalität wird blockiert, da kein Datensatz selektiert wurde")
            Exit Sub
        End If

        If lngActYear <> Now.Year Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Sie befinden sich nicht im aktuellen Geschäftsjahr!")
            Exit Sub
        End If
        If MainPagePropertys.DGFlexi.SelectedItems.Count > 1 Then
            Await ShowMessageBox(CurrentWindow, "Plausibilisierungsfehler", "Bitte wählen Sie nur 1 Datensatz aus, um Anbaugeräte hinzufügen zu können!")
            Exit Sub
        End If

        Using SQLConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword)
            ' The current record's plate is handed to the sub page through the shared
            ' strActOpenArgs.
            Mod_Funktionen.strActOpenArgs = cyneren.base.GetValues.GetKennzeichen(MainPagePropertys.lngActID, SQLConnection)
        End Using

        LoadInputWindow(New SubPage_FahrzeugeUndGeraete_Anbau)

        ' InvokeAsync only queues the list refresh on the dispatcher and is not awaited, so the
        ' refresh runs later, not inside this call.
        Me.Dispatcher.InvokeAsync(AddressOf SetAnbaugeraete)

    End Sub
#End Region

#Region "AutoHochzählen"
    ''' <summary>
    ''' Asks whether the resource number should be filled with the next free one.
    ''' </summary>
    Private Async Sub btnAutoHochzählen_Click(sender As Object, e As RoutedEventArgs)

        Dim boolAnswer = Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Telematik-Nr. hochzählen", "Soll die Telematik-Nr. automatisch hochgezählt werden?", "Ja", "Nein")
        Dim _autoHochzählen = boolAnswer = True

        If _autoHochzählen Then
            Dim nextID As Long = Nothing

            Using sqlConnection As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5, True)
                ' Takes the highest RessourceNr over all rows that have a matching client, with no
                ' filter on the current client. An empty table gives 0 + 1 = 1.
                Dim strSQL As String = "SELECT 
            ISNULL(MAX(RessourceNr), 0) + 1 AS NächsteVerfügbareRessourceNr 
            FROM tblFahrzeugeundGeräte fug
            INNER JOIN dbo.tblClient clients ON clients.ClientID = fug.ClientID"

                Using SQLCommand As SqlCommand = New SqlCommand(strSQL, sqlConnection)
                    ' The reader is awaited from a worker thread. The loop keeps the first column
                    ' of the last row read.
                    Using reader As SqlDataReader = Await Task.Run(Function() New SqlCommand(strSQL, sqlConnection).ExecuteReaderAsync())
                        While reader.Read
                            nextID = Functions.Nz(reader(0), 0)
                        End While
                    End Using
                End Using
            End Using

            ' nextID stays 0 when no row comes back, so only a positive number is written into the
            ' field.
            If nextID > 0 Then
                UC_RessourceNr.Content.children(0).text = nextID
            End If
        End If

    End Sub
#End Region 'AutoHochzählen

#End Region ' Tasks

End Class
