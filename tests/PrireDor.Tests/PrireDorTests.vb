Imports System.Reflection
Imports System.Windows.Forms
Imports cyneren.base

' Jobs of PrireDor: "Dateien verarbeiten" (frmCrypt.DoBoth) and the command line "mode;path1;path2".
Public Class PrireDorTests
    ''' <summary>
    ''' Each call makes its own GUID-named temp folder with a top-level binary file, including bytes
    ''' above 127, and a text file in "sub", so tests cover both a single file and a folder walk.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim strDir = Path.Combine(Path.GetTempPath(), "PrireDor_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(strDir, "sub"))
        File.WriteAllBytes(Path.Combine(strDir, "a.bin"), {0, 1, 2, 250, 251})
        File.WriteAllText(Path.Combine(strDir, "sub", "b.txt"), "Hallo Welt")
        Return strDir
    End Function

    ''' <summary>
    ''' Controls are reached through the form's non-public properties by name; with a wrong name
    ''' GetProperty returns Nothing and the GetValue call throws.
    ''' </summary>
    Private Shared Function Ctl(Of T)(frm As Form, strName As String) As T
        Return CType(frm.GetType().GetProperty(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), T)
    End Function

    ''' <summary>
    ''' Fills the list as the user would, then runs the form's private DoBoth on whatever the list
    ''' now holds.
    ''' </summary>
    Private Shared Sub Process(frm As PrireDor.frmCrypt, ParamArray items As String())
        Dim lvw = Ctl(Of ListView)(frm, "lvwDateien")
        For Each item In items
            lvw.Items.Add(item)
        Next
        GetType(PrireDor.frmCrypt).GetMethod("DoBoth", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
    End Sub

    <Fact>
    Public Sub DoBoth_EncryptsFilesAndFoldersAndDecryptsThemBack()
        Dim strDir = NewFolder()
        ' The asserts below show that boolDelete makes processing remove each source file;
        ' boolError is shared state and is reset before each run.
        clsCrypt.boolDelete = True
        clsCrypt.boolError = False
        Using frm As New PrireDor.frmCrypt
            Process(frm, Path.Combine(strDir, "a.bin"), Path.Combine(strDir, "sub"))
            ' After the first run only encrypted files are left, so the folder was walked
            ' recursively and both originals were deleted.
            Assert.Equal({"a.bin.cyneren", "b.txt.cyneren"}, Directory.GetFiles(strDir, "*", SearchOption.AllDirectories).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Assert.NotEqual("Hallo Welt", File.ReadAllText(Path.Combine(strDir, "sub", "b.txt.cyneren")))

            ' The files now carry the encryption suffix, so passing the top folder to the same
            ' DoBoth turns them back into the originals.
            Process(frm, strDir)
            Assert.Equal(New Byte() {0, 1, 2, 250, 251}, File.ReadAllBytes(Path.Combine(strDir, "a.bin")))
            Assert.Equal("Hallo Welt", File.ReadAllText(Path.Combine(strDir, "sub", "b.txt")))
            ' Two files in total means no encrypted copy was left beside the restored originals.
            Assert.Equal(2, Directory.GetFiles(strDir, "*", SearchOption.AllDirectories).Length)
            Assert.False(clsCrypt.boolError)
        End Using
    End Sub

    <Fact>
    Public Sub DoBoth_EncryptsAFileInAFolderNamedAfterTheExtension()
        ' The folder's name contains the encryption suffix, but it must still be walked and its
        ' file encrypted rather than taken for an encrypted file.
        Dim strDir = Path.Combine(NewFolder(), "www.cyneren.de")
        Directory.CreateDirectory(strDir)
        File.WriteAllText(Path.Combine(strDir, "c.txt"), "Hallo")
        clsCrypt.boolDelete = True
        clsCrypt.boolError = False
        Using frm As New PrireDor.frmCrypt
            Process(frm, strDir)
            Assert.Equal({"c.txt.cyneren"}, Directory.GetFiles(strDir).Select(Function(f) Path.GetFileName(f)))
            Assert.False(clsCrypt.boolError)
        End Using
    End Sub

    <Fact>
    Public Sub DoBoth_DamagedFile_SetsErrorAndKeepsIt()
        Dim strDir = NewFolder()
        Dim strBad = Path.Combine(strDir, "kaputt.txt.cyneren")
        ' New Byte(20) gives 21 zero bytes carrying the suffix: a file that cannot be decrypted.
        File.WriteAllBytes(strBad, New Byte(20) {})
        clsCrypt.boolDelete = True
        clsCrypt.boolError = False
        Using frm As New PrireDor.frmCrypt
            Process(frm, strBad)
            Assert.True(clsCrypt.boolError)
            Assert.True(File.Exists(strBad))
            Assert.False(File.Exists(Path.Combine(strDir, "kaputt.txt")))
            ' On failure the source stays, no output file is written, and the form's left info
            ' label reads "Fehler!".
            Assert.Equal("Fehler!", Ctl(Of Label)(frm, "LabelInfoLeft").Text)
        End Using
        ' boolError is shared between tests, so it is cleared again for whatever test runs next.
        clsCrypt.boolError = False
    End Sub

    <Fact>
    Public Sub CommandLine_ProcessesListedPathsKeepsSourcesAndExits0()
        Dim strDir = NewFolder()
        Dim strExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PrireDor.exe")
        ' Runs the built executable as its own process with one quoted argument, started through
        ' "mono" when running under Mono; a run that takes over 60 seconds is killed.
        Dim Run = Function(strArgs As String) As Integer
                      Dim psi As New ProcessStartInfo(strExe, """" & strArgs & """") With {.UseShellExecute = False}
                      If Type.GetType("Mono.Runtime") IsNot Nothing Then psi = New ProcessStartInfo("mono", """" & strExe & """ """ & strArgs & """") With {.UseShellExecute = False}
                      Using p = Diagnostics.Process.Start(psi)
                          If Not p.WaitForExit(60000) Then p.Kill() : p.WaitForExit()
                          Return p.ExitCode
                      End Using
                  End Function

        ' Mode 1 is given two ";"-separated paths, a file and a folder; the source a.bin is kept,
        ' and the folder's text file gets an encrypted copy beside it.
        Assert.Equal(0, Run("1;" & Path.Combine(strDir, "a.bin") & ";" & Path.Combine(strDir, "sub")))
        Assert.True(File.Exists(Path.Combine(strDir, "a.bin")))
        Assert.True(File.Exists(Path.Combine(strDir, "sub", "b.txt.cyneren")))

        ' The original is removed so that the second run has to recreate it from the encrypted
        ' copy.
        File.Delete(Path.Combine(strDir, "sub", "b.txt"))
        Assert.Equal(0, Run("1;" & Path.Combine(strDir, "sub", "b.txt.cyneren")))
        Assert.Equal("Hallo Welt", File.ReadAllText(Path.Combine(strDir, "sub", "b.txt")))
    End Sub
End Class
