' Builds the data behind a planner grid for the current database object, client and year.
' LoadSource picks a view name and its generating procedure for the object, can rebuild that view
' on the server, and reads its rows into a table. It files its results in two shared dictionaries
' keyed by object ID. Ready then binds the first dictionary's entry to TableSource, whose setter
' raises PropertyChanged, and publishes the view name through a shared field. Because Ready looks
' up what LoadSource stored, the constructor must run them in that order.
Imports ValtaRel.SQL
Imports System.Data.Common
Imports System.Data.SqlClient
Imports MahApps.Metro.Controls.Dialogs
Imports System.ComponentModel


Public Class Planer_ViewModel

#Region "Grunddaten"
    ''' <summary>
    ''' Shared by all instances and keyed by lngActDBObjectID, this holds the table named after the
    ''' object ID that Ready binds; each completed load replaces the object's entry.
    ''' </summary>
    Public Shared DicPlanerDT_1 As New Dictionary(Of Long, DataTable)
    ''' <summary>
    ''' This uses the same keying but holds the rows read from the view, so it also keeps only the
    ''' latest load per object.
    ''' </summary>
    Public Shared DicPlanerDT_2 As New Dictionary(Of Long, DataTable)
    Private isLoaded As Boolean = False
    Private strActGridSource as String
    Private strStoredProcedure  as String
    Private Planer_DT As DataTable
    Private Planer_DT2 As DataTable
    Shared Public strPlanerGridSource  As string
    Private lngYear As Long
    Public Sub New()
        LoadSource
        Ready
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' If LoadSource exited before storing anything for this object, the lookup throws
    ''' KeyNotFoundException, only a message box appears, and TableSource stays unset.
    ''' </summary>
    Private Sub Ready()
        Try
            TableSource = DicPlanerDT_1(lngActDBObjectID)
            strPlanerGridSource=strActGridSource
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub LoadSource()
        Try
            ' The year comes from the open planner page for this object; if that page or its
            ' control is missing, the lookup throws and the global lngActYear is used instead.
            lngYear=DicMainPages(lngActDBObjectID).GetUC_Planer.lngYear
        Catch ex As Exception
            lngYear = lngActYear
        End Try
        ' The object ID selects a view name built from a prefix, the client and the year: object
        ' 120 with client 7 gives vw_SP_Source_7_ followed by the year. Any other ID leaves both
        ' strings unset.
        Select Case lngActDBObjectID
                Case 77
                    strActGridSource = "vw_PP_Source_" & lngActClientID & "_" & lngYear
                    strStoredProcedure = "PP_create_vw_Source"
                Case 120
                    strActGridSource = "vw_SP_Source_" & lngActClientID & "_" & lngYear
                    strStoredProcedure = "SP_create_vw_source"
                Case 121
                    strActGridSource = "vw_AZ_Source_" & lngActClientID & "_" & lngYear
                    strStoredProcedure = "AZ_create_vw_source"
                Case 122
                    strActGridSource = "vw_AT_Source_" & lngActClientID & "_" & lngYear
                    strStoredProcedure = "AT_create_vw_source"
                Case 101
                    strActGridSource = "vw_PZE_Source_" & lngActClientID & "_" & lngYear
                    strStoredProcedure = "PZE_create_vw_source"
                Case 130
                    strActGridSource = "vw_RAZ_Source_" & lngActClientID & "_" & lngYear
                    strStoredProcedure = "RAZ_create_vw_source"
            End Select

        ' Without a registered page the view is always rebuilt; otherwise the page's own flag
        ' decides, and a failed lookup keeps False.
        Dim boolLoadAll As Boolean = False
        If Not DicMainPages.ContainsKey(lngActDBObjectID) Then
            boolLoadAll = True
        Else
            Try
                boolLoadAll = DicMainPages(lngActDBObjectID).GetUC_Planer.boolLoadAll
            Catch
            End Try
        End If

        Dim cmd2 As SqlCommand = Nothing
        Using ConSQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            If boolLoadAll Then
                If  Not isLoaded Then
                Try
                        Try
                            ' Dropping the view first lets the procedure recreate it; a failure,
                            ' such as when the view does not exist yet, is ignored.
                            ExecuteSQLString("DROP VIEW [" & strActGridSource & "]", ConSQL, 0, Nothing)
                        Catch
                        End Try
                        ' Only object 77's procedure also takes a booking year, which receives the
                        ' same value as the calendar year.
                        If lngActDBObjectID = 77 Then
                            ExecuteSQLString("EXEC [" & strStoredProcedure & "]  @YearKalender=" & lngYear & ", @YearBuchung=" & lngYear & ", @clientID=" & lngActClientID & "", ConSQL, 0, Nothing)
                        Else
                            ExecuteSQLString("EXEC [" & strStoredProcedure & "]  @YearKalender=" & lngYear & ", @clientID=" & lngActClientID & "", ConSQL, 0, Nothing)
                        End If

                    Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                End If

                If Not IsNothing(cmd2) Then
                    cmd2.Dispose()
                End If
            End If

            ' Year and client are passed as parameters, but the view name is concatenated because
            ' identifiers cannot be parameterised; rows are sorted by Name.
            Dim qry As String = "SELECT * FROM " & strActGridSource & " WHERE Year=@Year AND clientid=@ClientID ORDER BY Name"
            Using cmd As New System.Data.SqlClient.SqlCommand(qry, ConSQL)
                cmd.Parameters.AddWithValue("@Year", lngYear)
                cmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                cmd.CommandTimeout = 120
                Planer_DT2 = New DataTable With {.TableName = "DT"}
                Try
                    Planer_DT2.Load(cmd.ExecuteReader())
                Catch ex As Exception
                    MsgBox(ex.Message)
                    ' Leaving here skips the dictionary updates, so both dictionaries keep any
                    ' earlier tables for this object.
                    Exit Sub
                End Try
            End Using

        End Using
        ' The bound table is created fresh and empty, and the Long object ID becomes its name.
        Planer_DT = New DataTable With {.TableName = lngActDBObjectID}
        ' The old entry is removed before Add because Add throws on a duplicate key when this
        ' object was loaded before.
        If DicPlanerDT_1.TryGetValue(lngActDBObjectID, Nothing) Then
            DicPlanerDT_1.Remove(lngActDBObjectID)
        End If
        DicPlanerDT_1.Add(lngActDBObjectID, Planer_DT)
        If DicPlanerDT_2.TryGetValue(lngActDBObjectID, Nothing) Then
            DicPlanerDT_2.Remove(lngActDBObjectID)
        End If
        DicPlanerDT_2.Add(lngActDBObjectID, Planer_DT2)
    End Sub
#End Region


#Region "Properties"

    Private m_TableSource As DataTable
    Public Property TableSource() As DataTable
        Get
            Return m_TableSource
        End Get
        Set(ByVal value As DataTable)
            ' Assigning the same instance again returns early, so bound views are not told to
            ' refresh for nothing.
            If m_TableSource Is value Then
                Return
            End If
            m_TableSource = value
            FirePropertyChanged("TableSource")
        End Set
    End Property

#End Region

#Region "INotifyPropertyChanged Pattern"
    Private Sub FirePropertyChanged(ByVal [property] As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs([property]))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler
#End Region
End Class
