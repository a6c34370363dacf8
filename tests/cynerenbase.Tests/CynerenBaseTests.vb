Imports System.IO
Imports cyneren.base

' Jobs of the library that need neither a database nor WPF.
Public Class CynerenBaseTests

    ''' <summary>
    ''' Each call returns a new empty folder under the temp path, unique by GUID.
    ''' </summary>
    Private Shared Function NeuerOrdner() As String
        Dim strOrdner = Path.Combine(Path.GetTempPath(), "cynerenbase_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strOrdner)
        Return strOrdner
    End Function

    <Fact>
    Public Sub ReadIni_liest_Config_ini_im_Programmordner()
        Dim strOrdner = NeuerOrdner()
        ' Written under the same name the library reads (strBaseDirectory & "\Config.ini").
        File.WriteAllLines(strOrdner & "\Config.ini", {"Server = SQL01\INST", "Database=Dinob", "Backend-Pfad=\\srv\Share", "ClientID=1001001", "Unbekannt=1"})

        ' Keys and values come back lowercased and trimmed around "=". "Backend-Pfad" becomes
        ' "backendpfad" with a backslash appended.
        Dim dic = ReadIni(strOrdner)

        Assert.Equal("sql01\inst", dic("server"))
        Assert.Equal("dinob", dic("database"))
        Assert.Equal("\\srv\share\", dic("backendpfad"))
        Assert.Equal("1001001", dic("clientid"))
        ' A key the library does not know is dropped instead of passed through.
        Assert.False(dic.ContainsKey("unbekannt"))
    End Sub

    <Fact>
    Public Sub Werthelfer_Nz_Datum_Backslash()
        ' Nz replaces DBNull, an empty string and Nothing with the fallback, but keeps 0.
        Assert.Equal("x", Nz(DBNull.Value, "x"))
        Assert.Equal("x", Nz("", "x"))
        Assert.Equal(0, Nz(0, "x"))
        Assert.Equal("?", cyneren.base.Nz(Nothing, "?"))

        ' The date is 5 March 2024, 14:07:09. The SQL forms are yyyyMMdd and yyyyMMdd HH:mm:ss,
        ' and the German form is dd.MM.yyyy.
        Dim dat As New Date(2024, 3, 5, 14, 7, 9)
        Assert.Equal("20240305", FormatDateToSQLDate(dat))
        Assert.Equal("20240305 14:07:09", FormatDateToSQLDateTime(dat))
        Assert.Equal("05.03.2024", FormatDateToGermanDate(dat))
        Assert.Equal("", FormatStringToSQLDate(""))
        ' The check is false when the end lies before the start, and true when start and end are
        ' equal.
        Assert.False(Date_CheckVonBis(dat, dat.AddDays(-1)))
        Assert.True(Date_CheckVonBis(dat, dat))

        ' A backslash is appended only when missing, and an empty path stays empty.
        Assert.Equal("C:\Data\", AddBackslash("C:\Data"))
        Assert.Equal("C:\Data\", AddBackslash("C:\Data\"))
        Assert.Equal("", AddBackslash(""))
    End Sub

    ''' <summary>
    ''' This stands in for a search box. Text is the search value and Tag carries the column name
    ''' before the bar.
    ''' </summary>
    Private Class Suchfeld
        Public Property Text As String
        Public Property Tag As Object
    End Class

    <Fact>
    Public Sub Zeilenfilter_findet_Namen_mit_Apostroph()
        Dim dt As New DataTable
        dt.Columns.Add("Name")
        dt.Rows.Add("O'Neil")
        dt.Rows.Add("Meier")
        ' The filter must escape the apostrophe so the expression parses and matches only the
        ' "O'Neil" row.
        Dim dv As New DataView(dt) With {.RowFilter = Search.CreateRowFilterV2(New List(Of Object) From {New Suchfeld With {.Text = "O'Neil", .Tag = "Name|Text"}})}
        Assert.Equal("O'Neil", Assert.Single(dv.Cast(Of DataRowView)).Item("Name"))
    End Sub

    <Fact>
    Public Sub Datumskuerzel_ergibt_Zeilenfilter_mit_Schraegstrichen_unter_deutscher_Kultur()
        ' The culture is restored in Finally so later tests on this thread keep their own.
        Dim kultur = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' "03.2022" yields the first to last day of March 2022. Date literals are written
            ' MM/dd/yyyy with slashes even though de-DE separates dates with dots.
            Assert.Equal("[COL] >= #03/01/2022# and [COL] <= #03/31/2022# ", Search.SearchDateSpecial("03.2022"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = kultur
        End Try
    End Sub

    <Fact>
    Public Sub Lizenzpruefung_lehnt_ohne_hinterlegten_Schluessel_ab()
        ' The typed keys are not trusted: without the machine's key in tblsFehler (here: no
        ' database at all) the check fails.
        Using conn As New SqlClient.SqlConnection("Data Source=127.0.0.1,1;Connect Timeout=1")
            ' Port 1 with a one-second timeout makes the connection fail fast, and the check then
            ' returns False rather than throwing.
            Assert.False(clsLicense.CheckLicense("1234567890", "9999999999", "00007", False, conn))
        End Using
    End Sub

    <Fact>
    Public Sub ModuleUpdater_meldet_ob_die_Module_kopiert_wurden()
        Dim strBackend = NeuerOrdner(), strFrontend = NeuerOrdner()
        ' An empty module folder gives nothing to copy.
        Directory.CreateDirectory(Path.Combine(strBackend, "FE", "Module", "ValtaRel"))
        ' Nothing to copy: success.
        Assert.True(New clsModuleUpdater().CopyUpdateModule(strBackend, strFrontend))

        Dim strModul = Path.Combine(strBackend, "FE", "Module", "EvtaTix")
        Directory.CreateDirectory(strModul)
        File.WriteAllText(Path.Combine(strModul, "EvtaTix.exe"), "x")
        ' robocopy copies it on Windows; where it is missing the result says so.
        Dim blnErgebnis = New clsModuleUpdater().CopyUpdateModule(strBackend, strFrontend)
        ' The copy lands under Frontend\Module\EvtaTix, without the FE level of the backend path.
        Assert.Equal(File.Exists(Path.Combine(strFrontend, "Module", "EvtaTix", "EvtaTix.exe")), blnErgebnis)
    End Sub

    Public Class Eingabe
        Public Property Text As String
    End Class

    <Fact>
    Public Sub DatePicker_vervollstaendigt_getippte_Ziffern()
        ' "5" is a day of the current month, and "0503" is a day and month of the current year.
        ' "050324" reads the two-digit year as 2024, "3102" (31 February) and five digits are
        ' rejected, and empty stays empty.
        Dim GetDate = Function(s As String) cyneren.base.Controls.DatePicker.GetDate(New Eingabe With {.Text = s})
        Assert.Equal(New Date(Today.Year, Today.Month, 5).ToString("dd.MM.yyyy"), GetDate("5"))
        Assert.Equal("05.03." & Today.Year, GetDate("0503"))
        Assert.Equal("05.03.2024", GetDate("050324"))
        Assert.Equal("05.03.2024", GetDate("05032024"))
        Assert.Equal("Kein Datum", GetDate("3102"))
        Assert.Equal("Kein Datum", GetDate("12345"))
        Assert.Equal("", GetDate(""))
    End Sub

    <Fact>
    Public Sub CheckBerechtigungen_braucht_beschreibbaren_Ordner()
        Dim strOrdner = NeuerOrdner()
        ' A writable folder passes and no test file is left behind. A missing folder or an empty
        ' path fails.
        Assert.True(clsCheck.CheckBerechtigungen(strOrdner))
        Assert.Empty(Directory.GetFiles(strOrdner))
        Assert.False(clsCheck.CheckBerechtigungen(Path.Combine(strOrdner, "fehlt")))
        Assert.False(clsCheck.CheckBerechtigungen(""))
    End Sub

End Class
