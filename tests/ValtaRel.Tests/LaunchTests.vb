' ClsDynamicFunctions (011's launches of other programs, compiled here with LaunchStandIns.vb): what it starts the
' planner (001) with is read by the planner's own start. A shell script stands in the program's place and writes
' down what it was started with. (The backup handed to SafeUpload, 013, is followed from 011's start and menu in
' tests/ValtaRel.Admin.Tests/BaseDbTests.vb, where the start sets the folder SafeUpload lies in.)
Imports System.Globalization
Imports System.IO
Imports System.Threading

Public Class LaunchTests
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
End Class
