Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports Planer.SharedModules
Imports Planer.Abwesenheiten
Imports Planer.AbwesenheitImportExport
Imports Planer.Dotnetrix.Samples.VB
Imports Dotnetrix.Windows

Partial Public Class Personalplaner
    Inherits System.Windows.Forms.Form

End Class
