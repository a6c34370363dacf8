Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Cyneren.EXIF
Imports ValtaRel.ENUMS.Enums
Imports System.Windows
Imports DotSpatial.Data
Imports System.Data.SqlTypes
Imports Syncfusion.Windows.Tools.Controls

Partial Public Class MainPage_Prueftermine
    Inherits Page

End Class
