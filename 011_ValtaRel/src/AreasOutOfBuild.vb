' Compile-only placeholders for what MainWindow calls and no file of the project defines (see README).
Module AreasOutOfBuild_Functions
    ' Startup steps of MainWindow.RunBackgroundStartupProceduresAsync, defined nowhere in the project.
    ' RunBackgroundStartupStep logs the exception and goes on.
    ' No file of the project shows what they do: 011 and 003 name no transfer table, field-value group or
    ' folder (the one "Transfer" folder, 012's TB_Update\Transfer\<ClientID>\, is ZalneLix's mobile-report
    ' import and named nowhere in 011), and no code checks a backup or restore at start (the
    ' only backup/restore code is the manual ClsDynamicFunctions.BackupDatabase and Page_Login.RecoverDatabase).
    Public Sub CleanOldTransfers(SQLConn As SqlClient.SqlConnection, boolSilent As Boolean)
        Throw New NotSupportedException("CleanOldTransfers")
    End Sub
    Public Sub CheckBackupRestore(strServer As String, strDatabase As String, strUser As String, strPassword As String, SQLConn As SqlClient.SqlConnection)
        Throw New NotSupportedException("CheckBackupRestore")
    End Sub
End Module
