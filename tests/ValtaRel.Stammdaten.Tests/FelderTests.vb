' The field definitions as the program loads them at its start (Mod_Fields.initializeBUColumns): every row of
' tblSQLBuColumn with no message; in the master-data pages' XAML each input field sits in a StackPanel behind its title
' (the framework's walks, SetFields_ToNew's cast, need it) and each title's column ID names one of those rows
' (XAML without field titles holds no such fields: UC_EditTableValues' placeholder, the price dialog's inputs).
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
            For Each Datei In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.xaml").Where(Function(d) IO.File.ReadAllText(d).Contains("UC_TextblockTitle"))
                For Each Eintrag In XDocument.Load(Datei).Descendants().Where(Function(e) lstUC.Contains(e.Name.LocalName))
                    Assert.True(Eintrag.Parent.Name.LocalName = "StackPanel" AndAlso Eintrag.ElementsBeforeSelf().Select(Function(e) e.Name.LocalName).SequenceEqual({"UC_TextblockTitle"}), IO.Path.GetFileName(Datei) & ": " & Eintrag.ToString)
                Next

                For Each Titel In XDocument.Load(Datei).Descendants().Where(Function(e) e.Name.LocalName = "UC_TextblockTitle" AndAlso e.Attribute("UC_ColumnID") IsNot Nothing)
                    Assert.True(DicClsMainBUColumnDetails.ContainsKey(CLng(Titel.Attribute("UC_ColumnID").Value)), IO.Path.GetFileName(Datei) & ": " & Titel.ToString)
                Next
            Next
        End Using
    End Sub
End Class
