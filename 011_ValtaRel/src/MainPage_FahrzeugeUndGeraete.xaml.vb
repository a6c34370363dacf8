Imports System.Data.SqlClient
Imports System
Imports Syncfusion.Data.Extensions
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows.Controls
Imports ValtaRel.ClsTreeView

Partial Public Class MainPage_FahrzeugeUndGeraete
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector


End Class
