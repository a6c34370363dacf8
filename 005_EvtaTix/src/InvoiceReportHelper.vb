''' <summary>
''' Conversions of the column values of rptInvoice; Nothing, DBNull and unreadable values give 0 or "".
''' </summary>
Public NotInheritable Class InvoiceReportHelper

    ''' <summary>
    ''' The value's text is trimmed and parsed first, so " 42 " gives 42. Text that fails to parse
    ''' goes to Convert.ToInt64, which rounds a Double 3.7 to 4; a string "3.7" throws there, giving
    ''' 0.
    ''' </summary>
    Public Shared Function ToLong(value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Dim result As Long
        If Long.TryParse(Convert.ToString(value).Trim, result) Then Return result
        Try
            Return Convert.ToInt64(value)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same order as ToLong, for Int32. A value outside the Integer range fails both the parse and
    ''' the conversion and gives 0.
    ''' </summary>
    Public Shared Function ToInt(value As Object) As Integer
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Dim result As Integer
        If Integer.TryParse(Convert.ToString(value).Trim, result) Then Return result
        Try
            Return Convert.ToInt32(value)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Unlike the numeric helpers, any non-null value is returned as its text, unparsed.
    ''' </summary>
    Public Shared Function ToStr(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
        Return Convert.ToString(value)
    End Function

End Class
