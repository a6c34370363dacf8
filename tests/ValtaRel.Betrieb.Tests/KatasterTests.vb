' Kataster (the Betrieb menu's "Kataster-Baum"): the page finds its menu entry and register by that name and
' takes the columns of the register's grid table into the grid (CreateFlexiEinträge, MainPage_Kataster.FlexiEintraege.xaml.vb).
Imports System.Data.SQLite
Imports System.IO

<Collection("Betrieb")>
Public Class KatasterTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Register_des_Menues_gibt_dem_Grid_seine_Spalten()
        Dim c = NeuerMandant()
        Dim basis = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db")
        Using conn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(basis, "", True)
            Assert.Equal(1542L, SQLite.GetModulID("Kataster-Baum", conn))
        End Using
        Dim k = Zeile("dbo.tblObjectKataster", "ObjectKatasterStandardID", 700, "ClientID", c)
        Zeile("dbo.tblObjectServerKontrollField", "ClientID", c, "KatasterName", "Baum", "ObjectKatasterStandardID", 700)
        Using conn = Verbindung()
            Assert.Equal(k, Kataster.GetObjectKatasterID("Baum", c, conn))
        End Using
        ' the register's grid table as the register keeps it (one row per object)
        Abfrage("CREATE TABLE dbo.[vw_FlexiBaum_" & c & "] (ObjectID int, externObjectID bigint, Objectart nvarchar(255), deleteUserID int)")

        strActSQLiteDatabase = Path.Combine(Path.GetTempPath(), "Base" & c & ".db")
        File.Copy(basis, strActSQLiteDatabase, True)
        lngActSourceID = 700 + c
        Dim p As New MainPage_Kataster With {.strActKatasterShortName = "Baum"}
        p.CreateFlexiEinträge()

        Using conn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True),
              cmd As New SQLiteCommand("SELECT ColumnName FROM tblFlexiColumns WHERE FlexiSourceID = @s ORDER BY OrderPosition", conn)
            cmd.Parameters.AddWithValue("@s", 700 + c)
            Dim spalten As New List(Of String)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    spalten.Add(r.GetString(0))
                End While
            End Using
            Assert.Equal({"ObjectID", "externObjectID", "Objectart", "deleteUserID"}, spalten)
        End Using
        SQLiteConnection.ClearAllPools()
        File.Delete(strActSQLiteDatabase)
    End Sub
End Class
