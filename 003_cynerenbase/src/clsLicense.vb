Imports System.Net.NetworkInformation
''' <summary>
''' Checks and registers licenses bound to this machine. A product key is derived from motherboard
''' data, turned into a license key, and stored with a five-character ending key in tblsFehler.
''' Purchased counts are read from tblFieldValue.
''' </summary>
Public Class clsLicense
    Public strPublicProductKey As String
    Public strPublicLicenseKey As String
    ''' <summary>
    ''' Returns True at once in admin mode. Otherwise it rebuilds the product and license keys for
    ''' this machine and returns True only if tblsFehler holds a row equal to license key plus
    ''' EndingKey. The two key parameters are ByVal and overwritten, so the caller's values stay
    ''' unchanged.
    ''' </summary>
    Public Shared Function CheckLicense(strPublicProductKey As String, strPublicLicenseKey As String, EndingKey As String, AdminMode As Boolean, SQLConn As SqlClient.SqlConnection) As Boolean
        Dim strSql As String

        If AdminMode Then
            CheckLicense = True
            Exit Function
        End If

        ' Any failure from here on jumps to Fehlermeldung and yields False. This includes a
        ' non-numeric product key in GetLicenseKey and a closed SQLConn in ExecuteReader.
        On Error GoTo Fehlermeldung

        strPublicProductKey = GetProductKey(EndingKey)

        strPublicLicenseKey = GetLicenseKey(strPublicProductKey)

        strSql = "SELECT sFehler
        FROM tblsFehler
        WHERE (sFehler = @sFehler)"

        Using comm As New SqlClient.SqlCommand(strSql, SQLConn)
            ' The lookup value must be built exactly as WriteLicense builds it, license digits
            ' followed by EndingKey, or registered machines will not be found.
            comm.Parameters.AddWithValue("@sFehler", strPublicLicenseKey & EndingKey)
            Using reader As SqlClient.SqlDataReader = comm.ExecuteReader()
                If reader.HasRows Then
                    CheckLicense = True

                Else
                    CheckLicense = False

                End If

            End Using
        End Using


        Exit Function

Fehlermeldung:
        On Error Resume Next

        CheckLicense = False

    End Function
    ''' <summary>
    ''' Keeps each digit of the board string and replaces each other character by Buchstabe2Zahl's
    ''' number, then appends the last character of EndingKey. Example: board "A5" and EndingKey
    ''' "XY123" give "1" &amp; "5" &amp; "3" = "153". Because letters become one or two digits, the
    ''' key length varies with the board data.
    ''' </summary>
    Public Shared Function GetProductKey(EndingKey As String) As String
        Dim strMotherBoardSerialNo As String

        Dim strNumber2Str As String

        Dim strProductKey As String

        strMotherBoardSerialNo = MotherBoardSerialNo()

        strNumber2Str = ""
        strProductKey = ""

        For n = 1 To Len(strMotherBoardSerialNo)
            If IsNumeric(Mid(strMotherBoardSerialNo, n, 1)) = False Then
                strNumber2Str = Buchstabe2Zahl(Mid(strMotherBoardSerialNo, n, 1))
            Else
                strNumber2Str = Mid(strMotherBoardSerialNo, n, 1)
            End If
            strProductKey = strProductKey + strNumber2Str
        Next

        strProductKey = strProductKey & Right(EndingKey, 1)

        GetProductKey = strProductKey

    End Function


    ''' <summary>
    ''' Maps A–Z (either case) to 1–26 through the character code minus 64, so "c" becomes 3. Every
    ''' other character, such as a space padding the board string, becomes 99.
    ''' </summary>
    Private Shared Function Buchstabe2Zahl(Buchstabe As String) As String
        Dim lngErg As Long

        lngErg = Asc(UCase(Left(Buchstabe, 1))) - 64

        If lngErg < 1 Or lngErg > 26 Then
            lngErg = 99
        End If

        Buchstabe2Zahl = lngErg

    End Function

    ''' <summary>
    ''' Parses the product key as a Double, adds a fixed offset, and maps each digit of the
    ''' resulting number's string through a fixed substitution table; 0 falls to Case Else. Example:
    ''' "152" + 1909195756 = 1909195908, which maps to "3202328204". CDbl throws if the product key
    ''' is not numeric, for instance when EndingKey ends in a letter.
    ''' </summary>
    Public Shared Function GetLicenseKey(ZahlStr As String) As String
        Dim Digit As String
        Dim LicenseKey As String
        Dim ZahlStrDec As Double

        Dim Zahl As String

        LicenseKey = ""

        ZahlStrDec = CDbl(ZahlStr)
        ZahlStrDec = ZahlStrDec + 1909195756

        ' From here on the digits processed are those of the sum's string form, not the input's.
        ZahlStr = ZahlStrDec

        For i As Long = 1 To Len(ZahlStr)
            Digit = Mid(ZahlStr, CInt(i), 1)

            Select Case Digit
                Case 1
                    Zahl = "3"

                Case 2
                    Zahl = "9"

                Case 3
                    Zahl = "7"

                Case 4
                    Zahl = "1"

                Case 5
                    Zahl = "8"

                Case 6
                    Zahl = "5"

                Case 7
                    Zahl = "6"

                Case 8
                    Zahl = "4"

                Case 9
                    Zahl = "2"

                Case Else
                    Zahl = "0"

            End Select

            LicenseKey = LicenseKey + Zahl

        Next

        GetLicenseKey = LicenseKey

    End Function
    ''' <summary>
    ''' Reads the first Win32_BaseBoard instance over WMI and builds a 10-character string. It takes
    ''' the last two characters of the serial and product and the first two of manufacturer, version
    ''' and name. Padding with two spaces keeps each piece two characters long.
    ''' </summary>
    Private Shared Function MotherBoardSerialNo() As String
        Dim objWMI As Object
        Dim colItems As Object
        Dim objItem As Object

        Dim strSerialNumber As String
        Dim strBaseBoardManufacturer As String
        Dim strBaseBoardVersion As String
        Dim strBaseBoardName As String
        Dim strBaseBoardProduct As String

        strSerialNumber = Nothing
        strBaseBoardManufacturer = Nothing
        strBaseBoardVersion = Nothing
        strBaseBoardName = Nothing
        strBaseBoardProduct = Nothing

        On Error GoTo Fehlermeldung

        objWMI = GetObject("WinMgmts:")
        colItems = objWMI.InstancesOf("Win32_BaseBoard")

        For Each objItem In colItems
            strSerialNumber = objItem.SerialNumber
            strBaseBoardManufacturer = objItem.Manufacturer
            strBaseBoardVersion = objItem.Version
            strBaseBoardName = objItem.name
            strBaseBoardProduct = objItem.product

            ' Only the first board instance is used.
            Exit For

        Next

        MotherBoardSerialNo = Right("  " & strSerialNumber, 2) & Left(strBaseBoardManufacturer & "  ", 2) & Left(strBaseBoardVersion & "  ", 2) & Left(strBaseBoardName & "  ", 2) & Right("  " & strBaseBoardProduct, 2)

        Exit Function

Fehlermeldung:
        ' If WMI fails, the first eight characters of the current Windows user's SID are used
        ' instead, so the key then follows the user account rather than the board.
        MotherBoardSerialNo = Left(System.Security.Principal.WindowsIdentity.GetCurrent().User.Value, 8)

    End Function

    ''' <summary>
    ''' Writes a registration only if the supplied license key equals the one computed for this
    ''' machine. It inserts license key plus EndingKey, the device name (empty if Nothing) and a
    ''' timestamp. Database errors are shown in a message box and give False.
    ''' </summary>
    Public Shared Function WriteLicense(strDevicename As String, strPublicLicenseKey As String, EndingKey As String, SQLConn As SqlClient.SqlConnection)
        Dim strSql As String
        Dim strTimestamp As String
        Dim boolSuccessful As Boolean

        boolSuccessful = False
        If GetLicenseKey(GetProductKey(EndingKey)) <> strPublicLicenseKey Then
            Return boolSuccessful
        End If

        Try
            ' Now.Date carries no time of day, so the stored time part is always 00:00:00.
            strTimestamp = Format(Now.Date, "yyyyMMdd HH:mm:ss")

            strSql = "INSERT INTO tblsFehler 
                (sFehler, sFehlBeschreib, sFehlTimestamp)
                VALUES (@sFehler, @sFehlBeschreib, @sFehlTimestamp)"

            Using comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSql, SQLConn)
                comm.Parameters.AddWithValue("@sFehler", strPublicLicenseKey & EndingKey)
                comm.Parameters.AddWithValue("@sFehlBeschreib", If(strDevicename, ""))
                comm.Parameters.AddWithValue("@sFehlTimestamp", strTimestamp)
                comm.ExecuteNonQuery()
            End Using

            boolSuccessful = True

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

        Return boolSuccessful
    End Function
    ''' <summary>
    ''' Returns True when no more registrations are allowed. That is the case when the purchased
    ''' count for "Lizenz|" &amp; Modul is 0 or missing, or when the registered count has reached
    ''' it. Example: 3 bought and 3 found gives True; 3 bought and 2 found gives False.
    ''' </summary>
    Public Shared Function FindToMuchLicenses(Modul As String, EndingKey As String, SQLConn As SqlClient.SqlConnection) As Boolean
        Dim lngBuyedLicenses As Long
        Dim lngFoundLicenses As Long
        Dim strSql As String

        strSql = "SELECT FieldValue
        FROM tblFieldValue
        WHERE ([Group] = @Group)"

        Using comm As New SqlClient.SqlCommand(strSql, SQLConn)
            comm.Parameters.AddWithValue("@Group", "Lizenz|" & Modul)
            ' A missing row makes ExecuteScalar return Nothing, which converts to 0 and so blocks
            ' registration.
            lngBuyedLicenses = comm.ExecuteScalar()
        End Using

        If lngBuyedLicenses = 0 Then
            FindToMuchLicenses = True
            Exit Function
        End If

        ' Rows are matched on the last five characters of sFehler, so counting relies on EndingKey
        ' being five characters long.
        strSql = "SELECT Count(tblsFehler.sFehler) AS AnzahlvonsFehler
        FROM tblsFehler
        WHERE (((Right([sFehler],5))=@EndingKey))"

        Using comm As New SqlClient.SqlCommand(strSql, SQLConn)
            comm.Parameters.AddWithValue("@EndingKey", If(EndingKey, ""))
            lngFoundLicenses = comm.ExecuteScalar()
        End Using

        FindToMuchLicenses = lngFoundLicenses >= lngBuyedLicenses

    End Function
    ''' <summary>
    ''' Returns the purchased count for "Lizenz|" &amp; Modul from tblFieldValue, or 0 when no row
    ''' exists.
    ''' </summary>
    Public Shared Function GetBuyedLicenses(Modul As String, EndingKey As String, SQLConn As SqlClient.SqlConnection) As Long
        Dim lngBuyedLicenses As Long
        Dim strSql As String

        lngBuyedLicenses = 0

        strSql = "SELECT FieldValue
        FROM tblFieldValue
        WHERE ([Group] = @Group)"

        Using comm As New SqlClient.SqlCommand(strSql, SQLConn)
            comm.Parameters.AddWithValue("@Group", "Lizenz|" & Modul)
            lngBuyedLicenses = comm.ExecuteScalar()
        End Using

        GetBuyedLicenses = lngBuyedLicenses

    End Function

    ''' <summary>
    ''' Counts registrations whose last five characters equal EndingKey, using the same rule as
    ''' FindToMuchLicenses.
    ''' </summary>
    Public Shared Function GetFoundLicenses(Modul As String, EndingKey As String, SQLConn As SqlClient.SqlConnection) As Long
        Dim lngFoundLicenses As Long
        Dim strSql As String

        lngFoundLicenses = 0

        strSql = "SELECT Count(tblsFehler.sFehler) AS AnzahlvonsFehler
        FROM tblsFehler
        WHERE (((Right([sFehler],5))=@EndingKey))"

        Using comm As New SqlClient.SqlCommand(strSql, SQLConn)
            comm.Parameters.AddWithValue("@EndingKey", If(EndingKey, ""))
            lngFoundLicenses = comm.ExecuteScalar()
        End Using

        GetFoundLicenses = lngFoundLicenses

    End Function

End Class
