' Rabatte of an order (Page_Rabatte, opened from the Auftragsmanager page): the category the page reads from the
' active page (MainPage_Auftragsmanager, compiled here), the resources of that category, a discount saved as the page
' saves it (its rows replaced), read back by the page and listed by the order page (SetRabatte).
<Collection("Betrieb")>
Public Class RabatteTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Rabatt_eines_Auftrags_speichern_und_anzeigen()
        Dim c = NeuerMandant()
        Dim lngID = Zeile("dbo.tblAuftragserinnerung", "ClientID", c, "Auftrag", "Rohrbruch")
        lngActDBObjectID = 67
        DicMainPages(67) = New MainPage_Auftragsmanager
        Dim strRabRessourceArt As String = DicMainPages(lngActDBObjectID).strRabRessourceArt
        DicMainPages.Remove(67)

        Dim Ressourcen = Abfrage("SELECT * FROM tblRabattRessourcen WHERE RabRessourceArt=@RabRessourceArt", "@RabRessourceArt", If(strRabRessourceArt, ""))
        Assert.Contains("Material", Ressourcen.AsEnumerable().Select(Function(r) CStr(r("RabRessource"))))
        Dim RabResID = Ressourcen.AsEnumerable().First(Function(r) CStr(r("RabRessource")) = "Material")("RabResID")

        ' btnSave_Click: the order's rows of the category are replaced by the entries that are not 0
        Using conn = Verbindung()
            For Each Prozent In {5, -10}
                SQL.ExecuteSQLString("DELETE FROM tblRabattZuschlag WHERE RabKategoriePK=" & lngID & " AND RabKategorie='" & Replace(strRabRessourceArt, "'", "''") & "'", conn, 0, Nothing)
                Dim dic As New Dictionary(Of String, String)
                dic.Add("RabZuschlProz", Prozent)
                dic.Add("RabKategorie", "'" & Replace(strRabRessourceArt, "'", "''") & "'")
                dic.Add("RabResID", RabResID)
                dic.Add("RabKategoriePK", lngID)
                dic.Add("VisibleInRechnung", 0)
                SQL.InsertInto("tblRabattZuschlag", dic, conn)
            Next
        End Using
        Dim Gespeichert = Abfrage("SELECT tblRabattZuschlag.VisibleInRechnung, tblRabattZuschlag.RabZuschlProz
                        FROM tblRabattZuschlag INNER JOIN tblRabattRessourcen ON tblRabattZuschlag.RabResID = tblRabattRessourcen.RabResID
                        WHERE (((tblRabattZuschlag.RabKategoriePK)=@RabKategoriePK) AND ((tblRabattRessourcen.RabRessource)=@RabRessource))", "@RabKategoriePK", lngID, "@RabRessource", "Material")
        Assert.Equal("1 -10 False", Gespeichert.Rows.Count & " " & CDbl(Gespeichert.Rows(0)("RabZuschlProz")) & " " & CBool(Gespeichert.Rows(0)("VisibleInRechnung")))
        Dim Liste = Abfrage("SELECT tblRabattRessourcen.RabRessource, tblRabattZuschlag.RabZuschlProz, tblRabattZuschlag.VisibleInRechnung
            FROM tblRabattRessourcen INNER JOIN tblRabattZuschlag ON tblRabattRessourcen.RabResID = tblRabattZuschlag.RabResID
            WHERE (((tblRabattZuschlag.RabKategoriePK)=" & lngID & ") AND ((tblRabattRessourcen.RabRessourceArt)='Auftrag'))")
        Assert.Equal("Material", Liste.Rows(0)("RabRessource"))
    End Sub
End Class
