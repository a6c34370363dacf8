Imports System.Reflection

' 006's start jobs that run without WPF: the per-user config.xml (ModXML), and against the SQL Server stand-in the
' licence tier check and the poll for update requests from ValtaRel (MainWindow).
Public Class GalriTixTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
        conn_SQL = New SqlClient.SqlConnection("Data Source=" & Db.Server & ";Database=" & SqlServerFixture.Database & ";User ID=gis_user;Password=;MultipleActiveResultSets=True")
        conn_SQL.Open()
    End Sub

    Private Sub Sql(strSQL As String)
        Using cmd As New SqlClient.SqlCommand(strSQL, conn_SQL)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Friend Class Fenster
        Inherits MainWindow
    End Class

    Private Shared Function CheckVersion(win As MainWindow) As Boolean
        Return GetType(MainWindow).GetMethod("CheckVersion", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(win, Nothing)
    End Function

    <Fact>
    Public Sub ConfigXml_legt_den_Benutzer_an_und_speichert_seine_Einstellungen()
        Dim strDir = AppDomain.CurrentDomain.BaseDirectory
        Dim strBackend = Path.Combine(Path.GetTempPath(), "GalriTix_" & Guid.NewGuid.ToString("N")) & "\"
        File.WriteAllLines(strDir & "cyneren.ini", {"Server=" & Db.Server, "Database=" & SqlServerFixture.Database, "Backendpfad=" & strBackend})
        File.Delete(strDir & "config.xml")
        Try
            ' First start: the user's entry is written with the defaults and read back.
            ReadXML(False)
            Dim doc = XDocument.Load(strDir & "config.xml")
            Assert.Equal(Environment.UserName.ToLower, doc.Root.Element("user").Element("username").Value)
            Assert.Equal({"driver", "server", "database", "clientid", "backendpath", "lastmap", "showmarkerborder", "showtiptext", "dynamicpoiloading", "autoloadtracking", "basemap"},
                         doc.Root.Element("user").Element("settings").Elements.Select(Function(x) x.Name.LocalName))
            Assert.Equal(1001001, lngActClientID)
            Assert.Equal("OpenStreetMap", strActBasemap)
            Assert.True(boolDrawPointOutline)
            Assert.False(boolDrawTextsymbol)
            ' cyneren.ini's server, database and backend path win over config.xml; the password comes from 003 (no SQL.ini: its default).
            Assert.Equal(Db.Server, strServer)
            Assert.Equal(strBackend, strActBackendPath)
            Assert.Contains("Data Source= " & Db.Server & ";Database=" & SqlServerFixture.Database & ";User ID=gis_user;", conn_SQL.ConnectionString)

            ' Page_Settings: changed settings are saved and come back at the next start.
            boolDrawTextsymbol = True : strActBasemap = "3D_Imagery"
            ReadXML(True)
            boolDrawTextsymbol = False : strActBasemap = ""
            ReadXML(False)
            Assert.True(boolDrawTextsymbol)
            Assert.Equal("3D_Imagery", strActBasemap)
            Assert.Single(XDocument.Load(strDir & "config.xml").Root.Elements("user"))
        Finally
            File.Delete(strDir & "cyneren.ini")
            File.Delete(strDir & "config.xml")
        End Try
    End Sub

    <Fact>
    Public Sub CheckVersion_setzt_die_Lizenzstufe_und_verweigert_ohne_Lizenz()
        Dim win As New Fenster
        Sql("DELETE FROM tblKundenObjectServer")
        ByteVersion = 0
        ' No GIS licence row: refused, and no tier is made.
        Assert.False(CheckVersion(win))
        Assert.Equal(0, ByteVersion)
        Assert.Null(win.Title)

        Sql("INSERT INTO tblKundenObjectServer (ObjectID) VALUES (2147359793), (4711)")
        Assert.True(CheckVersion(win))
        Assert.Equal(2, ByteVersion)
        Assert.Equal("GIS | Basic", win.Title)
        Assert.Equal("GIS | Basic", win.TB_Modul_2.Text)
        Assert.Equal("GalriTix|Basic", strActGISVersion)
        Assert.Equal(2, lngActGISVersion)
        Sql("DELETE FROM tblKundenObjectServer")
    End Sub

    <Fact>
    Public Sub Timer_CheckShellParameter_laedt_bei_eigener_Anfrage_neu_und_verbraucht_sie()
        Dim win As New Fenster With {.WindowState = WindowState.Minimized}
        lngActClientID = 5
        Sql("DELETE FROM tblGISShellParameter")
        Dim strInsert = "INSERT INTO tblGISShellParameter (Parameter, [Values], [User], ClientID, Timestamp) VALUES ('{0}', 'x', '{1}', {2}, GETDATE())"
        Sql(String.Format(strInsert, "GalriTix_Update", "jemand_anders", 5) & ";" & String.Format(strInsert, "GalriTix_Update", Environment.UserName, 6) & ";" &
            String.Format(strInsert, "GalriTix_Open", Environment.UserName, 5))
        intNeuGeladen = 0

        ' Requests of another user or client, or an open marker, are not this window's.
        win.Timer_CheckShellParameter()
        Assert.Equal(0, intNeuGeladen)
        Assert.Equal(WindowState.Minimized, win.WindowState)

        Sql(String.Format(strInsert, "GalriTix_Update", Environment.UserName, 5))
        DicTeleInfo(1) = "a" : lstCheckedKarteninfos.Add("Titel")
        win.Timer_CheckShellParameter()
        Assert.Equal(1, intNeuGeladen)
        Assert.True(boolUpdateParameter)
        Assert.Empty(DicTeleInfo) : Assert.Empty(lstCheckedKarteninfos)
        Assert.False(win.FlyoutDrive.IsOpen)
        Assert.Equal(WindowState.Maximized, win.WindowState)
        ' The request is consumed, the others stay.
        Using cmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM tblGISShellParameter", conn_SQL)
            Assert.Equal(3, CInt(cmd.ExecuteScalar()))
        End Using
        win.Timer_CheckShellParameter()
        Assert.Equal(1, intNeuGeladen)
    End Sub
End Class

' Page_ShapeImport: the "{Field}" templates of title, description and tip text, filled per shape from its attribute row.
Public Class ShapeImportTests
    Friend Class Seite
        Inherits Page_ShapeImport
    End Class

    <Fact>
    Public Sub BuildInfoString_setzt_die_Feldwerte_der_Zeile_ein()
        Dim dt As New DataTable
        dt.Columns.Add("NAME") : dt.Columns.Add("NR") : dt.Columns.Add("ART")
        Dim row = dt.Rows.Add("Linde", DBNull.Value, "Baum")
        Dim lv As New ListView
        lv.Items.AddRange({"NAME", "NR", "ART"})
        Dim page As New Seite
        Assert.Equal("Baum Linde / Linde, Nr ", page.BuildInfoString(row, "{ART} {NAME} / {NAME}, Nr {NR}", lv))
        ' A name that is no field of the shapefile stays as typed.
        Assert.Equal("{HOEHE} m", page.BuildInfoString(row, "{HOEHE} m", lv))
    End Sub
End Class
