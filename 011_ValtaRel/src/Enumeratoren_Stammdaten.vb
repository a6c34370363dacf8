' Enumerations the master-data screens name and nobody defines.

''' <summary>
''' View states of UC_Flexi.FlexiStatus (0 normal, 1 deactivated records, 2 watch list, 3 all
''' generations, 4 extra view). The watch list (2) filters the grid by a fixed list of IDs held in
''' memory ("[ID] in (…)"), which ModExcel leaves out of the exported filter text.
''' </summary>
Public Enum FlexiStatus As Byte
    FixedInMemory = 2
End Enum

''' <summary>Edit state of a lookup editor page (SubPage_EditMaterialgruppen).</summary>
Public Enum ControlStatus As Byte
    Ansicht = 0
    Neu = 1
    Bearbeiten = 2
End Enum

''' <summary>Tab items of a lookup editor's MATC: the list, then the add/edit form.</summary>
Public Enum ControlTabItem
    Verwaltung = 0
    EditMode = 1
End Enum

''' <summary>
''' Index of the input inside a field control's Content grid (UC_Textbox*, UC_TextboxSearch): the
''' input is the first child.
''' </summary>
Public Enum ControlObjects
    Control = 0
    TxtSearch = 0
End Enum
