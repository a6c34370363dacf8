' Kataster, grid of all generations (UC_Flexi with FlexiStatus 3): the procedure call GetSourceForAllGenerations sends
' fills [tmptblFlexi<register>_<client>], whose name the grid source then takes in place of the register's grid
' table: one row per object and generation with that generation's control and field values.
<Collection("Betrieb")>
Public Class KatasterGenerationenTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Alle_Generationen_eines_Registers()
        Dim c = NeuerMandant()
        Dim k = Zeile("dbo.tblObjectKataster", "ObjectKatasterStandardID", 701, "ClientID", c)
        Dim f = Zeile("dbo.tblObjectServerKontrollField", "ClientID", c, "KatasterName", "Baum", "ObjectKatasterStandardID", 701, "FieldName", "Zustand")
        Dim o = Zeile("dbo.tblObject", "ObjectKatasterID", k, "externObjectID", 4711, "ActualGeneration", 2)
        For Each g In {1, 2}
            Dim kontrolle = Zeile("dbo.tblObjectKontrolle", "ObjectID", o, "Generation", g, "KontrollDatum", New Date(2024 + g, 3, 1))
            Dim detail = Zeile("dbo.tblObjectKontrollDetail", "ObjectKontrollFieldID", f, "Value", If(g = 1, "gut", "schlecht"))
            Zeile("dbo.tblObjectKontrollRelation", "ObjectKontrollID", kontrolle, "ObjectkontrollDetailID", detail)
        Next

        Dim strKataster As String = Split("Kataster-Baum", "-")(1)
        Using conn = Verbindung()
            SQL.ExecuteSQLString("EXECUTE dbo.[KatasterFlexi_GenerationsDetails]  @strKatasterName= '" & Replace(strKataster, "'", "''") & "',  @intClientID = " & lngActClientID, conn, 500, Nothing)
        End Using
        Dim strSource = Replace("SELECT * FROM [vw_FlexiBaum_" & c & "] ORDER BY Akt_Generation", "vw_Flexi" & strKataster & "_" & lngActClientID, "tmptblFlexi" & strKataster & "_" & lngActClientID)
        Dim dt = Abfrage(strSource)
        Assert.Equal({"1 gut", "2 schlecht"}, dt.AsEnumerable().Select(Function(r) r("Akt_Generation") & " " & r("ID" & f)))
        Assert.Equal(New Date(2026, 3, 1), CDate(dt.Rows(1)("Letzte_Kontrolle")))
    End Sub
End Class
