' The field definitions as the program loads them at its start (Mod_Fields.initializeBUColumns): every row of
' tblSQLBuColumn with no message, and each field title of the master-data pages' XAML names one of them.
Imports System.Xml.Linq

Public Class FelderTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Felddefinitionen_laden()
        Using conn = Verbinden(Db)
            Meldungen.Clear()
            initializeBUColumns(conn)
            Assert.Empty(Meldungen)
            Assert.Equal(CInt(Wert("SELECT COUNT(*) FROM tblSQLBuColumn WHERE isDeleted = 0", conn)), DicClsMainBUColumnDetails.Count)
            For Each Datei In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.xaml")
                For Each Titel In XDocument.Load(Datei).Descendants().Where(Function(e) e.Name.LocalName = "UC_TextblockTitle" AndAlso e.Attribute("UC_ColumnID") IsNot Nothing)
                    Assert.True(DicClsMainBUColumnDetails.ContainsKey(CLng(Titel.Attribute("UC_ColumnID").Value)), IO.Path.GetFileName(Datei) & ": " & Titel.ToString)
                Next
            Next
        End Using
    End Sub
End Class
