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
    Friend WithEvents btnAddAnsprechpartner As System.Windows.Controls.Button
    Friend WithEvents UC_Search_Ansprechpartner As UC_TextboxSearch
    Friend WithEvents UC_NoData As UC_ElementNotAssigned
    Friend WithEvents mti_Aufträge As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents mti_Rechnungen As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents UC_Search_Rechnungen As UC_TextboxSearch
    Friend WithEvents SP_Rechnungen As System.Windows.Controls.VirtualizingStackPanel
    Friend WithEvents UC_NoData_Rechnungen As UC_ElementNotAssigned
    Friend WithEvents mti_Lieferanschriften As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents btnAddLieferanschriften As System.Windows.Controls.Button
    Friend WithEvents UC_Search_Lieferanschriften As UC_TextboxSearch
    Friend WithEvents SP_Lieferanschriften As System.Windows.Controls.VirtualizingStackPanel
    Friend WithEvents UC_NoData_Lieferanschriften As UC_ElementNotAssigned
    Friend WithEvents mti_Karte As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents mti_Media As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents mti_Analyse As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents TeBlo_Statistik_Buchungsstunden As System.Windows.Controls.TextBlock
    Friend WithEvents Chart_Analyse As UC_Statistik
    Friend WithEvents GrSplit_Horizontal As System.Windows.Controls.GridSplitter
    Friend WithEvents GrSplit_Vertical As System.Windows.Controls.GridSplitter
    Friend WithEvents brdLoadData As System.Windows.Controls.Border
    Friend WithEvents TeBloLoadData As System.Windows.Controls.TextBlock
    Friend WithEvents brdDeletePanel As System.Windows.Controls.Border

#End Region

End Class
