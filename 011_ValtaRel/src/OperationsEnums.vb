' Enumerations that the operations screens (issue 15) use and nobody defined.

''' <summary>
''' Passed to ShowMessageBox as DefaultButtonFocus (0 Affirmative, 1 Negative, ...): a question with
''' Yes/No puts the focus on No.
''' </summary>
Public Enum enumMessageStyle As Byte
    Affirmative = 0
    Affirmative_and_Negative = 1
End Enum
