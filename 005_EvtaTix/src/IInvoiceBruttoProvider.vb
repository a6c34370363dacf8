''' <summary>
''' Implemented by the table subreports of rptInvoice; each reports the gross sum of its invoice job.
''' </summary>
Public Interface IInvoiceBruttoProvider

    Event BruttoCalculated(brutto As Decimal)

End Interface
