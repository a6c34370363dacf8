' Reads a position either from an NMEA GPS receiver on a serial port or from the system location
' sensor, and converts latitude and longitude to UTM zone 32 coordinates. The last fix is kept in
' shared fields of GPS. GetGPS is the entry point. With the port name "SENSOR" it hands off to
' GetGPSFromLocationSensor, which creates a ClsGeoWatcher on first use whose GetSensorLocation
' writes straight into the GPS shared fields. Otherwise it configures and opens the single shared
' SerialPort, polls it for a GGA sentence and parses that into the same fields, and either way the
' caller gets those fields back as an ArrayList. Wgs84ToUtm32 stands apart and keeps no state.
Imports System.IO.Ports

'#### Version 1.1   08.04.2020 ####

Public Class GPS

    ''' <summary>
    ''' Projected metre coordinates returned by Wgs84ToUtm32.
    ''' </summary>
    Public Structure UTMCoord
        Public Easting As Double
        Public Northing As Double
    End Structure

    Private Enum geoPositionPermission As Integer
        Unknown = 0
        Granted = 1
        Denied = 2
    End Enum

#Region "Public Variables"

    'in Latitude und Longitude werden von GPS die Volkarten Koordinaten 
    'der Schule übergeben (Erkundungstouren auf Schulgelände begrenzen)'

    Public Shared dblLatitude As Double
    Public Shared dblLongitude As Double
    ''' <summary>
    ''' Satellite count from the last GGA sentence; in sensor mode it is only 1 or 0, marking
    ''' whether both coordinates are positive.
    ''' </summary>
    Private Shared byteSatellites As Byte
    Public Shared lngAltitude As Long
    ''' <summary>
    ''' Quality score from 0 to 100 derived from HDOP in GetGPS; the sensor path does not update it.
    ''' </summary>
    Private Shared byteAccuracy As Byte
    ''' <summary>
    ''' Holds the ClsGeoWatcher once created; it is typed Object, so its method is called
    ''' late-bound.
    ''' </summary>
    Private Shared geoInstanze As Object

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' One port shared by all calls; its settings change only when they differ, and it stays open
    ''' between calls when ClosePort is False.
    ''' </summary>
    Private Shared SerialPort As New SerialPort

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Transverse Mercator series with the central meridian fixed at 9°E, scale 0.9996 and false
    ''' easting 500000 m, so every point is projected into zone 32 whatever its longitude.
    ''' </summary>
    Public Shared Function Wgs84ToUtm32(latDeg As Double, lonDeg As Double, Optional useEtrs89 As Boolean = False) As UTMCoord
        Dim radius As Double
        Dim flattening As Double

        ' Both options share the semi-major axis; only the inverse flattening differs, GRS80 for
        ' ETRS89 and WGS84 otherwise.
        If useEtrs89 Then
            radius = 6378137.0
            flattening = 298.257222101
        Else ' WGS84
            radius = 6378137.0
            flattening = 298.257223563
        End If

        ' b is the actual flattening and e the first eccentricity, from e² = f(2 − f).
        Dim b As Double = 1.0 / flattening
        Dim e As Double = Math.Sqrt(b * (2.0 - b))
        Dim e2 As Double = e * e
        Dim phi As Double = latDeg * Math.PI / 180.0
        Dim lbd As Double = lonDeg * Math.PI / 180.0
        Dim lbd0 As Double = 9.0 * Math.PI / 180.0
        Dim sp As Double = Math.Sin(phi)
        Dim cp As Double = Math.Cos(phi)
        Dim tp As Double = Math.Tan(phi)
        ' v is the prime-vertical radius of curvature at phi; eta2 holds tan² phi and eps2 the
        ' second eccentricity squared times cos² phi.
        Dim v As Double = radius / Math.Sqrt(1.0 - e2 * sp * sp)
        Dim eta2 As Double = tp * tp
        Dim eps2 As Double = e2 / (1.0 - e2) * cp * cp
        ' Longitude offset from the central meridian scaled by cos phi, the variable the easting
        ' and northing series expand in.
        Dim dlbd As Double = cp * (lbd - lbd0)

        ' Meridian arc length from the equator to phi.
        Dim m As Double = radius * ( _
            (1.0 - e2 / 4.0 - 3.0 * e2 ^ 2 / 64.0 - 5.0 * e2 ^ 3 / 256.0) * phi _
            - (3.0 * e2 / 8.0 + 3.0 * e2 ^ 2 / 32.0 + 45.0 * e2 ^ 3 / 1024.0) * Math.Sin(2.0 * phi) _
            + (15.0 * e2 ^ 2 / 256.0 + 45.0 * e2 ^ 3 / 1024.0) * Math.Sin(4.0 * phi) _
            - 35.0 * e2 ^ 3 / 3072.0 * Math.Sin(6.0 * phi))

        Dim easting As Double = 500000.0 + 0.9996 * v * _
            (dlbd + (1.0 - eta2 + eps2) * dlbd ^ 3 / 6.0 _
            + (5.0 - 18.0 * eta2 + eta2 ^ 2 + 72.0 * eps2 - 58.0 * (e2 / (1.0 - e2))) * dlbd ^ 5 / 120.0)

        Dim northing As Double = 0.9996 * (m _
            + v * tp * (dlbd ^ 2 / 2 _
            + (5.0 - eta2 + 9.0 * eps2 + 4.0 * eps2 ^ 2) * dlbd ^ 4 / 24.0 _
            + (61.0 - 58.0 * eta2 + eta2 ^ 2 + 600.0 * eps2 - 330.0 * (e2 / (1.0 - e2))) * dlbd ^ 6 / 720.0))

        ' Southern latitudes get the 10,000,000 m false northing so northings stay positive.
        If latDeg < 0.0 Then northing += 10000000.0

        Return New UTMCoord With {.Easting = easting, .Northing = northing}
    End Function

    ''' <summary>
    ''' Returns an ArrayList of longitude, latitude, satellites, altitude, accuracy and longitude
    ''' again, so index 5 repeats index 0. Polling gives up after 51 reads with WaitInterval ms
    ''' between them, so the worst case is about 51 × WaitInterval ms.
    ''' </summary>
    Public Shared Function GetGPS(Port As String, Baudrate As Long, Optional WaitInterval As Long = 100, Optional ClosePort As Boolean = True)


        Dim serialInput As String
        Dim inputLines() As String
        Dim intSizeInput As Long = 0
        Dim sentence As String = Nothing
        Dim values() As String = Nothing
        Dim intValues As Long = 0
        Dim HDOP As Double
        Dim retarray As New ArrayList
        Dim DataOK As Boolean = False

        Try
            'GPS via internem COM-Port
            If Port = "SENSOR" Then 'remove on PC
                GetGPSFromLocationSensor()
                ' Skips the serial path entirely; accuracy keeps its previous value.
                Exit Try
            End If

            'Baudrate prüfen
            If Baudrate <> SerialPort.BaudRate Then
                ' The port is closed before any reconfiguration; the Open below applies the new
                ' settings.
                If SerialPort.IsOpen Then SerialPort.Close()
                ' A zero or negative baud rate falls back to 4800.
                If Baudrate <= 0 Then
                    Baudrate = 4800
                    SerialPort.BaudRate = CInt(Baudrate)
                Else
                    SerialPort.BaudRate = CInt(Baudrate)
                End If
            End If

            'Port prüfen 
            If SerialPort.PortName <> Port Then
                ' PortName cannot be set on an open SerialPort, hence the close first.
                If SerialPort.IsOpen Then SerialPort.Close()
                ' An empty port name falls back to COM1.
                If Len(Port) = 0 Then
                    Port = "COM1"
                    SerialPort.PortName = Port
                Else
                    SerialPort.PortName = Port
                End If
            End If

            If SerialPort.IsOpen = False Then SerialPort.Open()

            If SerialPort.IsOpen Then
                'Daten einlesen und die einzelnen Daten abtrennen 
                For i = 0 To 50
                    serialInput = SerialPort.ReadExisting
                    ' ReadExisting returns whatever is buffered, which may hold several or partial
                    ' sentences; splitting on '$' separates them, and a chunk without '$' counts
                    ' as no data.
                    inputLines = serialInput.Split("$"c)
                    intSizeInput = 0
                    If inputLines.Length > 1 Then
                        For n = 0 To inputLines.Length - 1
                            sentence = inputLines(n)
                            values = sentence.Split(","c)
                            intValues = UBound(values)
                            ' Reset for each sentence, so only a GGA sentence with a non-zero
                            ' count in field 7 triggers parsing.
                            byteSatellites = 0

                            'enthält der String die "GGA"-Info?
                            If values(0) = "GPGGA" Or values(0) = "GNGGA" Then
                                'Satelittendaten auslesen

                                If intValues >= 8 Then byteSatellites = CByte(CLng(values(7))) ' sat count
                            End If

                            'wenn Satelliten gefunden, dann weiterarbeiten
                            If byteSatellites > 0 Then

                                'check for available values

                                'latitude
                                If intValues >= 2 Then
                                    ' NMEA gives ddmm.mmmm; swapping the dot for a comma lets CDbl
                                    ' parse it under a comma-decimal culture. For example,
                                    ' 4807.038 becomes 48.07038, then 48 + 0.07038/0.6 = 48.1173
                                    ' degrees.
                                    dblLatitude = CDbl(Replace(values(2), ".", ",")) / 100.0
                                    dblLatitude = Fix(dblLatitude) + ((dblLatitude - Fix(dblLatitude)) / 0.6)
                                End If

                                'longitude                        
                                If intValues >= 4 Then
                                    dblLongitude = CDbl(Replace(values(4), ".", ",")) / 100.0
                                    dblLongitude = (Fix(dblLongitude)) + ((dblLongitude - Fix(dblLongitude)) / 0.6)
                                End If

                                'accuracy (HDOP)
                                If dblLongitude > 0 And dblLatitude > 0 Then
                                    HDOP = CDbl(Replace(values(8), ".", ","))
                                    ' HDOP 0.9 gives 100 − 9.09 = 90.9, which CByte rounds to 91;
                                    ' an HDOP above about 9.9 gives a negative value, CByte
                                    ' overflows and the Catch block zeroes all values.
                                    byteAccuracy = CByte(100 - (HDOP * 10.101))
                                Else
                                    byteAccuracy = 0
                                End If

                                'altitude
                                If intValues >= 10 AndAlso Len(values(9)) > 0 Then
                                    ' Altitude from field 9 is rounded to whole metres.
                                    lngAltitude = CLng(CDbl(Replace(values(9), ".", ",")))
                                Else
                                    lngAltitude = 0
                                End If

                                DataOK = True
                                ' This leaves only the sentence loop; the DataOK check below ends
                                ' the polling loop.
                                Exit For
                            End If
                        Next
                    Else
                        ' A chunk without '$' clears the fix; if sentences arrive but none
                        ' qualifies, latitude and longitude keep their previous values while
                        ' satellites end at 0.
                        dblLongitude = 0
                        dblLatitude = 0
                        byteAccuracy = 0
                        lngAltitude = 0
                        byteSatellites = 0
                    End If

                    'wenn die Daten erfolgreich gelesen wurden, Ende
                    If DataOK Then Exit For

                    System.Threading.Thread.Sleep(CInt(WaitInterval))
                Next
            End If

        Catch ex As Exception
            ' Any failure, whether opening, parsing or converting, closes the port and zeroes the
            ' fix, so the caller still receives a list.
            If SerialPort.IsOpen Then SerialPort.Close()
            dblLongitude = 0
            dblLatitude = 0
            byteAccuracy = 0
            lngAltitude = 0
            byteSatellites = 0
        End Try

        If ClosePort AndAlso SerialPort.IsOpen Then SerialPort.Close()

        ' Callers depend on this element order.
        retarray.Add(dblLongitude)
        retarray.Add(dblLatitude)
        retarray.Add(byteSatellites)
        retarray.Add(lngAltitude)
        retarray.Add(byteAccuracy)
        retarray.Add(dblLongitude)
        Return retarray

    End Function


#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Creates the watcher on first use and pauses 150 ms so it can start. GetSensorLocation does
    ''' not block, so an early call may leave the previous fix in place. The satellite count is then
    ''' set from whether both coordinates are positive.
    ''' </summary>
    Private Shared Sub GetGPSFromLocationSensor()


        If IsNothing(geoInstanze) Then
            'geoInstanz erstellen
            geoInstanze = New ClsGeoWatcher
            System.Threading.Thread.Sleep(150)
        End If

        'GetSensorLocation des geo.classen aufrufen und warten bis Ergebnis vorliegt
        geoInstanze.GetSensorLocation()

        If dblLatitude > 0 And dblLongitude > 0 Then
            byteSatellites = 1
        Else
            byteSatellites = 0
        End If
    End Sub

#End Region
End Class


Public Class ClsGeoWatcher
    ''' <summary>
    ''' Started in the constructor, the watcher acquires positions in the background between calls.
    ''' </summary>
    Public GeoWatcher As System.Device.Location.GeoCoordinateWatcher

    Public Sub New()
        GeoWatcher = New System.Device.Location.GeoCoordinateWatcher
        GeoWatcher.Start()
    End Sub


    Public Sub GetSensorLocation()
        ' When the watcher is not Ready, the GPS fields are left unchanged.
        If GeoWatcher.Status = System.Device.Location.GeoPositionStatus.Ready Then
            Dim lLocation As System.Device.Location.GeoCoordinate = GeoWatcher.Position.Location
            GPS.dblLatitude = lLocation.Latitude
            GPS.dblLongitude = lLocation.Longitude
            ' CLng rounds the altitude to whole metres.
            GPS.lngAltitude = CLng(lLocation.Altitude)
        End If
    End Sub
End Class
