' Adds to the page class a private structure that holds three Long values, three strings, two
' Boolean flags and one Byte, with no behavior of its own.
Partial Public Class MainPage_Kataster
    Inherits System.Windows.Controls.Page

    Private Structure TypeNextVisitDate
        Public lngSort As Long
        Public lngObjectKatasterID As Long
        Public lngNextVisitDays As Long
        Public strFilter As String
        Public strFieldName As String
        Public strFieldValue As String
        Public boolAnd As Boolean
        Public boolSubForm As Boolean
        Public byteFieldType As Byte
    End Structure

End Class
