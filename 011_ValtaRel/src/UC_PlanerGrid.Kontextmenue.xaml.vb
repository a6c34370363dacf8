' Builds and opens the planner grid's right-click menu from scratch on each right mouse release,
' but only when the grid is editable and the first selected cell lies in a date column. The menu's
' contents depend on lngActDBObjectID: absence entries, working-time types inside a scrolling
' panel, time-recording actions, or frame-time types. Each list is read from the database over one
' connection opened for that click. Entries that book a type carry their row ID in Tag and all go
' to DoBuchung, while action entries carry the clicked element (e.Source) in Tag for their own
' handlers. Model functions, marking and deleting sit in a "Funktionen" submenu that is always
' added first, and the finished menu is kept in the CTM field and then opened.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports Syncfusion.Windows.Shared
Imports System.Data.SqlTypes
Imports System.Windows.Documents
Imports ValtaRel.Models
Imports System.ComponentModel
Imports ValtaRel.Messages
Imports Syncfusion.UI.Xaml.Grid
Imports cyneren.base

Partial Public Class UC_PlanerGrid
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Runs on right-button release over DGMain. Every exit path other than the final IsOpen leaves
    ''' the previous CTM untouched and shows nothing, so the checks below are the only gate for the
    ''' menu.
    ''' </summary>
    Private Sub DGMain_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Declared outside the per-cell loop in case 121 so that the last alert TextBlock built
        ' there is still available after the loop, when it is added to the menu.
        Dim winterzeitAlert As TextBlock = Nothing

        ' In read-only mode the handler does nothing at all, so no booking, copy or delete entry
        ' can be reached through this menu.
        If Not boolReadOnly Then
            'get clicked cell index
            Dim intSelectedCells As Integer = DGMain.GetSelectedCells.Count
            ' With no selected cell there is no column to read a date from, so the menu is
            ' skipped.
            If intSelectedCells > 0 Then
                ' Date columns are recognised only by a purely numeric MappingName, in the
                ' ddMMyyyy form parsed below. Only the first selected cell is tested, so a
                ' selection that starts on a non-date column (such as a name column) gets no menu,
                ' even if later cells are dates.
                Dim boolFirstCellIsDate As Boolean = IsNumeric(DGMain.GetSelectedCells(0).Column.MappingName)

                If boolFirstCellIsDate Then
                    ' A new ContextMenu replaces CTM on every click, so items, handlers and
                    ' captured Tags from an earlier right-click are never reused.
                    CTM = New ContextMenu()
                    ' TryFindResource returns Nothing for a missing key instead of throwing, so a
                    ' missing template leaves the menu with its default look.
                    CTM.Template = System.Windows.Application.Current.TryFindResource("Template_ContextMenu_Planer")
                    ' A freshly created menu has no ScaleTransform, so this branch normally runs
                    ' and scales the menu on both axes by the grid's current zoom value, so it
                    ' matches the zoomed grid.
                    Dim zoomTransform As ScaleTransform = TryCast(CTM.LayoutTransform, ScaleTransform)
                    If zoomTransform Is Nothing Then
                        zoomTransform = New ScaleTransform(dblActZoomValue, dblActZoomValue)
                        CTM.LayoutTransform = zoomTransform
                    End If

                    ' Submenu for model, marking and delete functions. It is added as the first
                    ' top-level item, and later steps fill it depending on the case and then
                    ' append the shared entries after the Select.
                    Dim Funktionen As New MenuItem
                    Funktionen.Header = "Funktionen"
                    Funktionen.Margin = New Thickness(0, 0, 0, 0)
                    ' Handlers read the element that was clicked from Tag, which is why most
                    ' action items below copy e.Source into their Tag.
                    Funktionen.Tag = e.Source
                    ' Me.FindResource throws when the key cannot be found from this control
                    ' upward, unlike the TryFindResource call used for the menu template.
                    Funktionen.Template = Me.FindResource("Template_ContextMenuSub")
                    CTM.Items.Add(Funktionen)

                    ' Parses the first selected column name as ddMMyyyy, then Left converts that
                    ' Date to the culture's date text and keeps six characters. With a
                    ' day.month.year pattern that is the day, the month and the trailing dot, and
                    ' it is used only in the "Modell ab ..." headers.
                    Dim selDate As String = Left(Date.ParseExact(DGMain.GetSelectedCells(0).Column.MappingName, "ddMMyyyy", Nothing), 6)
                    ' One connection serves every query of the chosen case and is disposed at End
                    ' Using, before the shared Funktionen entries are added. Those shared entries
                    ' need no database access.
                    Using SQLConn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                        ' Selects which menu to build. Any other object ID falls through with no
                        ' case-specific items, leaving only the Funktionen submenu and its shared
                        ' entries.
                        Select Case lngActDBObjectID
                            Case 77 'Fehlzeiten
                                'Edit DoBuchung
                                Dim mnuKorrekturid As New MenuItem
                                ' In this case, the action items go straight onto the top level of
                                ' CTM, not into Funktionen.
                                mnuKorrekturid.Header = "Fehlzeiten bearbeiten"
                                mnuKorrekturid.Tag = e.Source
                                mnuKorrekturid.Icon = "/ValtaRel;component/Medien/Icons/edit_16px.png"
                                mnuKorrekturid.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                AddHandler mnuKorrekturid.Click, AddressOf EditFehlzeiten_Click
                                CTM.Items.Add(mnuKorrekturid)

                                'BuchungFortschreiben
                                Dim mnuBuchungFortschreiben As New MenuItem
                                mnuBuchungFortschreiben.Header = "Fortschreiben"
                                mnuBuchungFortschreiben.Tag = e.Source
                                mnuBuchungFortschreiben.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                AddHandler mnuBuchungFortschreiben.Click, AddressOf BuchungFortschreiben
                                CTM.Items.Add(mnuBuchungFortschreiben)

                                ' Separates the action items from the list of absence types that
                                ' follows.
                                CTM.Items.Add(New Separator() With {
                                    .Template = System.Windows.Application.Current.FindResource("VsMenuSep"),
                                    .Margin = New Thickness(0)
                                })

                                ' Lists the absence types of the current client only. The HexFarbe
                                ' column is selected, but the swatch colour below comes from
                                ' DicBGColors_Fehlzeiten.
                                Dim sqlFehlzeiten As String = "SELECT tblFehlzeiten.FehlzeitenID, tblFehlzeiten.Fehlzeiten, tblFehlzeiten.Kurzbez, tblFehlzeiten.HexFarbe
                    FROM tblFehlzeiten
                    WHERE (((tblFehlzeiten.ClientID)=@ClientID))"

                                Using SQLCmd As New SqlCommand(sqlFehlzeiten, SQLConn)
                                    ' The client ID goes in as a parameter, not concatenated into
                                    ' the SQL text.
                                    SQLCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                                    Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                                        While SQLReader.Read
                                            Dim BGColor As SolidColorBrush
                                            ' Colours are keyed by the short code (Kurzbez) here,
                                            ' unlike the working-time lists, which key by TypID. A
                                            ' code missing from the dictionary gets the
                                            ' Default_Gray resource.
                                            If DicBGColors_Fehlzeiten.ContainsKey(SQLReader("Kurzbez")) Then
                                                ' BrushConverter turns the stored colour string into
                                                ' a brush. A string it cannot parse makes
                                                ' ConvertFromString throw, which ends the handler
                                                ' before the menu opens.
                                                BGColor = New BrushConverter().ConvertFromString(DicBGColors_Fehlzeiten(SQLReader("Kurzbez")))
                                            Else
                                                BGColor = Me.FindResource("Default_Gray")
                                            End If
                                            Dim Stack As New StackPanel With {.Orientation = Orientation.Horizontal}
                                            ' A 32 by 16 swatch showing the type's colour with its
                                            ' short code inside. The negative left margin shifts
                                            ' it 25 units left of where the layout would place it.
                                            Dim BorderFarbe As New Border With {
                                                .Height = 16,
                                                .Width = 32,
                                                .Background = BGColor,
                                                .CornerRadius = New CornerRadius(0),
                                                .Margin = New Thickness(-25, 0, 5, 0),
                                                .BorderThickness = New Thickness(1),
                                                .BorderBrush = clsThememanager.BorderLine_Gray}

                                            Dim txtShort As New TextBlock With {
                                                .Text = SQLReader("Kurzbez"),
                                                .VerticalAlignment = VerticalAlignment.Center,
                                                .TextAlignment = TextAlignment.Center,
                                                .FontSize = 9,
                                                .FontWeight = FontWeights.SemiBold,
                                                .Foreground = cyneren.base.Colors.GetReverseColor(BGColor, 0.55)
                                            }
                                            BorderFarbe.Child = txtShort
                                            Dim txt As New TextBlock With {
                                                .Text = SQLReader("Fehlzeiten"),
                                                .VerticalAlignment = VerticalAlignment.Center,
                                                .FontSize = 13,
                                                .FontWeight = FontWeights.SemiBold,
                                                .Foreground = clsThememanager.Default_Black,
                                                .Margin = New Thickness(5, 0, 10, 0)
                                            }

                                            Stack.Children.Add(BorderFarbe)
                                            Stack.Children.Add(txt)

                                            Dim mnuBuchung As New MenuItem
                                            ' The header is a composite panel (swatch plus name),
                                            ' not a string, so the item shows the colour box and
                                            ' the long name side by side.
                                            mnuBuchung.Header = Stack
                                            ' The row ID is the only value that tells these items
                                            ' apart, because all of them share the DoBuchung
                                            ' handler.
                                            mnuBuchung.Tag = SQLReader("FehlzeitenID")
                                            mnuBuchung.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                            AddHandler mnuBuchung.Click, AddressOf DoBuchung
                                            CTM.Items.Add(mnuBuchung)
                                        End While
                                    End Using
                                End Using

                            'CONTEXTMENU von Arbeitszeiten:
                            Case 121 'Erfassungsmodell_II
                                'ERSTELLE ARBEITSZEITEN MENU-----------------------------------------------------
                                Dim mnuArbeitszeitenFortschreiben As New MenuItem
                                ' These model functions go into the Funktionen submenu, while the
                                ' type list below goes to the top level inside a scroll panel.
                                mnuArbeitszeitenFortschreiben.Header = "Modell ab " & selDate & " fortschreiben"
                                mnuArbeitszeitenFortschreiben.Tag = e.Source
                                mnuArbeitszeitenFortschreiben.Icon = "/ValtaRel;component/Medien/Icons/finish_32px.png"
                                mnuArbeitszeitenFortschreiben.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                AddHandler mnuArbeitszeitenFortschreiben.Click, AddressOf ArbeitszeitenFortschreiben_Click
                                Funktionen.Items.Add(mnuArbeitszeitenFortschreiben)

                                ' This separator is added to the top level, so it sits under
                                ' Funktionen and above any time-shift alert and the type list.
                                CTM.Items.Add(New Separator() With {
                                    .Template = System.Windows.Application.Current.FindResource("VsMenuSep"),
                                    .Margin = New Thickness(0)})

                                Dim mnuModellKopieren As New MenuItem
                                mnuModellKopieren.Header = "Modell ab " & selDate & " kopieren"
                                mnuModellKopieren.Tag = e.Source
                                mnuModellKopieren.Icon = "/ValtaRel;component/Medien/Icons/copy_32px.png"
                                mnuModellKopieren.Template = Me.FindResource("Template_ContextMenuSub_Planer")

                                ' Selection size was already checked above 0 before the menu was
                                ' built, so this test disables the copy entry only if the
                                ' selection changes in between.
                                If DGMain.GetSelectedCells.Count = 0 Then
                                    mnuModellKopieren.Opacity = 0.5
                                    mnuModellKopieren.IsEnabled = False
                                End If

                                AddHandler mnuModellKopieren.Click, AddressOf CopyArbeitszeiten_Click
                                Funktionen.Items.Add(mnuModellKopieren)

                                ' The insert entries appear only after a model has been copied,
                                ' that is, when strCopiedArbeitszeitPersNr holds at least one
                                ' character. The header shows the person looked up in DicPersonal
                                ' and the first five characters of the copied start date, followed
                                ' by a dot.
                                If strCopiedArbeitszeitPersNr.Count > 0 Then
                                    Dim mnuArbeitszeitenFortschreiben2 As New MenuItem
                                    mnuArbeitszeitenFortschreiben2.Header = "Modell von " & DicPersonal(strCopiedArbeitszeitPersNr) & " ab " & Left(datCopiedArbeitszeitStart, 5) & ". einfügen"
                                    mnuArbeitszeitenFortschreiben2.Tag = e.Source
                                    mnuArbeitszeitenFortschreiben2.Icon = "/ValtaRel;component/Medien/Icons/nextnumber_16px.png"
                                    mnuArbeitszeitenFortschreiben2.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                    AddHandler mnuArbeitszeitenFortschreiben2.Click, AddressOf ArbeitszeitenInsert_Click
                                    Funktionen.Items.Add(mnuArbeitszeitenFortschreiben2)

                                    ' Admin mode adds a second insert entry that goes to the
                                    ' separate "for all" handler.
                                    If boolAdminMode Then
                                        Dim mnuArbeitszeitenFortschreiben3 As New MenuItem
                                        mnuArbeitszeitenFortschreiben3.Header = "Modell von " & DicPersonal(strCopiedArbeitszeitPersNr) & " ab " & Left(datCopiedArbeitszeitStart, 5) & ". für alle einfügen"
                                        mnuArbeitszeitenFortschreiben3.Tag = e.Source
                                        mnuArbeitszeitenFortschreiben3.Icon = "/ValtaRel;component/Medien/Icons/nextnumber_16px.png"
                                        mnuArbeitszeitenFortschreiben3.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                        AddHandler mnuArbeitszeitenFortschreiben3.Click, AddressOf ArbeitszeitenInsert_ForAll_Click
                                        Funktionen.Items.Add(mnuArbeitszeitenFortschreiben3)
                                    End If
                                End If
                                '------------------------------------------------------------------------------------------------

                                'Markierte Zellen checken, ob Zeitverschiebung cboVerschiebung ist
                                Dim ListOfVerschiebungIDs As New List(Of Long)
                                ' Runs one query per selected cell. A large selection therefore
                                ' means as many round trips over the shared connection.
                                For index = 0 To DGMain.GetSelectedCells.Count - 1
                                    Dim strVerschiebungName As String = ""
                                    ' Assumes that every selected column name is a ddMMyyyy date.
                                    ' A selected non-date column past the first cell would make
                                    ' ParseExact throw.
                                    Dim datEinlesezeitraum As Date = Date.ParseExact(DGMain.GetSelectedCells(index).Column.MappingName, "ddMMyyyy", Nothing)

                                    ' Converting through the short date string and back yields a
                                    ' date-only value for the BETWEEN comparison.
                                    Dim DGActDate As Date = CDate(datEinlesezeitraum.ToShortDateString) 'Date ohne Time

                                    ' Finds every time-shift period whose start and end dates
                                    ' include the cell's date. The same period can match several
                                    ' cells.
                                    Dim sqlWinterzeitAlert As String = "SELECT WinterzeitID, Verschiebung FROM tblArbeitszeitUmstellung
                        WHERE @Datum BETWEEN BeginnDatum AND EndeDatum"

                                    Using SQLCmd As New SqlCommand(sqlWinterzeitAlert, SQLConn)
                                        SQLCmd.Parameters.AddWithValue("@Datum", Functions.FormatDateToSQLDate(DGActDate))
                                        Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                                            While SQLReader.Read
                                                ' Each period ID is handled once, so a period
                                                ' covering many selected cells produces one alert
                                                ' and counts once in the list.
                                                If Not ListOfVerschiebungIDs.Contains(SQLReader("WinterzeitID")) Then
                                                    ListOfVerschiebungIDs.Add(SQLReader("WinterzeitID"))
                                                    ' A positive shift gets an explicit plus sign, and a
                                                    ' zero or negative value prints as stored. For
                                                    ' example, 1 gives "(+1 Std.)" and -1 gives "(-1
                                                    ' Std.)".
                                                    If SQLReader("Verschiebung") > 0 Then
                                                        strVerschiebungName = "Zeitverschiebung erkannt" & " " & "(+" & SQLReader("Verschiebung") & " " & "Std.)"
                                                    Else
                                                        strVerschiebungName = "Zeitverschiebung erkannt" & " " & "(" & SQLReader("Verschiebung") & " " & "Std.)"
                                                    End If
                                                    ' Each newly found period replaces the previous
                                                    ' TextBlock, so after the loop only the alert for
                                                    ' the last new period is left.
                                                    winterzeitAlert = New TextBlock With {
                                                        .Text = strVerschiebungName,
                                                        .Margin = New Thickness(-23.5, 0, 0, 0),
                                                        .FontSize = 11,
                                                        .FontWeight = FontWeights.SemiBold,
                                                        .Background = clsThememanager.Default_Yellow_Dark2,
                                                        .Foreground = clsThememanager.White,
                                                        .Padding = New Thickness(5)}
                                                End If

                                            End While
                                        End Using
                                    End Using

                                Next
                                ' An alert is shown only if at least one period matched a selected
                                ' date.
                                If Not IsNothing(winterzeitAlert) Then
                                    ' With two or more distinct periods, the single-period text of
                                    ' the surviving TextBlock is replaced by a generic message. In
                                    ' both branches, the one TextBlock becomes a plain menu item.
                                    If ListOfVerschiebungIDs.Count > 1 Then
                                        winterzeitAlert.Text = "Mehrere Zeitverschiebungen erkannt"
                                        CTM.Items.Add(winterzeitAlert)
                                    Else
                                        CTM.Items.Add(winterzeitAlert)
                                    End If

                                End If

                                'Einzelne Buchungstyen:
                                Dim myScrollViewer As New ScrollViewer With {
                                    .MaxHeight = 550,
                                    .VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                                }

                                Dim stackResults As New StackPanel With {
                                    .Orientation = Orientation.Vertical}

                                ' Unlike the absence and frame-time queries, this query also
                                ' leaves out types flagged as deleted (Deleted=0).
                                Dim sqlArbeitszeitTyp As String = "SELECT tblArbeitszeitTyp.TypID, tblArbeitszeitTyp.Typ, tblArbeitszeitTyp.UhrzeitVon,tblArbeitszeitTyp.UhrzeitBis,tblArbeitszeitTyp.NettoStd,tblArbeitszeitTyp.Pause, tblArbeitszeitTyp.HexFarbe
                    From tblArbeitszeitTyp
                    WHERE (((tblArbeitszeitTyp.ClientID)=@ClientID) and Deleted=0)"

                                Using SQLCmd As New SqlCommand(sqlArbeitszeitTyp, SQLConn)
                                    SQLCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                                    Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                                        While SQLReader.Read
                                            Dim BGColor As SolidColorBrush
                                            ' Colours are keyed by TypID here. A type without a
                                            ' dictionary entry falls back to Default_Gray.
                                            If DicBGColors_Arbeitszeiten.ContainsKey(SQLReader("TypID")) Then
                                                BGColor = New BrushConverter().ConvertFromString(DicBGColors_Arbeitszeiten(SQLReader("TypID")))
                                            Else
                                                BGColor = Me.FindResource("Default_Gray")
                                            End If

                                            Dim Stack As New StackPanel With {.Orientation = Orientation.Horizontal}
                                            Dim BorderFarbe As New Border With {
                                                .Height = 16,
                                                .Width = 32,
                                                .Background = BGColor,
                                                .CornerRadius = New CornerRadius(0),
                                                .Margin = New Thickness(-25, 0, 5, 0),
                                                .BorderThickness = New Thickness(1),
                                                .BorderBrush = clsThememanager.BorderLine_Gray}

                                            Dim strPause As String = ""
                                            ' Builds the subtitle from the first five characters
                                            ' of each time value. For example, 07:30:00 to
                                            ' 16:00:00 with net hours 8 and pause 0.5 gives "07:30
                                            ' - 16:00 = 8 Std. + 0.5 Std. Pause". The pause part
                                            ' is added only when Pause is above zero.
                                            If SQLReader("Pause") > 0 Then
                                                strPause = Left(SQLReader("UhrzeitVon"), 5) & " - " & Left(SQLReader("UhrzeitBis"), 5) & " = " & Left(SQLReader("NettoStd"), 5) & " Std. + " & SQLReader("Pause") & " Std. Pause"
                                            Else
                                                strPause = Left(SQLReader("UhrzeitVon"), 5) & " - " & Left(SQLReader("UhrzeitBis"), 5) & " = " & Left(SQLReader("NettoStd"), 5) & " Std."
                                            End If

                                            ' The type name and the time subtitle are stacked
                                            ' vertically beside the swatch.
                                            Dim StackHeader As New StackPanel With {.Orientation = Orientation.Vertical}

                                            Dim txt As New TextBlock With {
                                                .Text = SQLReader("Typ"),
                                                .VerticalAlignment = VerticalAlignment.Center,
                                                .FontSize = 13,
                                                .FontWeight = FontWeights.SemiBold,
                                                .Foreground = clsThememanager.Default_Black,
                                                .Margin = New Thickness(5, -2.5, 10, 0)
                                            }
                                            Dim txtPause As New TextBlock With {
                                                .Text = strPause,
                                                .VerticalAlignment = VerticalAlignment.Center,
                                                .FontSize = 9,
                                                .FontWeight = FontWeights.SemiBold,
                                                .Foreground = clsThememanager.Default_SlateGray_Subtitle,
                                                .Margin = New Thickness(5, -1, 10, 0)
                                            }

                                            StackHeader.Children.Add(txt)
                                            StackHeader.Children.Add(txtPause)

                                            Stack.Children.Add(BorderFarbe)
                                            Stack.Children.Add(StackHeader)

                                            Dim mnuBuchung As New MenuItem
                                            mnuBuchung.Header = Stack
                                            ' The TypID goes to DoBuchung through Tag, as the
                                            ' absence ID does in case 77.
                                            mnuBuchung.Tag = SQLReader("TypID")
                                            mnuBuchung.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                            AddHandler mnuBuchung.Click, AddressOf DoBuchung
                                            ' The items are added to the scroll panel's
                                            ' StackPanel, not to CTM, so they take part in the
                                            ' 550-unit scrolling area.
                                            stackResults.Children.Add(mnuBuchung)
                                        End While
                                    End Using
                                End Using

                                ' The negative horizontal and vertical margins widen the scroll
                                ' panel beyond the menu's item padding.
                                myScrollViewer.Margin = New Thickness(-30, -5, -30, -5)
                                myScrollViewer.Content = stackResults
                                CTM.Items.Add(myScrollViewer)

                            ' The time-recording view gets three top-level actions and no type
                            ' list, so no query runs on the connection in this case.
                            Case 101 'Zeiterfassung
                                Dim mnuKorrigieren As New MenuItem
                                ' Each of the three actions carries the clicked element in Tag and
                                ' goes to its own handler.
                                mnuKorrigieren.Header = "Zeiten korrigieren"
                                mnuKorrigieren.Tag = e.Source
                                mnuKorrigieren.Icon = "/ValtaRel;component/Medien/Icons/edit_16px.png"
                                mnuKorrigieren.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                AddHandler mnuKorrigieren.Click, AddressOf Zeiterfassung_Korrektur_Click
                                CTM.Items.Add(mnuKorrigieren)

                                Dim mnuTagesAnsicht As New MenuItem
                                mnuTagesAnsicht.Header = "Tagesansicht"
                                mnuTagesAnsicht.Tag = e.Source
                                mnuTagesAnsicht.Icon = "/ValtaRel;component/Medien/Icons/edit_16px.png"
                                mnuTagesAnsicht.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                AddHandler mnuTagesAnsicht.Click, AddressOf Zeiterfassung_Tagesansicht_Click
                                CTM.Items.Add(mnuTagesAnsicht)

                                Dim mnuWochenSummen As New MenuItem
                                mnuWochenSummen.Header = "Wochensummen"
                                mnuWochenSummen.Tag = e.Source
                                mnuWochenSummen.Icon = "/ValtaRel;component/Medien/Icons/edit_16px.png"
                                mnuWochenSummen.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                AddHandler mnuWochenSummen.Click, AddressOf Zeiterfassung_Wochensummen_Click
                                CTM.Items.Add(mnuWochenSummen)

                            Case 130 'Erfassungsmodell
                                'ERSTELLE MENU:-----------------------------------------------------
                                Dim mnuArbeitszeitenFortschreiben As New MenuItem
                                ' Same model functions as case 121, built the same way and placed
                                ' in Funktionen.
                                mnuArbeitszeitenFortschreiben.Header = "Modell ab " & selDate & " fortschreiben"
                                mnuArbeitszeitenFortschreiben.Tag = e.Source
                                mnuArbeitszeitenFortschreiben.Icon = "/ValtaRel;component/Medien/Icons/finish_32px.png"
                                mnuArbeitszeitenFortschreiben.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                AddHandler mnuArbeitszeitenFortschreiben.Click, AddressOf ArbeitszeitenFortschreiben_Click
                                Funktionen.Items.Add(mnuArbeitszeitenFortschreiben)

                                CTM.Items.Add(New Separator() With {
                                    .Template = System.Windows.Application.Current.FindResource("VsMenuSep"),
                                    .Margin = New Thickness(0)
                                })

                                ' The copy entry is disabled under the same condition as in case
                                ' 121.
                                Dim mnuModellKopieren As New MenuItem
                                mnuModellKopieren.Header = "Modell ab " & selDate & " kopieren"
                                mnuModellKopieren.Tag = e.Source
                                mnuModellKopieren.Icon = "/ValtaRel;component/Medien/Icons/copy_32px.png"
                                mnuModellKopieren.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                If DGMain.GetSelectedCells.Count = 0 Then
                                    mnuModellKopieren.Opacity = 0.5
                                    mnuModellKopieren.IsEnabled = False
                                End If
                                AddHandler mnuModellKopieren.Click, AddressOf CopyArbeitszeiten_Click
                                Funktionen.Items.Add(mnuModellKopieren)

                                ' As in case 121, the insert entries appear only while a copied
                                ' model is held, with the "for all" variant reserved for admin
                                ' mode.
                                If strCopiedArbeitszeitPersNr.Count > 0 Then
                                    Dim mnuArbeitszeitenFortschreiben2 As New MenuItem
                                    mnuArbeitszeitenFortschreiben2.Header = "Modell von " & DicPersonal(strCopiedArbeitszeitPersNr) & " ab " & Left(datCopiedArbeitszeitStart, 5) & ". einfügen"
                                    mnuArbeitszeitenFortschreiben2.Tag = e.Source
                                    mnuArbeitszeitenFortschreiben2.Icon = "/ValtaRel;component/Medien/Icons/nextnumber_16px.png"
                                    mnuArbeitszeitenFortschreiben2.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                    AddHandler mnuArbeitszeitenFortschreiben2.Click, AddressOf ArbeitszeitenInsert_Click
                                    Funktionen.Items.Add(mnuArbeitszeitenFortschreiben2)

                                    If boolAdminMode Then
                                        Dim mnuArbeitszeitenFortschreiben3 As New MenuItem
                                        mnuArbeitszeitenFortschreiben3.Header = "Modell von " & DicPersonal(strCopiedArbeitszeitPersNr) & " ab " & Left(datCopiedArbeitszeitStart, 5) & ". für alle einfügen"
                                        mnuArbeitszeitenFortschreiben3.Tag = e.Source
                                        mnuArbeitszeitenFortschreiben3.Icon = "/ValtaRel;component/Medien/Icons/nextnumber_16px.png"
                                        mnuArbeitszeitenFortschreiben3.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                        AddHandler mnuArbeitszeitenFortschreiben3.Click, AddressOf ArbeitszeitenInsert_ForAll_Click
                                        Funktionen.Items.Add(mnuArbeitszeitenFortschreiben3)
                                    End If
                                End If
                                '------------------------------------------------------------------------------------------------

                                Dim sqlRahmenZeitTyp As String = "SELECT tblRahmenZeitTyp.TypID, tblRahmenZeitTyp.Typ, tblRahmenZeitTyp.UhrzeitVon,tblRahmenZeitTyp.UhrzeitBis,tblRahmenZeitTyp.NettoStd,tblRahmenZeitTyp.Pause, tblRahmenZeitTyp.HexFarbe
                    FROM tblRahmenZeitTyp
                    WHERE (((tblRahmenZeitTyp.ClientID)=@ClientID))"

                                Using SQLCmd As New SqlCommand(sqlRahmenZeitTyp, SQLConn)
                                    SQLCmd.Parameters.AddWithValue("@ClientID", lngActClientID)
                                    Using SQLReader As SqlDataReader = SQLCmd.ExecuteReader
                                        While SQLReader.Read
                                            Dim BGColor As SolidColorBrush
                                            ' Frame-time colours come from their own dictionary,
                                            ' keyed by TypID, with the same Default_Gray fallback.
                                            If DicBGColors_Rahmenarbeitszeiten.ContainsKey(SQLReader("TypID")) Then
                                                BGColor = New BrushConverter().ConvertFromString(DicBGColors_Rahmenarbeitszeiten(SQLReader("TypID")))
                                            Else
                                                BGColor = Me.FindResource("Default_Gray")
                                            End If

                                            Dim Stack As New StackPanel With {.Orientation = Orientation.Horizontal}
                                            Dim BorderFarbe As New Border With {
                                                .Height = 16,
                                                .Width = 32,
                                                .Background = BGColor,
                                                .CornerRadius = New CornerRadius(0),
                                                .Margin = New Thickness(-25, 0, 5, 0),
                                                .BorderThickness = New Thickness(1),
                                                .BorderBrush = clsThememanager.BorderLine_Gray}

                                            Dim strPause As String = ""
                                            ' Nz turns a database NULL pause into 0 before the
                                            ' comparison. Both branches build the same subtitle,
                                            ' showing only the time span with no net hours or
                                            ' pause.
                                            If Functions.Nz(SQLReader("Pause"), 0) > 0 Then
                                                strPause = Left(SQLReader("UhrzeitVon"), 5) & " - " & Left(SQLReader("UhrzeitBis"), 5)
                                            Else
                                                strPause = Left(SQLReader("UhrzeitVon"), 5) & " - " & Left(SQLReader("UhrzeitBis"), 5)
                                            End If

                                            Dim StackHeader As New StackPanel With {.Orientation = Orientation.Vertical}

                                            Dim txt As New TextBlock With {
                                                .Text = SQLReader("Typ"),
                                                .VerticalAlignment = VerticalAlignment.Center,
                                                .FontSize = 13,
                                                .FontWeight = FontWeights.SemiBold,
                                                .Foreground = clsThememanager.Default_Black,
                                                .Margin = New Thickness(5, -2.5, 10, 0)
                                            }
                                            Dim txtPause As New TextBlock With {
                                                .Text = strPause,
                                                .VerticalAlignment = VerticalAlignment.Center,
                                                .FontSize = 9,
                                                .FontWeight = FontWeights.SemiBold,
                                                .Foreground = clsThememanager.Default_SlateGray_Subtitle,
                                                .Margin = New Thickness(5, -1, 10, 0)
                                            }

                                            StackHeader.Children.Add(txt)
                                            StackHeader.Children.Add(txtPause)

                                            Stack.Children.Add(BorderFarbe)
                                            Stack.Children.Add(StackHeader)

                                            Dim mnuBuchung As New MenuItem
                                            mnuBuchung.Header = Stack
                                            ' The frame-time TypID goes to the shared DoBuchung
                                            ' handler. These items go straight onto the top level
                                            ' of CTM, with no scroll panel.
                                            mnuBuchung.Tag = SQLReader("TypID")
                                            mnuBuchung.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                                            AddHandler mnuBuchung.Click, AddressOf DoBuchung
                                            CTM.Items.Add(mnuBuchung)
                                        End While
                                    End Using
                                End Using
                        End Select
                    End Using
                    ' From here on, the entries are added in every case, after the connection has
                    ' been closed.
                    Funktionen.Items.Add(New Separator() With {
                        .Template = System.Windows.Application.Current.FindResource("VsMenuSep"),
                        .Margin = New Thickness(0)
                    })

                    Dim mnuMarkierung As New MenuItem
                    mnuMarkierung.Header = "Zeitraum markieren"
                    mnuMarkierung.Tag = e.Source
                    mnuMarkierung.Icon = "/ValtaRel;component/Medien/Icons/area_32px.png"
                    mnuMarkierung.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                    Funktionen.Items.Add(mnuMarkierung)
                    ' Marks a period through MarkCells. Like the other actions, it receives the
                    ' clicked element through Tag.
                    AddHandler mnuMarkierung.Click, AddressOf MarkCells

                    'Beide Fehlzeiten und Arbeitszeiten:-----------------------------------------
                    Funktionen.Items.Add(New Separator() With {
                        .Template = System.Windows.Application.Current.FindResource("VsMenuSep"),
                        .Margin = New Thickness(0)
                    })

                    ' The two delete entries below both go to DeleteBuchung with the same Tag.
                    ' They differ only in their header text.
                    Dim mnuBuchungLöschen As New MenuItem
                    mnuBuchungLöschen.Header = "Markierte Buchungen löschen"
                    mnuBuchungLöschen.Tag = e.Source
                    mnuBuchungLöschen.Icon = "/ValtaRel;component/Medien/ContextMenu/löschen.png"
                    mnuBuchungLöschen.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                    AddHandler mnuBuchungLöschen.Click, AddressOf DeleteBuchung
                    Funktionen.Items.Add(mnuBuchungLöschen)

                    Dim mnuArbeitszeitenLöschen As New MenuItem
                    ' The header uses the same six-character date text as the model entries above.
                    mnuArbeitszeitenLöschen.Header = "Modell ab " & selDate & " löschen"
                    mnuArbeitszeitenLöschen.Tag = e.Source
                    mnuArbeitszeitenLöschen.Icon = "/ValtaRel;component/Medien/ContextMenu/löschen.png"
                    mnuArbeitszeitenLöschen.Template = Me.FindResource("Template_ContextMenuSub_Planer")
                    AddHandler mnuArbeitszeitenLöschen.Click, AddressOf DeleteBuchung
                    Funktionen.Items.Add(mnuArbeitszeitenLöschen)

                    ' The menu opens only after all items are in place. CTM stays in the field
                    ' afterwards, so other members can still reach the open menu.
                    CTM.IsOpen = True
                End If
            End If
        End If
    End Sub

End Class
