' Defines a private record type for one menu entry: name, position, function text, icon and
' integer flags with preset defaults.
Imports DinoBase_DesktopClient
Imports DinoBase_DesktopClient.dinobase
Imports DinoBase_DesktopClient.dinobase.Base
Imports DinoBase_DesktopClient.dinobase.Base.Tables
Imports MahApps.Metro.Controls
Imports System.Net.Mail
Imports System.Windows.Threading
Imports DotSpatial.Projections
Imports MahApps.Metro.Controls.Dialogs
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Windows.Markup
Partial Public Class MainPage_Kataster
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Being private and nested, only MainPage_Kataster code can use it.
    ''' </summary>
    Private Class MenuDef
        Public Property Name As String
        Public Property Pos As Integer
        Public Property Funktion As String
        Public Property Icon As String = ""
        Public Property DBObjectID As Integer = 0
        Public Property Admin As Integer = 0
        ''' <summary>
        ''' Unset entries get Deleted, Flexi and Merkliste as 1 but Admin and DBObjectID as 0.
        ''' </summary>
        Public Property Deleted As Integer = 1
        Public Property Flexi As Integer = 1
        Public Property Merkliste As Integer = 1

    End Class

End Class
