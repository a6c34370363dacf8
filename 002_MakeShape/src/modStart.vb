Module modStart
    Public strBackendPfad As String

    ''' <summary>
    ''' GalriTix und ValtaRel schreiben "ShapeExport" in den Programmordner und starten MakeShape.exe ohne Argumente.
    ''' </summary>
    Sub Main()
        strBackendPfad = ReadBackendPfad(Application.StartupPath)
        If ReadAllFromShapeExport(Application.StartupPath & "\ShapeExport") Then CreateShapes()
    End Sub

    ''' <summary>
    ''' backendpfad= aus der ini, gesucht wie in cyneren.base ReadIni: Config.ini im Programmordner, sonst
    ''' cyneren.ini, tb.ini, mk.ini, sk.ini im Programmordner und bis zu zwei Ordnern darüber. Die erste gefundene ini gilt.
    ''' </summary>
    Private Function ReadBackendPfad(ByVal strOrdner As String) As String
        Dim lstIni As New List(Of String) From {System.IO.Path.Combine(strOrdner, "Config.ini")}
        For Each strName In {"cyneren.ini", "tb.ini", "mk.ini", "sk.ini"}
            Dim strDir As String = strOrdner
            For i = 0 To 2
                If String.IsNullOrEmpty(strDir) Then Exit For
                lstIni.Add(System.IO.Path.Combine(strDir, strName))
                strDir = System.IO.Path.GetDirectoryName(strDir)
            Next
        Next
        For Each strIni In lstIni
            If System.IO.File.Exists(strIni) Then
                For Each strLine In System.IO.File.ReadAllLines(strIni)
                    Dim strClear As String = Replace(Replace(Replace(strLine, " =", "="), "= ", "="), "backend-pfad", "backendpfad", , , CompareMethod.Text)
                    If strClear.StartsWith("backendpfad=", StringComparison.OrdinalIgnoreCase) Then Return strClear.Substring(12)
                Next
                Return ""
            End If
        Next
        Return ""
    End Function
End Module
