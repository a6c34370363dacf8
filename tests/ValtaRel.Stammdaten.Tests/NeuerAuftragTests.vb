' "Neuer Auftrag" of the Ressourcenmanager (Mod_PageSettings' dynamic_aufträge_new): UC_EditTableValues in its only-new
' mode stores the order, then has the page preselect the newest order (SetLastID) on a connection of its own.
Imports System.Data.SqlClient

Public Class NeuerAuftragTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>The page as the editor reaches it through DicMainPages: its date, issuer and recipient; SetLastID reads the
    ''' newest order on the connection it is handed, as MainPage_Ressourcenmanager2.SetLastID does.</summary>
    Public Class Ressourcenmanager
        Public Kunde, LetzteID As Long
        Public Function GetDate() As Date
            Return New Date(Jahr, 3, 2)
        End Function
        Public Function GetPersNr() As String
            Return "123"
        End Function
        Public Function GetKundennummer() As Long
            Return Kunde
        End Function
        Public Sub SetComboboxen(SQLConn As SqlConnection)
        End Sub
        Public Sub SetLastID(SQLConn As SqlConnection)
            LetzteID = SQL.GetSingleIntFromSQL("SELECT Max(tblAuftragserinnerung.AuftragsErinnID) AS MaxvonAuftragsErinnID FROM tblAuftragserinnerung", SQLConn, 0)
        End Sub
    End Class

    <Fact>
    Public Sub Neuer_Auftrag_wird_vorgewaehlt()
        Using conn = Verbinden(Db)
            Dim Seite As New Ressourcenmanager With {.Kunde = Wert("INSERT INTO tblKunden (ClientID, Name, IsDeleted) VALUES (@C, N'Stadt Nord', 0); SELECT SCOPE_IDENTITY()", conn, "@C", Mandant)}
            Dim Objekt = lngActDBObjectID
            lngActDBObjectID = 9501
            DicMainPages(lngActDBObjectID) = Seite
            strActEditControl = "dynamic_aufträge_new"
            Try
                Using Folge As New Dispatcherfolge
                    Dim UC As New UC_EditTableValues
                    Folge.Abarbeiten()
                    For Each Feld As StackPanel In UC.SP_NewFields.Children
                        If CStr(Feld.Tag) = "Auftrag" Then Eingabe(Feld.Children(1)).Text = "Schlaglöcher"
                        If CStr(Feld.Tag) = "AuftragFür" Then Eingabe(Feld.Children(1)).SelectedIndex = 0
                    Next
                    Aufruf(UC, "BtnSaveNew_Click", Nothing, Nothing)
                    Folge.Abarbeiten()
                End Using
            Finally
                DicMainPages.Remove(lngActDBObjectID)
                lngActDBObjectID = Objekt
            End Try
            Assert.Equal(CLng(Wert("SELECT AuftragsErinnID FROM tblAuftragserinnerung WHERE Auftrag = N'Schlaglöcher'", conn)), Seite.LetzteID)
        End Using
    End Sub
End Class
