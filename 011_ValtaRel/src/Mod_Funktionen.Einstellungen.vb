' Shared helpers for a WPF desktop app: switching theme resources to dark values, toggling loading
' overlays, and reading or writing user, log, settings and task data in SQL Server. Further
' helpers create shell shortcuts, format decimals, rewrite the ini file and read start arguments.
' Many routines read module-wide state, such as the active server, database, SQL credentials, user
' ID, client ID and object ID, so that state must be set before they are called. Each database
' routine here opens its own connection and disposes it in a Using block, except SetSettings,
' which works on the connection it is given. SetDarkMode and ShowLoading_Page pump pending
' messages with short sleeps so their visual changes can render while the UI thread stays busy.
Imports System.Net.Mail
Imports System.Windows.Threading
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Types
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports MahApps.Metro
Imports Esri.ArcGISRuntime.Geometry
Imports Esri.ArcGISRuntime.Tasks.Geocoding
Imports Esri.ArcGISRuntime.Security
Imports System.IO
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows
Imports System.Data.SqlClient
Imports System.Reflection

Imports System
Imports ClosedXML.Excel

Imports PdfSharp
Imports System.Security.Cryptography
Imports System.Windows.Media


Imports ClosedXML

Partial Module Mod_Funktionen

    '=####### Erledigt #######=


    '=####### Farben #######=

    '=####### Globale Variablen #######=

    '=####### Erledigt #######=

    '=###### Erledigt ######=


    Public Sub SetDarkMode()
        ' The snapshot is taken only on the first call, while the brush dictionary is still empty,
        ' so later calls cannot overwrite the original theme values with dark ones. Each entry is
        ' stored as its ToString text, not as the resource object.
        If DicOld_SolidColorBrush.Count = 0 Then
            'Dicitionary befüllen
            For intZeile As Integer = 0 To Application.Current.Resources.MergedDictionaries(0).Count - 1
                ' The type test looks only at the exact type name. Every resource that is not a
                ' SolidColorBrush goes into DicOld_Color, including entries that are not colors at
                ' all.
                If Application.Current.Resources.MergedDictionaries(0)(Application.Current.Resources.MergedDictionaries(0).Keys(intZeile)).GetType.Name = "SolidColorBrush" Then
                    DicOld_SolidColorBrush.Add(Application.Current.Resources.MergedDictionaries(0).Keys(intZeile).ToString, Application.Current.Resources.MergedDictionaries(0)(Application.Current.Resources.MergedDictionaries(0).Keys(intZeile)).ToString)
                Else
                    DicOld_Color.Add(Application.Current.Resources.MergedDictionaries(0).Keys(intZeile).ToString, Application.Current.Resources.MergedDictionaries(0)(Application.Current.Resources.MergedDictionaries(0).Keys(intZeile)).ToString)
                End If
            Next

        End If

        ' Each Color_ entry is written first, and its brush is then built from that color's string
        ' form. This keeps each Color and Brush pair in step, so a new dark value only has to be
        ' changed on the Color_ line.
        Application.Current.Resources.MergedDictionaries(0)("Color_White") = CType(New ColorConverter().ConvertFrom("#202020"), Color)
        Application.Current.Resources.MergedDictionaries(0)("White") = CType(New BrushConverter().ConvertFrom(Application.Current.Resources.MergedDictionaries(0)("Color_White").ToString), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Color_Default_WhiteSmoke") = CType(New ColorConverter().ConvertFrom("#404040"), Color)
        Application.Current.Resources.MergedDictionaries(0)("Default_WhiteSmoke") = CType(New BrushConverter().ConvertFrom(Application.Current.Resources.MergedDictionaries(0)("Color_Default_WhiteSmoke").ToString), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Color_Default_Black") = CType(New ColorConverter().ConvertFrom("#ffffff"), Color)
        Application.Current.Resources.MergedDictionaries(0)("Default_Black") = CType(New BrushConverter().ConvertFrom(Application.Current.Resources.MergedDictionaries(0)("Color_Default_Black").ToString), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Color_Default_Blue") = CType(New ColorConverter().ConvertFrom("#1A76C7"), Color)
        Application.Current.Resources.MergedDictionaries(0)("Default_Blue") = CType(New BrushConverter().ConvertFrom(Application.Current.Resources.MergedDictionaries(0)("Color_Default_Blue").ToString), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Color_Default_Gray") = CType(New ColorConverter().ConvertFrom("#8e8e93"), Color)
        Application.Current.Resources.MergedDictionaries(0)("Default_Gray") = CType(New BrushConverter().ConvertFrom(Application.Current.Resources.MergedDictionaries(0)("Color_Default_Gray").ToString), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Color_Default_SlateGray") = CType(New ColorConverter().ConvertFrom("#708090"), Color)
        Application.Current.Resources.MergedDictionaries(0)("Default_SlateGray") = CType(New BrushConverter().ConvertFrom(Application.Current.Resources.MergedDictionaries(0)("Color_Default_SlateGray").ToString), SolidColorBrush)


        ' These brushes have no Color_ partner and are set directly from literal color strings or
        ' named colors.
        Application.Current.Resources.MergedDictionaries(0)("Datagrid_BorderBrush") = CType(New BrushConverter().ConvertFrom("#FFABADB3"), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Datagrid_GridlineBrush") = CType(New BrushConverter().ConvertFrom("#FFE0E0E0"), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Datagrid_MouseOverBackground") = CType(New BrushConverter().ConvertFrom("darkgray"), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Datagrid_HeaderForeground") = CType(New BrushConverter().ConvertFrom("lightgray"), SolidColorBrush)

        Application.Current.Resources.MergedDictionaries(0)("Button_IsPressed") = CType(New BrushConverter().ConvertFrom("#AA888888"), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Button_IsMouseOver") = CType(New BrushConverter().ConvertFrom("black"), SolidColorBrush)
        Application.Current.Resources.MergedDictionaries(0)("Button_IsEnabled") = CType(New BrushConverter().ConvertFrom("#ADADAD"), SolidColorBrush)

        Application.Current.Resources.MergedDictionaries(0)("TopMenu_IsMouseOver") = CType(New BrushConverter().ConvertFrom("#202020"), SolidColorBrush)

        Application.Current.Resources.MergedDictionaries(0)("Menu_MouseOver") = CType(New BrushConverter().ConvertFrom("gray"), SolidColorBrush)

        Application.Current.Resources.MergedDictionaries(0)("ContextMenu_Border") = CType(New BrushConverter().ConvertFrom("#e0e0e0"), SolidColorBrush)


        ' Runs 31 rounds of message pumping with a 5 ms sleep, about 155 ms in total, so bound
        ' controls can repaint with the new resources before the caller continues.
        For i = 0 To 30
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(5)
        Next
    End Sub

    ''' <summary>
    ''' Zeigt das Ladeobjekt an bzw. aus.
    ''' </summary>
    ''' <param name="Show">Boolean: Ladeobjekt anzeigen (True) oder ausblenden (False)</param>
    ''' <param name="LoadingObject">Objekt: Objekt das angezeigt werden soll</param>
    Public Sub ShowLoading_Page(Show As Boolean, LoadingObject As Object)
        ' LoadingObject is late bound, so any object with a settable Visibility property works,
        ' and anything else fails at run time.
        If Show Then
            LoadingObject.Visibility = Visibility.Visible
            ' Four short pump-and-sleep rounds give the overlay a chance to render before the
            ' caller starts blocking work on the UI thread. Hiding the overlay needs no pumping.
            For i = 0 To 3
                Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            LoadingObject.Visibility = Visibility.Collapsed
        End If

    End Sub

    ''' <summary>
    ''' Only the newest row by login time is checked, so older sessions without a logout do not
    ''' count. A user with no rows at all is reported offline.
    ''' </summary>
    Public Function GetIsUserOnline(Username As String) As Boolean
        Using myCon As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim strSQL As String = "SELECT TOP 1 eingelogged, ausgelogged FROM tblLogUser
            WHERE [User]=@User ORDER BY eingelogged DESC"

            Using myCmd As New SqlCommand(strSQL, myCon)
                myCmd.Parameters.AddWithValue("@User", If(Username, ""))

                Using myReader As SqlDataReader = myCmd.ExecuteReader()
                    ' The user counts as online when the latest login row has no logout. A null
                    ' Username is searched as an empty string.
                    If myReader.Read() AndAlso IsDBNull(myReader("ausgelogged")) Then
                        Return True
                    Else
                        Return False
                    End If
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns True when the field lookup for "Modulbewertung" under key 1001001, the current user
    ''' and the current object yields at least one entry. Otherwise it falls through to the default
    ''' return value, False.
    ''' </summary>
    Public Function CheckRating() As Boolean
        Using myCon As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword)
            If cyneren.base.Functions.GetFieldValue("", "", CStr(1001001), CStr(lngActUserID), "", "Modulbewertung", CStr(lngActDBObjectID), "", myCon).Count > 0 Then
                Return True
            End If

        End Using
    End Function

    ''' <summary>
    ''' Runs the Write_Log stored procedure with fully parameterised values. Null strings become
    ''' empty strings, and apostrophes are removed from the error text.
    ''' </summary>
    Private Sub WriteCynerenErrorLog(intErrorNumber As Integer, strUserInfo As String, strErrorState As String, strErrorInfo As String, strSourceProcedure As String)
        ' Any failure, such as an unreachable server or a missing procedure, is swallowed, so a
        ' logging call never throws into the code that is already handling an error.
        Try
            Dim strInsert As String = "EXECUTE [dbo].[Write_Log] @ErrorNumber = @ErrorNumber, "

            strInsert &= "@UserInfo = @UserInfo, "
            strInsert &= "@ErrorState = @ErrorState, "
            strInsert &= "@ErrorInfo = @ErrorInfo, "
            strInsert &= "@SourceProcedure = @SourceProcedure "

            Using mySQLconn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, False)
                ' This connection is opened explicitly here, while the other routines in this
                ' module use their connection as returned by MakeNewSQLConnection.
                mySQLconn.Open()

                Using mySQLcmd As New SqlCommand(strInsert, mySQLconn)
                    mySQLcmd.Parameters.AddWithValue("@ErrorNumber", intErrorNumber)
                    mySQLcmd.Parameters.AddWithValue("@UserInfo", If(strUserInfo, ""))
                    mySQLcmd.Parameters.AddWithValue("@ErrorState", If(strErrorState, ""))
                    mySQLcmd.Parameters.AddWithValue("@ErrorInfo", If(Replace(strErrorInfo, "'", ""), ""))
                    mySQLcmd.Parameters.AddWithValue("@SourceProcedure", If(strSourceProcedure, ""))
                    mySQLcmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Holt das Elternelement vom gewünschten Typ
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="child"></param>
    ''' <returns></returns>
    Public Function FindParentOfType(Of T As DependencyObject)(ByVal child As DependencyObject) As T
        ' The search starts at the parent, so the child itself is never returned even if it is of
        ' type T. It then recurses upward until a match is found or the root is reached, where
        ' Nothing is returned.
        Dim parentObject = VisualTreeHelper.GetParent(child)
        If parentObject Is Nothing Then Return Nothing
        If TypeOf parentObject Is T Then
            Return parentObject
        Else
            Return FindParentOfType(Of T)(parentObject)
        End If
    End Function

    ''' <summary>
    ''' Gibt die User Timeout zurück.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetUserTimeout() As Double
        ' A missing user row, a NULL Timeout (via Nz to Nothing, which becomes 0 for Double) and
        ' an explicit 0 all end up as 0 here, which the fallback below replaces.
        Dim tmp_Timeout As Double = 0

        Using myCon As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            Dim strSQL As String = "SELECT tblUser.Timeout
            FROM tblUser
            WHERE (((tblUser.UserID)=@UserID))"

            Using myCmd As New SqlCommand(strSQL, myCon)
                myCmd.Parameters.AddWithValue("@UserID", lngActUserID)

                Using mySQLreader As SqlDataReader = myCmd.ExecuteReader
                    ' If several rows matched, the last one read would win.
                    While mySQLreader.Read
                        tmp_Timeout = cyneren.base.Functions.Nz(mySQLreader.GetValue(0), Nothing)
                    End While
                End Using
            End Using
        End Using

        ' Example: a user with Timeout NULL gets 43200, and a user with Timeout 600 gets 600.
        If tmp_Timeout = 0 Then
            tmp_Timeout = 43200
        End If

        Return tmp_Timeout
    End Function

    ''' <summary>
    ''' The wait is synchronous: the calling thread, including the UI thread, is blocked for the
    ''' whole duration.
    ''' </summary>
    Public Sub SleepAsync(Milliseconds As Integer)
        Threading.Thread.Sleep(Milliseconds)
    End Sub

    ''' <summary>
    ''' Setzt die Settings in der tblSettings
    ''' </summary>
    ''' <param name="Title"></param>
    ''' <param name="SubTitle"></param>
    ''' <param name="Typ"></param>
    ''' <param name="Value"></param>
    ''' <param name="DBObjectID"></param>
    ''' <returns></returns>
    Public Function SetSettings(Title As String,
                                SubTitle As String,
                                Typ As String,
                                Value As String,
                                DBObjectID As Long,
                                SQLConn As SqlClient.SqlConnection) As String
        ' Returns the stored value if one exists, and otherwise stores Value and returns it. The
        ' lookup key joins Title and SubTitle with "|", so Title "Map" and SubTitle "Zoom" give
        ' "Map|Zoom".
        SetSettings = ""

        ' The first lookup uses the current user ID. Only when it finds nothing is a second lookup
        ' made with "0" in the first argument and Value passed along.
        Dim list1 = cyneren.base.Functions.GetFieldValue(lngActUserID, "", lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", Typ, Title & "|" & SubTitle, SQLConn)

        If list1.Count = 0 Then
            list1 = cyneren.base.Functions.GetFieldValue("0", Value, lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", Typ, Title & "|" & SubTitle, SQLConn)
        End If

        ' When both lookups are empty, Value is written under "0" and returned as is. Otherwise
        ' the first entry found is returned and Value is ignored.
        If list1.Count = 0 Then
            cyneren.base.Functions.SetFieldValue("0", Value, lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", Typ, Title & "|" & SubTitle, SQLConn)
            SetSettings = Value
        Else
            SetSettings = list1(0)
        End If
    End Function

    ''' <summary>
    ''' Wird zur Erstellung von Verknüpfungen benötigt.
    ''' </summary>
    ''' <param name="sLinkFile"></param>
    ''' <param name="sTargetFile"></param>
    ''' <param name="sArguments"></param>
    ''' <param name="sDescription"></param>
    ''' <param name="sWorkingDir"></param>
    ''' <returns></returns>
    Public Function CreateShortcut(sLinkFile As String, ByVal sTargetFile As String, Optional ByVal sArguments As String = "", Optional ByVal sDescription As String = "", Optional ByVal sWorkingDir As String = "") As Boolean
        ' A link path without any backslash makes LastIndexOf return -1, so Substring throws. The
        ' Catch then returns False.
        Try
            Dim oShell As New Shell32.Shell
            Dim sPath As String = sLinkFile.Substring(0, sLinkFile.LastIndexOf("\"))
            Dim sFile As String = sLinkFile.Substring(sLinkFile.LastIndexOf("\") + 1)
            ' An empty file is created at the link path first, because the shell folder can only
            ' return an existing item whose link object can then be filled in and saved.
            Dim iFile As Short = FreeFile()
            FileOpen(iFile, sLinkFile, OpenMode.Output)
            FileClose(iFile)
            Dim oLink As Shell32.ShellLinkObject = oShell.NameSpace(sPath).Items.Item(sFile).GetLink
            ' Empty optional arguments leave the matching link property unset instead of writing
            ' an empty value.
            If sArguments.Length > 0 Then oLink.Arguments = sArguments
            If sDescription.Length > 0 Then oLink.Description = sDescription
            If sWorkingDir.Length > 0 Then oLink.WorkingDirectory = sWorkingDir
            oLink.Path = sTargetFile
            oLink.Save()
            oLink = Nothing
            oShell = Nothing
            CreateShortcut = True
        Catch ex As Exception
            ' On any failure the placeholder file is deleted, so no empty or half-written link is
            ' left behind.
            If IO.File.Exists(sLinkFile) Then Kill(sLinkFile)
            CreateShortcut = False
        End Try
    End Function

    ''' <summary>
    ''' RebuildMainMenu only controls whether CreateMainMenu runs. In single mode, turning admin
    ''' mode on leaves the menu as it is, while turning it off always calls SetNoMenu, whatever
    ''' RebuildMainMenu says.
    ''' </summary>
    Public Sub SetAdminMode(AdminMode As Boolean, Optional RebuildMainMenu As Boolean = True)
        boolAdminMode = AdminMode

        ' Admin mode forces map access and GIS edition 3 ("GalriTix|Pro"). Leaving it
        ' recomputes map access from GetActGISVersion.
        If boolAdminMode = True Then
            boolAllowUC_Map = boolAdminMode
            strActGISVersion = "GalriTix|Pro"
            lngActGISVersion = 3

            MainWindow_Global.brdAdminMode.Visibility = Windows.Visibility.Visible
            ' AdminVisibility is an application resource, so elements bound to it show or hide
            ' together with the admin border.
            Application.Current.Resources("AdminVisibility") = Visibility.Visible

            If boolSingleMode = False Then
                If RebuildMainMenu = True Then
                    CreateMainMenu()
                End If

            End If
        Else
            boolAllowUC_Map = GetActGISVersion()

            MainWindow_Global.brdAdminMode.Visibility = Windows.Visibility.Collapsed
            Application.Current.Resources("AdminVisibility") = Visibility.Collapsed

            If boolSingleMode = True Then
                SetNoMenu()
            Else
                If RebuildMainMenu = True Then
                    CreateMainMenu()
                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Erstellt einen Auftrag.
    ''' </summary>
    ''' <param name="Name">Name des Auftrags als String.</param>
    ''' <param name="Merkdatum">Erinnerungsdatum als Datetime.</param>
    ''' <param name="Auftragstext"></param>
    ''' <param name="ClientID"></param>
    ''' <param name="StatusID"></param>
    ''' <param name="KategorieID"></param>
    ''' <param name="Auftragsunterscheid"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' <param name="TeleGPSID"></param>
    ''' <param name="Ortsbeschreibung"></param>
    ''' <param name="lstMedia">Medienliste für Auftragsanhänge</param>
    ''' <param name="Abschnitt"></param>
    ''' <returns></returns>
    Public Function CreateAuftrag(Name As String,
                                  Merkdatum As Date,
                                  Optional Auftragsdatum As Date = Nothing,
                                  Optional Auftragstext As String = "",
                                  Optional ClientID As Long = 0,
                                  Optional StatusID As Long = 0,
                                  Optional KategorieID As Long = 0,
                                  Optional Auftragsunterscheid As Long = 0,
                                  Optional X As Long = 0,
                                  Optional Y As Long = 0,
                                  Optional TeleGPSID As Long = 0,
                                  Optional Ortsbeschreibung As String = "",
                                  Optional lstMedia As List(Of String) = Nothing,
                                  Optional Abschnitt As String = "") As Long


        ' String values are wrapped in quotes here, with apostrophes doubled. Numeric values are
        ' stored as their string form through implicit conversion, so the dictionary holds
        ' ready-made SQL literals.
        Dim dicFieldValues As New Dictionary(Of String, String) From {
            {"MerkDatum", "'" & cyneren.base.Functions.FormatDateToSQLDateTime(Merkdatum) & "'"},
            {"Name", "'" & Replace(Name, "'", "''") & "'"},
            {"Auftrag", "'" & Replace(Auftragstext, "'", "''") & "'"},
            {"Timestamp", "'" & cyneren.base.Functions.FormatDateToSQLDateTime(Now) & "'"},
            {"ClientID", ClientID},
            {"User", "'" & Replace(strActUsername, "'", "''") & "'"},
            {"X", X},
            {"Y", Y}
        }

        ' An omitted Auftragsdatum is Nothing, which for Date is its minimum value, so the column
        ' is left out and not written as that date.
        If Auftragsdatum <> Nothing Then
            dicFieldValues.Add("Auftragsdatum", "'" & cyneren.base.Functions.FormatDateToSQLDateTime(Auftragsdatum) & "'")
        End If

        ' Zero or negative IDs are treated as not given, and their columns are omitted from the
        ' insert.
        If StatusID > 0 Then
            dicFieldValues.Add("Status", StatusID)
        End If

        If KategorieID > 0 Then
            dicFieldValues.Add("Kategorie", KategorieID)
        End If

        If Auftragsunterscheid > 0 Then
            dicFieldValues.Add("AuftrUnterscheid", Auftragsunterscheid)
        End If

        If TeleGPSID > 0 Then
            dicFieldValues.Add("TeleEinsatzID", TeleGPSID)
        End If

        If Len(Ortsbeschreibung) > 0 Then
            dicFieldValues.Add("Ortsbeschr", "'" & Replace(Ortsbeschreibung, "'", "''") & "'")
        End If

        If Len(Abschnitt) > 0 Then
            dicFieldValues.Add("StraßenID", "'" & Replace(Abschnitt, "'", "''") & "'")
        End If

        ' Every new record starts with Erledigt set to 0, whatever the arguments.
        dicFieldValues.Add("Erledigt", 0)

        Dim lngAuftragsID As Long
        Using myCon As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)
            cyneren.base.SQL.InsertInto("tblAuftragsErinnerung", dicFieldValues, myCon)

            ' The new ID is taken as the highest AuftragsErinnID among this user's rows with the
            ' timestamp just inserted.
            strSQL = "Select MAX(AuftragsErinnID) As AuftragsErinnID
            FROM tblAuftragserinnerung
            WHERE [User]=@User AND [Timestamp]=" & dicFieldValues("Timestamp")

            ' If no row matches, lngAuftragsID keeps its default of 0, and 0 is returned.
            Using myCMD As New SqlCommand(strSQL, myCon)
                myCMD.Parameters.AddWithValue("@User", If(strActUsername, ""))
                Using myReader As SqlDataReader = myCMD.ExecuteReader
                    While myReader.Read
                        lngAuftragsID = CLng(myReader("AuftragsErinnID"))
                    End While
                End Using
            End Using

            ' Attachments are saved only when a list was passed and an ID was found. Each path in
            ' the list is saved against the new record on the same connection.
            If IsNothing(lstMedia) = False And lngAuftragsID > 0 Then
                For intA As Integer = 0 To lstMedia.Count - 1
                    cyneren.base.DragAndDrop.SaveMedia(3, lngAuftragsID, "", lstMedia(intA), strActBackendPath, lngActClientID, lngActUserID, strActUsername, myCon)
                Next
            End If

            ' The cost-centre update runs for the active client after every insert, even when no
            ' ID was found.
            cyneren.base.Auftraege.UpdateKostenstelle(lngActClientID, myCon)

        End Using

        Return lngAuftragsID

    End Function


    Public Sub RefreshSingleFlexiColumn()
        ' Any failure, including a missing entry for the current object ID in DicMainPages, is
        ' swallowed, so the refresh is skipped silently.
        Try
            Dim myFlexi As UC_Flexi = DicMainPages(lngActDBObjectID).getUC_Flexi
            If IsNothing(myFlexi) = False Then
                myFlexi.RefreshColumn()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Function GetDeziNumber(Value As String) As String
        ' CDec parses with the current culture, so "1.5" and "1,5" are read differently depending
        ' on it.
        Dim dblActNumber As Decimal = CDec(Value)

        ' G29 gives the shortest exact form. Up to two decimal digits are then padded to two with
        ' F2, and numbers without a fraction also get F2. Example with "." as separator: "3.5"
        ' becomes "3.50" and "5" becomes "5.00".
        GetDeziNumber = dblActNumber.ToString("G29")

        If GetDeziNumber.Contains(",") Or GetDeziNumber.Contains(".") Then
            Dim Val() = GetDeziNumber.Split({",", "."}, StringSplitOptions.None)
            Dim dbllength As Integer = 0
            If Val.Length > 1 Then
                dbllength = Val(1).Length
            End If
            If dbllength = 0 Then
                GetDeziNumber = dblActNumber.ToString("F2")
            Else
                If dbllength <= 2 Then
                    GetDeziNumber = dblActNumber.ToString("F2")
                End If
            End If
        Else
            GetDeziNumber = dblActNumber.ToString("F2")
        End If



        ' Fractions longer than four digits are rounded to four, so "3.123456" becomes "3.1235".
        ' Three or four digits stay as they are, so "3.123" stays "3.123". The result therefore
        ' has two to four decimal digits.
        If GetDeziNumber.Contains(",") Or GetDeziNumber.Contains(".") Then
            Dim Val() = GetDeziNumber.Split({",", "."}, StringSplitOptions.None)
            Dim dbllength As Integer = 0
            If Val.Length > 1 Then
                dbllength = Val(1).Length
            End If
            If dbllength > 4 Then
                GetDeziNumber = dblActNumber.ToString("0.0000")
            End If
        Else
            GetDeziNumber = dblActNumber.ToString("0.0000")
        End If

    End Function

    ''' <summary>
    ''' Gibt die aktuellen Öffnungsargumente zurück.
    ''' </summary>
    ''' <param name="StringID">Wenn true, dann gibt es den StringWert zurück. (optional)</param>
    ''' <returns></returns>
    Public Function GetJumpToID(Optional StringID As Boolean = False) As String

        '=== Return-Wert ===
        GetJumpToID = "0"
        ' With no open arguments, the caller gets "0" for a numeric ID or "" when StringID is
        ' True. When arguments exist, their raw text is returned in both cases.
        If StringID = True Then GetJumpToID = ""

        If Len(strActOpenArgs) > 0 Then
            Try
                GetJumpToID = strActOpenArgs
            Catch ex As Exception

            End Try
        End If

    End Function

    Public Sub SaveIni(BackendPath As String, Server As String, Database As String)
        Dim strIniPath As String = cyneren.base.Functions.GetIniPath(System.AppDomain.CurrentDomain.BaseDirectory)
        Dim tmp_filename1 As String = strIniPath & "_tmp"
        ' Every line is appended to "<ini>_tmp", which then replaces the original. A temp file
        ' left from an earlier run is removed first. Keys that are absent from
        ' the file are never added.
        IO.File.Delete(tmp_filename1)
        ' The key is the lowercased text up to and including "=", with " =" collapsed to "=". For
        ' example, "Server = abc" is matched as "server=".
        Dim fileEntries As IEnumerable(Of String) = IO.File.ReadLines(strIniPath)
        Dim Zeile As String
        For Each fileName As String In fileEntries
            If InStr(fileName.ToString(), "=") > 0 Then
                Zeile = Replace(Replace(Left(fileName.ToString(), InStr(fileName.ToString(), "=")).ToLower(), " =", "="), " =", "=")
                Select Case Zeile
                    Case "backendpfad="
                        ' The value is compared as exact text after "=", so a line "backendpfad=
                        ' X" differs from "X" because of the space and is rewritten. A rewritten
                        ' line uses the lowercase key and drops the original spacing.
                        If BackendPath = Right(fileName.ToString(), Len(fileName.ToString()) - InStr(fileName.ToString(), "=")) Then
                            IO.File.AppendAllLines(tmp_filename1, {fileName})
                        Else
                            fileName = "backendpfad=" & BackendPath
                            IO.File.AppendAllLines(tmp_filename1, {fileName})
                        End If
                    Case "driver="
                        ' The driver line is compared with the module-wide strActDriver, not with
                        ' an argument of this routine.
                        If strActDriver = Right(fileName.ToString(), Len(fileName.ToString()) - InStr(fileName.ToString(), "=")) Then
                            IO.File.AppendAllLines(tmp_filename1, {fileName})
                        Else
                            fileName = "driver=" & strActDriver
                            IO.File.AppendAllLines(tmp_filename1, {fileName})
                        End If
                    Case "server="
                        If Server = Right(fileName.ToString(), Len(fileName.ToString()) - InStr(fileName.ToString(), "=")) Then
                            IO.File.AppendAllLines(tmp_filename1, {fileName})
                        Else
                            fileName = "server=" & Server
                            IO.File.AppendAllLines(tmp_filename1, {fileName})
                        End If
                    Case "database="
                        If Database = Right(fileName.ToString(), Len(fileName.ToString()) - InStr(fileName.ToString(), "=")) Then
                            IO.File.AppendAllLines(tmp_filename1, {fileName})
                        Else
                            fileName = "database=" & Database
                            IO.File.AppendAllLines(tmp_filename1, {fileName})
                        End If
                    ' Unknown keys, and lines without "=" below, are copied through unchanged, so
                    ' comments and section headers keep their order.
                    Case Else
                        IO.File.AppendAllLines(tmp_filename1, {fileName})
                End Select
            Else
                IO.File.AppendAllLines(tmp_filename1, {fileName})
            End If
        Next

        ' The original file is deleted before the temp file is moved into its place. An error
        ' between these two steps would leave only the "_tmp" file.
        IO.File.Delete(strIniPath)
        IO.File.Move(tmp_filename1, strIniPath)
    End Sub

    ''' <summary>
    ''' Prüft ob das fünfte Feld des ersten Startarguments "terminal" ist.
    ''' </summary>
    ''' <returns></returns>
    Public Function IsTerminal() As Boolean
        Dim tmp_Value As String = ""
        Dim ret_value As Boolean = False
        Try
            ' Index 1 is the first argument after the program path, and field 4 is the fifth
            ' "|"-separated part. A missing argument or too few fields throws, and the exception
            ' is swallowed, leaving the value empty.
            tmp_Value = Split(Environment.GetCommandLineArgs(1), "|")(4)
        Catch ex As Exception

        End Try

        If Len(tmp_Value) > 0 Then
            ' The check ignores case, so "Terminal" and "TERMINAL" also return True. Anything
            ' else, including an empty value, returns False.
            If tmp_Value.ToLower = "terminal" Then ret_value = True
        End If

        Return ret_value
    End Function


End Module
