' The release notes of the settings page (MainSettings.Backendpfad LoadReleaseNotes) from the Base.db the program ships.
Imports System.IO

Public Class VersionshinweiseTests
    <Fact>
    Public Sub Versionshinweise_aus_Base_db()
        Using lite = cyneren.base.SQLite.MakeNewSQLiteConnection(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db"), "", True),
              cmd As New SQLiteCommand("SELECT ID, Version, Notes, ReleaseDate FROM tblDBReleaseNotes
            ORDER BY Version DESC", lite),
              rd = cmd.ExecuteReader()
            Assert.Equal(4, rd.FieldCount)
        End Using
    End Sub
End Class
