' ClsDynamicFunctions (011's launches of other programs, compiled here with LaunchStandIns.vb): what it starts the
' planner (001) with is read by the planner's own start, and SafeUpload (013) gets the backup that the SQL Server
' stand-in wrote. A shell script stands in each program's place and writes down what it was started with.
Imports System.Globalization
Imports System.IO
Imports System.Threading

Public Class LaunchTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    Private Shared Sub Aufzeichner(strExe As String, strBefehl As String)
        Directory.CreateDirectory(Path.GetDirectoryName(strExe))
        File.WriteAllText(strExe, "#!/bin/sh" & vbLf & strBefehl & vbLf)
        Process.Start("chmod", "+x """ & strExe & """").WaitForExit()
    End Sub

    <Fact>
    Public Sub Personalplaner_startet_den_Planer_mit_dem_was_dessen_Start_liest()
        Dim strWurzel = Path.Combine(Path.GetTempPath(), "ValtaRelPlaner_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(strWurzel, "FE", "Module"))
        strActFrontendPath = strWurzel & Path.DirectorySeparatorChar
        strActBackendPath = strActFrontendPath
        Dim strPlaner = OpenModulFile("Planer")
        Aufzeichner(strPlaner, "printf '%s\n' ""$@"" > ""$0.args""")

        ' As MainPage_Personaldaten starts it, on a German machine. Mono gives the planer no window handle, so
        ' 011 waits its 30 seconds for one.
        Dim Kultur = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Call New ClsDynamicFunctions().OpenPersonalplaner("0", Now.ToShortDateString, CStr(Today.Year), "1001001", "123")
        Thread.CurrentThread.CurrentCulture = Kultur

        Planer.Steuerung.InitializePlaner(File.ReadAllLines(strPlaner & ".args"))
        Assert.False(Planer.Steuerung.boolAwaitLogin)
        Assert.Equal(0, Planer.Steuerung.intPARGridMode)
        Assert.Equal(Today.Year, Planer.Steuerung.intPARBusYear)
        Assert.Equal(1001001, Planer.Steuerung.intPARClient)
        Assert.Equal("123", Planer.Steuerung.strPARPersNr)
        Assert.Equal(Today, Planer.Steuerung.datePicked)
    End Sub

    <Fact>
    Public Sub Datensicherung_geht_an_SafeUpload_und_wird_danach_geloescht()
        Dim strApp = Path.Combine(Path.GetTempPath(), "ValtaRelSicherung_" & Guid.NewGuid.ToString("N"), "App")
        strActApplicationPath = strApp & Path.DirectorySeparatorChar
        strActIniPath = Path.Combine(strApp, "dinob.ini")
        Dim strSafeUpload = Path.Combine(strApp, "SafeUpload", "SafeUpload.exe")
        Aufzeichner(strSafeUpload, "printf '%s\n' ""$*"" > ""$0.tmp""; ls ""$(dirname ""$0"")/../Backup"" >> ""$0.tmp""; mv ""$0.tmp"" ""$0.args""")
        strActServer = Db.Server : strActDatabase = SqlServerFixture.Database : strActSQLUser = "sa" : strActSQLPassword = ""
        strActClientname = "Muster GmbH"

        ' Windows looks for the bare "SafeUpload.exe" in WorkingDirectory, Mono in the current folder.
        Dim strOrdner = Environment.CurrentDirectory
        Environment.CurrentDirectory = Path.GetDirectoryName(strSafeUpload)
        Dim Kultur = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Dim Fang As New ShapeExportTests.Fehlerfang
        SynchronizationContext.SetSynchronizationContext(Fang)
        Call New ClsDynamicFunctions().BackupDatabase()
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Thread.CurrentThread.CurrentCulture = Kultur
        Dim strSicherungen = Path.Combine(strApp, "Backup")
        For t = 1 To 300
            If File.Exists(strSafeUpload & ".args") AndAlso Directory.GetFiles(strSicherungen).Length = 0 Then Exit For
            Thread.Sleep(100)
        Next
        Environment.CurrentDirectory = strOrdner
        Assert.Null(Fang.Fehler)

        ' SafeUpload reads "<mode>;<name>;<file>;…": mode 0 lists the file for upload under the client's name.
        Dim Zeilen = File.ReadAllLines(strSafeUpload & ".args")
        Dim Teile = Zeilen(0).Split(";"c)
        Assert.Equal({"0", "Muster GmbH"}, Teile.Take(2))
        ' The backup was there while SafeUpload ran (Mono's start drops the "\" before the name, Windows keeps it).
        Assert.EndsWith(Zeilen(1), Teile(2))
        Assert.Matches("^Muster GmbH_\d\d_\d\d_\d{4}-\d\d_\d\d_\d\d\.bak$", Zeilen(1))
        Assert.Empty(Directory.GetFiles(strSicherungen))
    End Sub
End Class
