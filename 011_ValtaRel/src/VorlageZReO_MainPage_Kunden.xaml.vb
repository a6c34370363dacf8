Imports System.Windows.Controls
Imports cyneren.base

Partial Public Class MainPage_Kunden
    Inherits Page

#Region "Property"
    ''' <summary>
    ''' Pageproperty
    ''' </summary>
    ''' <remarks>Die Pageproperty.vb Datei nutzen für das Aktualisieren der Deklaration</remarks>
    Public MainPagePropertys As New clsMainPagePropertys(70) With {.lngSourceID = 14, .lngAreaID = 22, .strTableIDField = "Kundennummer", .ObjPage = Me}

    ''' <summary>Tablename für Speichervorgang</summary>
    Dim strSaveTablename As String = "tblKunden"

    ''' <summary>Datenbindung erst nach abgeschlossenem Initialisieren aktivieren</summary>
    Dim TimerSetData As New Windows.Threading.DispatcherTimer With {.Tag = "Start"}

    ''' <summary>StartWert</summary>
    Dim strCheckBeforeSave As String = ""

    ''' <summary>
    ''' Timer für die Flexiglobale Suche initialisieren
    ''' </summary>
    ''' <remarks>Durch den Timer wird die Suche verzögert. Weitere Tastatureingaben setzen den Timer zurück, wodurch Lags bei der Suche verhindert werden.</remarks>
    Dim TimerSearchFlexiFields As New Windows.Threading.DispatcherTimer

#End Region

#Region "Eigenschaften der Subseite: Ansprechpartner"

#End Region

#Region "Allgemeine Eigenschaften"

    ''' <summary>Freigabe zum SBenden B-Terms</summary>
    Dim boolAllowSaveBTs As Boolean

#End Region

#Region "Private Eigenschaften"
    ''' <summary>
    ''' Inkludieren der E-Rechnung als Ausgabeformat für den Druck
    ''' </summary>
    Dim UseERechnung As Boolean = True



    ''' <summary>
    ''' Liste der Pflichtfelder
    ''' </summary>
    Dim lstBTPflichtfelder As New List(Of Object)

#End Region

#Region "Physics"

    ''' <summary>
    ''' Returns False when tblSQLDinobKundenObject holds at least one row for the fixed ObjectID.
    ''' With no matching row, the record may be opened.
    ''' </summary>
    Private Function AllowToOpen() As Boolean

        ' Starts at True, so only a found row can refuse opening.
        Dim boolAllow As Boolean = True

        Try
            Dim strSql As String

            strSql = "SELECT [tblSQLDinobKundenObject].[DinobKundenObjectID] 
            FROM [dbo].[tblSQLDinobKundenObject]
            WHERE [tblSQLDinobKundenObject].[ObjectID] = @ObjectID"

            Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Using SQLCmd = New SqlClient.SqlCommand(strSql, SQLConn)
                    SQLCmd.Parameters.AddWithValue("@ObjectID", 2147359593)

                    Using reader = SQLCmd.ExecuteReader
                        ' Only whether a row exists matters. The selected ID is never read, so one
                        ' matching row and several give the same result.
                        If reader.HasRows Then

                            boolAllow = False

                        End If
                    End Using

                End Using

            End Using
        Catch ex As Exception
            ' Any failure shows its message and leaves boolAllow at True. A failed connection or
            ' query therefore still allows opening.
            MsgBox(ex.Message)
        End Try

        Return boolAllow

    End Function

    Public Sub SetPageSettings()
        LoadPageSettings(strActModul)
    End Sub

#End Region

End Class
