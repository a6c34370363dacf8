' The Infocenter's new-entry dialog (SubPage_Infocenter_Neu, opened by the Infocenter's btnNew) laid out from its own
' XAML with its own code and the field framework: its two mandatory titled fields hold back "Weiter" until both are
' filled; a new entry on the marked day and a change of it go into tblFieldValue ("InfoCenter").
Imports System.Windows
Imports System.Windows.Controls

<Collection("Betrieb")>
Public Class InfocenterNeuTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    Private Shared Function Innen(Feld As UserControl) As Object
        Return CType(Feld.Content, Panel).Children(0)
    End Function

    Private Shared Function Geoeffnet() As SubPage_Infocenter_Neu
        Dim d As New SubPage_Infocenter_Neu
        Rufe(d, "Page_IsVisibleChanged", d, New DependencyPropertyChangedEventArgs With {.NewValue = True})
        Return d
    End Function

    <Fact>
    Public Sub Neuer_und_geaenderter_Eintrag()
        Dim c = NeuerMandant()
        lngActDBObjectID = 76 : strActModul = "Infocenter"
        Dim info As New MainPage_Infocenter With {.ActMarkDate = #3/2/2026#}
        DicMainPages(76) = info

        info.MainPagePropertys.boolNew = True
        Dim d = Geoeffnet()
        Assert.Equal(#3/2/2026#, Innen(d.UC_Kopfdaten_Datum).SelectedDate)
        Assert.False(d.btnAddObject.IsEnabled)
        Innen(d.UC_Kopfdaten_Beschreibung).Text = "Streuer warten"
        Assert.True(d.btnAddObject.IsEnabled)
        Rufe(d, "btnAddObject_Click", Nothing, Nothing)
        Rufe(d, "btnSave_Click", Nothing, Nothing)
        Dim Eintraege = Function() Abfrage("SELECT secondFieldValue, FieldValue FROM dbo.tblFieldValue WHERE [Group] = 'InfoCenter' AND ClientID = @c", "@c", c)
        Assert.Equal({#3/2/2026#.ToShortDateString, "Streuer warten"}, Eintraege().Rows(0).ItemArray.Select(Function(v) CStr(v)))

        info.ActTermin = "Streuer warten"
        d = Geoeffnet()
        Assert.Equal("Streuer warten", Innen(d.UC_Kopfdaten_Beschreibung).Text)
        Innen(d.UC_Kopfdaten_Beschreibung).Text = "Streuer und Pflug warten"
        Rufe(d, "btnAddObject_Click", Nothing, Nothing)
        Rufe(d, "btnSave_Click", Nothing, Nothing)
        Assert.Equal({#3/2/2026#.ToShortDateString, "Streuer und Pflug warten"}, Eintraege().Rows.Cast(Of DataRow).Single().ItemArray.Select(Function(v) CStr(v)))
        Assert.Equal({"März", "März"}, info.lstMonate)
        Assert.Equal(2, lstStatusInfos.Where(Function(m) m = "Datensatz gespeichert").Count)
    End Sub
End Class
