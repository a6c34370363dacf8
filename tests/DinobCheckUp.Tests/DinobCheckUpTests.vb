Imports System.IO
Imports System.Reflection

' 004's checks that need no Windows API: the window start (ini, SQL password), the SQL Server and database checks of
' "Test starten" against the SQL Server stand-in, and the mail form's plausibility check.
Public Class DinobCheckUpTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' One SqlServerFixture is shared by every test of this class through IClassFixture, and
    ''' Db.Server is the address each test types into the window.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>
    ''' MainWindow is MustInherit here, so the tests create this empty subclass to get a window
    ''' instance.
    ''' </summary>
    Friend Class Fenster
        Inherits MainWindow
    End Class

    ''' <summary>
    ''' Looks up a private instance method of MainWindow by name and invokes it on the window, so
    ''' the tests can drive handlers and checks directly.
    ''' </summary>
    Private Shared Function Rufe(win As MainWindow, strName As String, ParamArray args As Object()) As Object
        Return GetType(MainWindow).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(win, args)
    End Function

    <Fact>
    Public Sub Fensterstart_liest_die_Ini_und_das_SQL_Passwort()
        Dim strDir = AppDomain.CurrentDomain.BaseDirectory
        Dim strBackend = Path.Combine(Path.GetTempPath(), "dinob_" & Guid.NewGuid.ToString("N"))
        ' Window_Initialized reads Config.ini from the program folder, so the test writes it there
        ' and deletes it in Finally so later tests start without one.
        File.WriteAllLines(strDir & "Config.ini", {"Server=" & Db.Server, "Database=Dinob", "Backendpfad=" & strBackend})
        Try
            Dim win As New Fenster
            Rufe(win, "Window_Initialized", win, EventArgs.Empty)
            Assert.Equal(Db.Server, win.TeBo_Server.Text)
            ' The ini says "Dinob" but the field shows "dinob", so the window lowercases the
            ' database name.
            Assert.Equal("dinob", win.TeBo_Database.Text)
            Assert.Equal(strBackend & "\", win.TeBo_Backendpfad.Text)
            Assert.Equal(strDir, win.TeBo_Berechtigungen2.Text)
            ' No SQL.ini in the backend folder: 003's default password is pre-filled.
            Assert.Equal("<SQL_PASSWORD>", win.TeBo_ServerPasswort.Password)
        Finally
            File.Delete(strDir & "Config.ini")
        End Try
    End Sub

    <Fact>
    Public Sub Pruefung_findet_SQL_Server_und_Datenbank_und_meldet_Fehlendes()
        Dim win As New Fenster
        win.TeBo_Server.Text = Db.Server
        win.TeBo_Database.Text = SqlServerFixture.Database
        win.TeBo_ServerPasswort.Password = "geheim"
        ' The checks read the values SetVariables copied from the fields, so it runs again after
        ' each change of TeBo_Server.
        Rufe(win, "SetVariables")
        Assert.True(Rufe(win, "CheckSQLServer"))
        Assert.True(Rufe(win, "CheckDatabase", SqlServerFixture.Database))
        Assert.False(Rufe(win, "CheckDatabase", "gibt_es_nicht"))

        ' No server typed, or none listening there: not reachable.
        win.TeBo_Server.Text = ""
        Rufe(win, "SetVariables")
        Assert.False(Rufe(win, "CheckSQLServer"))
        ' "host,port" form: port 1 on the local host, where no SQL Server listens.
        win.TeBo_Server.Text = "127.0.0.1,1"
        Rufe(win, "SetVariables")
        Assert.False(Rufe(win, "CheckSQLServer"))
        Assert.False(Rufe(win, "CheckDatabase", SqlServerFixture.Database))
    End Sub

    <Fact>
    Public Sub Testmail_ohne_alle_Angaben_wird_nicht_verschickt()
        Dim win As New Fenster
        win.TeBo_Mailserver.Text = "127.0.0.1" : win.TeBo_Mailuser.Text = "dinob" : win.TeBo_MailAbsender.Text = "a@example.invalid"
        win.TeBo_MailEmpfänger.Text = "b@example.invalid;c@example.invalid"
        Meldung = Nothing
        ' TeBo_MailPassword and TeBo_MailPort stay empty, so the plausibility check refuses the
        ' mail.
        Rufe(win, "brd_StartMail_MouseDown", win, Nothing)
        Assert.Equal("Es wurden nicht alle Mail-Relevanten Informationen hinterlegt.", Meldung)
    End Sub
End Class
