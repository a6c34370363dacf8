' Every page address of the menu rows in the shipped Base.db (made from Base.sql: OpenPage/OpenChildPage of
' tblDBObject, what FillPageDictionary and SwitchLockScreen hand to the Frame) is a page the build of 011 compiles:
' a BAML entry of ValtaRel.exe's resources at the path ValtaRel.vbproj gives the page (its Link, else its file name).
Imports System.IO
Imports System.Resources
Imports System.Text.RegularExpressions

Public Class MenuAdressenTests
    <Fact>
    Public Sub Jede_Menueadresse_ist_eine_kompilierte_Seite()
        Dim exe = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ValtaRel.exe"))
        Dim seiten As New HashSet(Of String)
        Using r As New ResourceReader(exe.GetManifestResourceStream("ValtaRel.g.resources"))
            Dim e = r.GetEnumerator()
            While e.MoveNext()
                seiten.Add(Uri.UnescapeDataString(CStr(e.Key)))
            End While
        End Using

        Dim adressen As New List(Of String)
        Using conn As New SQLiteConnection("Data Source=" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Base.db") & ";Read Only=True")
            conn.Open()
            Using cmd As New SQLiteCommand("SELECT ObjectCodeDescription FROM tblDBObject WHERE ObjectCodeDescription LIKE 'Open%Page(%'", conn),
                  rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim m = Regex.Match(rd.GetString(0), "^Open(Child)?Page\([^,]*,\s*/ValtaRel;component/([^|)]+)")
                    If m.Success Then adressen.Add(m.Groups(2).Value)
                End While
            End Using
        End Using

        Assert.True(adressen.Count > 50)
        Assert.Empty(adressen.Where(Function(a) Not seiten.Contains(Path.ChangeExtension(a, ".baml").ToLowerInvariant())))
    End Sub
End Class
