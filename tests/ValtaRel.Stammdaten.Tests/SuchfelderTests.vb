' The field search of a page (Material, DBObjectID 21): its search box as PageLoadStartParameter hooks it runs
' MarkSearchFields, which marks the title panels (UC_TextblockTitle from its own XAML) whose title holds the text typed.
Public Class SuchfelderTests
    Implements IClassFixture(Of SqlServerFixture)

    Private ReadOnly Db As SqlServerFixture

    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Suche_markiert_Feldtitel()
        Using conn = Verbinden(Db)
            Wert("INSERT INTO tblMaterial (ClientID, Material) VALUES (@C, N'Kies')", conn, "@C", Mandant)
            Dim Maske = Seite(Of MainPage_Material)(conn)
            Dim Titelfeld = Function(Feld As UserControl) CType(CType(CType(Feld.Parent, StackPanel).Children(0), UC_TextblockTitle).TeBloTitle.Parent, StackPanel)
            Eingabe(Maske.UC_Search).Text = "GRUPPE"
            Assert.Same(Application.Current.FindResource("TextBoxTitleSearch_Header"), Titelfeld(Maske.UC_MatGruppID).Background)
            Assert.Null(Titelfeld(Maske.UC_Material).Background)
            Eingabe(Maske.UC_Search).Text = ""
            Assert.Null(Titelfeld(Maske.UC_MatGruppID).Background)
        End Using
    End Sub
End Class
