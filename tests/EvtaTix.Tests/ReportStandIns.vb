' Test-only stand-ins for what 005's report code calls to end or to ask: MsgBox keeps its text, Environment.Exit throws
' (in EvtaTix, so the reports' unqualified calls bind here rather than to System.Environment).
Public Module Meldungen
    Public ReadOnly Texte As New List(Of String)

    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Texte.Add(CStr(Prompt))
        Return MsgBoxResult.Ok
    End Function
End Module

Public Class ProgrammEnde
    Inherits Exception
    Public Sub New(code As Integer)
        MyBase.New("Environment.Exit(" & code & ")")
    End Sub
End Class

Public NotInheritable Class Environment
    Public Shared ReadOnly Property NewLine As String = System.Environment.NewLine

    Public Shared Sub [Exit](exitCode As Integer)
        Throw New ProgrammEnde(exitCode)
    End Sub
End Class
