' Reads one client's value for a named business term, valid on a given date, over a connection the
' caller supplies. The validity window includes both validFrom and validTo.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Public Class clsEinvoice

    Public Shared Function GetCynerenKundeBusinessTermValue(BT As String, ClientID As Long, ActDate As Date, SQLConn As SqlConnection)
        Dim strBusinessTermValue As String = ""

        Try
            ' SQL-Abfrage: Einzelwert holen
            Dim strQuery As String =
            "SELECT businessTermValue
            FROM tbl_CynerenKunde_businessTerms 
            WHERE businessterm=@BT
            AND ClientID=@ClientID
            AND validFrom <= @ValidDate
            AND validTo >= @ValidDate"

            Using cmd As New SqlCommand(strQuery, SQLConn)
                cmd.Parameters.AddWithValue("@ClientID", ClientID)
                cmd.Parameters.AddWithValue("@BT", BT)
                cmd.Parameters.AddWithValue("@ValidDate", Functions.FormatDateToSQLDate(ActDate))

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    ' With no ORDER BY, only the first row read is used when several rows match.
                    If reader.Read() Then
                        ' A NULL value makes CStr throw. Like any query error, it is shown in a
                        ' message box, and the method then returns the empty string.
                        strBusinessTermValue = CStr(reader("businessTermValue"))
                    End If
                End Using
            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return strBusinessTermValue
    End Function
End Class
