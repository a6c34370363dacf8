' Dokumentenmanager (100, Betrieb menu): its grid (Base.db source 31 on vw_DragAndDrop) shows the client's media
' files, and the details of the chosen file (LoadDetails) come from the same view.
<Collection("Betrieb")>
Public Class DokumentenmanagerTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Dateien_des_Mandanten_und_ihre_Details()
        Dim c = NeuerMandant()
        Dim ID = Zeile("dbo.tblDragAndDrop", "AreaID", 2, "ClientID", c, "ID", 12, "Note", "Baum 12", "relativPath", "Baum", "FullPath", "C:\KE\Muster\Bilder\Baum\000001O.jpg",
                       "Extension", "jpg", "FileType", "Photo", "Username", "mmuster", "createDate", New Date(2026, 3, 1))
        Zeile("dbo.tblDragAndDrop", "AreaID", 2, "ClientID", c + 100, "ID", 13, "Note", "anderer Mandant")

        Dim dt = Abfrage(GridSource(31, 100))
        Assert.Equal({CLng(ID)}, dt.AsEnumerable().Select(Function(r) CLng(r("PrimaryKey"))))
        Dim d = Abfrage("SELECT Note,relativPath,Bezeichnung,Extension,FileType,FilePath,createDate,Username,isReference  FROM vw_DragAndDrop WHERE PrimaryKey=@ID and ClientID=@ClientID",
                        "@ID", ID, "@ClientID", c).Rows(0)
        Assert.Equal("Baum 12|Baum|12|C:\KE\Muster\Bilder\Baum\000001O.jpg|False", d("Note") & "|" & d("relativPath") & "|" & d("Bezeichnung") & "|" & d("FilePath") & "|" & CBool(d("isReference")))
    End Sub
End Class
