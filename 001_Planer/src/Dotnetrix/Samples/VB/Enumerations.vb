Imports System

Namespace Dotnetrix.Samples.VB

#Region "Enumerations"

    ' <summary>
    ' An enumeration defining button corners. Multiple corners are supported with bitwise operations.
    ' </summary>
    <Flags()> _
    Public Enum Corners
        ' <summary>No corner</summary>
        None = 0
        ' <summary>Top left corner</summary>
        TopLeft = 1
        ' <summary>Top right corner</summary>
        TopRight = 2
        ' <summary>Bottom left corner</summary>
        BottomLeft = 4
        ' <summary>Bottom right corner</summary>
        BottomRight = 8
        ' <summary>Top left and right, bottom left and right corners</summary>
        All = 15
    End Enum

    ' <summary>
    ' An enumeration defining possible button states
    ' </summary>
    Public Enum CustomButtonState
        ' <summary>The button is not doing anything</summary>
        Normal = 1
        ' <summary>The mouse is hovering the button</summary>
        Hot = 2
        ' <summary>The left mouse button is pressed and the cursor is over the button</summary>
        Pressed = 3
        ' <summary>The button is disabled</summary>
        Disabled = 4
        ' <summary>The button is focused</summary>
        Focused = 5
    End Enum

#End Region

End Namespace
