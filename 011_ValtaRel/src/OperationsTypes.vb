' Enumerations and small types that the operations screens use and nobody defined.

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

''' <summary>
''' Hint codes of the planning grid: the number after the last "|" of a cell value (Planen_Grid).
''' -1 and -2 (birthday, jubilee) are set by the grid itself.
''' </summary>
Public Class clsEnums
    Public Enum HinweisID As Integer
        WarningMissingWorkTimeContingent = 1
        WarningOvershootOfTheTimeAccount = 2
        WarningMissingWorkingHours = 3
        SickLaw = 4
        PublicHolidayService = 5
    End Enum
End Class

''' <summary>DBObjectIDs of the planning modules (121: Arbeitszeiten, as MI_OpenArbeitszeiten opens it).</summary>
Public Enum eObjectIDs As Long
    Arbeitszeiten = 121
End Enum

''' <summary>Columns of a planning grid row: the personnel number comes first.</summary>
Public Enum ePsColums As Integer
    PersNr = 0
End Enum

''' <summary>Positions in a UC_PlanerGrid.DicBuchungen entry (8 Beschreibung, 9 Beschreibung2).</summary>
Public Enum eAZBuchungDic As Integer
    Fehlermeldung = 8
    Fehlermeldung_Detail = 9
End Enum

''' <summary>Page types of clsMainPagePropertys: the page's DBObjectID (121: Arbeitszeiten).</summary>
Public Enum Page_TypeEnum As Long
    PT_Arbeitszeiten = 121
End Enum

''' <summary>DBObjectIDs passed to MakeFunction (87: own notes, as the other pages call it).</summary>
Public Enum Function_Enum As Long
    FU_OwnNote = 87
End Enum

Public Enum enuCustomFunctions As Long
    OwnNotes = 87
End Enum

''' <summary>
''' DBObjectIDs of pages without a fixed number in the code (PWC: MainPage_PWC; its tblDBObject row
''' in Base.db carries the same ID).
''' </summary>
Public Class Enumeratoren
    Public Enum dinobTable As Long
        PWC = 96
    End Enum
End Class
