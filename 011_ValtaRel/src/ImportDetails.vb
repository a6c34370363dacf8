''' <summary>
''' Plain data holder with public fields for an error flag and message, an invoice XML ID, a set of
''' Lieferant contact and bank fields, a file path and an imported flag.
''' </summary>
Class ImportDetails
    Public Err As Boolean
    Public Message As String
    Public InvoiceXmlID As Long
    Public LieferantID As Long
    Public LieferantName As String
    Public LieferantStreet As String
    Public LieferantZipCode As String
    Public LieferantEmail As String
    Public LieferantCity As String
    Public LieferantPhone As String
    Public LieferantKontoinhaber As String
    Public LieferantIBAN As String
    Public LieferantBIC As String
    Public Path As String
    Public IsImported As Boolean

    ' Parameterloser Konstruktor
    Public Sub New()
    End Sub
End Class
