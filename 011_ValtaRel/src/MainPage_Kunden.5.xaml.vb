Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms.Integration
Imports System.Windows.Media.Animation
Imports System.Data.SQLite
Imports Syncfusion.Windows.Controls.Grid

Partial Public Class MainPage_Kunden
    Inherits System.Windows.Controls.Page

    Friend WithEvents UCTitle_Adresszusatz As UC_TextblockTitle
    Friend WithEvents SP_Private As System.Windows.Controls.StackPanel
    Friend WithEvents SP_Organisation As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' UC_Mail is typed as UC_TextboxMail, while UC_BT_Mail in the business terms block is a plain
    ''' UC_TextboxText. Code that handles both mail fields cannot rely on the same members for each.
    ''' </summary>
    Friend WithEvents UC_Mail As UC_TextboxMail
    Friend WithEvents UC_Telefon As UC_TextboxText
    Friend WithEvents UC_Fax As UC_TextboxText
    Friend WithEvents WP_Basis As System.Windows.Controls.WrapPanel
    Friend WithEvents UC_User As UC_TextboxText
    Friend WithEvents UC_Timestamp As UC_TextboxText
    Friend WithEvents UC_isDeleted As UC_TextboxText
    Friend WithEvents UC_ClientID As UC_TextboxText
    Friend WithEvents UC_Kundennummer As UC_TextboxText
    Friend WithEvents UC_FavPic2 As UC_FavoritePicture
    Friend WithEvents MTI_Details As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents Gr_Details As System.Windows.Controls.Grid
    Friend WithEvents WP_Details As System.Windows.Controls.StackPanel
    Friend WithEvents UC_Debitor As UC_TextboxText
    Friend WithEvents UC_IBAN As UC_TextboxText
    Friend WithEvents UC_BIC As UC_TextboxText
    Friend WithEvents UC_Bemerkungen As UC_TextboxTextAutosize
    Friend WithEvents MTI_Businessterms As MahApps.Metro.Controls.MetroTabItem
    Friend WithEvents Gr_Businessterms As System.Windows.Controls.Grid
    ''' <summary>
    ''' The UC_BT_ fields below hold the electronic invoicing terms and are kept apart from the
    ''' customer's own address and contact fields above.
    ''' </summary>
    Friend WithEvents SP_BTs_01 As System.Windows.Controls.StackPanel
    Friend WithEvents btnGetNameRG As System.Windows.Controls.Button
    Friend WithEvents UC_BT_Teblo_Postleitzahl As UC_TextblockTitle
    Friend WithEvents btnGetPLZ As System.Windows.Controls.Button
    Friend WithEvents UC_BT_Teblo_Stadt As UC_TextblockTitle
    Friend WithEvents btnGetStadt As System.Windows.Controls.Button
    Friend WithEvents SP_BTs_02 As System.Windows.Controls.StackPanel
    Friend WithEvents UC_BT_Teblo_StraßeUndHausnummer As UC_TextblockTitle
    Friend WithEvents UC_BT_Teblo_Mail As UC_TextblockTitle
    Friend WithEvents MI_NewMask As System.Windows.Controls.MenuItem
    Friend WithEvents MI_ResetBTFieldValue As System.Windows.Controls.MenuItem
    Friend WithEvents UC_Search As UC_TextboxSearch
    Friend WithEvents GrZusatz As System.Windows.Controls.Grid
    Friend WithEvents mti_Ansprechpartner As MahApps.Metro.Controls.MetroTabItem

#Region "Kunden"

#Region "Filter"

#End Region

#End Region

End Class
