Imports MahApps.Metro.Controls

Partial Public Class MainPage_Kunden
    Inherits System.Windows.Controls.Page

#Region "Controls"

    ''' <summary>
    ''' Declaring these fields WithEvents lets Handles clauses elsewhere in this partial class bind
    ''' to them, and assigning a new control to a field moves those handlers to it. Renaming or
    ''' removing a field breaks any Handles clause that names it. Friend makes each control
    ''' reachable from any code in the same assembly, not only from this page.
    ''' </summary>

#End Region

End Class
