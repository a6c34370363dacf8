' Code-behind for the cadastre page, which lets the user pick a generation, edit an object's
' header data and record GPS positions. It also changes an object type's color, keeps group-box
' heights in step with the page size and captures a map picture for an order. GetNextVisitDate
' computes the next inspection date. It loads the cadastre's offset rules, ordered by Sort, from
' the database into aryNextVisitDate and evaluates each Sort group's filter in order. The first
' filter that holds gives the offset in days; otherwise a default rule or 365 days is used, and
' the result is moved off weekends. The generation fields, the header-data controls and
' boolColorChanged are public or page-level state that other methods read.
Option Explicit On
Option Infer Off
Imports System.Runtime.InteropServices.ComTypes
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports System.Data.SqlTypes
Imports Syncfusion.Data.Extensions
Imports MahApps.Metro.Controls
Imports Esri.ArcGISRuntime.UI
Imports System.Net.Mail
Imports Esri.ArcGISRuntime.Geometry

Partial Public Class MainPage_Kataster
    Inherits System.Windows.Controls.Page








    ''' <summary>
    ''' Rule cache filled by GetNextVisitDate, one element per rule row plus a trailing default
    ''' element, because ReDim takes an upper bound rather than a count.
    ''' </summary>
    Private aryNextVisitDate() As TypeNextVisitDate

    Public strActKatasterShortName As String
    Public ActObjectKatasterID As Long
    ''' <summary>
    ''' Generation currently shown; DDButton_Click checks and highlights the menu entry with this
    ''' number.
    ''' </summary>
    Public lngActGeneration As Long
    ''' <summary>
    ''' Highest generation number; the generation menu counts down from here to 1.
    ''' </summary>
    Public lngMaxGeneration As Long
    ''' <summary>
    ''' Set to True after an object-type color has been saved and the map redrawn.
    ''' </summary>
    Public boolColorChanged As Boolean
    ''' <summary>
    ''' Last height computed by SetMaxHeightGroupBox, also shown in its error message.
    ''' </summary>
    Private lngMaxHeightGroupBox As Long

    ''' <summary>
    ''' When False, SetMaxHeightGroupBox and the splitter handler do nothing.
    ''' </summary>
    Public boolShowScrollViewerGroupBox As Boolean
    ''' <summary>
    ''' Gate checked by SetKartenauschnittToAuftrag before it captures a map picture.
    ''' </summary>
    Public boolSaveAuftragsKartenauschnitt As Boolean

#Region "Kopfdaten"
    ''' <summary>
    ''' Header-data controls held as page fields; GetNextVisitDate reads their text to fill in
    ''' filter values.
    ''' </summary>
    Dim txtExternObjectID As TextBox
    Dim cboObjektart As ComboBox
    Dim cboKontrolleur As ComboBox
    Dim cboAbschnitt As ComboBox
    Public txtLaengengrad As TextBox
    Public txtBreitengrad As TextBox
    Dim txtKM As TextBox
    Public lngActID As Long
#End Region


#Region "SubsGenerations"
    ''' <summary>
    ''' Rebuilds the generation menu on every click, newest first, so it always reflects the current
    ''' lngMaxGeneration. With a maximum of 3 and generation 2 active, the entries are 3, 2, 1, and
    ''' 2 is the bold, blue, checked entry.
    ''' </summary>
    Private Sub DDButton_Click(sender As Object, e As RoutedEventArgs)
        DDButton.Items.Clear()
        For i As Long = lngMaxGeneration To 1 Step -1
            Dim itemGeneration As New MenuItem With {.Header = i, .Foreground = clsThememanager.Default_SlateGray, .FontSize = 13, .FontWeight = FontWeights.SemiBold}
            itemGeneration.IsCheckable = True
            If i = lngActGeneration Then
                itemGeneration.FontWeight = FontWeights.Bold
                itemGeneration.Foreground = clsThememanager.Default_Blue
                itemGeneration.IsChecked = True
            End If
            ' Every entry shares one handler, which reads the generation back from the entry's
            ' header.
            AddHandler itemGeneration.Click, AddressOf ItemGeneration_Click
            DDButton.Items.Add(itemGeneration)
        Next
    End Sub

    Private Sub ItemGeneration_Click(sender As Object, e As RoutedEventArgs)
        ' The header holds the Long loop value from DDButton_Click, so CLng turns it back into the
        ' generation number.
        ChangeGeneration(CLng(sender.header))
    End Sub
#End Region

    Public Function GetActID() As Long
        Return lngActID
    End Function

    Public Function GetActObjectKatasterID() As Long
        Return ActObjectKatasterID
    End Function

    ''' <summary>
    ''' Locking turns off hit testing on the header and field panels, so clicks pass through, and
    ''' dims both panels to 60 % opacity; unlocking restores full opacity.
    ''' </summary>
    Public Sub LockKataster(boolLock As Boolean)

        WP_Kopfdaten.IsHitTestVisible = Not boolLock
        WP_KatasterFields.IsHitTestVisible = Not boolLock

        Dim dblOpacity As Double = If(Not boolLock, 1, 0.6)
        WP_Kopfdaten.Opacity = dblOpacity
        WP_KatasterFields.Opacity = dblOpacity

    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        ' The global edit-control name is set before the edit page is opened, so it is already in
        ' place when that page loads.
        strActEditControl = "Kontrollart"
        Mod_LockScreen.SwitchLockScreen(strActModul, "/ValtaRel;component/Main/Pages/Page_EditFieldValues.xaml", True)

    End Sub

    ''' <summary>
    ''' Returns the next inspection date for an object. Closing inspection types return at once.
    ''' Otherwise the rules of the cadastre are loaded in Sort order, and the first Sort group whose
    ''' evaluated filter holds supplies the offset in days. If none holds, the offset comes from the
    ''' Sort = -1 default rule, or is 365 days when that rule is missing. The offset is added to
    ''' today (or to a later stored date when the offset is 0 or negative), the result is moved from
    ''' Saturday to Friday or from Sunday to Monday, and the time part is removed. Failures show a
    ''' message and return today's date.
    ''' </summary>
    Public Function GetNextVisitDate(lngObjectID As Long, strKatastername As String, lngActObjectKatasterID As Long, strKontrollart As String, lngClientID As Long, Conn_SQL As SqlConnection) As Date

        'durchläuft alle sql_where_filter, die ab startReihenfolge greifen und oberhalb davon nicht erfüllt sind, ignoriert alle restlichen, die noch nicht erfüllt sind. 

        Dim lngMaxController As Long

        Dim datNextControl As Date
        Dim datActControl As Date
        Dim datSoll As Date
        Dim i As Integer
        Dim arr As New ArrayList

        ' Name of the per-client view whose column references appear in stored filters, e.g.
        ' strKatastername "Baum" and client 7 give "vw_FlexiBaum_7".
        Dim vwFlexi As String = "vw_Flexi" & strKatastername & "_" & CStr(lngClientID) & ""
        Dim sqlFilterSyntax As String = ""
        Dim sqlOffsetCommand As SqlCommand
        Dim sqlReader As SqlDataReader
        Dim strFilterUnion As String = ""
        Dim strFilter As String
        Dim strFilterSub As String = ""
        Dim strFieldName As String
        Dim sqlString As String
        Dim DT As DataTable
        Dim strlocalSQLFilter As String

        Try

            'DB-Suche nach dem Filter der Standard-Kontrollart den Wert 0 bekommt
            'maßgeblich sind auf Objekt-Ebene die Felder Letzte Kontrolle, Letzter Kontrolleur sowie das Datum der Erstellung, sonst das 
            'datum der letzten Änderung!
            'man testet die Felder auf Null und Rückgabewert 
            datActControl = Now
            ' Stays at Date's default unless the object row below supplies a stored NextVisitDate.
            datNextControl = Nothing

            If Not IsNothing(strKontrollart) Then
                ' A Kontrollart that equals one of the bracketed words in this list ends the
                ' check. The result is now, with the current time of day, while the other paths
                ' cut the time off.
                If InStr(1, "[erledigt][behoben][gefällt][beseitigt]", "[" & strKontrollart & "]") > 0 Then
                    datNextControl = datActControl
                    Return datNextControl
                End If
            End If

            'Hier werden alle vorgehaltene, feste NextVisitDate anhand vom Verarbeitungsalgorythmus abgearbeitet
            If InStr(1, strFilterUnion, "{" & lngActObjectKatasterID & "|") = 0 Then
                ' One row per filter detail; rows that share a Sort value form one rule group, and
                ' ORDER BY Sort keeps each group's rows next to each other.
                sqlString = "SELECT tblObjectNextVisitOffsetDays.NextVisitOffsetDays, tblObjectNextVisitOffsetDays.Sort, [MobileSQLFilter] AS Ausdr1, tblObjectFilterDetail.FieldNameID, tblObjectFilterDetail.FieldValue, tblObjectServerKontrollField.FieldName, tblObjectFilterDetail.useAnd, tblObjectServerKontrollParameter.Typ
                FROM (((tblObjectNextVisitOffsetDays INNER JOIN tblObjectFilter ON tblObjectNextVisitOffsetDays.ObjectFilterID = tblObjectFilter.ObjectFilterID) INNER JOIN tblObjectFilterDetail ON tblObjectFilter.ObjectFilterID = tblObjectFilterDetail.ObjectFilterID) LEFT JOIN tblObjectServerKontrollField ON tblObjectFilterDetail.FieldNameID = tblObjectServerKontrollField.ObjectKontrollFieldID) LEFT JOIN tblObjectServerKontrollParameter ON tblObjectServerKontrollField.ObjectKontrollParameterID = tblObjectServerKontrollParameter.ObjectKontrollParameterID
                WHERE (((tblObjectFilter.checkObjectSQL) Is Not Null) AND ((tblObjectNextVisitOffsetDays.ObjectKatasterID)=" & lngActObjectKatasterID & "))
                GROUP BY tblObjectNextVisitOffsetDays.NextVisitOffsetDays, tblObjectNextVisitOffsetDays.Sort, [MobileSQLFilter], tblObjectFilterDetail.FieldNameID, tblObjectFilterDetail.FieldValue, tblObjectServerKontrollField.FieldName, tblObjectFilterDetail.useAnd, tblObjectServerKontrollParameter.Typ
                ORDER BY tblObjectNextVisitOffsetDays.Sort"


                sqlOffsetCommand = New SqlCommand(sqlString, Conn_SQL)
                sqlReader = sqlOffsetCommand.ExecuteReader

                strFilter = Nothing
                DT = New DataTable
                ' The table is used only for its row count, which sizes the cache; the rows are
                ' read again by a second ExecuteReader.
                DT.Load(sqlReader)
                ' Erase clears rules from an earlier call, so the cache holds only this cadastre's
                ' rows.
                Erase aryNextVisitDate
                ReDim Preserve aryNextVisitDate(DT.Rows.Count)

                'arr anlegen, die auf Katasterebene Objekt und Sort laufend hochzählt
                sqlReader = sqlOffsetCommand.ExecuteReader
                While sqlReader.Read

                    With aryNextVisitDate(i)
                        If i > 0 Then
                            ' The filter text is read again only when Sort changes. Rows in the
                            ' same group keep working on the same string, so each row's
                            ' replacements add to the earlier ones.
                            If Not aryNextVisitDate(i - 1).lngSort = sqlReader.GetValue(1) Then
                                sqlFilterSyntax = CStr(Nz(sqlReader.GetValue(2), ""))
                            End If
                        Else
                            sqlFilterSyntax = CStr(Nz(sqlReader.GetValue(2), ""))
                        End If

                        .lngSort = CLng(sqlReader.GetValue(1))
                        .lngObjectKatasterID = lngActObjectKatasterID
                        .lngNextVisitDays = CLng(sqlReader.GetValue(0))
                        .strFieldValue = CStr(Nz(sqlReader.GetValue(4), Nothing))
                        .boolAnd = CBool(sqlReader.GetValue(6))
                        .byteFieldType = CByte(Nz(sqlReader.GetValue(7), 0))

                        ' A "|" in the stored filter text makes the method show a message and
                        ' return today's date without a time part.
                        If InStr(1, sqlFilterSyntax, "|") > 0 Then
                            Call MsgBox("Es gibt Filter, die noch nicht korrekt gespeichert wurden!" & vbNewLine & "Bitte speichern Sie alle Filter noch einmal ab!")
                            Return CDate(datActControl.ToShortDateString)
                        End If

                        ' Negative field IDs stand for fixed view columns (-1 to -8). Each
                        ' replaces the view-qualified column with a control name and sets the
                        ' row's field type and whether the value comes from the sub-form.
                        If sqlReader.GetValue(3) = -1 Then
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".Abschnitt", "cblAbschnitt")
                            .strFieldName = "cblAbschnitt"
                            .boolSubForm = False
                            .byteFieldType = 1
                            strlocalSQLFilter = cboAbschnitt.Text
                        End If
                        If sqlReader.GetValue(3) = -2 Then
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".ObjectArt", "lstObjectArt")
                            .strFieldName = "lstObjectArt"
                            .boolSubForm = False
                            .byteFieldType = 1
                            strlocalSQLFilter = cboObjektart.Text
                        End If
                        If sqlReader.GetValue(3) = -3 Then

                            'SQL-Filter nach Das sich immer ändernde Datum von Heute, was heute ist, muss man hier einsetzen!
                            'Wenn nächste kontrolle < letzte kontrolle – dann heute nehmen, ansonsten letzte kontrolle + offset days
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".Nächste_Kontrolle", "txtNextVisitDate")
                            .strFieldName = "txtNextVisitDate"
                            .boolSubForm = False
                            .byteFieldType = 4

                            ' datNextControl is still Date's default here, because the stored
                            ' object date is read only after this loop.
                            strlocalSQLFilter = CStr(datNextControl.Date)
                        End If
                        If sqlReader.GetValue(3) = -4 Then
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".Letzte_Kontrolle", "txtKontrolldatum")
                            .strFieldName = "txtKontrolldatum"
                            .boolSubForm = True
                            .byteFieldType = 4
                            strlocalSQLFilter = CStr(datActControl.Date)
                        End If
                        If sqlReader.GetValue(3) = -5 Then
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".Kontrolleur", "lstKontrolleur")
                            .strFieldName = "lstKontrolleur"
                            .boolSubForm = True
                            .byteFieldType = 1
                            strlocalSQLFilter = cboKontrolleur.Text
                        End If
                        If sqlReader.GetValue(3) = -6 Then
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".KontrollArt", "lstKontrollArt")
                            .strFieldName = "lstKontrollArt"
                            .boolSubForm = True
                            .byteFieldType = 1
                            strlocalSQLFilter = cboObjektart.Text
                        End If
                        If sqlReader.GetValue(3) = -7 Then
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".ExternObjectID", "txtObjectNumber")
                            .strFieldName = "txtObjectNumber"
                            .boolSubForm = False
                            .byteFieldType = 5
                            strlocalSQLFilter = txtExternObjectID.Text
                        End If


                        If sqlReader.GetValue(3) = -8 Then
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".Kilometer", "txtKilometer")
                            .strFieldName = "txtKilometer"
                            .boolSubForm = False
                            .byteFieldType = 3
                            strlocalSQLFilter = txtKM.Text
                        End If

                        ' Positive field IDs appear in filters as "Field_<id>" and are replaced by
                        ' the field name from the query; e.g. ID 12 named "txtHoehe" turns
                        ' "vw_FlexiBaum_7.Field_12" into "txtHoehe".
                        If InStr(1, sqlFilterSyntax, vwFlexi & ".Field_" & sqlReader.GetValue(3)) > 0 Then
                            sqlFilterSyntax = Replace(sqlFilterSyntax, vwFlexi & ".Field_" & sqlReader.GetValue(3), CStr(sqlReader.GetValue(5)))
                            .strFieldName = CStr(sqlReader.GetValue(5))
                            .boolSubForm = True
                        End If

                        ' After the last row of a group, this string holds every replacement made
                        ' in that group.
                        .strFilter = sqlFilterSyntax

                        i += 1
                    End With

                End While

                sqlReader.Close()
                strFilterUnion = strFilterUnion & strFilter
            End If

            'nur Objekte mit Filter!
            sqlString = "SELECT tblObject.NextVisitDate, tblObject.ObjectID
            FROM tblObject
            WHERE (((tblObject.ObjectID)=" & lngObjectID & "))"

            Dim sqlFilterOBCommand As New SqlCommand(sqlString, Conn_SQL)
            sqlReader = sqlFilterOBCommand.ExecuteReader
            ' Only the stored NextVisitDate of the single object row is read here.
            While sqlReader.Read
                ' If NextVisitDate is NULL or the object row is missing, the date stays at Date's
                ' default value.
                If Not IsDBNull(sqlReader.GetValue(0)) Then
                    datNextControl = CDate(sqlReader.GetValue(0))
                End If
            End While
            sqlReader.Close()


            ' Walks the cache group by group; only elements of the current cadastre count, so the
            ' trailing default element (ID 0) is skipped.
            For i = 0 To UBound(aryNextVisitDate)
                If aryNextVisitDate(i).lngObjectKatasterID = lngActObjectKatasterID Then
                    ' The filter of the last row in the group is kept, since it holds all the
                    ' group's replacements.
                    For ii As Integer = i To UBound(aryNextVisitDate)
                        If aryNextVisitDate(i).lngSort = aryNextVisitDate(ii).lngSort Then

                            strFilterSub = aryNextVisitDate(ii).strFilter
                        Else
                            Exit For
                        End If
                    Next

                    For ii As Integer = i To UBound(aryNextVisitDate)

                        'für exakt eine Generation
                        If aryNextVisitDate(i).lngSort = aryNextVisitDate(ii).lngSort Then

                            strFieldName = aryNextVisitDate(ii).strFieldName
                            strlocalSQLFilter = Nothing

                            If aryNextVisitDate(ii).boolSubForm Then
                                If 1 > -1 Then
                                    If InStr(1, strFieldName, "chk") > 0 Then
                                    End If
                                Else
                                    If InStr(1, strFieldName, "chk") > 0 Then
                                    End If
                                End If
                            Else
                                If 1 > -1 Then
                                    If InStr(1, strFieldName, "chk") > 0 Then
                                    End If
                                Else
                                    If InStr(1, strFieldName, "chk") > 0 Then
                                    End If
                                End If
                            End If

                            If Len(strlocalSQLFilter) > 0 Then
                                ' Field type sets how a value is put into the filter: types 1 and
                                ' 2 as a quoted string, type 3 inside Cdate(...), all others as
                                ' bare text.
                                Select Case aryNextVisitDate(ii).byteFieldType

                                    Case 1
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, "'" & strlocalSQLFilter & "'")
                                    Case 2
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, "'" & strlocalSQLFilter & "'")
                                    Case 3
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, "Cdate(" & strlocalSQLFilter & ")")
                                    Case 4
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, strlocalSQLFilter)
                                    Case 5 'ExternObjectID
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, strlocalSQLFilter)
                                    Case 6 'Textbox
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, strlocalSQLFilter)
                                    Case 7 'strnumber
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, strlocalSQLFilter)
                                    Case 8 'numerisches Feld
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, strlocalSQLFilter)
                                    Case 9 'ColorCombobox
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, strlocalSQLFilter)
                                    Case 10 'Drilldowncombobox
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(ii).strFieldName, strlocalSQLFilter)
                                    Case 11 'Kilometer
                                        strFilterSub = Replace(strFilterSub, aryNextVisitDate(i).strFieldName, strlocalSQLFilter)
                                End Select

                            End If

                        Else
                            ' When Sort changes, i is set to the row before the new group so the
                            ' outer For's increment lands on the new group's first row.
                            i = ii - 1
                            Exit For
                        End If


                    Next
                    ' A filter is evaluated only when it is not empty and no view-qualified column
                    ' is left in it. The first group that evaluates to True ends the search and
                    ' supplies its offset days.
                    If Len(strFilterSub) > 0 And InStr(1, strFilterSub, vwFlexi) = 0 Then

                        If CBool(Eval(strFilterSub)) = True Then
                            lngMaxController = aryNextVisitDate(i).lngNextVisitDays
                            strFilterSub = Nothing
                            Exit For
                        End If

                    End If
                End If

            Next

            ' With no matching group, the Sort = -1 rule of the cadastre is the default. A NULL
            ' offset falls back to 365, and a cadastre without such a rule also gets 365.
            If lngMaxController = 0 Then
                sqlString = "SELECT TOP 1 tblObjectNextVisitOffsetDays.NextVisitOffsetDays"
                sqlString += " FROM tblObjectNextVisitOffsetDays LEFT JOIN tblObjectFilter ON tblObjectNextVisitOffsetDays.ObjectFilterID = tblObjectFilter.ObjectFilterID"
                sqlString += " WHERE (((tblObjectFilter.checkObjectSQL) Is Not Null) And ((tblObjectNextVisitOffsetDays.Sort) = -1) And ((tblObjectNextVisitOffsetDays.ObjectKatasterID) = " & lngActObjectKatasterID & "))"
                sqlString += " ORDER BY tblObjectNextVisitOffsetDays.Sort"

                Dim sqlDefaultFilterCommand As New SqlCommand(sqlString, Conn_SQL)

                sqlReader = sqlDefaultFilterCommand.ExecuteReader
                If sqlReader.HasRows Then
                    While sqlReader.Read
                        lngMaxController = CLng(Nz(sqlReader.GetValue(sqlReader.GetOrdinal("NextVisitOffsetDays")), 365))
                    End While
                Else

                    lngMaxController = 365
                End If
                sqlReader.Close()
            End If

            'wenn ein Plan-Datum vorhanden ist, und dieser größer ist, als die errechnete Kontrolle - dann nehme den Plan-DAtum!
            If lngMaxController > 0 Then

            Else
                'sofort übermitteln
                If datNextControl > datActControl Then
                    datActControl = CDate(datNextControl.ToShortDateString)
                End If

                lngMaxController = 0
            End If

            ' Worked example: with a base of Monday 10:30 and an offset of 14, datSoll is the
            ' Monday two weeks later at 10:30; the time part is removed below.
            datSoll = DateAdd("d", lngMaxController, datActControl)

            ' With vbSunday as the first day, DatePart returns 7 for Saturday and 1 for Sunday.
            ' Saturday moves back to Friday and Sunday moves on to Monday, so the date always
            ' falls on a weekday.
            If DatePart("w", datSoll, vbSunday, vbFirstJan1) = 7 Then '>> Wenn Samstag
                datSoll = DateAdd("d", -1, datSoll) 'Freitag
            ElseIf DatePart("w", datSoll, vbSunday, vbFirstJan1) = 1 Then '>> Wenn Sonntag
                datSoll = DateAdd("d", +1, datSoll) 'Montag
            End If

            ' The round trip through the short date string removes the time of day.
            datNextControl = CDate(datSoll.ToShortDateString)

        Catch ex As Exception

            Call MsgBox("Die automatische Ermittlung des nächsten Kontrolldatums ist fehlgeschlagen." & vbNewLine & "Dennoch können Sie normal weiterarbeiten.")
            ' On any failure, the result is today at midnight, so callers still get a usable date.
            datNextControl = CDate(Now.ToShortDateString)

        Finally
            ' Closes a reader left open by a failure or by the early return for an old filter.
            If Not IsNothing(sqlReader) AndAlso Not sqlReader.IsClosed Then
                sqlReader.Close()
            End If
        End Try

        Return datNextControl

    End Function

    ''' <summary>
    ''' Lets the user pick a color for the current object type. A color is applied only when its
    ''' name is not "Black". The color becomes the button's foreground and is saved as that brush's
    ''' string in secondFieldValue of the object-type value row.
    ''' </summary>
    Private Sub BtnEditObjectArtColor_Click(sender As Object, e As RoutedEventArgs)

        Dim dlgColor As New Forms.ColorDialog
        Dim blnSaveToDB As Boolean? = CBool(dlgColor.ShowDialog)
        If blnSaveToDB Then

            If dlgColor.Color.Name <> "Black" Then
                sender.foreground = New SolidColorBrush(Color.FromRgb(dlgColor.Color.R, dlgColor.Color.G, dlgColor.Color.B))
                Using Conn_SQL As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5S, True, True, Nothing, -1)
                    ' The group key has the form "<cadastre short name>|ObjectArt". Single quotes
                    ' in the short name and in the type text are doubled so the SQL literals stay
                    ' closed.
                    strSQL = "UPDATE tblFieldValue SET secondFieldValue='" & sender.foreground.ToString & "'
                WHERE (ClientID = " & lngActClientID & ") AND ([Group] = N'" & Replace(strActKatasterShortName, "'", "''") & "|ObjectArt') AND (FieldValue='" & Replace(cboObjektart.Text, "'", "''") & "')"
                    ExecuteSQLString(strSQL, Conn_SQL, 0, Nothing)
                    ' The object-type dictionary of the map is rebuilt from the database, so the
                    ' redraw below uses the new color.
                    UC_Map.DicKatasterObjektArten.Clear()
                    UC_Map.DicKatasterObjektArten = UC_Map.GetKatasterObjektArten(Conn_SQL)
                End Using

                ' The grid selection is cleared for the redraw and then put back at its old index.
                Dim lngDGPosition As Long = MainPagePropertys.DGFlexi.SelectedIndex
                MainPagePropertys.DGFlexi.SelectedIndex = -1
                UC_Map.ShowGeodatenWithFlexi("ObjectID", MainPagePropertys.DGFlexi, "Karteninfo_")
                boolColorChanged = True
                MainPagePropertys.DGFlexi.SelectedIndex = CInt(lngDGPosition)
                ' Switching from tab 2 to tab 1 and back raises the selection change again for tab
                ' 2 when that tab is open.
                If TabControl_More.SelectedIndex = 2 Then
                    TabControl_More.SelectedIndex = 1
                    TabControl_More.SelectedIndex = 2
                End If
            End If
        End If

    End Sub

    Private Sub BtnGetPosition_Click(sender As Object, e As RoutedEventArgs)
        ' The first element of the returned array goes into the longitude box and the second into
        ' the latitude box.
        Dim ReturnArray = GPS.GetGPS("SENSOR", 1000, 100, True)

        txtLaengengrad.Text = ReturnArray(0)
        txtBreitengrad.Text = ReturnArray(1)

    End Sub

    ''' <summary>
    ''' Rebuilds the cadastre field panel for the object selected in the grid. Without a selection,
    ''' the ID 0 is passed to LoadKatasterFields.
    ''' </summary>
    Public Sub UpdateLayout()
        WP_KatasterFields.Children.Clear()
        Call lstKatasterFields.Clear()
        Call lstKatasterValues.Clear()

        Dim lngID As Long
        If IsNothing(MainPagePropertys.DGFlexi.SelectedItem) Then
            lngID = 0
        Else
            lngID = CLng(MainPagePropertys.DGFlexi.SelectedItem("ObjectID"))
        End If

        ' The Flexi control's focus is reset with ID "0" before the fields are loaded.
        UC_Flexi.SetFocusonID(CStr(0), 0, "", True)

        LoadKatasterFields(lngID)

    End Sub

    ''' <summary>
    ''' After the splitter is released, a 1 ms dispatcher timer runs the height calculation on a
    ''' later tick instead of inside the mouse event. A running timer is stopped first, so only the
    ''' newest one recalculates.
    ''' </summary>
    Private Sub GrSplit_Horizontal_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles GrSplit_Vertical.PreviewMouseUp
        If boolShowScrollViewerGroupBox Then
            If Not TimerGridSplitter Is Nothing Then
                Call TimerGridSplitter.Stop()
            End If

            TimerGridSplitter = New DispatcherTimer With {.Interval = New TimeSpan(0, 0, 0, 0, 1)}
            Call TimerGridSplitter.Start()

            ' Each new timer gets exactly one Tick handler; the handler stops its own timer, so it
            ' fires once.
            AddHandler TimerGridSplitter.Tick, AddressOf TimerGridSplitter_Tick

        End If
    End Sub

    ''' <summary>
    ''' Any page resize recalculates the group-box heights at once.
    ''' </summary>
    Private Sub Grid_Page_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        Call SetMaxHeightGroupBox()
    End Sub

    Private Sub TimerGridSplitter_Tick(sender As Object, e As EventArgs)
        If Not IsNothing(sender) Then
            Call sender.stop()
        End If

        Call SetMaxHeightGroupBox()
    End Sub

    ''' <summary>
    ''' Sets every outer border to the page row's height minus 150, e.g. a row 900 high gives
    ''' borders 750 high. Nothing happens when group-box scrolling is off.
    ''' </summary>
    Private Sub SetMaxHeightGroupBox()
        Try
            'Gouverner Code ignorieren, dient nur um sonst auftretende Fehler abzuposchen
            If boolShowScrollViewerGroupBox Then
                ' Pending window messages are processed first, so ActualHeight reflects the latest
                ' layout.
                System.Windows.Forms.Application.DoEvents()
                '150 ist die Kopfzeile, die versteckt ist, pauschal abgezogen, wobei der Border-Wert (29) mit einberechnet ist!
                lngMaxHeightGroupBox = CLng(Row_Page.ActualHeight - 150)

                For i As Integer = 0 To lstBorderOutside.Count - 1
                    lstBorderOutside(i).Height = lngMaxHeightGroupBox
                Next
            End If

        Catch ex As Exception
            ' On failure, the height computed last is shown in the message.
            Call MsgBox("Height-Fehler " & CStr(lngMaxHeightGroupBox))
        End Try
    End Sub

    ''' <summary>
    ''' Stores a map picture for an area and an order reminder. This happens only when the map is
    ''' allowed and the save flag is set. The first overlay with an extent whose ID starts with
    ''' "Karteninfo_" (11 characters, e.g. "Karteninfo_12") triggers it.
    ''' </summary>
    Public Sub SetKartenauschnittToAuftrag(lngAreaID As Long, lngAuftragsErinnID As Long)

        If boolAllowUC_Map Then
            If boolSaveAuftragsKartenauschnitt Then
                For Each overlay As GraphicsOverlay In UC_Map.myMapView.GraphicsOverlays
                    If Not IsNothing(overlay.Extent) AndAlso Left(overlay.Id, 11) = "Karteninfo_" Then
                        ' The first tab is selected before the picture is taken, and the loop ends
                        ' after the first match, so at most one picture is taken per call.
                        TabControl_More.SelectedIndex = 0
                        UC_Map.TakePhotoFromMap(lngAreaID, lngAuftragsErinnID, "")
                        Exit Sub
                    End If
                Next
            End If

        End If
    End Sub

End Class
