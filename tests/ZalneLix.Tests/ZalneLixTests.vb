Imports System.Reflection

' 012's import/export code that runs without WPF: the SmartCity file format and the value formats of the text import.
Public Class ZalneLixTests

    Friend Shared Function Privat(Modul As Type, Name As String, ParamArray Args() As Object) As Object
        Return Modul.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Args)
    End Function

    <Fact>
    Public Sub SmartCity_Datei_wird_so_geschrieben_wie_der_Import_sie_liest()
        Dim strDatei = Path.Combine(Path.GetTempPath(), "ZalneLix_" & Guid.NewGuid.ToString("N") & ".xml")
        ModSmartCity.CreateXml(New Dictionary(Of String, String) From {{"SCID", "4711"}, {"Flag", "StatusChange_Order"}, {"Auftrag", "aus dem Kopf"}},
                               New Dictionary(Of String, String) From {{"Auftrag", "Ast & Laub <Weg>"}, {"PrioritätID", ""}, {"X", "12.5"}}, strDatei)

        Dim dic As Dictionary(Of String, String) = Privat(GetType(ModSmartCity), "ReadXml", strDatei)

        Assert.Equal("4711", dic("SCID"))
        Assert.Equal("StatusChange_Order", dic("Flag"))
        Assert.Equal("Ast & Laub <Weg>", dic("Auftrag"))   ' a body column wins over the header entry of the same name
        Assert.Equal("", dic("PrioritätID"))
        Assert.Equal("12.5", dic("X"))
        Assert.Equal(5, dic.Count)
        File.Delete(strDatei)
    End Sub

    <Fact>
    Public Sub Importformat_Betrag_ohne_Komma()
        Assert.Equal("123,45", SetFormat("#,00", " 12345 "))
        Assert.Equal("-0,05", SetFormat("#,00", "-5"))
        Assert.Equal("", SetFormat("dd.MM", "0101"))   ' unknown format: SaveValues reports the value as not formattable
    End Sub

End Class
