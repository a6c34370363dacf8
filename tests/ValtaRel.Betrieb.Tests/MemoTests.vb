' Page_Memo, opened by a double-click on a memo field (objMemo: the field's text box): it shows the field's text under
' the field's title, and "Übernehmen" writes the text back into the field.
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class MemoTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    ''' <summary>After a titled field, a field with no title above it (as UC_Stunden of the working-time models): the memo
    ''' shows that field's text, and taking it over leaves the field as it was.</summary>
    <Fact>
    Public Sub Memo_eines_Feldes_ohne_Titel_zeigt_dessen_Text()
        Dim p As New Page_Memo
        Dim Bemerkung As New TextBox With {.Text = "erster Vermerk"}, Titelfeld As New StackPanel
        Titelfeld.Children.Add(New UC_TextblockTitle With {.UC_Text = "Bemerkung"})
        Titelfeld.Children.Add(Eingabe(Of UC_TextboxText)(Bemerkung))
        objMemo = Bemerkung
        Rufe(p, "Page_IsVisibleChanged", p, New DependencyPropertyChangedEventArgs With {.NewValue = True})
        Assert.Equal({"Bemerkung", "erster Vermerk"}, {p.TeBloTitle.Text, Innen(p.UC_Textbox).Text})

        Dim Stunden As New TextBox With {.Text = "7,5"}, Modell As New StackPanel
        Modell.Children.Add(Eingabe(Of UC_TextboxNumbers)(New TextBox))
        Modell.Children.Add(Eingabe(Of UC_TextboxLabel)(Stunden))
        objMemo = Stunden
        Rufe(p, "Page_IsVisibleChanged", p, New DependencyPropertyChangedEventArgs With {.NewValue = True})
        Assert.Equal("7,5", Innen(p.UC_Textbox).Text)
        Rufe(p, "BtnSave_Click", Nothing, Nothing)
        Assert.Equal("7,5", Stunden.Text)
    End Sub
End Class
