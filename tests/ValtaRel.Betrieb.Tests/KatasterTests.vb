' Kataster (the Betrieb menu's "Kataster-Baum"): the page finds its menu entry and register by that name and
' takes the columns of the register's grid table into the grid (CreateFlexiEinträge, MainPage_Kataster.FlexiEintraege.xaml.vb);
' its Excel template import (ModExcel.ReadKatasterExcelvorlage) makes the template's objects; its save (Save_Data) of
' pending check changes with a changed header opens the new-entry subpage for a save with findings.
Imports System.Data.SQLite
Imports System.IO

<Collection("Betrieb")>
Public Class KatasterTests
    Inherits BetriebTest

    Public Sub New(Fixture As SqlServerFixture)
        MyBase.New(Fixture)
    End Sub

    <Fact>
    Public Sub Register_des_Menues_gibt_dem_Grid_seine_Spalten()
        Dim c = NeuerMandant()
        Dim basis = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db")
        Using conn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(basis, "", True)
            Assert.Equal(1542L, SQLite.GetModulID("Kataster-Baum", conn))
        End Using
        Dim k = Zeile("dbo.tblObjectKataster", "ObjectKatasterStandardID", 700, "ClientID", c)
        Zeile("dbo.tblObjectServerKontrollField", "ClientID", c, "KatasterName", "Baum", "ObjectKatasterStandardID", 700)
        Using conn = Verbindung()
            Assert.Equal(k, Kataster.GetObjectKatasterID("Baum", c, conn))
        End Using
        ' the register's grid table as the register keeps it (one row per object)
        Abfrage("CREATE TABLE dbo.[vw_FlexiBaum_" & c & "] (ObjectID int, externObjectID bigint, Objectart nvarchar(255), deleteUserID int)")

        strActSQLiteDatabase = Path.Combine(Path.GetTempPath(), "Base" & c & ".db")
        File.Copy(basis, strActSQLiteDatabase, True)
        lngActSourceID = 700 + c
        Dim p As New MainPage_Kataster With {.strActKatasterShortName = "Baum"}
        p.CreateFlexiEinträge()

        Using conn As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True),
              cmd As New SQLiteCommand("SELECT ColumnName FROM tblFlexiColumns WHERE FlexiSourceID = @s ORDER BY OrderPosition", conn)
            cmd.Parameters.AddWithValue("@s", 700 + c)
            Dim spalten As New List(Of String)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    spalten.Add(r.GetString(0))
                End While
            End Using
            Assert.Equal({"ObjectID", "externObjectID", "Objectart", "deleteUserID"}, spalten)
        End Using
        SQLiteConnection.ClearAllPools()
        File.Delete(strActSQLiteDatabase)
    End Sub

    ''' <summary>The template import (ModExcel.ReadKatasterExcelvorlage): a template whose data rows run to the end of the
    ''' sheet, without an empty column A after them, makes one object per row.</summary>
    <Fact>
    Public Sub Excelvorlage_legt_jede_Zeile_einmal_an()
        Dim c = NeuerMandant()
        Zeile("dbo.[tbl Personaldaten]", "Pers Nr", "4711", "ClientID", c, "Year", lngActYear)
        Dim ort = Zeile("dbo.[tbl NK Abschnitte]", "ClientID", c, "Abschnitt", "K12")
        Dim k = Zeile("dbo.tblObjectKataster", "ObjectKatasterStandardID", 700, "ClientID", c)
        Dim Vorlage = Path.Combine(Path.GetTempPath(), "Vorlage" & c & ".xlsx")
        Using wb As New ClosedXML.Excel.XLWorkbook()
            Dim ws = wb.Worksheets.Add("Baum")
            ws.Cell(1, 1).Value = "Objekt"
            For z = 2 To 4
                ws.Cell(z, 11).Value = "KM"
            Next
            For z = 5 To 6
                ws.Cell(z, 1).Value = z : ws.Cell(z, 2).Value = "Linde" : ws.Cell(z, 5).Value = "Sicht" : ws.Cell(z, 6).Value = "4711" : ws.Cell(z, 7).Value = ort
            Next
            wb.SaveAs(Vorlage)
        End Using
        lngActDBObjectID = 1542
        DicMainPages(1542) = New MainPage_Kataster With {.strActKatasterShortName = "Baum", .ActObjectKatasterID = k, .ActObjectKatasterStandardID = 700, .boolUseOwnObjectID = True}
        Microsoft.Win32.OpenFileDialog.Dateien = {Vorlage}
        Rufe(New ClsDynamicContextMenu, "fctReadKatasterExcelvorlage")
        Microsoft.Win32.OpenFileDialog.Dateien = Nothing
        DicMainPages.Remove(1542)
        File.Delete(Vorlage)
        Assert.Equal({"5", "6"}, Abfrage("SELECT externObjectID FROM dbo.tblObject WHERE ObjectKatasterID = @k ORDER BY ObjectID", "@k", k).AsEnumerable().Select(Function(r) CStr(r(0))))
    End Sub

    ''' <summary>Save_Data with pending check changes and a changed header opens the new-entry subpage for a save with
    ''' the findings, not as a save without findings.</summary>
    <Fact>
    Public Sub Speichern_mit_Kopfdaten_und_Pruefaenderungen_oeffnet_Speichern_mit_Feststellung()
        Dim p As New MainPage_Kataster With {.boolChangeKopfdaten = True}
        p.DicCheckChanges.Add(11, "Wahr")
        lstLockScreens.Clear()
        p.Save_Data(Nothing, Nothing)
        Assert.Equal({"/ValtaRel;component/Module/Kataster/SubPage_Kataster_Neu.xaml"}, lstLockScreens)
        Assert.False(p.boolSaveWithoutFeststellung)
    End Sub
End Class
