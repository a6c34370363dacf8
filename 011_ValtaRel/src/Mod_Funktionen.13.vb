Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Module Mod_Funktionen

    Partial Friend NotInheritable Class gq

        Public cmr As CultureInfo
        Public cms As CultureInfo

        Friend Function cmt(m As Match) As String
            Dim dateString = m.Value.Trim().Trim("#"c)

            Dim d As DateTime
            ' cmr is tried first, so its day/month order decides ambiguous literals.
            If DateTime.TryParse(dateString, cmr, System.Globalization.DateTimeStyles.None, d) OrElse
               DateTime.TryParse(dateString, cms, System.Globalization.DateTimeStyles.None, d) Then

                ' A time of exactly midnight counts as unset, so "#01.02.2024 00:00#" becomes
                ' "#02/01/2024#".
                Dim dateFormatString = If(d.TimeOfDay.TotalSeconds > 0, "MM/dd/yyyy HH:mm:ss", "MM/dd/yyyy")
                ' Slashes in the format string become the date separator of cms.
                Return "#" & d.ToString(dateFormatString, cms) & "#"
            Else
                Return m.Value
            End If
        End Function

    End Class

End Module
