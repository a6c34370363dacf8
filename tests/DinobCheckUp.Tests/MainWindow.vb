' Stands in for the WPF names 004's MainWindow.xaml.vb reaches in the tested jobs (MainWindow.xaml's named fields, the
' event argument types, WPF's MsgBox shown here as text), since WPF cannot load under Mono. Names in namespace
' DinobCheckUp win over the file's imported ones. MustInherit keeps xunit from reflecting over the WPF-typed handlers.
Partial Public MustInherit Class MainWindow
    Public TeBo_Server As New Element, TeBo_Database As New Element, TeBo_Backendpfad As New Element, TeBo_Berechtigungen2 As New Element,
        TeBo_ServerPasswort As New Element, TeBo_Mailserver As New Element, TeBo_Mailuser As New Element, TeBo_MailPassword As New Element,
        TeBo_MailAbsender As New Element, TeBo_MailEmpfänger As New Element, TeBo_MailPort As New Element, chkMailSSL As New Element
    Public TeBo_Backendpfad_Result, Img_Backendpfad_Result, TeBo_Berechtigungen_Result, Img_Berechtigungen_Result, TeBo_Berechtigungen2_Result,
        Img_Berechtigungen2_Result, TeBo_VerfügbarkeitAusDB, TeBo_VerfügbarkeitAusDB_Result, Img_VerfügbarkeitAusDB_Result, TeBo_BerechtigungenAusDB,
        TeBo_BerechtigungenAusDB_Result, Img_BerechtigungenAusDB_Result, TeBo_Server_Result, Img_Server_Result, TeBo_Password_Result,
        Img_Password_Result, TeBo_Database_Result, Img_Database_Result, brd_Start, TeBlo_Start, TCMain, SP_Drives, PB_CPUAuslastung,
        PB_RAMAuslastung, Technik_PCName, Technik_Username, Technik_UserDomainName, Technik_Betriebssystem, Technik_SQLVersion, Technik_CPU,
        Technik_CPUKerne, Technik_CPUGHz, Technik_CPUAuslastung, Technik_RAM, Technik_RAMAuslastung, Technik_RAMUse, Technik_RAMNotUse As Object
    Public Function FindResource(Schluessel As Object) As Object
        Return Schluessel
    End Function
End Class

Public Class Element
    Public Text As String = "", Password As String = "", IsChecked As Boolean
End Class

Public Class MouseEventArgs
End Class
Public Class MouseButtonEventArgs
End Class
Public Class SelectionChangedEventArgs
End Class

Public Module Meldungen
    Public Meldung As String
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Meldung = CStr(Prompt)
        Return MsgBoxResult.Ok
    End Function
End Module
