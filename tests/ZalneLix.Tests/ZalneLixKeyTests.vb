Imports System.Reflection

' 012's text import against the SQL Server stand-in: the target table's primary key as GetCachedPrimaryKeyFields
' reads it from the catalog views (sys.indexes, sys.index_columns, sys.columns); a line that repeats a key already
' taken is left out, each insert is guarded by its key.
Partial Public Class ZalneLixSqlTests

    <Fact>
    Public Sub Textimport_fuegt_je_Primaerschluessel_eine_Zeile_ein()
        Using conn = Verbindung()
            ExecuteSQLString("CREATE TABLE tblImportSchluessel (Menge decimal(18,2), Kennzeichen nvarchar(50) NOT NULL, Datum datetime NOT NULL, ClientID int, [Year] int, CONSTRAINT PK_tblImportSchluessel PRIMARY KEY (Kennzeichen, Datum));
                INSERT INTO tblSQLBuTable (BuTableID, Tablename) VALUES (91, 'tblImportSchluessel');
                INSERT INTO tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType) VALUES (911, 91, 'Kennzeichen', 3), (912, 91, 'Datum', 8), (913, 91, 'Menge', 4)", conn)
        End Using
        Dim m = GetType(ModFunktionen)
        Dim lst As IList = m.GetField("LstSchnittstellenDetails", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        lst.Clear()
        For Each t In {(911L, 1, ""), (912L, 0, "YYMMDD"), (913L, 2, "")}
            Dim d = Activator.CreateInstance(m.GetNestedType("SchnittstellenDetailDefinition", BindingFlags.NonPublic))
            d.ColumnID = t.Item1 : d.Position = t.Item2 : d.Format = t.Item3 : d.Pflichtfeld = False
            d.SuchenErsetzen = "" : d.ColumnIDVerbindungView = ""
            lst.Add(d)
        Next
        m.GetField("lngCachedSchnittstellenID", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, 78L)
        LstSaveFinal.Clear() : LstSaveErrors.Clear() : ClearDictionaries()

        For Each strZeile In {"190826;KFZ-1;1", "190826;KFZ-1;2", "190827;KFZ-1;3"}
            FillDictionarys(78, Split(strZeile, ";"), Nothing)
            SaveValues(78, "Test", Nothing)
            ClearDictionaries()
        Next

        Dim dicSchluessel As IDictionary = m.GetField("DicCachedPrimaryKeyFields", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Assert.Equal({"Kennzeichen", "Datum"}, dicSchluessel("tblImportSchluessel"))
        Assert.Equal(2, LstSaveFinal.Count)
        Using conn = Verbindung()
            For Each strSQL In LstSaveFinal.Concat(LstSaveFinal)
                ExecuteSQLString(strSQL, conn)
            Next
            Dim dt = GetValuesFromSQLDT("SELECT Kennzeichen, Datum, Menge FROM tblImportSchluessel ORDER BY Datum", conn)
            Assert.Equal({"KFZ-1|" & CStr(#8/26/2019#) & "|" & Format(1, "0.00"), "KFZ-1|" & CStr(#8/27/2019#) & "|" & Format(3, "0.00")},
                         dt.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & CStr(r(1)) & "|" & Format(r(2), "0.00")))
        End Using
    End Sub

    ' WritePendingInserts: a batch that fails is rolled back and its inserts run one by one; one that fails then is
    ' reported in LstSaveErrors (the import shows "Nicht gespeichert!" and keeps the file), the others are written.
    <Fact>
    Public Sub Textimport_meldet_eine_Zeile_die_nicht_geschrieben_wird()
        Using conn = Verbindung()
            ExecuteSQLString("CREATE TABLE tblImportPflicht (Kennzeichen nvarchar(50) NOT NULL, Menge decimal(18,2))", conn)
            LstSaveFinal.Clear() : LstSaveErrors.Clear()
            LstSaveFinal.AddRange({"INSERT INTO tblImportPflicht (Kennzeichen, Menge) VALUES ('KFZ-1', 1)", "INSERT INTO tblImportPflicht (Kennzeichen, Menge) VALUES (NULL, 2)"})
            MainWindow_Global = New MainWindow With {.brdLoading = New Anzeige, .PB_Loading = New Anzeige, .PB_Loading_Percent = New Anzeige, .PB_Title = New Anzeige}
            ZalneLixTests.Privat(GetType(ModFunktionen), "WritePendingInserts", conn)
            MainWindow_Global = Nothing
            Assert.Equal("KFZ-1", GetSingleStringFromSQL("SELECT STRING_AGG(Kennzeichen, ',') FROM tblImportPflicht", conn))
            Assert.Single(LstSaveErrors)
        End Using
    End Sub

    ' SaveValues: a value that its format cannot read (the date "19AB26" for YYMMDD) throws inside the line's loop;
    ' the line is reported (the import writes nothing and keeps the file), not queued with the fields read before it.
    <Fact>
    Public Sub Textimport_meldet_einen_Wert_den_sein_Format_nicht_liest()
        Using conn = Verbindung()
            ExecuteSQLString("CREATE TABLE tblImportFormat (Kennzeichen nvarchar(50), Datum datetime, ClientID int, [Year] int);
                INSERT INTO tblSQLBuTable (BuTableID, Tablename) VALUES (92, 'tblImportFormat');
                INSERT INTO tblSQLBuColumn (BuColumnID, BuTableID, ColumnName, ColumnType) VALUES (921, 92, 'Kennzeichen', 3), (922, 92, 'Datum', 8)", conn)
        End Using
        Dim m = GetType(ModFunktionen)
        Dim lst As IList = m.GetField("LstSchnittstellenDetails", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        lst.Clear()
        For Each t In {(921L, 0, ""), (922L, 1, "YYMMDD")}
            Dim d = Activator.CreateInstance(m.GetNestedType("SchnittstellenDetailDefinition", BindingFlags.NonPublic))
            d.ColumnID = t.Item1 : d.Position = t.Item2 : d.Format = t.Item3
            d.SuchenErsetzen = "" : d.ColumnIDVerbindungView = ""
            lst.Add(d)
        Next
        m.GetField("lngCachedSchnittstellenID", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, 79L)
        LstSaveFinal.Clear() : LstSaveErrors.Clear() : ClearDictionaries() : Meldungen.Clear()

        FillDictionarys(79, {"KFZ-1", "19AB26"}, Nothing)
        SaveValues(79, "Test", Nothing)
        ClearDictionaries()

        Assert.Single(Meldungen)
        Assert.Equal(Meldungen, LstSaveErrors)
        Assert.Empty(LstSaveFinal)
    End Sub
End Class
