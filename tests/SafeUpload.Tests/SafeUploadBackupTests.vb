Imports System.Reflection
Imports System.Windows.Forms

' "Backup erstellen" (BT_makeBackup) against the SQL Server stand-in: a backup folder the server cannot find gives
' SafeUpload's own message, as SQL Server refuses the backup (3201, 3013). Its message-box timer closes every other
' form, so the upload tests share its collection instead of running beside it.
<Collection("SafeUpload")>
Public Class SafeUploadBackupTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Backup_InAMissingFolder_ShowsSafeUploadsMessage()
        Dim strFehlt = Path.Combine(Path.GetTempPath(), "SafeUpload_" & Guid.NewGuid().ToString("N"), "Backup")
        Dim Meldungen As New List(Of String)
        Using frm As New Global.SafeUpload.SafeUpload
            Dim t = GetType(Global.SafeUpload.SafeUpload)
            Dim dict = CType(t.GetField("dictSettings", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), Dictionary(Of String, String))
            dict("SQLServer") = Db.Server
            dict("SQLDB") = SqlServerFixture.Database
            dict("BackupPath") = strFehlt
            ' MsgBox waits for a click: its text is kept and the box closed
            Using timer As New Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub() SafeUploadTests.MeldungenSchliessen(frm, Meldungen)
                timer.Start()
                t.GetMethod("BT_makeBackup_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {Nothing, EventArgs.Empty})
            End Using
            Assert.Equal("Fehler beim Erstellen des Backups.", CType(t.GetProperty("lblMsg", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), Label).Text)
        End Using
        Assert.Contains("Backup konnte nicht erstellt werden. Prüfen Sie die SQL Optionen.", Meldungen)
        Assert.False(Directory.Exists(strFehlt))
    End Sub
End Class
