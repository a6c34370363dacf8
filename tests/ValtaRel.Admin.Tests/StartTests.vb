' 011's start (MainWindow.Initialisierung, compiled here with AdminStandIns.vb) against the SQL Server stand-in: the ini beside
' the exe gives server, database and backend, Base.db is found, one argument (as 009 EvtaLor passes it) is taken;
' then the server check and the licence check of MainWindow.Laden with 003's calls: without the machine's key in
' tblsFehler the licence is refused, at every start. Behind it: Page_Login's checks, MainInitialized's customer
' (tblDinobClientActual.DinobKunde looked up in Base.db's tblDBCustomer by Mod_Startup.GetCustomerID's statement), the
' Base.db transfer and the main menu of a normal user and of one without rights (Mod_CreateMenu, Mod_Funktionen's
' CheckIsModulShow/CheckIsModulAccess/CheckIsModulLesend).
Imports System.IO

Public Class StartTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    ''' <summary>Runs MainWindow's Initialized handler with Config.ini beside the exe, as the program starts (its Async Subs
    ''' to their end; what one of them throws fails the test).</summary>
    Friend Shared Sub Starten(Db As SqlServerFixture, ParamArray Argumente As String())
        Dim strIni = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.ini")
        File.WriteAllLines(strIni, {"server=" & Db.Server, "database=" & SqlServerFixture.Database, "backendpfad=" & Path.GetTempPath()})
        ParameterArgs.Clear()
        ParameterArgs.AddRange(Argumente)
        Meldungen.Clear()
        Beendet = False
        Using Folge As New Dispatcherfolge
            Try
                MainWindow_Global = New MainWindow
                MainWindow_Global.Initialisieren()
                Folge.Abarbeiten()
            Finally
                File.Delete(strIni)
            End Try
        End Using
    End Sub

    <Fact>
    Public Async Function Start_Lizenz_ohne_Schluessel_abgelehnt_dahinter_Anmeldung_Kunde_und_Menue() As Task
        Starten(Db, "0")
        Assert.True(Meldungen.Count = 0, String.Join("|", Meldungen))
        Assert.False(Beendet)
        Assert.Equal(Db.Server, strActServer)
        Assert.Equal(SqlServerFixture.Database, strActDatabase)
        Assert.Equal(AppDomain.CurrentDomain.BaseDirectory & "Base.db", strActSQLiteDatabase)
        ' The folder the ini is read from, where BackupDatabase looks for SafeUpload.
        Assert.Equal(AppDomain.CurrentDomain.BaseDirectory, strActIniPath)

        ' MainWindow.Laden: server, database, then the licence of product 00007.
        Assert.True(Await SQL.CheckSQLServer(strActServer, strActSQLUser, strActSQLPassword, strActBackendPath))
        Assert.True(SQL.CheckDatabase(True, strActDatabase, strActServer, strActSQLUser, strActSQLPassword, strActBackendPath))
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            ' (The machine's product key comes from WMI and the Windows account; under Mono reading it fails,
            ' which the check takes as "no licence" too.)
            Assert.False(clsLicense.CheckLicense(Nothing, Nothing, "00007", False, conn))
            ' tblsFehler holds no key of product 00007; the settings page lists the devices from it.
            Assert.Equal(0L, clsLicense.GetFoundLicenses("Basis", "00007", conn))
            Assert.Equal(0, Zeilen(conn, "SELECT * FROM tblsFehler ORDER by sFehlTimestamp DESC"))
        End Using
        ' Started again: still no licence.
        Starten(Db)
        Dim lngOhneRechte As Long
        Using conn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Assert.False(clsLicense.CheckLicense(Nothing, Nothing, "00007", False, conn))

            ' Behind the licence: the installation's customer, a client and three users, mmuster with a password.
            Lies(conn, "INSERT INTO tblDinobClientActual (DinobKunde) VALUES ('Testkunde'); INSERT INTO tblClient (Client, ClientDescription, [Level]) VALUES ('Muster', 'Muster GmbH', 1)")
            Dim lngClient = CLng(Lies(conn, "SELECT ClientID FROM tblClient").Rows(0)(0))
            Lies(conn, "INSERT INTO tblUser (NTUser, LastClientID) VALUES ('mmuster', @p0), ('ebeispiel', @p0), ('kmeier', @p0); INSERT INTO tblUserClientAccess (UserID, ClientID) SELECT UserID, LastClientID FROM tblUser", lngClient)
            SetValues.SetLoginPassword("mmuster", "Geheim-1", conn)
            lngActUserID = clsCheck.CheckLogin("mmuster", "Geheim-1", conn)
            lngActClientID = GetValues.GetClientIDByUserID(lngActUserID, conn)
            Assert.Equal(lngClient, lngActClientID)
            Assert.True(clsCheck.CheckUsername("mmuster", lngActClientID, conn))

            Using lite = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True),
                  cmd As New SQLiteCommand(Anweisung("Mod_Startup.vb", "SELECT tblDBCustomer.CustomerID"), lite)
                cmd.Parameters.AddWithValue("@Customer", GetValues.GetKunde(conn))
                lngActCustomerID = CLng(cmd.ExecuteScalar())
            End Using
            Assert.Equal(1L, lngActCustomerID)
            BaseDBtoMSSQL(True)
            Assert.Empty(Meldungen)

            ' The user's rights to Lieferanten and Kunden (through the customer's row of each), to Leistungserfassung
            ' without it; the other user's right to Personaldaten.
            Lies(conn, "INSERT INTO tblUserObjectAccess (UserID, ObjectID, DBObjectCustomerID, Modus)
                SELECT u.UserID, o.DinobObjectID, CASE WHEN o.DBObjectID = 10 THEN NULL ELSE c.DBObjectCustomerID END, CASE WHEN o.DBObjectID = 69 THEN 1 ELSE 0 END
                FROM tblUser u, tblSQLObject o INNER JOIN tblSQLObjectCustomer c ON c.DBObjectID = o.DBObjectID
                WHERE (u.NTUser = 'mmuster' AND o.DBObjectID IN (69, 70, 10)) OR (u.NTUser = 'ebeispiel' AND o.DBObjectID = 9)")
            lngOhneRechte = CLng(Lies(conn, "SELECT UserID FROM tblUser WHERE NTUser = 'kmeier'").Rows(0)(0))
        End Using
        boolAdminMode = False
        CreateMainMenu()
        ' Start menu and settings are always there.
        Assert.Equal({83L, 69L, 70L, 81L}, lstAllMenus.Select(Function(m) CLng(Split(m.Tag, "|")(3))).Where(Function(i) i > 0))
        ' Lieferanten only to be read (its right's Modus 1), Kunden not (CheckIsModulLesend)
        lngActDBObjectID = 69
        Assert.True(CheckIsModulLesend())
        lngActDBObjectID = 70
        Assert.False(CheckIsModulLesend())

        ' The user without rights: Stammdaten and Betrieb, with only their emptied subfolders below them, are not shown.
        lngActUserID = lngOhneRechte
        CreateMainMenu()
        Assert.Equal({"Startmenü", "Verwaltung"}, MainWindow_Global.MenuMain.Items.Where(Function(m) m.Visibility <> Visibility.Collapsed).Select(Function(m) CStr(m.Header)))
    End Function
End Class
