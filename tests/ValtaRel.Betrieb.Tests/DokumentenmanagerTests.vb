' Dokumentenmanager (100, Betrieb menu): its grid (Base.db source 31 on vw_DragAndDrop) shows the client's media
' files, and the details of the chosen file (LoadDetails) come from the same view. A media file is renamed on
' Page_RenameMedia, opened from a page's media list.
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

    <Fact>
    Public Sub Umbenennen_mit_Fehleingabe_laesst_die_Seite_offen()
        Dim c = NeuerMandant()
        lngActDBObjectID = 0
        Dim ID = Zeile("dbo.tblDragAndDrop", "AreaID", 2, "ClientID", c, "ID", 12, "Note", "Baum 12")
        strNote_Rename = "C:\KE\Muster\Bilder\Baum\000001O.jpg|jpg|" & ID & "|||Baum 12"
        Rename_UCMedia_Gobal = New UC_Media
        Dim p As New Page_RenameMedia, Geschlossen = lstLockScreensClosed.Count
        Innen(p.UC_Dateiname).Text = "Baum´12"
        ' the mark UC_TextboxText shows for the forbidden ´
        Dim Fehler As New Border With {.Tag = "ToolTipError"}
        p.UC_Dateiname.Content.Children.Add(Fehler)
        Rufe(p, "BtnSave_Click", Nothing, Nothing)
        Assert.StartsWith("Plausibilisierungsfehler", lstMessages.Single())
        Assert.Equal({Geschlossen, 0}, {lstLockScreensClosed.Count, Rename_UCMedia_Gobal.intUpdates})
        Assert.Equal("Baum 12", Wert("SELECT Note FROM dbo.tblDragAndDrop WHERE PrimaryKey = @ID", "@ID", ID))

        ' corrected, the name is saved and the page closes
        p.UC_Dateiname.Content.Children.Remove(Fehler)
        Innen(p.UC_Dateiname).Text = "Baum 12a"
        Rufe(p, "BtnSave_Click", Nothing, Nothing)
        Assert.Equal({Geschlossen + 1, 1}, {lstLockScreensClosed.Count, Rename_UCMedia_Gobal.intUpdates})
        Assert.Equal("Baum 12a", Wert("SELECT Note FROM dbo.tblDragAndDrop WHERE PrimaryKey = @ID", "@ID", ID))
    End Sub
End Class
