Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Module Mod_Funktionen

    Partial Friend NotInheritable Class DateLiteralRewriter

        Public PrimaryCulture As CultureInfo
        Public TargetCulture As CultureInfo

        Friend Function RewriteDateLiteral(m As Match) As String
            Dim dateString = m.Value.Trim().Trim("#"c)

            Dim d As DateTime
            ' PrimaryCulture is tried first, so its day/month order decides ambiguous literals.
            If DateTime.TryParse(dateString, PrimaryCulture, System.Globalization.DateTimeStyles.None, d) OrElse
               DateTime.TryParse(dateString, TargetCulture, System.Globalization.DateTimeStyles.None, d) Then

                ' A time of exactly midnight counts as unset, so "#01.02.2024 00:00#" becomes
                ' "#02/01/2024#".
                Dim dateFormatString = If(d.TimeOfDay.TotalSeconds > 0, "MM/dd/yyyy HH:mm:ss", "MM/dd/yyyy")
                ' Slashes in the format string become the date separator of TargetCulture.
                Return "#" & d.ToString(dateFormatString, TargetCulture) & "#"
            Else
                Return m.Value
            End If
        End Function

    End Class

End Module
