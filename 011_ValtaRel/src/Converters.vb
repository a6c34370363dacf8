Imports System.Globalization

''' <summary>
''' Text cells of the Flexi grid with the function "CutLB": line breaks are shown as spaces.
''' </summary>
Public Class RemoveLineBreaksConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Nothing and DBNull both become an empty string, so a database null shows as a blank cell
        ' instead of failing in CStr.
        If IsNothing(value) OrElse IsDBNull(value) Then Return ""
        ' The CR LF pair is replaced first so it becomes a single space. For example, "a" CR LF
        ' "b" gives "a b", not "a  b". The later CR and LF replaces then catch lone breaks.
        Return CStr(value).Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' One-way only: Binding.DoNothing leaves the source value untouched if the target ever
        ' writes back.
        Return Binding.DoNothing
    End Function
End Class

''' <summary>
''' True shows the element, False (or no value) collapses it.
''' </summary>
Public Class BoolToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Any value that is not a Boolean collapses the element, including Nothing and DBNull.
        Return If(TypeOf value Is Boolean AndAlso CBool(value), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Hidden and Collapsed both map back to False, as does any value that is not a Visibility.
        Return TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
    End Function
End Class

''' <summary>
''' The reverse of BoolToVisibilityConverter: True collapses the element, False shows it.
''' </summary>
Public Class BoolToInvisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A missing or non-Boolean value counts as False here, so the element is shown.
        ' BoolToVisibilityConverter collapses in the same case.
        Return If(TypeOf value Is Boolean AndAlso CBool(value), Visibility.Collapsed, Visibility.Visible)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Hidden and Collapsed give True. A value that is not a Visibility gives False.
        Return TypeOf value Is Visibility AndAlso CType(value, Visibility) <> Visibility.Visible
    End Function
End Class

''' <summary>
''' A picture stored as Base64 text (e.g. a user picture) shown as an image; empty text gives none.
''' </summary>
Public Class Base64StringToImageConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Decoding lives in the shared ToImage, so the blurred variant decodes pictures the same
        ' way.
        Return ToImage(value)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

    Public Shared Function ToImage(value As Object) As BitmapSource
        ' Nothing, DBNull and empty text give no image. Text that is not valid Base64 makes
        ' FromBase64String throw a FormatException.
        If IsNothing(value) OrElse IsDBNull(value) OrElse Len(CStr(value)) = 0 Then Return Nothing
        Dim img As New BitmapImage
        img.BeginInit()
        img.StreamSource = New IO.MemoryStream(System.Convert.FromBase64String(CStr(value)))
        ' OnLoad reads the whole stream into the bitmap during EndInit, so the MemoryStream is not
        ' needed afterwards. This is required before the image is frozen.
        img.CacheOption = BitmapCacheOption.OnLoad
        img.EndInit()
        ' Freezing makes the bitmap read-only and usable from threads other than the one that
        ' built it.
        img.Freeze()
        Return img
    End Function
End Class

''' <summary>
''' As Base64StringToImageConverter, the picture drawn blurred (background use).
''' </summary>
Public Class Base64StringToImageConverter_blur
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Reuses the plain decoding. When there is no picture, nothing is returned and nothing is
        ' rendered.
        Dim src As BitmapSource = Base64StringToImageConverter.ToImage(value)
        If IsNothing(src) Then Return Nothing
        Dim img As New Image With {.Source = src, .Effect = New Effects.BlurEffect With {.Radius = 10}}
        ' The Image is not in any visual tree, so layout never runs for it. Measure and Arrange
        ' are called by hand, or Render would draw an empty bitmap. For a 200×100 picture the
        ' element is arranged in Rect(0, 0, 200, 100).
        img.Measure(New Size(src.PixelWidth, src.PixelHeight))
        img.Arrange(New Rect(0, 0, src.PixelWidth, src.PixelHeight))
        ' At 96 DPI one device-independent unit is one pixel, so the output has the same pixel
        ' size as the source. The radius-10 blur is clipped at those edges.
        Dim rtb As New RenderTargetBitmap(src.PixelWidth, src.PixelHeight, 96, 96, PixelFormats.Pbgra32)
        rtb.Render(img)
        ' Frozen so the rendered result can be shared and bound like the decoded bitmap.
        rtb.Freeze()
        Return rtb
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

''' <summary>
''' Visible gives True, any other visibility False (UC_Map).
''' </summary>
Public Class VisibilityToBool
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Only Visible gives True. Hidden, Collapsed and non-Visibility values give False.
        Return TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' False, Nothing or a non-Boolean value collapses the element; this direction never yields
        ' Hidden.
        Return If(TypeOf value Is Boolean AndAlso CBool(value), Visibility.Visible, Visibility.Collapsed)
    End Function
End Class

''' <summary>
''' Negates a Boolean both ways (UC_Map: a panel is enabled while the settings are not active).
''' </summary>
Public Class BoolNegation
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A missing or non-Boolean value is treated as False, so it converts to True.
        Return Not (TypeOf value Is Boolean AndAlso CBool(value))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Same rule as Convert, so a two-way binding flips the value in both directions.
        Return Not (TypeOf value Is Boolean AndAlso CBool(value))
    End Function
End Class

''' <summary>
''' Visible only when every bound value is True.
''' </summary>
Public Class BoolMultiVisibleConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' All returns True on an empty array, so zero bindings show the element, while a Nothing
        ' array collapses it. Any unset or non-Boolean value collapses it.
        Return If(values IsNot Nothing AndAlso values.All(Function(v) TypeOf v Is Boolean AndAlso CBool(v)), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        ' No way back: the bound sources are never updated from the target.
        Return Nothing
    End Function
End Class

''' <summary>
''' Visible when the bound value equals Constant, else collapsed.
''' </summary>
Public Class Comparer
    Implements IValueConverter

    ''' <summary>
    ''' The value to match, set in markup. It is compared as text, not by type.
    ''' </summary>
    Public Property Constant As Object

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Both sides are compared by ToString, so Integer 1 and the string "1" match. If either
        ' side is Nothing, the element collapses.
        Return If(value IsNot Nothing AndAlso Constant IsNot Nothing AndAlso value.ToString() = Constant.ToString(), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' One-way only: the source is never updated.
        Return Binding.DoNothing
    End Function
End Class
