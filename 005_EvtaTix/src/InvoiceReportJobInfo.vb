' Carries one invoice report job's data as auto-properties with no logic; output mode and job
' status are bare integer codes.
Imports System

Public Class InvoiceReportJobInfo


    Public Property Id() As Long

    Public Property CreatedByUserId() As Long

    Public Property OutputMode() As Integer

    Public Property InvoiceNumber() As String
   
    Public Property CustomerNameSnapshot() As String

    Public Property EInvoiceXmlPath() As String

    Public Property OutputPath() As String

    Public Property JobStatus() As Integer
End Class
