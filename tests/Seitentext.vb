' The SQL of a 011/003 code file as its code builds it, for the tests of WPF pages whose files do not compile here:
' read from the file (copied beside the tests), the string literal holding Anfang joined with the literals that follow
' it through "&", each expression in between replaced by the next of Werte.
Friend Module Seitentext
    Friend Function Anweisung(Datei As String, Anfang As String, ParamArray Werte() As Object) As String
        Dim s = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Datei))
        Dim i = s.LastIndexOf(""""c, s.IndexOf(Anfang)), k = 0
        Dim sb As New Text.StringBuilder
        Do
            Dim j = i + 1
            Do Until s(j) = """"c AndAlso s(j + 1) <> """"c
                If s(j) = """"c Then j += 1
                sb.Append(s(j))
                j += 1
            Loop
            Dim m = Text.RegularExpressions.Regex.Match(s.Substring(j + 1), "^\s*&[^""&]+&\s*(?="")")
            If Not m.Success Then Return sb.ToString()
            sb.Append(Werte(k))
            k += 1
            i = j + 1 + m.Length
        Loop
    End Function
End Module
