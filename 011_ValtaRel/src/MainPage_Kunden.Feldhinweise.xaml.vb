Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms.Integration
Imports System.Windows.Media.Animation
Imports System.Data.SQLite
Imports Syncfusion.Windows.Controls.Grid

Partial Public Class MainPage_Kunden
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' UC_Mail is typed as UC_TextboxMail, while UC_BT_Mail in the business terms block is a plain
    ''' UC_TextboxText. Code that handles both mail fields cannot rely on the same members for each.
    ''' </summary>
    ''' <summary>
    ''' The UC_BT_ fields below hold the electronic invoicing terms and are kept apart from the
    ''' customer's own address and contact fields above.
    ''' </summary>

#Region "Kunden"

#Region "Filter"

#End Region

#End Region

End Class
