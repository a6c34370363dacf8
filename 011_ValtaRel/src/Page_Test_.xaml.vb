' An empty page class that declares no members or handlers.
Imports ClosedXML.Excel
Imports Syncfusion.Windows.Shared
Imports Syncfusion.XlsIO.Implementation
Imports System.Web
Imports Syncfusion.Data.Extensions
Imports cyneren.base

Public Class page_test_

End Class
