' The login of Page_Login.btnLogin_Click against the SQL Server stand-in (schema of database/): user name and
' password through clsCheck.CheckLogin (dbo.PW_login_adv), the client through GetClientIDByUserID, then
' clsCheck.CheckUsername for the client; the password set as the program sets it (SetLoginPassword, dbo.PW_set).
Public Class LoginTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Login_nur_mit_richtigem_Passwort_aktivem_Benutzer_und_Mandantenzugang()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            SQL.ExecuteSQLString("SET IDENTITY_INSERT tblUser ON; INSERT INTO tblUser (UserID, NTUser, LastClientID) VALUES (7, 'mmuster', 5), (8, 'geloescht', 5); SET IDENTITY_INSERT tblUser OFF", conn)
            SQL.ExecuteSQLString("UPDATE tblUser SET isDeleted = 1 WHERE UserID = 8", conn)
            SQL.ExecuteSQLString("INSERT INTO tblUserClientAccess (UserID, ClientID) VALUES (7, 5), (8, 5)", conn)
            SetValues.SetLoginPassword("mmuster", "Geheim-1", conn)
            SetValues.SetLoginPassword("geloescht", "Geheim-1", conn)

            Assert.Equal(7L, clsCheck.CheckLogin("mmuster", "Geheim-1", conn))
            Assert.Equal(-1L, clsCheck.CheckLogin("mmuster", "Falsch-1", conn))
            Assert.Equal(-1L, clsCheck.CheckLogin("geloescht", "Geheim-1", conn))
            Assert.Equal(5L, GetValues.GetClientIDByUserID(7, conn))
            Assert.True(clsCheck.CheckUsername("mmuster", 5, conn))
            Assert.False(clsCheck.CheckUsername("mmuster", 6, conn))
        End Using
    End Sub
End Class
