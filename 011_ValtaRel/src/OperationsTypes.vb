' Enumerations and small types that the operations screens (issue 15) use and nobody defined.

''' <summary>
''' Passed to ShowMessageBox as DefaultButtonFocus (0 Affirmative, 1 Negative, ...): a question with
''' Yes/No puts the focus on No.
''' </summary>
Public Enum enumMessageStyle As Byte
    Affirmative = 0
    Affirmative_and_Negative = 1
End Enum

''' <summary>
''' XAML resource holding a page's source ID (SubPage_Ressourcenmanager_Tourenzuweisung binds the
''' title's Tag to lng_SourceID).
''' </summary>
Public Class room
    Public Property lng_SourceID As Long
End Class

''' <summary>
''' Passed to ShowMessageBox as DefaultButtonFocus; Green (a plain notice) keeps the focus on the
''' affirmative button.
''' </summary>
Public Enum enuMessageBoxStyleSignal As Byte
    Green = 0
End Enum
