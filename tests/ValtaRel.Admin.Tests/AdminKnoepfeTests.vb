' The admin buttons of Einstellungen pressed as Page_MainSettings.ExecuteAdminCommand presses them: the method that
' Base.db's tblDBAdminCommands names for the button, called on 011's clsDynamicAdminFunctions (compiled here), on rows
' the test made. Each runs to its closing message: Indizes reorganisieren (2), Geotyp reparieren (17; a failed fill shows its error instead), POI-Polygone
' reparieren (20: a clockwise ring comes back counter-clockwise), Bilder verkleinern (16, in the folder the dialog gives).
Imports System.Drawing

Public Class AdminKnoepfeTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
        strActServer = Db.Server
        strActDatabase = SqlServerFixture.Database
        ' the main window, whose loading notes (Mod_Funktionen.vb's SetLoadingMainWindowMini) the buttons show
        MainWindow_Global = New MainWindow
        Meldungen.Clear()
        Antwort = True
    End Sub

    Private Shared Sub Druecken(ID As Integer)
        Using lite = cyneren.base.SQLite.MakeNewSQLiteConnection(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db"), "", True),
              cmd As New SQLiteCommand("SELECT DynamicFunction FROM tblDBAdminCommands WHERE DBAdminCommandID = " & ID, lite)
            Dim f As New clsDynamicAdminFunctions
            f.GetType().GetMethod(CStr(cmd.ExecuteScalar())).Invoke(f, Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub Indizes_reorganisieren_und_Geotyp_reparieren()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            Lies(conn, "INSERT INTO tblTeleGPS (TeleEinsatzID, X, Y) VALUES (1, 288000000, 66000000); INSERT INTO tblBUVersion DEFAULT VALUES")
            Druecken(2)
            Assert.Equal({"Indizes reorganisieren: Sollen die Indizes nun reorganisert werden?", "Funktion ausgeführt: Die Funktion wurde erfolgreich ausgeführt"}, Meldungen)
            Meldungen.Clear()
            Druecken(17)
            Assert.Equal("Funktion ausgeführt: Die Funktion wurde erfolgreich ausgeführt", Meldungen.Last)
            ' the columns made anew, the BU versions emptied, the points' geography filled by fillGeography
            Assert.Equal(0, Zeilen(conn, "SELECT * FROM tblBUVersion"))
            Assert.Equal(48.0, CDbl(Lies(conn, "SELECT GeographyPoint.Lat FROM tblTeleGPS").Rows(0)(0)))
            Assert.Equal(0, Zeilen(conn, "SELECT NKGeography, NKGeographyArea FROM [tbl NK Abschnitte]"))
            ' a point whose latitude lies beyond 90 degrees: fillGeography fails, and that is shown instead of the success
            Lies(conn, "INSERT INTO tblTeleGPS (TeleEinsatzID, X, Y) VALUES (2, 600000000, 66000000)")
            Meldungen.Clear()
            Druecken(17)
            Assert.StartsWith("Fehler bei der SQL-Ausführung", Meldungen.Last)
        End Using
    End Sub

    <Fact>
    Public Sub POI_Polygone_reparieren()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            Lies(conn, "INSERT INTO tblTelePOI (TelePOIID, geomString, POIGeography) VALUES (1, '5', geography::STGeomFromText('POLYGON((11 48, 11 48.01, 11.01 48.01, 11.01 48, 11 48))', 4326))")
            Druecken(20)
            Assert.Equal("Fertig: Ausführung der Funktion wurde abgeschlossen.", Meldungen.Last)
            Assert.Equal("POLYGON ((11 48, 11.01 48, 11.01 48.01, 11 48.01, 11 48))", Lies(conn, "SELECT POIGeography.STAsText() FROM tblTelePOI").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub Bilder_verkleinern()
        Dim Ordner = IO.Path.Combine(IO.Path.GetTempPath(), "Bilder_" & Guid.NewGuid.ToString("N"))
        Dim Datei = IO.Path.Combine(IO.Directory.CreateDirectory(IO.Path.Combine(Ordner, "2026")).FullName, "Foto.jpg")
        Using bmp As New Bitmap(1600, 1200), g = Graphics.FromImage(bmp)
            g.FillRectangle(New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(1600, 1200), Color.Navy, Color.Orange), 0, 0, 1600, 1200)
            bmp.Save(Datei, Imaging.ImageFormat.Jpeg)
        End Using
        ' 72 dpi in its JFIF header, as a camera writes it (libgdiplus writes none, and the shrink keeps the resolution)
        Dim b = IO.File.ReadAllBytes(Datei)
        b(13) = 1 : b(15) = 72 : b(17) = 72
        IO.File.WriteAllBytes(Datei, b)
        Dim Vorher = New IO.FileInfo(Datei).Length
        Try
            System.Windows.Forms.FolderBrowserDialog.Ordner = Ordner
            MahApps.Metro.Controls.Dialogs.DialogManager.Eingabe = "50"
            Druecken(16)
            Assert.Equal("Fertig:  Vorgang abgeschlossen.", Meldungen.Last)
            Using bild = Image.FromFile(Datei)
                Assert.Equal({800, 600}, {bild.Width, bild.Height})
            End Using
            Assert.True(New IO.FileInfo(Datei).Length < Vorher)
        Finally
            System.Windows.Forms.FolderBrowserDialog.Ordner = Nothing
            IO.Directory.Delete(Ordner, True)
        End Try
    End Sub

    ''' <summary>
    ''' Personalstammdaten in tblUser übertragen (clsDynamicAdminFunctions.NTUsers.vb, all persons): two persons whose Pers Nr end
    ''' in the same five digits get distinct PINs, and both are linked to their new account and get their client.
    ''' </summary>
    <Fact>
    Public Sub Personen_mit_gleicher_PIN_werden_Benutzer()
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            Lies(conn, "INSERT INTO [tbl Personaldaten] ([Pers Nr], ClientID, [Year], Vorname, Name, Löschen) VALUES ('100001', 5, @p0, 'Anna', 'Alt', 0), ('200001', 5, @p0, 'Bert', 'Berg', 0);
                INSERT INTO tblPersonaldetails ([Pers Nr], ClientID, [Year]) VALUES ('100001', 5, @p0), ('200001', 5, @p0)", lngActYear)
            MahApps.Metro.Controls.Dialogs.DialogManager.Eingabe = "0"
            ' The answer is put back, as the other tests of this program take a message box as confirmed.
            Antwort = False
            Try
                Call New clsDynamicAdminFunctions().TransformUsersToNTUsers()
            Finally
                Antwort = True
            End Try
            Assert.Equal("Fertig:  Vorgang abgeschlossen.", Meldungen.Last)
            Assert.Equal({"100001|aalt|00001", "200001|bberg|000011"}, Lies(conn, "SELECT [Pers Nr], NTUser, RepPin FROM tblPersonaldetails ORDER BY [Pers Nr]").AsEnumerable().Select(Function(r) String.Join("|", r.ItemArray)))
            Assert.Equal(2, Zeilen(conn, "SELECT tblUserClientAccess.UserID FROM tblUserClientAccess INNER JOIN tblUser ON tblUser.UserID = tblUserClientAccess.UserID WHERE tblUserClientAccess.ClientID = 5"))
        End Using
    End Sub
End Class
