' Turns a bound hex color string into a WPF brush for one-way bindings; conversion back throws.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media

Public Class StringToBrushConverter
    Implements IValueConverter
    Private _secondFieldValue As String
    Public Property secondFieldValue() As String
        Get
            Return _secondFieldValue
        End Get
        Set
            _secondFieldValue = Value
        End Set
    End Property
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Nothing or empty input skips the block and reaches the end, where a VB function without
        ' Return yields Nothing.
        If value IsNot Nothing AndAlso Len(value.ToString) <> 0 Then
            Dim colorCode As String
            colorCode = CType(value, String)
            ' If ConvertFrom rejects a malformed code such as "#GG", the exception is swallowed
            ' and the method returns Nothing.
            Try
                ' Only strings starting with "#" are parsed, e.g. "#FF0000" gives a red brush. Any
                ' other first character returns UnsetValue, so the binding falls back to its
                ' default.
                Select Case colorCode.First()
                    Case "#"c
                        Return New BrushConverter().ConvertFrom(colorCode)
                    Case Else
                        Return DependencyProperty.UnsetValue
                End Select
            Catch ex As Exception
            End Try
        End If
    End Function
End Class
