' Holds a weather forecast as a tree of plain property classes with no behaviour. WeatherData
' joins a Location and a Forecast, whose forecastday list holds Forecastday entries, each with a
' Day summary, an Astro record and a list of Hour readings. Day and Hour share the Condition type
' for their text-and-code description. Many measures are stored once per unit (c and f, kph and
' mph, mm and in, km and miles), and nothing here keeps each pair consistent.
Option Strict On

''' <summary>
''' Member names are public, lowercase and underscored as they stand, so renaming one changes every
''' caller and any mapping that matches by name.
''' </summary>
Public Class Day
    Public Property maxtemp_c() As Double
    Public Property maxtemp_f() As Double
    Public Property mintemp_c() As Double
    Public Property mintemp_f() As Double

    Public Property avgtemp_c() As Double
    Public Property avgtemp_f() As Double

    Public Property maxwind_mph() As Double
    Public Property maxwind_kph() As Double

    Public Property totalprecip_mm() As Double
    Public Property totalprecip_in() As Double
    Public Property totalsnow_cm() As Double

    Public Property avgvis_km() As Double
    Public Property avgvis_miles() As Double

    Public Property avghumidity() As Integer

    ''' <summary>
    ''' These yes/no and chance values are Integers rather than Booleans or bounded types, so no
    ''' range is enforced.
    ''' </summary>
    Public Property daily_will_it_rain() As Integer
    Public Property daily_chance_of_rain() As Integer

    Public Property daily_will_it_snow() As Integer
    Public Property daily_chance_of_snow() As Integer

    Public Property condition As Condition

    Public Property uv() As Double
End Class

Public Class Astro

    ''' <summary>
    ''' Times stay as unparsed strings, so callers must parse them before comparing or sorting.
    ''' </summary>
    Public Property sunrise() As String
    Public Property sunset() As String
    Public Property moonrise() As String
    Public Property moonset() As String
    Public Property moon_phase() As String
    Public Property moon_illumination() As Integer
    Public Property is_moon_up() As Integer
    Public Property is_sun_up() As Integer
End Class

Public Class Hour
    ''' <summary>
    ''' The epoch value and the time string are set independently, and nothing checks that they
    ''' agree.
    ''' </summary>
    Public Property time_epoch() As Long
    Public Property time() As String
    Public Property temp_c() As Double
    Public Property temp_f() As Double
    Public Property is_day() As Integer
    Public Property condition As Condition
    Public Property wind_mph() As Double
    Public Property wind_kph() As Double
    Public Property wind_degree() As Integer
    Public Property wind_dir() As String
    Public Property pressure_mb() As Double
    Public Property pressure_in() As Double
    Public Property precip_mm() As Double
    Public Property precip_in() As Double
    Public Property snow_cm() As Double
    Public Property humidity() As Integer
    Public Property cloud() As Integer
    Public Property feelslike_c() As Double
    Public Property feelslike_f() As Double
    Public Property windchill_c() As Double
    Public Property windchill_f() As Double
    Public Property heatindex_c() As Double
    Public Property heatindex_f() As Double
    Public Property dewpoint_c() As Double
    Public Property dewpoint_f() As Double
    Public Property will_it_rain() As Integer
    Public Property chance_of_rain() As Integer
    Public Property will_it_snow() As Integer
    Public Property chance_of_snow() As Integer
    Public Property vis_km() As Double
    Public Property vis_miles() As Double
    Public Property gust_mph() As Double
    Public Property gust_kph() As Double
    Public Property uv() As Double
End Class

Public Class Forecastday
    ''' <summary>
    ''' Brackets escape the Date keyword so the property can be named date.
    ''' </summary>
    Public Property [date]() As String
    Public Property date_epoch() As Long
    Public Property day() As Day
    Public Property astro() As Astro
    ''' <summary>
    ''' With no initializer this list is Nothing until assigned; the same holds for forecastday.
    ''' </summary>
    Public Property hour() As List(Of Hour)
End Class

Public Class WeatherData
    Public Property location As Location
    Public Property forecast As Forecast
End Class

Public Class Location
    Public Property name As String
    Public Property region As String
End Class

Public Class Forecast
    Public Property forecastday As List(Of Forecastday)
End Class

Public Class Condition
    Public Property text As String
    Public Property code As Integer
End Class
