Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports cyneren.base

' Jobs of SafeUpload: settings with the 3DES-encrypted proxy password, the name rule, the command line "1;name;file…"
' (decrypt).
Public Class SafeUploadTests
    Private Shared Function NewFolder() As String
        Dim strDir = Path.Combine(Path.GetTempPath(), "SafeUpload_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        Return strDir
    End Function

    Private Shared Function Member(frm As Form, strName As String) As Object
        Dim t = frm.GetType()
        Dim p = t.GetProperty(strName, BindingFlags.NonPublic Or BindingFlags.Instance)
        If p IsNot Nothing Then Return p.GetValue(frm)
        Return t.GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
    End Function

    <Fact>
    Public Sub Settings_ProxyPasswordIsStoredEncryptedAndReadBack()
        Dim strIni = Path.Combine(NewFolder(), "Config.ini")
        Using frm As New Global.SafeUpload.SafeUpload
            GetType(Global.SafeUpload.SafeUpload).GetField("strIniPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, strIni)
            CType(Member(frm, "tb_ProxyPW"), TextBox).Text = "geheim 123"
            Member(frm, "SaveSettings")
            Dim strLine = File.ReadAllLines(strIni).Single(Function(l) l.StartsWith("ProxyPW="))
            Assert.NotEqual("ProxyPW=geheim 123", strLine)
            Assert.NotEqual("ProxyPW=", strLine)

            CType(Member(frm, "tb_ProxyPW"), TextBox).Text = ""
            Member(frm, "ReadSettings")
            Assert.Equal("geheim 123", CType(Member(frm, "tb_ProxyPW"), TextBox).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Name_AllowsOnlyLettersDigitsAndSpace()
        Using frm As New Global.SafeUpload.SafeUpload
            Assert.True(frm.IsAllowed("Tester 12"))
            Assert.False(frm.IsAllowed("Müller"))
            Assert.False(frm.IsAllowed("a_b"))
        End Using
    End Sub

    <Fact>
    Public Sub CommandLine_Mode1_DecryptsTheFilesAndExits0()
        Dim strFile = Path.Combine(NewFolder(), "daten.txt")
        File.WriteAllText(strFile, "Inhalt")
        clsCrypt.boolDelete = True
        clsCrypt.AES_Encrypt(strFile)
        Assert.False(File.Exists(strFile))

        Dim strExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SafeUpload.exe")
        Dim psi As New ProcessStartInfo(strExe, """1;Test;" & strFile & ".cyneren""") With {.UseShellExecute = False}
        If Type.GetType("Mono.Runtime") IsNot Nothing Then psi = New ProcessStartInfo("mono", """" & strExe & """ ""1;Test;" & strFile & ".cyneren""") With {.UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            If Not p.WaitForExit(60000) Then p.Kill()
            Assert.Equal(0, p.ExitCode)
        End Using
        Assert.Equal("Inhalt", File.ReadAllText(strFile))
        Assert.False(File.Exists(strFile & ".cyneren"))
    End Sub
End Class
