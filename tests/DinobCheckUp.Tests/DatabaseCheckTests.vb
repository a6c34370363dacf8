' "Test starten" checks the database named in the window (CheckDatabase(strActDatabase)) against the SQL Server
' stand-in: a database the server does not have is reported as missing.
Partial Public Class DinobCheckUpTests

    <Fact>
    Public Sub Pruefung_meldet_eine_Datenbank_die_es_nicht_gibt()
        Dim win As New Fenster
        win.TeBo_Server.Text = Db.Server
        win.TeBo_Database.Text = "gibt_es_nicht"
        win.TeBo_ServerPasswort.Password = "geheim"
        Rufe(win, "SetVariables")
        Assert.True(Rufe(win, "CheckSQLServer"))
        Assert.False(Rufe(win, "CheckDatabase", win.TeBo_Database.Text))
    End Sub
End Class
