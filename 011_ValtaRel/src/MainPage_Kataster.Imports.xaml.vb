#Region "Imports"
Imports System.Data.SqlClient
Imports System.IO
Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Office.CustomUI
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Mapping
Imports MahApps.Metro.Controls
Imports Org.BouncyCastle
Imports Syncfusion.XlsIO
Imports System.Windows.Markup
Imports Path = System.IO.Path

#End Region ' Imports


Partial Public Class MainPage_Kataster
    Inherits System.Windows.Controls.Page

#Region "Classes"


#End Region ' Classes

#Region "Fields"

#End Region ' Fields

End Class
