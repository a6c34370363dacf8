Imports MahApps.Metro
Imports System.Net.Mail
Imports LiveCharts
Imports System.Security.Principal
Imports System.Windows.Markup

Partial Public Class MainPage_Personaldaten
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector

    #Region "Deklarationen"

    #End Region

    ''' <summary>
    ''' These fields are filled from the XAML when the markup is connected to the page, matched by
    ''' x:Name, so renaming a field here means renaming the element in the XAML as well. They are
    ''' Nothing until InitializeComponent has run, so a constructor must not use them before that
    ''' call. Because they are declared WithEvents, assigning another object to one of them moves
    ''' its Handles handlers to the new object and detaches them from the old one.
    ''' </summary>

End Class
