Imports System.Data.Odbc
Imports System.Data.SqlTypes
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.OleDb

Partial Public Class MainWindow
    Inherits MetroWindow

End Class
