' Closes the shared SQL connection in ModFunctions when the WPF application exits, and exposes the
' running assembly's metadata through Info.
Imports System.Reflection
Imports System.Windows
Imports System.ComponentModel
''' <summary>
''' Interaction logic for App.xaml
''' </summary>
Partial Public Class Application
    Inherits System.Windows.Application
    Private Sub Application_Exit(sender As Object, e As ExitEventArgs)
        ModFunctions.conn_SQL.Close()
    End Sub

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            ' Each read builds a fresh AssemblyInfo over the executing assembly, and nothing is
            ' cached between reads.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
