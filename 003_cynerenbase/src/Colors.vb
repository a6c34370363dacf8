' Provides shared WPF brushes for a fixed palette and maps domain strings (deployment types, order
' statuses, info-center titles) to those brushes, optionally reading colors from SQL Server
' tables. Order-status colors read from the database are cached in a shared dictionary keyed by
' the status text; ResetDicAuftragsColors empties that cache, and SetDefaultAuftragscolors writes
' colors obtained through GetAuftragsColors back to each status row of a client. The lookups that
' accept a connection open it only if needed and close it again only when they opened it
' themselves. The remaining methods convert between hex strings and OLE/Access integer colors, and
' pick white or dark text for a background by its luminance.
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Data.SqlClient
Imports System.Windows.Media

''' <summary>
''' Farbklasse zur Farbzuweisung im System
''' </summary>
Public Class Colors


#Region "Colors"
    ''' <summary>
    ''' Each field holds one brush instance that every caller shares, so changing its Color or
    ''' reassigning the field affects every later lookup and every control already using it.
    ''' </summary>
    Public Shared Default_Black As SolidColorBrush = New SolidColorBrush(Color.FromRgb(64, 64, 64))

    Public Shared Default_Blue As SolidColorBrush = New SolidColorBrush(Color.FromRgb(26, 118, 199))

    Public Shared Default_DarkGray As SolidColorBrush = New SolidColorBrush(Color.FromRgb(114, 114, 114))

    Public Shared Default_Gray As SolidColorBrush = New SolidColorBrush(Color.FromRgb(142, 142, 147))

    Public Shared Default_Green As SolidColorBrush = New SolidColorBrush(Color.FromRgb(28, 176, 126))

    Public Shared Default_LightGreen As SolidColorBrush = New SolidColorBrush(Color.FromRgb(80, 203, 103))

    Public Shared Default_LightGray1 As SolidColorBrush = New SolidColorBrush(Color.FromRgb(211, 211, 211))

    Public Shared Default_LightGray2 As SolidColorBrush = New SolidColorBrush(Color.FromRgb(194, 194, 199))

    Public Shared Default_Orange As SolidColorBrush = New SolidColorBrush(Color.FromRgb(242, 142, 0))

    Public Shared Default_Red As SolidColorBrush = New SolidColorBrush(Color.FromRgb(228, 46, 73))

    Public Shared Default_LightRed As SolidColorBrush = New SolidColorBrush(Color.FromRgb(255, 76, 76))

    Public Shared Default_DarkSlateGray As SolidColorBrush = New SolidColorBrush(Color.FromRgb(47, 79, 79))

    Public Shared DefaultSlateGray As SolidColorBrush = New SolidColorBrush(Color.FromRgb(112, 128, 144))

    Public Shared Default_LightSlateGray As SolidColorBrush = New SolidColorBrush(Color.FromRgb(119, 136, 153))

    ''' <summary>
    ''' Default_White is slightly off-white (248,247,250); GetReverseColor returns the pure White
    ''' field instead.
    ''' </summary>
    Public Shared Default_White As SolidColorBrush = New SolidColorBrush(Color.FromRgb(248, 247, 250))

    Public Shared Default_Yellow As SolidColorBrush = New SolidColorBrush(Color.FromRgb(247, 166, 0))

    Public Shared White As SolidColorBrush = New SolidColorBrush(Color.FromRgb(255, 255, 255))

#End Region

#Region "Pastel-Farben"
    Public Shared Pastell_Green As SolidColorBrush = New SolidColorBrush(Color.FromRgb(175, 202, 11))

    Public Shared Pastell_Violet As SolidColorBrush = New SolidColorBrush(Color.FromRgb(149, 36, 86))

    Public Shared Pastell_Red As SolidColorBrush = New SolidColorBrush(Color.FromRgb(235, 93, 64))

    Public Shared Pastell_Blue As SolidColorBrush = New SolidColorBrush(Color.FromRgb(0, 167, 231))

    Public Shared Pastell_DarkBrow As SolidColorBrush = New SolidColorBrush(Color.FromRgb(138, 16, 2))

    Public Shared Pastell_LightOrange As SolidColorBrush = New SolidColorBrush(Color.FromRgb(249, 176, 0))

    Public Shared Pastell_Lila As SolidColorBrush = New SolidColorBrush(Color.FromRgb(49, 39, 131))

    Public Shared Pastell_Rosa As SolidColorBrush = New SolidColorBrush(Color.FromRgb(237, 110, 167))

    Public Shared Pastell_Ocean As SolidColorBrush = New SolidColorBrush(Color.FromRgb(0, 154, 147))

    Public Shared Pastell_Brown As SolidColorBrush = New SolidColorBrush(Color.FromRgb(178, 104, 33))

    Public Shared Pastell_DarkGreen As SolidColorBrush = New SolidColorBrush(Color.FromRgb(25, 118, 58))
#End Region

#Region "Telematikfarben"

    ''' <summary>
    ''' Telematik_Gray and Auftragsstatus_Unbekannt both use 115,115,115, which WPF prints as
    ''' "#FF737373" (115 = 0x73, alpha FF); SetDefaultAuftragscolors compares against that text.
    ''' </summary>
    Public Shared Telematik_Gray As SolidColorBrush = New SolidColorBrush(Color.FromRgb(115, 115, 115))

    Public Shared Telematik_Red As SolidColorBrush = New SolidColorBrush(Color.FromRgb(242, 0, 0))

    Public Shared Telematik_Green As SolidColorBrush = New SolidColorBrush(Color.FromRgb(0, 242, 0))

    Public Shared Telematik_Blue As SolidColorBrush = New SolidColorBrush(Color.FromRgb(0, 0, 242))

    Public Shared Telematik_Yellow As SolidColorBrush = New SolidColorBrush(Color.FromRgb(255, 255, 0))

    ''' <summary>
    ''' Several status and info-center brushes repeat RGB values of the default palette (for example
    ''' Abgelehnt equals Default_Red), but each is its own instance.
    ''' </summary>
    Public Shared Auftragsstatus_Abgelehnt As SolidColorBrush = New SolidColorBrush(Color.FromRgb(228, 46, 73))

    Public Shared Auftragsstatus_Angenommen As SolidColorBrush = New SolidColorBrush(Color.FromRgb(237, 110, 167))

    Public Shared Auftragsstatus_Weitergeleitet As SolidColorBrush = New SolidColorBrush(Color.FromRgb(49, 39, 131))

    Public Shared Auftragsstatus_InBearbeitung As SolidColorBrush = New SolidColorBrush(Color.FromRgb(234, 192, 0))

    Public Shared Auftragsstatus_Erledigt As SolidColorBrush = New SolidColorBrush(Color.FromRgb(28, 176, 126))

    Public Shared Auftragsstatus_Angefragt As SolidColorBrush = New SolidColorBrush(Color.FromRgb(20, 164, 249))

    Public Shared Auftragsstatus_Erfasst As SolidColorBrush = New SolidColorBrush(Color.FromRgb(178, 104, 33))

    Public Shared Auftragsstatus_Ausgeführt As SolidColorBrush = New SolidColorBrush(Color.FromRgb(129, 95, 255))

    Public Shared Auftragsstatus_InBeobachtung As SolidColorBrush = New SolidColorBrush(Color.FromRgb(173, 104, 174))

    Public Shared Auftragsstatus_ZumAbrechnen As SolidColorBrush = New SolidColorBrush(Color.FromRgb(255, 127, 39))

    Public Shared Auftragsstatus_Unbekannt As SolidColorBrush = New SolidColorBrush(Color.FromRgb(115, 115, 115))

    Public Shared Infocenter_Blue As SolidColorBrush = New SolidColorBrush(Color.FromRgb(25, 112, 189))

    Public Shared Infocenter_Red As SolidColorBrush = New SolidColorBrush(Color.FromRgb(228, 46, 73))

    Public Shared Infocenter_RedDark As SolidColorBrush = New SolidColorBrush(Color.FromRgb(171, 0, 25))

    Public Shared Infocenter_Green As SolidColorBrush = New SolidColorBrush(Color.FromRgb(28, 176, 126))

    Public Shared Infocenter_GreenDark As SolidColorBrush = New SolidColorBrush(Color.FromRgb(20, 108, 51))

    Public Shared Infocenter_BlueLight As SolidColorBrush = New SolidColorBrush(Color.FromRgb(20, 164, 249))

    Public Shared Infocenter_Yellow As SolidColorBrush = New SolidColorBrush(Color.FromRgb(247, 166, 0))

    Public Shared Infocenter_Rosa As SolidColorBrush = New SolidColorBrush(Color.FromRgb(237, 110, 167))

    Public Shared Infocenter_Rosa_Light As SolidColorBrush = New SolidColorBrush(Color.FromRgb(255, 38, 217))

    Public Shared Infocenter_Orange As SolidColorBrush = New SolidColorBrush(Color.FromRgb(242, 142, 0))

    Public Shared Infocenter_OrangeDark As SolidColorBrush = New SolidColorBrush(Color.FromRgb(242, 121, 52))

    Public Shared Infocenter_Brown As SolidColorBrush = New SolidColorBrush(Color.FromRgb(178, 104, 33))

    Public Shared Infocenter_Lila As SolidColorBrush = New SolidColorBrush(Color.FromRgb(173, 104, 174))

    Public Shared Infocenter_Lila_Light As SolidColorBrush = New SolidColorBrush(Color.FromRgb(129, 95, 255))

    Public Shared Infocenter_GreenApple As SolidColorBrush = New SolidColorBrush(Color.FromRgb(6, 196, 60))

    Public Shared Infocenter_SlateGray As SolidColorBrush = New SolidColorBrush(Color.FromRgb(112, 128, 144))

    Public Shared Infocenter_Gray As SolidColorBrush = New SolidColorBrush(Color.FromRgb(142, 142, 147))

    Public Shared Infocenter_Black As SolidColorBrush = New SolidColorBrush(Color.FromRgb(64, 64, 64))

    Public Shared Infocenter_RedLight2 As SolidColorBrush = New SolidColorBrush(Color.FromRgb(235, 93, 64))

    ''' <summary>
    ''' With a connection, the color comes from tblTeleEinsatzTypStatic, and each returned row
    ''' overwrites newBrush, so the last row wins; if the query returns no row, newBrush is never
    ''' assigned and Nothing is returned. Without a connection, a fixed mapping on the lowercased
    ''' name is used, with gray for anything unknown.
    ''' </summary>
    Public Shared Function GetTelematikColors(ByVal EinsatzArt As String, Optional ByVal SQLConn As SqlConnection = Nothing) As SolidColorBrush
        Dim newBrush As SolidColorBrush
        If Not IsNothing(SQLConn) Then
            Dim wasOpen As Boolean = True
            ' Only the state text "Closed" triggers an open; any other state is treated as already
            ' open and is left for the caller to close.
            If SQLConn.State.ToString = "Closed" Then
                wasOpen = False
                SQLConn.Open()
            End If
            Dim _SQL As String = "SELECT EinsatzTypColor
            FROM tblTeleEinsatzTypStatic
            WHERE EinsatzTyp=@EinsatzTyp"
            ' The Try starts after the open, so Finally closes the connection only when this call
            ' opened it, even if the query or the conversion throws.
            Try
            Using command As New SqlCommand(_SQL, SQLConn)
                command.Parameters.AddWithValue("@EinsatzTyp", EinsatzArt)
                Using reader As SqlDataReader = command.ExecuteReader()
                    Do While reader.Read()
                        Dim value As String = Nz(reader.GetValue(0), "")
                        If Len(value) > 0 Then
                            ' BrushConverter accepts hex strings such as "#RRGGBB" or "#AARRGGBB"
                            ' and color names; an unparsable value throws out of this method after
                            ' the connection has been restored.
                            newBrush = New BrushConverter().ConvertFrom(value)
                        Else
                            newBrush = Telematik_Gray
                        End If
                    Loop
                End Using
            End Using
            Finally
                If Not wasOpen Then SQLConn.Close()
            End Try
        Else
            ' A Nothing EinsatzArt throws here. Matching is exact after lowercasing, so "Räumen
            ' und Streuen" becomes "räumen und streuen" and yields Telematik_Blue, while extra
            ' spaces fall through to gray.
            Select Case EinsatzArt.ToLower
                Case "kontrollfahrt/leerfahrt", "winterdienstkontrolle", "streckenkontrolle", "an-/abfahrt", "wartezeit"
                    newBrush = Telematik_Gray
                Case "räumen", "randstreifen mähen", "dokumentation"
                    newBrush = Telematik_Red
                Case "streuen", "mähen"
                    newBrush = Telematik_Green
                Case "räumen und streuen", "mähkombination", "leitpfosten waschen"
                    newBrush = Telematik_Blue
                Case "kehren"
                    newBrush = Telematik_Yellow
                Case Else
                    newBrush = Telematik_Gray
            End Select

        End If
        Return newBrush
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' Parses an HTML color string and returns its OLE integer, in which red is the low byte:
    ''' "#FF0000" yields 255.
    ''' </summary>
    Public Shared Function ColorTranslator(ByVal Color As String) As Integer
        Return System.Drawing.ColorTranslator.ToOle(System.Drawing.ColorTranslator.FromHtml(Color.ToString))
    End Function

    ''' <summary>
    ''' Filled only by the database path of GetAuftragsColors; keys are the exact status text with
    ''' case-sensitive comparison, and the client ID is not part of the key, so a cached color is
    ''' returned for any client asking for the same status.
    ''' </summary>
    Public Shared DicAuftragsColors As New Dictionary(Of String, SolidColorBrush)

    ''' <summary>
    ''' Clearing forces the next GetAuftragsColors calls with a connection to read their colors from
    ''' the database again; errors during Clear are swallowed.
    ''' </summary>
    Public Shared Sub ResetDicAuftragsColors()
        Try
            DicAuftragsColors.Clear()
        Catch
            'Mach nix
        End Try
    End Sub

    ''' <summary>
    ''' Gibt eine Color für den jeweiligen Status zurück
    ''' </summary>
    Public Shared Function GetAuftragsColors(ByVal Status As String, Optional ClientID As Long = 1001001,
                                      Optional ByVal Conn_SQL As SqlClient.SqlConnection = Nothing) As SolidColorBrush
        ' The unknown-status gray is the result for an empty status, a failed open, a missing row
        ' or any read error.
        Dim SolidBrush As SolidColorBrush = Colors.Auftragsstatus_Unbekannt
        ' Len of Nothing is 0, so a Nothing status also returns gray.
        If Len(Status) = 0 Then Return SolidBrush
        Try
            ' The cache is checked before the connection, so a status cached from an earlier
            ' database read is returned even when no connection is passed.
            If DicAuftragsColors.ContainsKey(Status) Then
                SolidBrush = DicAuftragsColors(Status)
                Return SolidBrush
            End If
        Catch
        End Try
        If Not IsNothing(Conn_SQL) Then
            Dim WasOpen As Boolean = False
            ' Here WasOpen becomes True only when this call opened the connection, and Finally
            ' closes it only then; if Open fails, the gray default is returned at once.
            If Not Conn_SQL.State = ConnectionState.Open Then
                Try
                    Conn_SQL.Open()
                    WasOpen = True
                Catch
                    Return SolidBrush
                End Try
            End If
            'Farben getrennt nach Mandant laden
            Dim _SQL As String = "SELECT secondFieldValue
            FROM tblFieldValue
            WHERE [Group]=@Gruppe AND ClientID=@ClientID AND FieldValue=@Status
            ORDER BY FieldValue"
            Try
                Using command As New SqlCommand(_SQL, Conn_SQL)
                    ' ClientID is a Long but is sent as Int; a value outside the Int32 range fails
                    ' during execution and ends in the empty Catch with the gray default.
                    command.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                    command.Parameters.AddWithValue("@Gruppe", "Auftragsstatus")
                    command.Parameters.AddWithValue("@Status", Status)
                    Using reader As SqlDataReader = command.ExecuteReader()
                        Do While reader.Read()
                            ' The stored text must be a WPF color string such as "#FF1CB07E" or a
                            ' color name; a NULL or unparsable value throws inside the Try, so the
                            ' result stays at the last parsed brush or gray.
                            Dim newColor As Color = ColorConverter.ConvertFromString(reader.GetValue(0))
                            Dim newBrush As New SolidColorBrush(newColor)
                            SolidBrush = newBrush
                            ' Only the first brush read for a status is cached; later rows still
                            ' overwrite SolidBrush, so with duplicate rows the returned brush and
                            ' the cached one can differ.
                            If Not DicAuftragsColors.ContainsKey(Status) Then
                                DicAuftragsColors.Add(Status, SolidBrush)
                            End If
                        Loop
                    End Using
                End Using
            Catch
            Finally
                If WasOpen Then Conn_SQL.Close()
            End Try

            Return SolidBrush
        Else
            ' The fallback mapping works on the lowercased status; its results are not put into
            ' the cache.
            Select Case Status.ToLower
                Case "angenommen"
                    SolidBrush = Auftragsstatus_Angenommen
                Case "abgelehnt"
                    SolidBrush = Auftragsstatus_Abgelehnt
                Case "weitergeleitet"
                    SolidBrush = Auftragsstatus_Weitergeleitet
                Case "in bearbeitung"
                    SolidBrush = Auftragsstatus_InBearbeitung
                Case "erledigt"
                    SolidBrush = Auftragsstatus_Erledigt
                Case "angefragt"
                    SolidBrush = Auftragsstatus_Angefragt
                Case "erfasst"
                    SolidBrush = Auftragsstatus_Erfasst
                Case "ausgeführt"
                    SolidBrush = Auftragsstatus_Ausgeführt
                Case "zum abrechnen"
                    SolidBrush = Auftragsstatus_ZumAbrechnen
                Case "in beobachtung"
                    SolidBrush = Auftragsstatus_InBeobachtung
                Case Else
                    SolidBrush = Auftragsstatus_Unbekannt
            End Select
        End If
        Return SolidBrush
    End Function

    ''' <summary>
    ''' Reads every order-status row of the client and stores a color text in secondFieldValue
    ''' through UpdateFieldValue. GetAuftragsColors is called without a connection, so the color
    ''' comes from the cache when present, otherwise from the built-in mapping. Conn_SQL must
    ''' already be open, because this method never opens it. Any exception silently ends the loop,
    ''' leaving the remaining rows unprocessed.
    ''' </summary>
    Public Shared Sub SetDefaultAuftragscolors(ClientID As Long, Conn_SQL As SqlConnection)
        Try
            Dim _SQL As String = "SELECT FieldValueID, FieldValue, secondFieldValue
            FROM tblFieldValue
            WHERE (((tblFieldValue.ClientID)=@ClientID) AND ((tblFieldValue.[Group])=@Gruppe))"
            Using command As New SqlCommand(_SQL, Conn_SQL)
                command.Parameters.Add("@ClientID", SqlDbType.Int).Value = ClientID
                command.Parameters.AddWithValue("@Gruppe", "Auftragsstatus")
                Using reader As SqlDataReader = command.ExecuteReader()
                    Do While reader.Read()
                        ' FieldValueID 0 rows are skipped before any color is computed.
                        Dim FieldValueID As Long = reader("FieldValueID")
                        Dim FieldValue As String = Nz(reader("FieldValue"), Nothing)
                        Dim secondFieldValue As String = Nz(reader("secondFieldValue"), Nothing)
                        If FieldValueID = 0 Then Continue Do


                        ' Rows without a stored color are always filled, even with the unknown
                        ' gray; the value written is the brush text, such as "#FFE42E49".
                        If Len(secondFieldValue) = 0 Then
                            Dim newColor As SolidColorBrush = GetAuftragsColors(FieldValue, ClientID)
                            If Not IsNothing(newColor) Then UpdateFieldValue(FieldValueID, "", "", CStr(ClientID), "", "", "Auftragsstatus", "", "", "secondFieldValue", newColor.ToString, False, Conn_SQL)
                        Else
                            Dim newColor As SolidColorBrush = GetAuftragsColors(FieldValue, ClientID)
                            If Not IsNothing(newColor) Then
                                If Not secondFieldValue = newColor.ToString Then
                                    ' "#FF737373" is the unknown-status gray, so an existing
                                    ' stored color is only replaced by a different, known color,
                                    ' never by that gray.
                                    If Not newColor.ToString = "#FF737373" Then
                                        UpdateFieldValue(FieldValueID, "", "", CStr(ClientID), "", "", "Auftragsstatus", "", "", "secondFieldValue", newColor.ToString, False, Conn_SQL)
                                    End If
                                End If
                            End If
                        End If
                    Loop
                End Using
            End Using
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Titles match exactly after lowercasing; an empty or Nothing title gives Default_Black. An
    ''' unmatched title containing "-termine" gets light blue, for example "Kunden-Termine", while
    ''' "prüftermine" has no hyphen and has its own case above.
    ''' </summary>
    Public Shared Function GetColors_Infocenter(ByVal Title As String) As SolidColorBrush
        If Len(Title) = 0 Then Return Default_Black

        Dim newBrush As SolidColorBrush
        Select Case Title.ToLower
            Case "offene aufträge"
                newBrush = Infocenter_Red
            Case "personal abwesend"
                newBrush = Infocenter_Yellow
            Case "geburtstage"
                newBrush = Infocenter_Green
            Case "prüftermine"
                newBrush = Infocenter_Brown
            Case "weiterbildung"
                newBrush = Infocenter_Blue
            Case "jahrestage"
                newBrush = Infocenter_Lila
            Case "fällige rechnungen"
                newBrush = Infocenter_RedLight2
            Case "sonstiges"
                newBrush = Infocenter_OrangeDark
            Case "spezialitäten"
                newBrush = Infocenter_GreenApple
            Case "dienstplan"
                newBrush = Infocenter_Rosa
            Case "freie lagerausgabe"
                newBrush = Infocenter_Gray
            Case "personal ausscheidend"
                newBrush = Infocenter_Black
            Case "schichtplaner"
                newBrush = Infocenter_Lila_Light
            Case Else

                If InStr(Title.ToLower, "-termine") > 0 Then
                    newBrush = Infocenter_BlueLight
                Else
                    newBrush = Infocenter_SlateGray
                End If
        End Select
        Return newBrush
    End Function

    ''' <summary>
    ''' The value is masked to its low 24 bits and printed as six hex digits without reordering
    ''' bytes, so the digits follow the integer's own byte order: 255 becomes "#0000FF", whereas
    ''' GetHexFromAccess turns 255 into "#FF0000".
    ''' </summary>
    Public Shared Function GetHexFromLong(longColor As Long) As String
        Return "#" & String.Format("{0:X6}", longColor And &HFFFFFF)
    End Function

    ''' <summary>
    ''' FromOle reads the low byte as red, the next as green and the third as blue, so 255 yields
    ''' R=255 and the result "#FF0000"; alpha is dropped.
    ''' </summary>
    Public Shared Function GetHexFromAccess(ByVal accessColor As Integer) As String
        Dim winColor As System.Drawing.Color
        winColor = System.Drawing.ColorTranslator.FromOle(accessColor)

        ' Umwandeln in HEX-Format (ohne Alpha)
        Return "#" & winColor.R.ToString("X2") &
               winColor.G.ToString("X2") &
               winColor.B.ToString("X2")
    End Function

    ''' <summary>
    ''' Inverse of GetHexFromAccess: "#FF336699" loses the "#", then, being eight digits, its
    ''' leading alpha pair, leaving "336699"; r=51, g=102, b=153 gives 153*65536 + 102*256 + 51 =
    ''' 10053171. Any other length throws ArgumentException, and non-hex digits make Convert.ToByte
    ''' throw.
    ''' </summary>
    Public Shared Function GetAccessFromHex(hexFarbe As String) As Long
        ' Falls der Wert ein "#" enthält, entfernen
        If hexFarbe.StartsWith("#") Then
            hexFarbe = hexFarbe.Substring(1)
        End If

        ' Falls der String 8-stellig ist (ARGB), nur die letzten 6 Zeichen nehmen (RGB)
        If hexFarbe.Length = 8 Then
            hexFarbe = hexFarbe.Substring(2)
        End If

        ' Falls der String eine ungültige Länge hat, Fehler auslösen
        If hexFarbe.Length <> 6 Then
            Throw New ArgumentException("Ungültiges Hex-Farbformat: " & hexFarbe)
        End If

        ' RGB extrahieren
        Dim r As Byte = Convert.ToByte(hexFarbe.Substring(0, 2), 16)
        Dim g As Byte = Convert.ToByte(hexFarbe.Substring(2, 2), 16)
        Dim b As Byte = Convert.ToByte(hexFarbe.Substring(4, 2), 16)

        Dim ret As Integer
        ' Blue goes into the high byte and red into the low byte, the same OLE order FromOle
        ' reads; the largest value, 255*65536 + 255*256 + 255 = 16777215, fits in an Integer.
        ret = b * 256 * 256
        ret += g * 256
        ret += r

        Return ret
    End Function

    ''' <summary>
    ''' Gibt als Reverse Color das jeweils Gegenteil von Farben für bessere Lesbarkeit
    ''' </summary>
    Public Shared Function GetReverseColor(backBrush As SolidColorBrush, Optional dblBrightness As Double = 0.55) As SolidColorBrush

        ' Alpha is ignored. The weights 0.299/0.587/0.114 give a luminance from 0 to 1;
        ' Default_Blue (26,118,199) gives (7.774 + 69.266 + 22.686) / 255 ≈ 0.391, below the
        ' default 0.55, so White is returned. Raising dblBrightness makes white text appear on
        ' more backgrounds.
        Dim color As Color = backBrush.Color

        ' Extrahiere RGB-Komponenten
        Dim r As Integer = color.R
        Dim g As Integer = color.G
        Dim b As Integer = color.B

        ' Berechne die Helligkeit (Luminance)
        Dim luminance As Double = (0.299 * r + 0.587 * g + 0.114 * b) / 255
        ' Bestimme die Reverse-Farbe basierend auf der Helligkeit
        If luminance < dblBrightness Then
            Return White
        Else
            Return Default_Black
        End If
    End Function

#End Region

End Class
