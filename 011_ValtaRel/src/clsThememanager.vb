' Keeps a process-wide cache of the application's theme colors, so code-behind can read them as
' typed shared properties instead of looking up resource keys each time. Most palette entries come
' as a pair: a Color value and a SolidColorBrush. Initialize fills every property from the
' resource dictionaries of the running WPF Application, using string keys that match the property
' names with one exception. Until Initialize has run, the brush and gradient properties are
' Nothing and the Color properties hold the default structure value. Initialize therefore has to
' be called once the application's resources are loaded and before any code reads these
' properties.
Imports System.Windows.Media

''' <summary>
''' Every member is Shared, so the palette is one set of values for the whole process, and every
''' caller reads the same objects after Initialize has run.
''' </summary>
Public Class clsThememanager
   ''' <summary>
   ''' The Color_ properties hold raw Color values for places that need a Color rather than a Brush,
   ''' such as gradient stops or color animations. Each one pairs with the brush property of the
   ''' same name without that prefix.
   ''' </summary>
   Public Shared Property Color_Default_Blue As System.Windows.Media.Color
   Public Shared Property Default_Blue As System.Windows.Media.SolidColorBrush
   Public Shared Property Default_Blue_Dark As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Blue_Dark As System.Windows.Media.Color
   Public Shared Property Color_Default_Blue_Light As System.Windows.Media.Color
   Public Shared Property Default_Blue_Light As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Blue_Light3 As System.Windows.Media.Color
   Public Shared Property Default_Blue_Light3 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Blue_Light4 As System.Windows.Media.Color
   Public Shared Property Default_Blue_Light4 As System.Windows.Media.SolidColorBrush
   ''' <summary>
   ''' This is the only entry with no Color partner and the only one typed as LinearGradientBrush.
   ''' The resource stored under its key must be a LinearGradientBrush, not just any Brush, or the
   ''' assignment in Initialize fails.
   ''' </summary>
   Public Shared Property Default_Blue_Gradient As System.Windows.Media.LinearGradientBrush
   Public Shared Property Color_Default_Black As System.Windows.Media.Color
   Public Shared Property Default_Black As System.Windows.Media.SolidColorBrush
   ''' <summary>
   ''' Unlike the rest of the palette, this pair and its resource keys carry no Default_ prefix, so
   ''' the lookups use White and Color_White exactly.
   ''' </summary>
   Public Shared Property Color_White As System.Windows.Media.Color
   Public Shared Property White As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_WhiteSmoke As System.Windows.Media.Color
   Public Shared Property Default_WhiteSmoke As System.Windows.Media.SolidColorBrush
   ''' <summary>
   ''' A transparent brush still takes part in WPF hit testing where a Nothing background does not,
   ''' so Default_Transparent is not interchangeable with leaving a Background unset.
   ''' </summary>
   Public Shared Property Color_Default_Transparent As System.Windows.Media.Color
   Public Shared Property Default_Transparent As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_SlateGray As System.Windows.Media.Color
   Public Shared Property Default_SlateGray As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_SlateGray_Light As System.Windows.Media.Color
   Public Shared Property Default_SlateGray_Light As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_SlateGray_Subtitle As System.Windows.Media.Color
   Public Shared Property Default_SlateGray_Subtitle As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_BorderLine_Gray As System.Windows.Media.Color
   Public Shared Property BorderLine_Gray As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_BorderLine_GrayLight As System.Windows.Media.Color
   Public Shared Property BorderLine_GrayLight As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Green As System.Windows.Media.Color
   Public Shared Property Default_Green As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Green_Light1 As System.Windows.Media.Color
   Public Shared Property Default_Green_Light1 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Green_Light2 As System.Windows.Media.Color
   Public Shared Property Default_Green_Light2 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Green_Light3 As System.Windows.Media.Color
   Public Shared Property Default_Green_Light3 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Green_Dark As System.Windows.Media.Color
   Public Shared Property Default_Green_Dark As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Red As System.Windows.Media.Color
   Public Shared Property Default_Red As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Red_Light1 As System.Windows.Media.Color
   Public Shared Property Default_Red_Light1 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Orange As System.Windows.Media.Color
   Public Shared Property Default_Orange As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Orange_Dark As System.Windows.Media.Color
   Public Shared Property Default_Orange_Dark As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Orange_Light As System.Windows.Media.Color
   Public Shared Property Default_Orange_Light As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Orange_Light1 As System.Windows.Media.Color
   Public Shared Property Default_Orange_Light1 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Brown As System.Windows.Media.Color
   Public Shared Property Default_Brown As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Brown_Light As System.Windows.Media.Color
   Public Shared Property Default_Brown_Light As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Lila As System.Windows.Media.Color
   Public Shared Property Default_Lila As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Lila_Light1 As System.Windows.Media.Color
   Public Shared Property Default_Lila_Light1 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Lila_Light2 As System.Windows.Media.Color
   Public Shared Property Default_Lila_Light2 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Rosa As System.Windows.Media.Color
   Public Shared Property Default_Rosa As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Rosa_Light2 As System.Windows.Media.Color
   Public Shared Property Default_Rosa_Light2 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Yellow As System.Windows.Media.Color
   Public Shared Property Default_Yellow As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Yellow_Dark As System.Windows.Media.Color
   Public Shared Property Default_Yellow_Dark As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Yellow_Dark2 As System.Windows.Media.Color
   Public Shared Property Default_Yellow_Dark2 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Yellow_Dark3 As System.Windows.Media.Color
   Public Shared Property Default_Yellow_Dark3 As System.Windows.Media.SolidColorBrush
   Public Shared Property Color_Default_Yellow_Light As System.Windows.Media.Color
   Public Shared Property Default_Yellow_Light As System.Windows.Media.SolidColorBrush

   ''' <summary>
   ''' Reads each entry from Application.Current by key and stores it in the matching property.
   ''' FindResource searches the application's resource dictionaries and then system resources, and
   ''' throws a ResourceReferenceKeyNotFoundException when a key is missing. Nothing here catches
   ''' that, so one missing key stops the method: the properties assigned before it keep their new
   ''' values and those after it stay unset. Application.Current is Nothing outside a running WPF
   ''' Application, so the method cannot run before that object exists. Calling it again re-reads
   ''' every key, which picks up resources replaced in the meantime.
   ''' </summary>
   Public Shared Sub Initialize()
      ' FindResource returns Object, and the value is converted implicitly to the property type.
      ' If a key holds a resource of another type, for example a Brush under a Color_ key, the
      ' conversion throws InvalidCastException at run time rather than failing at compile time.
      Color_Default_Blue = System.Windows.Application.Current.FindResource("Color_Default_Blue")
      Default_Blue = System.Windows.Application.Current.FindResource("Default_Blue")

      ' The Dark, Light and numbered suffixes only name separate resource keys. No shade is
      ' computed from the base color here, so each variant must be defined in the dictionary on
      ' its own.
      Color_Default_Blue_Dark = System.Windows.Application.Current.FindResource("Color_Default_Blue_Dark")
      Default_Blue_Dark = System.Windows.Application.Current.FindResource("Default_Blue_Dark")

      Color_Default_Blue_Light = System.Windows.Application.Current.FindResource("Color_Default_Blue_Light")
      Default_Blue_Light = System.Windows.Application.Current.FindResource("Default_Blue_Light")

      Color_Default_Blue_Light3 = System.Windows.Application.Current.FindResource("Color_Default_Blue_Light3")
      Default_Blue_Light3 = System.Windows.Application.Current.FindResource("Default_Blue_Light3")

      Color_Default_Blue_Light4 = System.Windows.Application.Current.FindResource("Color_Default_Blue_Light4")
      Default_Blue_Light4 = System.Windows.Application.Current.FindResource("Default_Blue_Light4")

      ' No Color is read for the gradient. Code that needs its colors takes them from the brush's
      ' GradientStops as defined in the resource.
      Default_Blue_Gradient = System.Windows.Application.Current.FindResource("Default_Blue_Gradient")

      Color_Default_Black = System.Windows.Application.Current.FindResource("Color_Default_Black")
      Default_Black = System.Windows.Application.Current.FindResource("Default_Black")

      Color_White = System.Windows.Application.Current.FindResource("Color_White")
      White = System.Windows.Application.Current.FindResource("White")

      Color_Default_WhiteSmoke = System.Windows.Application.Current.FindResource("Color_Default_WhiteSmoke")
      Default_WhiteSmoke = System.Windows.Application.Current.FindResource("Default_WhiteSmoke")

      Color_Default_Transparent = System.Windows.Application.Current.FindResource("Color_Default_Transparent")
      Default_Transparent = System.Windows.Application.Current.FindResource("Default_Transparent")

      Color_Default_SlateGray = System.Windows.Application.Current.FindResource("Color_Default_SlateGray")
      Default_SlateGray = System.Windows.Application.Current.FindResource("Default_SlateGray")

      Color_Default_SlateGray_Light = System.Windows.Application.Current.FindResource("Color_Default_SlateGray_Light")
      Default_SlateGray_Light = System.Windows.Application.Current.FindResource("Default_SlateGray_Light")

      Color_Default_SlateGray_Subtitle = System.Windows.Application.Current.FindResource("Color_Default_SlateGray_Subtitle")
      Default_SlateGray_Subtitle = System.Windows.Application.Current.FindResource("Default_SlateGray_Subtitle")

      Color_BorderLine_Gray = System.Windows.Application.Current.FindResource("Color_BorderLine_Gray")
      BorderLine_Gray = System.Windows.Application.Current.FindResource("BorderLine_Gray")

      Color_BorderLine_GrayLight = System.Windows.Application.Current.FindResource("Color_BorderLine_GrayLight")
      BorderLine_GrayLight = System.Windows.Application.Current.FindResource("BorderLine_GrayLight")

      Color_Default_Green = System.Windows.Application.Current.FindResource("Color_Default_Green")
      Default_Green = System.Windows.Application.Current.FindResource("Default_Green")

      Color_Default_Green_Light1 = System.Windows.Application.Current.FindResource("Color_Default_Green_Light1")
      Default_Green_Light1 = System.Windows.Application.Current.FindResource("Default_Green_Light1")

      Color_Default_Green_Light2 = System.Windows.Application.Current.FindResource("Color_Default_Green_Light2")
      Default_Green_Light2 = System.Windows.Application.Current.FindResource("Default_Green_Light2")

      Color_Default_Green_Light3 = System.Windows.Application.Current.FindResource("Color_Default_Green_Light3")
      Default_Green_Light3 = System.Windows.Application.Current.FindResource("Default_Green_Light3")

      Color_Default_Green_Dark = System.Windows.Application.Current.FindResource("Color_Default_Green_Dark")
      Default_Green_Dark = System.Windows.Application.Current.FindResource("Default_Green_Dark")

      Color_Default_Red = System.Windows.Application.Current.FindResource("Color_Default_Red")
      Default_Red = System.Windows.Application.Current.FindResource("Default_Red")

      Color_Default_Red_Light1 = System.Windows.Application.Current.FindResource("Color_Default_Red_Light1")
      Default_Red_Light1 = System.Windows.Application.Current.FindResource("Default_Red_Light1")

      Color_Default_Orange = System.Windows.Application.Current.FindResource("Color_Default_Orange")
      Default_Orange = System.Windows.Application.Current.FindResource("Default_Orange")

      ' The resource keys here are Color_Default_OrangeDark and Default_OrangeDark, with no
      ' underscore before Dark, unlike the property names. The key strings must match the
      ' dictionary, not the property names, when either side is renamed.
      Color_Default_Orange_Dark = System.Windows.Application.Current.FindResource("Color_Default_OrangeDark")
      Default_Orange_Dark = System.Windows.Application.Current.FindResource("Default_OrangeDark")

      Color_Default_Orange_Light = System.Windows.Application.Current.FindResource("Color_Default_Orange_Light")
      Default_Orange_Light = System.Windows.Application.Current.FindResource("Default_Orange_Light")

      Color_Default_Orange_Light1 = System.Windows.Application.Current.FindResource("Color_Default_Orange_Light1")
      Default_Orange_Light1 = System.Windows.Application.Current.FindResource("Default_Orange_Light1")

      Color_Default_Brown = System.Windows.Application.Current.FindResource("Color_Default_Brown")
      Default_Brown = System.Windows.Application.Current.FindResource("Default_Brown")

      Color_Default_Brown_Light = System.Windows.Application.Current.FindResource("Color_Default_Brown_Light")
      Default_Brown_Light = System.Windows.Application.Current.FindResource("Default_Brown_Light")

      Color_Default_Lila = System.Windows.Application.Current.FindResource("Color_Default_Lila")
      Default_Lila = System.Windows.Application.Current.FindResource("Default_Lila")

      Color_Default_Lila_Light1 = System.Windows.Application.Current.FindResource("Color_Default_Lila_Light1")
      Default_Lila_Light1 = System.Windows.Application.Current.FindResource("Default_Lila_Light1")

      Color_Default_Lila_Light2 = System.Windows.Application.Current.FindResource("Color_Default_Lila_Light2")
      Default_Lila_Light2 = System.Windows.Application.Current.FindResource("Default_Lila_Light2")

      Color_Default_Rosa = System.Windows.Application.Current.FindResource("Color_Default_Rosa")
      Default_Rosa = System.Windows.Application.Current.FindResource("Default_Rosa")

      Color_Default_Rosa_Light2 = System.Windows.Application.Current.FindResource("Color_Default_Rosa_Light2")
      Default_Rosa_Light2 = System.Windows.Application.Current.FindResource("Default_Rosa_Light2")

      Color_Default_Yellow = System.Windows.Application.Current.FindResource("Color_Default_Yellow")
      Default_Yellow = System.Windows.Application.Current.FindResource("Default_Yellow")

      Color_Default_Yellow_Dark = System.Windows.Application.Current.FindResource("Color_Default_Yellow_Dark")
      Default_Yellow_Dark = System.Windows.Application.Current.FindResource("Default_Yellow_Dark")

      Color_Default_Yellow_Dark2 = System.Windows.Application.Current.FindResource("Color_Default_Yellow_Dark2")
      Default_Yellow_Dark2 = System.Windows.Application.Current.FindResource("Default_Yellow_Dark2")

      Color_Default_Yellow_Dark3 = System.Windows.Application.Current.FindResource("Color_Default_Yellow_Dark3")
      Default_Yellow_Dark3 = System.Windows.Application.Current.FindResource("Default_Yellow_Dark3")

      ' This is the last pair read. A new palette entry needs a property pair above, two lookups
      ' here and matching keys in the application's resources; without the keys, Initialize throws
      ' at the new lookup.
      Color_Default_Yellow_Light = System.Windows.Application.Current.FindResource("Color_Default_Yellow_Light")
      Default_Yellow_Light = System.Windows.Application.Current.FindResource("Default_Yellow_Light")
   End Sub

End Class
