' A user control that carries only a numeric GUI item ID; the setter stores a value only when it
' differs and raises no notification.
Imports System.Windows.Controls

Public Class clsGUIItem
    Inherits UserControl

    Private UC_GUIItemID_Value As Long
    Property UC_GUIItemID As Long
        Get
            Return UC_GUIItemID_Value
        End Get
        Set(newValue As Long)
            If newValue <> UC_GUIItemID_Value Then
                UC_GUIItemID_Value = newValue
            End If
        End Set
    End Property
End Class
