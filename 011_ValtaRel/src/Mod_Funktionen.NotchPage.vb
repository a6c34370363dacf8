' Helpers shared by the application's windows: star-based grid row resizing, umlaut
' transliteration, loading page paths from the local SQLite object table into DicPages, moving a
' page between a detached window and a tab of the main window, a save-feedback button animation,
' proxy settings written to the config file and the SQL server, Ctrl+wheel zoom, and small
' expression evaluation. The methods talk through module-wide state such as lngActDBObjectID,
' strActModul, DicPages, DicLockObjects and dblActZoomValue rather than parameters.
' NotchedWindow_PreviewMouseDown sets strActModul and lngActDBObjectID from a window's Tag, and
' NotchPageIn, NotchPageOut and CloseNotchedWindow then act on whatever ID is current at that
' moment.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Xml
Imports EInvoiceValidator_4_8.EN16931_61_100
Imports MahApps.Metro
Imports cyneren.base
Imports cyneren.base.functions
Imports DotSpatial.Projections
Imports System.Net.Http


Partial Module Mod_Funktionen

    ''' <summary>
    ''' Row is late-bound and must expose Height as a star GridLength. A Button whose Content is "q"
    ''' shrinks the row by one star, and any other content grows it by one. For example, a row at 2*
    ''' becomes 1* or 3*.
    ''' </summary>
    Public Sub FlexiGrid_ResizeGrid(Row As Object, btn As Button)

        If btn.Content = "q" Then
            Dim RowHeight = Row.Height
            Dim lngRowSize As Long

            ' A one-star GridLength prints as "*" rather than "1*", so it is mapped to 1 here;
            ' "2*" becomes 2 after the star is stripped.
            If RowHeight.ToString = "*" Then
                lngRowSize = 1
            Else
                lngRowSize = Replace(RowHeight.ToString, "*", "")
            End If

            ' Lower bound: 1* still shrinks to 0*, which hides the row, but a 0* row is left
            ' unchanged.
            If lngRowSize > 0 Then
                Row.Height = New System.Windows.GridLength(lngRowSize - 1, System.Windows.GridUnitType.Star)
            End If

        Else
            Dim RowHeight = Row.Height
            Dim lngRowSize As Long

            If RowHeight.ToString = "*" Then
                lngRowSize = 1
            Else
                lngRowSize = Replace(RowHeight.ToString, "*", "")
            End If

            ' Upper bound: growth only happens from 2* or less, so 3* is the largest size
            ' reachable through this method.
            If lngRowSize <= 2 Then
                Row.Height = New System.Windows.GridLength(lngRowSize + 1, System.Windows.GridUnitType.Star)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the six letters ü, Ü, ä, Ä, ö and Ö are rewritten; ß and everything else pass through
    ''' unchanged. For example, "Größe" becomes "Groeße".
    ''' </summary>
    Friend Function ReplaceUmlaute(ByVal Value As String) As String
        ReplaceUmlaute = Replace(Replace(Replace(Replace(Replace(Replace(Value, "ü", "ue"), "Ü", "Ue"), "ä", "ae"), "Ä", "Ae"), "ö", "oe"), "Ö", "Oe")

    End Function

    ''' <summary>
    ''' Maps DB object IDs to XAML component paths in DicPages. Two fixed pages are added first,
    ''' then every tblDBObject row whose ObjectCodeDescription begins with "OpenPage(".
    ''' </summary>
    Friend Sub FillPageDictionary()
        ' These negative keys go in before the database rows, so a row with the same ID is skipped
        ' by the ContainsKey check below. They are added without such a check themselves.
        DicPages.Add(-1, "/ValtaRel;component/Module/Portal/Page_Portal.xaml")
        DicPages.Add(-2, "/ValtaRel;component/Main/Pages/Page_SearchResults.xaml")
        Using SQLconPages As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmdPages As SQLiteCommand = New SQLiteCommand("
        SELECT ObjectCodeDescription, DBObjectID
        FROM tblDBObject
        WHERE ObjectCodeDescription LIKE @Prefix", SQLconPages)
                ' The trailing % turns the parameter into a prefix match, and the pattern is
                ' passed as a parameter value rather than as SQL text.
                cmdPages.Parameters.AddWithValue("@Prefix", "OpenPage(%")
                Using dread As SQLiteDataReader = cmdPages.ExecuteReader()
                    While dread.Read()
                        ' Zeichenkette
                        Dim objectCodeDescription As String = dread.GetString(0) ' Daten einlesen
                        ' ID auslesen
                        Dim dbObjectID As Long = dread.GetInt64(1)

                        ' Strips every "(" prefix and every ")" and splits on commas, so
                        ' "OpenPage(12, /ValtaRel;component/X.xaml)" yields the trimmed path
                        ' "/ValtaRel;component/X.xaml" (a "|<DBObjectID>" after the path, which
                        ' ClsDynamicFunctions.OpenPage reads, is cut off). Any other part count stores an empty path
                        ' for that ID.
                        Dim parts() As String = objectCodeDescription.Replace("OpenPage(", "").Replace(")", "").Split(",")
                        Dim str_Page As String = ""

                        If parts.Length = 2 Then
                            'Neue Page
                            str_Page = Split(parts(1).Trim, "|")(0)
                        Else
                            'Alte Page
                        End If
                        ' The first row for an ID wins. Later rows with the same DBObjectID are
                        ' ignored instead of overwriting the stored path.
                        If Not DicPages.ContainsKey(dbObjectID) Then
                            DicPages.Add(dbObjectID, str_Page)
                        End If
                    End While
                End Using

            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Moves the Frame hosted in a detached MetroWindow into a new tab of
    ''' MainWindow_Global.TabControl_Main, then closes that window. It only acts when e is Nothing
    ''' or the click came from a text Run.
    ''' </summary>
    Public Sub NotchPageIn(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)

        Dim b As Border = Nothing
        Dim grd As Grid
        Dim mWin As MahApps.Metro.Controls.MetroWindow
        Dim frm As Frame = Nothing
        Dim elm As Object
        If IsNothing(e) OrElse e.OriginalSource.ToString = "System.Windows.Documents.Run" Then
            mWin = CType(sender, MahApps.Metro.Controls.MetroWindow)

            ' The window's Content must be a Grid. The first Border among its children must hold a
            ' Frame, otherwise b and frm stay Nothing.
            grd = CType(mWin.Content, Grid)
            For Each element In grd.Children
                elm = element
                If elm.GetType.Name = "Border" Then
                    b = CType(elm, Border)
                    frm = CType(b.Child, Frame)
                    Exit For
                End If

            Next

            Dim NotchMain_Global As New MainWindow
            Dim NotchBorder As New Border
            Dim NotchGrid As New Grid
            Dim NotchPage As String
            NotchPage = frm.Source.ToString
            Dim NotchFrame As Frame = frm
            ' A WPF element can have only one parent, so the frame is taken out of the border
            ' before it becomes the tab's content further down.
            b.Child = Nothing

            ' This is a late-bound walk: Frame.Content is the page, and the page's Content is its
            ' root Grid. Inside brdUeberschrift, the second child of the inner Grid is a Border
            ' whose StackPanel holds the header buttons.
            For Each child In NotchFrame.Content.content.Children    ' Grid

                If child.name = "brdUeberschrift" Then
                    Dim UeberschriftPanel As StackPanel = CType(CType(CType(CType(child, Border).Child, Grid).Children(1), Border).Child, StackPanel)
                    If UeberschriftPanel.GetType.Name = "StackPanel" Then
                        For Each element In UeberschriftPanel.Children
                            Dim stp_element As Object = element
                            ' Inside a tab, the notch-out and close buttons are shown and the
                            ' notch-in button is hidden. The notch-in button's Tag receives the
                            ' MainWindow instance created above.
                            If stp_element.name = "btnNotchOut" Then
                                stp_element.Visibility = Visibility.Visible
                            ElseIf stp_element.name = "btnNotchIn" Then
                                stp_element.Visibility = Visibility.Collapsed
                                stp_element.tag = NotchMain_Global
                            ElseIf stp_element.name = "btnClosePage" Then
                                stp_element.Visibility = Visibility.Visible
                            End If
                        Next
                    End If
                End If
            Next
            ' New TabItem with Notched Out Page
            Dim NewTab As New MahApps.Metro.Controls.MetroTabItem()
            ' Double-clicking the tab runs NotchPageOut, which starts a separate process for the
            ' page and removes the tab again.
            AddHandler NewTab.MouseDoubleClick, AddressOf NotchPageOut
            ' The header is the page's ToString with "ValtaRel.MainPage" removed. For a page type
            ' named ValtaRel.MainPageKunden, the header would read "Kunden".
            NewTab.Header = Replace(NotchFrame.Content.ToString, "ValtaRel.MainPage", "")
            NewTab.SetValue(MahApps.Metro.Controls.HeaderedControlHelper.HeaderFontSizeProperty, 13.0) ' Define font size value
            NewTab.CloseButtonEnabled = True
            NewTab.CloseButtonMargin = New Thickness(0, 2.5, 1, 2.5)

            NewTab.Content = NotchFrame
            MainWindow_Global.TabControl_Main.Items.Add(NewTab)
            MainWindow_Global.TabControl_Main.SelectedItem = NewTab

            ' The frame now lives in the tab, so the window can close. Its lock entry is then
            ' removed in the same way CloseNotchedWindow does it.
            mWin.Close()
            mWin = Nothing
            If DicLockObjects.ContainsKey(lngActDBObjectID) Then
                DicLockObjects.Remove(lngActDBObjectID)
            End If

        End If

    End Sub

    Private Sub CloseNotchedWindow()
        If DicLockObjects.ContainsKey(lngActDBObjectID) Then
            DicLockObjects.Remove(lngActDBObjectID)
        End If
    End Sub


    ''' <summary>
    ''' Tag must be "module|id" with at least one pipe. For example, "Kunden|42" sets strActModul to
    ''' "Kunden" and lngActDBObjectID to 42. A Nothing Tag counts as empty through the &amp; Nothing
    ''' concatenation and is skipped.
    ''' </summary>
    Private Sub NotchedWindow_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)

        If Len(sender.tag & Nothing) > 0 Then


            strActModul = Split(sender.tag, "|")(0)
            lngActDBObjectID = Split(sender.tag, "|")(1)


        End If

    End Sub

    ''' <summary>
    ''' Flashes a button's background and caption colour from the From colours to the To colours and
    ''' back. Because of AutoReverse, a DurationTime of 0.5 gives one second in total. Content must
    ''' be a StackPanel whose second child is the caption TextBlock.
    ''' </summary>
    Public Sub ShowSavingAnimation(btn As Button, SaveText As String, Button_FromColor As Color, Button_ToColor As Color, TextBlock_FromColor As Color, TextBlock_ToColor As Color, DurationTime As Double)

        Dim cmg As Button
        cmg = btn

        ' blnWasDisabled ends up False exactly when the button started out disabled. That case
        ' enables the button for the animation and re-disables it on completion.
        Dim blnWasDisabled = True

        Dim StpPnl As StackPanel = cmg.Content
        Dim Txtbl As TextBlock = StpPnl.Children(1)
        Dim OldText As String
        OldText = Txtbl.Text

        If cmg.IsEnabled = False Then
            blnWasDisabled = False
            cmg.IsEnabled = True
        End If

        ' An empty or Nothing SaveText keeps the current caption for the duration of the flash.
        If Len(SaveText & Nothing) > 0 Then

            Txtbl.Text = SaveText

        End If

        ' A fresh brush is animated on every call, so the button's previous Background brush is
        ' not touched.
        Dim dccb As New SolidColorBrush

        Dim ca_Background As New ColorAnimation
        ca_Background.Duration = New Duration(TimeSpan.FromSeconds(DurationTime))
        ca_Background.AutoReverse = True
        ca_Background.From = Button_FromColor
        ca_Background.To = Button_ToColor

        Dim ca_backgroundEaseOut As New CircleEase
        ca_backgroundEaseOut.EasingMode = EasingMode.EaseOut
        ca_Background.EasingFunction = ca_backgroundEaseOut
        If blnWasDisabled = False Then
            ' Clearing the local Background lets the style's brush return before the button is
            ' disabled again. Enabled buttons keep the animated brush, which holds the From colour
            ' after reversing.
            AddHandler ca_Background.Completed, Sub() cmg.ClearValue(Button.BackgroundProperty)
            AddHandler ca_Background.Completed, Sub() cmg.IsEnabled = False
        End If

        dccb.BeginAnimation(SolidColorBrush.ColorProperty, ca_Background)
        cmg.Background = dccb

        Dim dccf As New SolidColorBrush
        Dim ca_Foreground As New ColorAnimation
        ca_Foreground.Duration = New Duration(TimeSpan.FromSeconds(DurationTime))
        ca_Foreground.AutoReverse = True
        ca_Foreground.From = TextBlock_FromColor
        ca_Foreground.To = TextBlock_ToColor

        Dim ca_ForegroundEaseOut As New CircleEase
        ca_ForegroundEaseOut.EasingMode = EasingMode.EaseOut
        ca_Foreground.EasingFunction = ca_ForegroundEaseOut
        ' The caption is restored when the foreground animation ends. Both animations share
        ' DurationTime, so they finish together.
        AddHandler ca_Foreground.Completed, Sub(s, ev) Txtbl.Text = OldText
        dccf.BeginAnimation(SolidColorBrush.ColorProperty, ca_Foreground)
        Txtbl.Foreground = dccf

    End Sub

    ''' <summary>
    ''' Reopens the current page in a new ValtaRel.exe process and removes its tab. With client 3,
    ''' user 7 and object 42, the arguments read "1||3|7|0|42|" followed by lngActYear.
    ''' </summary>
    Public Sub NotchPageOut(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

        Dim NotchUrl As String = strActApplicationPath + "ValtaRel.exe"
        Dim NotchArgs As String = ("1||" & lngActClientID & "|" & lngActUserID & "|0" & "|" & lngActDBObjectID & "|" & lngActYear)
        System.Diagnostics.Process.Start(NotchUrl, NotchArgs)
        RemoveTabItem()
    End Sub

    ''' <summary>
    ''' Returns DBObjectMenuID from the first matching tblDBObjectMenu row. It searches by
    ''' DBObjectID when that value is positive, otherwise by MenuName, and a Nothing name is
    ''' searched as "". With no row the result stays 0, and Nz turns a DBNull value into 0.
    ''' </summary>
    Public Function GetActMenuID(Optional Modulname As String = "", Optional DBObjectID As Long = 0) As Long
        Using SQLConSys As SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Dim strSQL As String
            If DBObjectID > 0 Then
                strSQL = "SELECT tblDBObjectMenu.DBObjectMenuID
                FROM tblDBObjectMenu
                WHERE (((tblDBObjectMenu.DBObjectID)='" & DBObjectID & "'))"
            Else
                strSQL = "SELECT tblDBObjectMenu.DBObjectMenuID
                FROM tblDBObjectMenu
                WHERE (((tblDBObjectMenu.MenuName)=@MenuName))"
            End If

            Using theCmd As SQLiteCommand = New SQLiteCommand(strSQL, SQLConSys)
                If Not DBObjectID > 0 Then
                    theCmd.Parameters.AddWithValue("@MenuName", If(Modulname, ""))
                End If
                Using dread As SQLiteDataReader = theCmd.ExecuteReader()

                    If dread.Read Then
                        GetActMenuID = Nz(dread.GetValue(0), 0)
                    End If
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Writes boolUseProxy and strActProxyServer into the system.net section of the running
    ''' program's config file, then replaces the per-user, per-machine proxy row in tblFieldValue.
    ''' It returns True only after both steps have been reached. A missing file, unloadable XML or a
    ''' missing system.net section all return False.
    ''' </summary>
    Public Function SaveProxy() As Boolean
        ' This is the running executable's own config file, e.g. "ValtaRel.exe.config".
        Dim config As String = AppDomain.CurrentDomain.BaseDirectory & AppDomain.CurrentDomain.FriendlyName & ".config"

        If Not File.Exists(config) Then
            MsgBox("Die " & AppDomain.CurrentDomain.FriendlyName & ".config-Datei wurde nicht gefunden!")
        Else
            Dim xd As New XmlDocument
            Try
                xd.Load(config) ' open / load config xml
            Catch ex As Exception
                MessageBox.Show("Fehler beim Anlegen des Nutzers")
                Exit Function
            End Try

            Dim blnFoundSystemNet As Boolean = False
            For Each eachElement In xd.DocumentElement.ChildNodes ' loop into inner components of config
                If eachElement.Name.ToLower = "system.net" Then  ' check for the system.net Element
                    blnFoundSystemNet = True

                    For Each secondlevelnode In eachElement.ChildNodes
                        ' Only the first attribute of each node is examined. A node whose
                        ' "enabled" attribute is not listed first is therefore left unchanged.
                        If secondlevelnode.Attributes IsNot Nothing AndAlso secondlevelnode.Attributes.Count > 0 AndAlso secondlevelnode.Attributes(0).name.tolower = "enabled" Then
                            ' Boolean.ToString gives "True" or "False", which is lowered to the
                            ' "true" or "false" form written into the config.
                            secondlevelnode.Attributes(0).value = boolUseProxy.ToString.ToLower
                        End If

                        For Each ChildNode_ProxyServer In secondlevelnode.childnodes
                            If ChildNode_ProxyServer.Attributes IsNot Nothing AndAlso ChildNode_ProxyServer.Attributes.Count > 0 AndAlso ChildNode_ProxyServer.Attributes(0).name.tolower = "proxyaddress" Then
                                ' The fallback address is written back into strActProxyServer, so
                                ' the database row below receives it too.
                                If Len(strActProxyServer & Nothing) = 0 Then
                                    strActProxyServer = "http://0.0.0.0:0"
                                End If
                                ChildNode_ProxyServer.Attributes(0).value = strActProxyServer
                            End If
                        Next
                    Next
                End If
            Next

            If Not blnFoundSystemNet Then
                MsgBox("Die Eintragungen für Proxy wurden nicht gefunden!")
                Exit Function
            End If
            ' The file is saved before the database work. If the DELETE fails, its message is
            ' shown and SetFieldValue still runs.
            xd.Save(config)
            Using sqlcon As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                ' Single quotes in the user and machine names are doubled so the SQL string
                ' literals stay well formed.
                Dim strSQL As String = "DELETE FROM tblFieldValue
                WHERE ClientID=" & lngActClientID & " AND secondFieldValue='" & Replace(Environment.UserName, "'", "''") & "' AND [Group]= 'ValtaRel|Proxyserver' AND thirdFieldValue='" & Replace(Environment.MachineName, "'", "''") & "'"
                Try
                    ExecuteSQLString(strSQL, sqlcon, 0, Nothing)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

                ' CLng on a VB Boolean gives -1 for True and 0 for False, and that number is what
                ' gets stored.
                SetFieldValue(Environment.UserName, strActProxyServer, lngActClientID, CLng(boolUseProxy), "", "ValtaRel|Proxyserver", Environment.MachineName, "", sqlcon)
            End Using
            SaveProxy = True
        End If


    End Function

    ''' <summary>
    ''' In save mode, Variable is written into InnerText and returned. Otherwise InnerText is
    ''' returned with line breaks removed and spaces trimmed, so a value spread over lines around
    ''' "host" comes back as "host".
    ''' </summary>
    Private Function CheckChildNodes(save As Boolean, Childnode As Object, Variable As Object) As String
        If save Then
            Childnode.InnerText = Variable
            CheckChildNodes = Variable
        Else
            CheckChildNodes = Trim(Replace(Childnode.InnerText, vbNewLine, ""))
        End If
    End Function

    ''' <summary>
    ''' Ends the whole process with exit code 0 straight away, regardless of any open windows.
    ''' </summary>
    Public Sub CloseApplication()
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Runs only while Ctrl is held. A single wheel notch (±120) moves dblActZoomValue by 0.01,
    ''' e.g. 1.00 to 1.01. Other delta values leave the zoom value unchanged, but SetWindowZoom is
    ''' still called.
    ''' </summary>
    Public Sub ZoomOnMouseWheel(sender As Object, e As MouseWheelEventArgs)

        If My.Computer.Keyboard.CtrlKeyDown Then
            If e.Delta = 120 Then
                dblActZoomValue = dblActZoomValue + 0.01
            ElseIf e.Delta = -120 Then
                dblActZoomValue = dblActZoomValue - 0.01
            End If

            Dim cls As New ClsDynamicFunctions
            cls.SetWindowZoom()
        End If
    End Sub

    ''' <summary>
    ''' Replaces Sin(x), Cos(x) and Tan(x) with their values in radians using invariant culture,
    ''' then lets DataTable.Compute evaluate the rest. For example, "2*Sin(0)+1" becomes "2*0+1" and
    ''' yields 1. The lazy .*? stops at the first ")", so each argument must be a plain number.
    ''' </summary>
    Public Function Eval(ByVal Expression As String)
        Dim data_table As New DataTable()

        'Replace Sin, Cos and Tan with values using the regular expressions
        Dim newExp As String = _
         System.Text.RegularExpressions.Regex.Replace( _
         Expression, _
         "(?<func>Sin|Cos|Tan)\((?<arg>.*?)\)", _
         New System.Text.RegularExpressions.MatchEvaluator(Function(match As System.Text.RegularExpressions.Match)
                                                               Select Case match.Groups("func").Value
                                                                   Case "Sin"
                                                                       Return Math.Sin(Double.Parse(match.Groups("arg").Value, System.Globalization.CultureInfo.InvariantCulture)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                                                   Case "Cos"
                                                                       Return Math.Cos(Double.Parse(match.Groups("arg").Value, System.Globalization.CultureInfo.InvariantCulture)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                                                   ' The pattern only admits Sin, Cos or Tan, so this
                                                                   ' branch only ever sees Tan. Lowercase names such as
                                                                   ' "sin(" do not match and reach Compute unchanged.
                                                                   Case Else
                                                                       Return Math.Tan(Double.Parse(match.Groups("arg").Value, System.Globalization.CultureInfo.InvariantCulture)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                                               End Select
                                                           End Function))

        Return data_table.Compute(newExp, Nothing)
    End Function

    ''' <summary>
    ''' Rewrites the first MenuItem whose header starts with "Notizen" to show the notes count, e.g.
    ''' "Notizen (3)". The new header keeps that prefix, so repeated calls refresh the count. A SQL
    ''' connection is opened only once such an item is found.
    ''' </summary>
    Public Sub SetDDB_OwnNotes(DDB As MahApps.Metro.Controls.DropDownButton)
        For i = 0 To DDB.Items.Count - 1
            If DDB.Items(i).GetType.Name = "MenuItem" Then
                If Left(DDB.Items(i).header, 7) = "Notizen" Then
                    Using SQLCONSys As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5L, True, True, Nothing, -1)
                        DDB.Items(i).header = "Notizen (" & GetValues.GetObjectNotesCount(lngActClientID, SQLCONSys) & ")"
                    End Using
                    Exit For
                End If
            End If
        Next

    End Sub


End Module
