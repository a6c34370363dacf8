' Turns the edited input fields of a form page into database writes and into text lists of
' column/value pairs. Each changed control in a change list is walked up three parents to a
' StackPanel. Its first child is the title block, which gives the BU column ID, and
' DicClsMainBUColumnDetails turns that ID into a column name and type. Its second child is the
' input control the value is read from. SaveData either logs old values to tblUpdateHistory and
' updates the row, or inserts a new row with bookkeeping columns and returns its ID. GetSaveValues
' and GetSaveParameters give the same pairs as strings, and RefreshFlexiDatatable reloads the page
' grid after a save.
Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports cyneren.base.Functions
Imports cyneren.base.SQL

''' <summary>
''' The functions read session globals such as lngActClientID, lngActYear, lngActUserID,
''' strActUsername and DicMainPages. They also assign the shared strSQL, strType and
''' boolLockRefreshDG, so calls from other code see those changes.
''' </summary>
Module Mod_Save

#Region "Functions"
#Region "Data"
    Public Function CheckIsDeleted(prop As clsMainPagePropertys, deletedName As String) As Boolean
        ' With ID 0 and boolWithoutSigns each entry reads "0|Column|value". This tests whether any
        ' entry's column starts with deletedName, ignoring case. Appended ClientID, Year, User and
        ' Timestamp entries can match too. No changed fields gives False.
        Return GetSaveValues(prop.lstCheckChanges, 0, lngActClientID, lngActYear, strActUsername, Now, True).Any(Function(x) x.StartsWith("0|" & deletedName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Returns the saved record's ID: ActID after an update, the new identity after an insert, and
    ''' 0 on any failure or when an update has no changed fields. boolNew chooses between insert and
    ''' update. Each entry of lstCheckChanges must sit three levels below a StackPanel laid out as
    ''' title block plus input control.
    ''' </summary>
    Public Function SaveData(Tablename As String,
                             TableIDField As String,
                             ActID As Long,
                             boolNew As Boolean,
                             boolCopy As Boolean,
                             AreaID As Long,
                             lstCheckChanges As List(Of Object),
                             Modul As String,
                             lngSourceID As Long,
                             lngDBObjectID As Long,
                             boolMassenänderung As Boolean,
                             boolRefreshDataGrid As Boolean,
                             Conn_SQL As SqlClient.SqlConnection, Optional WriteHistory As Boolean = True) As Long
        ' ConnClosed is True only when this function opened the connection itself. The Finally
        ' block therefore disposes only that connection, and a connection the caller already had
        ' open stays open.
        Dim ConnClosed As Boolean = False
        ' The state is compared as text, so every state other than Open, such as Closed or Broken,
        ' leads to an Open attempt.
        If Conn_SQL.State.ToString <> "Open" Then
            Try
                Conn_SQL.Open()
                ConnClosed = True
            Catch
                boolCopy = False
                ' Exit Function returns Long's default 0, the same value the catch blocks return
                ' on failure.
                Exit Function
            End Try
        End If
        ' lngNewID stays 0 on the update path when dicValues is empty, so that case also returns
        ' 0.
        Dim lngNewID As Long
        Try
            ' dicValues maps column name to a finished SQL literal, either a bare number or a
            ' quoted text. dicBUcolumns maps the same column names to BU column IDs and is used
            ' only for history rows.
            Dim dicValues As New Dictionary(Of String, String)
            Dim dicBUcolumns As New Dictionary(Of String, Long)
            Try
                For i = 0 To lstCheckChanges.Count - 1
                    Dim value As String = ""
                    ' Entries whose third parent is not a StackPanel are skipped without a
                    ' message.
                    If lstCheckChanges(i).parent.parent.parent.GetType.Name = "StackPanel" Then
                        Dim ParentStackPanel As StackPanel = lstCheckChanges(i).parent.parent.parent
                        Dim lbltext As UC_TextblockTitle = ParentStackPanel.Children(0)
                        ' Types are matched exactly, so a subclass of one of these controls falls
                        ' through to Case Else.
                        Select Case ParentStackPanel.Children(1).GetType()
                            Case GetType(UC_DatePicker)
                                Dim dtpPicker As DatePicker = CType(ParentStackPanel.Children(1), UC_DatePicker).Content.children(0)
                                ' SelectedDate.Value throws when no date is picked. The catch
                                ' below then stops reading the fields and nothing is saved.
                                value = dtpPicker.SelectedDate.Value
                            Case GetType(UC_Combobox)
                                Dim cbo = DirectCast(ParentStackPanel.Children(1), UC_Combobox)
                                Dim titleBlock As UC_TextblockTitle = DirectCast(ParentStackPanel.Children(0), UC_TextblockTitle)
                                Dim cboInner As ComboBox = cbo.Content.children(0)
                                ' A title Tag such as "saveindex_2" gives ColumnID 2, and the
                                ' value is taken from item 2 of the selected row's ItemArray. With
                                ' nothing selected, SelectedIndex is -1, the lookup throws, and
                                ' the catch below ends the save with 0.
                                If Len(Nz(titleBlock.Tag, "") & vbNullString) > 0 Then
                                    Dim ColumnID As Long = Replace(titleBlock.Tag, "saveindex_", "")
                                    value = cboInner.Items(cboInner.SelectedIndex).row.itemarray(ColumnID)
                                    'Datenbankfeld ermitteln durch Index array
                                Else
                                    value = cboInner.SelectedValue
                                End If
                            Case GetType(UC_TextboxNumbers)
                                ' Commas become dots so that ToSqlNumberLiteral can parse with the
                                ' invariant culture, for example "12,5" becomes "12.5" and then
                                ' the literal 12.5.
                                value = Nz(CType(CType(ParentStackPanel.Children(1), UC_TextboxNumbers).Content.children(0), TextBox).Text, 0)
                                value = Replace(value, ",", ".")
                            Case GetType(UC_TextboxCurrency)
                                value = Nz(CType(CType(ParentStackPanel.Children(1), UC_TextboxCurrency).Content.children(0), TextBox).Text, 0)
                                value = Replace(value, ",", ".")
                            Case GetType(UC_TextboxText)
                                value = CType(CType(ParentStackPanel.Children(1), UC_TextboxText).Content.children(0), TextBox).Text
                            Case GetType(UC_TextboxLabel)
                                value = CType(CType(ParentStackPanel.Children(1), UC_TextboxLabel).Content.children(0), TextBox).Text
                            Case GetType(UC_TextboxMail)
                                value = CType(CType(ParentStackPanel.Children(1), UC_TextboxMail).Content.children(0), TextBox).Text
                            Case GetType(UC_TextboxTextAutosize)
                                value = CType(CType(ParentStackPanel.Children(1), UC_TextboxTextAutosize).Content.children(0), TextBox).Text
                            Case GetType(UC_ToggleSwitch)
                                ' IsOn is stored as the text "True" or "False", which column type
                                ' "1" later maps to 1 or 0.
                                value = CType(CType(ParentStackPanel.Children(1), UC_ToggleSwitch).Content.children(0), MahApps.Metro.Controls.ToggleSwitch).IsOn
                            Case Else
                                ' After an unknown control the loop goes on with value "" and
                                ' still maps it to its column.
                                MsgBox("UC-Objekt nicht gefunden!")
                        End Select
                        Dim BUColumnID As Long = GetBUColumnID(lbltext)
                        Dim ClsBu As BUColumnDetails = DicClsMainBUColumnDetails(BUColumnID)
                        If Not IsNothing(ClsBu) Then
                            ' Type "1" lowercases the text and maps true/wahr to 1 and
                            ' false/falsch to 0 before number conversion, for example "Wahr" gives
                            ' 1. Type "4" goes straight to ToSqlNumberLiteral. Type "8" and every
                            ' other type become quoted text with single quotes doubled, for
                            ' example O'Neil gives 'O''Neil'.
                            Select Case ClsBu.ColumnType
                                Case "1"
                                    value = Replace(Replace(Replace(Replace(value.ToLower, "true", "1"), "wahr", "1"), "false", "0"), "falsch", "0")
                                    dicValues.Add(ClsBu.ColumnName, ToSqlNumberLiteral(value & vbNullString))
                                Case "4"
                                    dicValues.Add(ClsBu.ColumnName, ToSqlNumberLiteral(value))
                                Case "8"
                                    dicValues.Add(ClsBu.ColumnName, "'" & Replace(value, "'", "''") & "'")
                                Case Else
                                    dicValues.Add(ClsBu.ColumnName, "'" & Replace(value, "'", "''") & "'")
                            End Select
                            ' Dictionary.Add throws on a repeated column name. Two fields bound to
                            ' the same column end the loop through the catch below, and nothing
                            ' is saved.
                            dicBUcolumns.Add(ClsBu.ColumnName, BUColumnID)
                        End If
                    End If
                Next
            Catch ex As Exception
                MsgBox(ex.Message)
                Return 0
            End Try
            ' On the update path, no changed fields means no database access at all.
            If boolNew = False Then
                If dicValues.Count > 0 Then
                    ' History rows must be written before UpdateTable runs. Reading after the
                    ' update would record the new value as the old one.
                    If WriteHistory Then
                        If dicBUcolumns.Count > 0 Then
                            For i = 0 To dicBUcolumns.Count - 1
                                ' For each changed column, the current value of row ActID is read
                                ' into the shared strSQL query before it is overwritten.
                                strSQL = "SELECT [" & dicBUcolumns.Keys(i) & "] FROM [" & Tablename & "]
                                WHERE [" & TableIDField & "] = " & ActID & ""
                                Dim OldValue As String = GetSingleStringFromSQL(strSQL, Conn_SQL, 0)
                                Dim ColumnID As Long = dicBUcolumns.Values(i)
                                ' The history values are SQL literals: IDs bare, the old value and
                                ' the timestamp quoted with doubled quotes.
                                Dim InsertHistoryDic = New Dictionary(Of String, String) From {{"ColumnID", ColumnID}, {"DS_PKID", ActID}, {"OldValue", "'" & Replace(OldValue, "'", "''") & "'"}, {"UserID", lngActUserID}, {"Timestamp", "'" & FormatDateToSQLDateTime(Now) & "'"}}
                                InsertInto("tblUpdateHistory", InsertHistoryDic, Conn_SQL)
                            Next
                        End If
                    End If
                    ' Writes every collected column of row ActID in one call, after all history
                    ' rows exist.
                    UpdateTable(Tablename, TableIDField, ActID, "", dicValues, Conn_SQL)
                    lngNewID = ActID
                End If
            Else
                Dim strColumnname As String
                ' The bookkeeping columns are "Column|value" pairs. LastYear and LastClientID
                ' receive the same values as Year and ClientID, and User starts out holding the
                ' numeric user ID.
                Dim lstAddValues = New List(Of String) From {
                        "ClientID|" & lngActClientID & vbNullString,
                        "Year|" & lngActYear & vbNullString,
                        "User|" & lngActUserID & vbNullString,
                        "LastYear|" & lngActYear & vbNullString,
                        "LastClientID|" & lngActClientID & vbNullString,
                        "Timestamp|" & Now & vbNullString}
                For i = 0 To lstAddValues.Count - 1
                    ' A form field whose column also appears in this list keeps the form value.
                    If dicValues.ContainsKey(Split(lstAddValues(i), "|")(0)) Then Continue For
                    ' Only columns the target table actually has are added, because a column
                    ' missing from INFORMATION_SCHEMA returns no row. A table without LastYear
                    ' therefore gets no LastYear value.
                    strColumnname = "SELECT COLUMN_NAME, DATA_TYPE
                    FROM INFORMATION_SCHEMA.COLUMNS
                    WHERE [TABLE_NAME] = @TableName AND [COLUMN_NAME] = @ColumnName"
                    Using cmd As New SqlCommand(strColumnname, Conn_SQL)
                        cmd.Parameters.AddWithValue("@TableName", Tablename)
                        cmd.Parameters.AddWithValue("@ColumnName", Split(lstAddValues(i), "|")(0))
                        ' Each reader is closed by its Using block before the next command runs on
                        ' the same connection, which a SqlConnection needs when it allows only one
                        ' open reader.
                        Using rdr As SqlDataReader = cmd.ExecuteReader()
                            While rdr.Read()
                                Dim ColumnDataType As Object = rdr.GetValue(1)
                                ' nvarchar and datetime columns get quoted values. A text User
                                ' column swaps the user ID for strActUsername, so "User|42"
                                ' becomes the quoted user name. Other data types get the raw value
                                ' unquoted.
                                If ColumnDataType = "nvarchar" OrElse ColumnDataType = "datetime" Then
                                    If rdr.GetValue(0) = "User" Then
                                        dicValues.Add(Split(lstAddValues(i), "|")(0), "'" & Replace(Split(lstAddValues(i), "|")(1), lngActUserID, strActUsername) & "'")
                                    Else
                                        dicValues.Add(Split(lstAddValues(i), "|")(0), "'" & Split(lstAddValues(i), "|")(1) & "'")
                                    End If
                                Else
                                    dicValues.Add(Split(lstAddValues(i), "|")(0), Split(lstAddValues(i), "|")(1))
                                End If
                            End While
                        End Using
                    End Using
                Next
                If dicValues.Count > 0 Then
                    ' The new ID is the identity value of this insert, read in the same batch, so
                    ' another client's insert at the same time cannot take its place. Only a table
                    ' whose ID is no identity (a sequence default) falls back to its highest ID.
                    strColumnname = GetInsertIntoString(Tablename, dicValues) & "
                    SELECT ISNULL(SCOPE_IDENTITY(), (SELECT Max([" & Tablename & "].[" & TableIDField & "]) FROM [" & Tablename & "])) AS NewID"
                    ' The INSERT returns no rows, so the reader's only rows come from the trailing
                    ' SELECT. A NULL result from an empty table with no identity cannot convert to
                    ' Long and ends in the catch with 0.
                    Using cmd As New SqlCommand(strColumnname, Conn_SQL)
                        Using rdr As SqlDataReader = cmd.ExecuteReader()
                            While rdr.Read()
                                lngNewID = rdr.GetValue(0)
                            End While
                        End Using
                    End Using
                    ' When copying, media of the page's current record (its lngactid) are copied
                    ' to the new ID, but only when AreaID is positive.
                    If boolCopy Then
                        boolCopy = False
                        If AreaID > 0 Then
                            CopyMedia(AreaID, DicMainPages(lngDBObjectID).MainPagePropertys.lngactid, lngNewID, Conn_SQL)
                        End If
                    End If
                End If
            End If
            Return lngNewID
        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        Finally
            If lngNewID > 0 And boolRefreshDataGrid Then
            End If
            ' Dispose also closes the connection this function opened.
            If ConnClosed Then Conn_SQL.Dispose()
            boolCopy = False
        End Try
    End Function
    ''' <summary>
    ''' Renders a value as an SQL number when it parses with the invariant culture, and otherwise as
    ''' quoted text. Float style allows a sign, a decimal point, an exponent and surrounding spaces,
    ''' but no thousands separator. For example "12.5" gives 12.5, "1e3" gives 1000, "" gives '' and
    ''' "abc" gives 'abc'.
    ''' </summary>
    Private Function ToSqlNumberLiteral(value As String) As String
        Dim number As Decimal
        If Decimal.TryParse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then
            Return number.ToString(Globalization.CultureInfo.InvariantCulture)
        End If
        Return "'" & Replace(value & vbNullString, "'", "''") & "'"
    End Function
    Private Sub WriteHistory_Delete()
        If boolAllowWriteHistory = False Then Exit Sub

    End Sub
    ''' <summary>
    ''' Reloads the page's flexi grid after a save and moves focus to the saved record. A new record
    ''' is appended and becomes the page's current ID, while an existing record is reloaded in
    ''' place. boolLockRefreshDG stays True while the data table is refreshed and is cleared again
    ''' at the end.
    ''' </summary>
    Public Sub RefreshFlexiDatatable(strTableIDField As String, lngNewID As Long, lngActID As Long, Modul As String, SourceID As Long, lngDBObjectID As Long, Conn_SQL As SqlClient.SqlConnection)
        Dim DG As DataGrid = DicMainPages(lngDBObjectID).GetDGFlexi
        Dim lngActDGIndex As Long = DG.SelectedIndex
        boolLockRefreshDG = True
        Dim UC_Flexi As UC_Flexi = DicMainPages(lngDBObjectID).getUC_Flexi
        Dim dtFlexiGrid As DataTable = UC_Flexi.GetDT
        Dim strSourceSQL As String = UC_Flexi.GetActFlexiSource
        ' The page's boolNew flag, not a parameter, decides between the new-record path and the
        ' reload path.
        If DicMainPages(lngDBObjectID).MainPagePropertys.boolNew Then
            UC_Flexi.RefreshDataTable(strTableIDField, lngNewID, strSourceSQL, dtFlexiGrid, DicMainPages(lngDBObjectID).MainPagePropertys.boolNew, Conn_SQL, Nothing)
            boolLockRefreshDG = False
            ' The lock is released before BuildGrid so that the rebuild is not held back by it.
            UC_Flexi.BuildGrid(Modul, SourceID, lngDBObjectID, True, -1, -1, 0, False)
            Dim i As Integer = 0
            ' Pumps the message queue four times with 10 ms pauses (i runs from 0 to 3) so the
            ' rebuilt grid can lay out before its columns are resized and the last row is
            ' selected.
            Do
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
                i = i + 1
            Loop While i <= 3
            UC_Flexi.ResizeDatagridColumns()
            ' The new record is taken to be the last grid row.
            DG.SelectedIndex = DG.Items.Count - 1
            DicMainPages(lngDBObjectID).MainPagePropertys.lngactid = lngNewID
        Else
            UC_Flexi.RefreshDataTable(strTableIDField, lngActID, strSourceSQL, dtFlexiGrid, DicMainPages(lngDBObjectID).MainPagePropertys.boolNew, Conn_SQL, Nothing)
            DG.SelectedIndex = -1
        End If
        ' dcIndex counts the columns before the ID column, which is matched without regard to
        ' case. With columns Name and ID it is 1. If no column matches, focus is not moved.
        Dim dcIndex As Integer
        For Each dc As DataColumn In dtFlexiGrid.Columns
            If dc.ColumnName.ToLower = strTableIDField.ToLower Then
                UC_Flexi.SetFocusonID(lngNewID, dcIndex, "", True)
                Exit For
            End If
            dcIndex = dcIndex + 1
        Next
        boolLockRefreshDG = False
    End Sub
    ''' <summary>
    ''' Returns the title block's text for a field inside the StackPanel layout, and "" otherwise.
    ''' </summary>
    Public Function GetTitleFromCheckChanges(ObjCheck As Object) As String
        GetTitleFromCheckChanges = ""
        If ObjCheck.parent.parent.parent.GetType.Name = "StackPanel" Then
            GetTitleFromCheckChanges = CType(CType(ObjCheck.parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_Text
        Else
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Returns the BU column ID taken from the field's title block, and Long's default 0 when the
    ''' field is not inside a StackPanel.
    ''' </summary>
    Public Function GetBUColumnIDFromCheckChanges(ObjCheck As Object) As Long
        If ObjCheck.parent.parent.parent.GetType.Name = "StackPanel" Then
            GetBUColumnIDFromCheckChanges = Mod_Funktionen.GetBUColumnID(CType(CType(ObjCheck.parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle))
        Else
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Reads one field's value as text. GetBackDisplayValues chooses between the display form
    ''' (short date, typed combo text) and the storage form (SQL date string, SelectedValue). An
    ''' empty date gives "", and an unknown control shows a message and returns "".
    ''' </summary>
    Public Function GetValueFromCheckChanges(SP As StackPanel, Optional GetBackDisplayValues As Boolean = False) As String
        Dim Result As String = ""
        ' Dispatch is by type name, so any control class with one of these names is read the same
        ' way.
        Select Case SP.Children(1).GetType().Name
            Case "UC_DatePicker"
                Dim dtpPicker As DatePicker = CType(SP.Children(1), UC_DatePicker).Content.children(0)
                If IsNothing(dtpPicker.SelectedDate) Then
                    Result = ""
                Else
                    If GetBackDisplayValues Then
                        Result = dtpPicker.SelectedDate.Value.ToShortDateString
                    Else
                        Result = FormatDateToSQLDate(dtpPicker.SelectedDate.Value)
                    End If

                End If
            Case "UC_Combobox"
                Dim cbo = DirectCast(SP.Children(1), UC_Combobox)
                Dim titleBlock As UC_TextblockTitle = DirectCast(SP.Children(0), UC_TextblockTitle)
                Dim cboInner As ComboBox = cbo.Content.children(0)
                If Len(Nz(titleBlock.Tag, "") & vbNullString) > 0 Then
                    Dim ColumnID As Long = Replace(titleBlock.Tag, "saveindex_", "")
                    Result = cboInner.Items(cboInner.SelectedIndex).row.itemarray(ColumnID)
                    'Datenbankfeld ermitteln durch Index array
                Else
                    ' Typed text is returned when display values are wanted or when the combo
                    ' accepts values outside its list. Otherwise the bound SelectedValue is
                    ' returned.
                    If GetBackDisplayValues Or cbo.UC_OnlyListValues = False Then
                        Result = cboInner.Text
                    Else
                        Result = cboInner.SelectedValue
                    End If
                End If
            Case "UC_TextboxNumbers"
                Result = Nz(CType(CType(SP.Children(1), UC_TextboxNumbers).Content.children(0), TextBox).Text, Nothing)
                Result = Replace(Result, ",", ".")
            Case "UC_TextboxCurrency"
                Result = Nz(CType(CType(SP.Children(1), UC_TextboxCurrency).Content.children(0), TextBox).Text, 0)

                Result = Replace(Result, ",", ".")
            Case "UC_TextboxText"
                Result = CType(CType(SP.Children(1), UC_TextboxText).Content.children(0), TextBox).Text
            Case "UC_TextboxLabel"
                Result = CType(CType(SP.Children(1), UC_TextboxLabel).Content.children(0), TextBox).Text
            Case "UC_TextboxMail"
                Result = CType(CType(SP.Children(1), UC_TextboxMail).Content.children(0), TextBox).Text
            Case "UC_TextboxTextAutosize"
                Result = CType(CType(SP.Children(1), UC_TextboxTextAutosize).Content.children(0), TextBox).Text
            Case "UC_ToggleSwitch"
                Result = CType(CType(SP.Children(1), UC_ToggleSwitch).Content.children(0), MahApps.Metro.Controls.ToggleSwitch).IsOn
            Case Else
                MsgBox("UC-Objekt nicht gefunden!")

        End Select
        Return Result
    End Function

    ''' <summary>
    ''' With boolWithoutSigns, entries are "ID|Column|value", ID 0 for a new record (the callers
    ''' split them into ID, column and value). Otherwise they are SQL tuples ending in a comma, the
    ''' last one included. Example with ID 7: "(7,'Name','it''s'),". With ID 0 the tuples leave
    ''' the ID part out.
    ''' </summary>
    Public Function GetSaveValues(ByVal lstCheckChanges As List(Of Object), Optional ID As Long = 0, Optional ClientID As Long = 0, Optional Year As Long = 0, Optional NTUser As String = "", Optional Timestamp As Date = Nothing, Optional boolWithoutSigns As Boolean = False) As List(Of String)
        Dim SaveValues As New List(Of String)
        Dim dicValues As New Dictionary(Of String, String)
        Dim dicBUcolumns As New Dictionary(Of String, Long)
        ' The flag turns False once a form field maps to a column named clientid,
        ' case-insensitively. No extra ClientID entry is then appended.
        Dim boolClientIDExists As Boolean = True
        For i = 0 To lstCheckChanges.Count - 1
            Dim value As String = ""
            If lstCheckChanges(i).parent.parent.parent.GetType.Name = "StackPanel" Then
                Dim ParentStackPanel As StackPanel = lstCheckChanges(i).parent.parent.parent
                Dim lbltext As UC_TextblockTitle = ParentStackPanel.Children(0)
                ' Stores the control's type name in the shared strType.
                strType = ParentStackPanel.Children(1).GetType().Name
                value = GetValueFromCheckChanges(ParentStackPanel)
                Dim BUColumnID As Long = Mod_Funktionen.GetBUColumnID(lbltext)
                If BUColumnID <> 0 Then
                    Dim ClsBu As BUColumnDetails = DicClsMainBUColumnDetails(BUColumnID)
                    If Not IsNothing(ClsBu) Then
                        ' Type "1" values are first mapped to 1/0. Both branches then store the
                        ' value raw with boolWithoutSigns, or quoted with doubled single quotes
                        ' otherwise.
                        If ClsBu.ColumnType = "1" Then
                            value = Replace(Replace(Replace(Replace(value.ToLower, "true", "1"), "wahr", "1"), "false", "0"), "falsch", "0")
                            If boolWithoutSigns Then
                                dicValues.Add(ClsBu.ColumnName, value)
                            Else
                                dicValues.Add(ClsBu.ColumnName, "'" & Replace(value, "'", "''") & "'")
                            End If

                        Else ' Not bool
                            If boolWithoutSigns Then
                                dicValues.Add(ClsBu.ColumnName, value)
                            Else
                                dicValues.Add(ClsBu.ColumnName, "'" & Replace(value, "'", "''") & "'")
                            End If


                        End If
                        If ClsBu.ColumnName.ToLower = "clientid" Then boolClientIDExists = False
                        dicBUcolumns.Add(ClsBu.ColumnName, BUColumnID)
                    End If
                End If
            End If
        Next
        If ID <> 0 Then
            For i = 0 To dicValues.Count - 1
                ' Only the quoted form of an empty value equals "''", and it is written as
                ' NULLIF('', ''), which SQL evaluates to NULL. For example ID 7 with an empty Name
                ' gives "(7,'Name', NULLIF('', '')),". A raw empty value takes the other branch
                ' and gives the same "7|Name|".
                If dicValues.Values(i) = "''" Then
                    If boolWithoutSigns Then
                        SaveValues.Add(ID & "|" & dicValues.Keys(i) & "|")
                    Else
                        SaveValues.Add("(" & ID & ",'" & dicValues.Keys(i) & "', NULLIF('', '')),")
                    End If
                Else
                    If boolWithoutSigns Then
                        SaveValues.Add(ID & "|" & dicValues.Keys(i) & "|" & dicValues.Values(i))
                    Else
                        SaveValues.Add("(" & ID & ",'" & dicValues.Keys(i) & "'," & dicValues.Values(i) & "),")
                    End If
                End If
            Next
        Else
            For i = 0 To dicValues.Count - 1
                If dicValues.Values(i) = "''" Then
                    If boolWithoutSigns Then
                        SaveValues.Add(dicValues.Keys(i) & "|")
                    Else
                        ' This tuple ends in "), " with a trailing space, while the other tuples
                        ' end in "),".
                        SaveValues.Add("('" & dicValues.Keys(i) & "',NULLIF('', '')), ")
                    End If
                Else
                    If boolWithoutSigns Then
                        SaveValues.Add(dicValues.Keys(i) & "|" & dicValues.Values(i))
                    Else
                        SaveValues.Add("('" & dicValues.Keys(i) & "'," & dicValues.Values(i) & "),")
                    End If
                End If
            Next
        End If
        ' With no field values nothing is appended, so the appended entries never appear alone.
        If SaveValues.Count = 0 Then Return SaveValues
        ' ClientID only acts as a switch here. The appended value is always the session's
        ' lngActClientID, whereas Year appends the argument itself.
        If ClientID > 0 Then
            If boolClientIDExists Then
                If ID <> 0 Then
                    If boolWithoutSigns Then
                        SaveValues.Add(ID & "|ClientID|" & lngActClientID)
                    Else
                        SaveValues.Add("(" & ID & ",'ClientID','" & lngActClientID & "'),")
                    End If

                Else
                    If boolWithoutSigns Then
                        SaveValues.Add("ClientID|" & lngActClientID)
                    Else
                        SaveValues.Add("('ClientID','" & lngActClientID & "'),")
                    End If
                End If
            End If
        End If
        If Year > 0 Then
            If ID <> 0 Then
                If boolWithoutSigns Then
                    SaveValues.Add(ID & "|Year|" & Year)
                Else
                    SaveValues.Add("(" & ID & ",'Year','" & Year & "'),")
                End If
            Else
                If boolWithoutSigns Then
                    SaveValues.Add("Year|" & Year)
                Else
                    SaveValues.Add("('Year','" & Year & "'),")
                End If
            End If
        End If
        If Len(NTUser) > 0 Then
            If ID <> 0 Then
                If boolWithoutSigns Then
                    SaveValues.Add(ID & "|User|" & NTUser)
                Else
                    SaveValues.Add("(" & ID & ",'User','" & NTUser & "'),")
                End If
            Else
                If boolWithoutSigns Then
                    SaveValues.Add("User|" & NTUser)
                Else
                    SaveValues.Add("('User','" & NTUser & "'),")
                End If
            End If
        End If
        If Not IsNothing(Timestamp) Then
            ' An omitted Timestamp is Date's default in year 1, which this check skips. Other
            ' dates are written in the current culture's text form.
            If Timestamp.Year <> 1 Then
                If ID <> 0 Then
                    If boolWithoutSigns Then
                        SaveValues.Add(ID & "|Timestamp|" & Timestamp)
                    Else
                        SaveValues.Add("(" & ID & ",'Timestamp','" & Timestamp & "'),")
                    End If
                Else
                    If boolWithoutSigns Then
                        SaveValues.Add("Timestamp|" & Timestamp)
                    Else
                        SaveValues.Add("('Timestamp','" & Timestamp & "'),")
                    End If
                End If
            End If
        End If

        ' Adds the "0|" prefix so new-record entries have the same three parts as entries with an
        ' ID, for example "Name|abc" becomes "0|Name|abc".
        If boolWithoutSigns AndAlso ID = 0 Then SaveValues = SaveValues.Select(Function(x) "0|" & x).ToList()
        Return SaveValues
    End Function

    Public Function GetSaveParameters(ByVal lstCheckChanges As List(Of Object), CheckClientID As Boolean, CheckYear As Boolean) As List(Of String)
        Dim SaveValues As New List(Of String)
        Dim dicValues As New Dictionary(Of String, String)
        Dim dicBUcolumns As New Dictionary(Of String, Long)
        For i As Integer = 0 To lstCheckChanges.Count - 1
            Dim value As String = ""
            If lstCheckChanges(i).parent.parent.parent.GetType.Name = "StackPanel" Then
                Dim ParentStackPanel As StackPanel = DirectCast(lstCheckChanges(i).parent.parent.parent, StackPanel)
                Dim lbltext As UC_TextblockTitle = ParentStackPanel.Children(0)
                Select Case ParentStackPanel.Children(1).GetType().Name
                    Case "UC_DatePicker"
                        Dim dtpPicker As DatePicker = CType(ParentStackPanel.Children(1), UC_DatePicker).Content.children(0)
                        ' Unlike SaveData, an empty date gives "" here instead of throwing. A
                        ' chosen date is written as text in the current culture.
                        If IsNothing(dtpPicker.SelectedDate) Then
                            value = ""
                        Else
                            value = dtpPicker.SelectedDate.Value
                        End If
                    Case "UC_Combobox"
                        Dim cbo = DirectCast(ParentStackPanel.Children(1), UC_Combobox)
                        Dim titleBlock As UC_TextblockTitle = DirectCast(ParentStackPanel.Children(0), UC_TextblockTitle)
                        Dim cboInner As ComboBox = cbo.Content.children(0)
                        If Len(Nz(titleBlock.Tag, "") & vbNullString) > 0 Then
                            Dim ColumnID As Long = Replace(titleBlock.Tag, "saveindex_", "")
                            value = cboInner.Items(cboInner.SelectedIndex).row.itemarray(ColumnID)
                            'Datenbankfeld ermitteln durch Index array
                        Else
                            value = cboInner.SelectedValue
                        End If
                    Case "UC_TextboxNumbers"
                        value = Nz(CType(CType(ParentStackPanel.Children(1), UC_TextboxNumbers).Content.children(0), TextBox).Text, 0)
                        value = Replace(value, ",", ".")
                    Case "UC_TextboxCurrency"
                        value = Nz(CType(CType(ParentStackPanel.Children(1), UC_TextboxCurrency).Content.children(0), TextBox).Text, 0)
                        value = Replace(value, ",", ".")
                    Case "UC_TextboxText"
                        value = CType(CType(ParentStackPanel.Children(1), UC_TextboxText).Content.children(0), TextBox).Text
                    Case "UC_TextboxLabel"
                        value = CType(CType(ParentStackPanel.Children(1), UC_TextboxLabel).Content.children(0), TextBox).Text
                    Case "UC_TextboxMail"
                        value = CType(CType(ParentStackPanel.Children(1), UC_TextboxMail).Content.children(0), TextBox).Text
                    Case "UC_TextboxTextAutosize"
                        value = CType(CType(ParentStackPanel.Children(1), UC_TextboxTextAutosize).Content.children(0), TextBox).Text
                    Case "UC_ToggleSwitch"
                        value = CType(CType(ParentStackPanel.Children(1), UC_ToggleSwitch).Content.children(0), MahApps.Metro.Controls.ToggleSwitch).IsOn
                    Case Else
                        MsgBox("UC-Objekt nicht gefunden!")
                End Select
                Dim BUColumnID As Long = GetBUColumnID(lbltext)
                Dim ClsBu As BUColumnDetails = DicClsMainBUColumnDetails(BUColumnID)
                If Not IsNothing(ClsBu) Then
                    If ClsBu.ColumnType = "1" Then
                        value = Replace(Replace(Replace(Replace(value.ToLower, "true", "1"), "wahr", "1"), "false", "0"), "falsch", "0")
                        dicValues.Add(ClsBu.ColumnName, value & vbNullString)
                    Else
                        dicValues.Add(ClsBu.ColumnName, "'" & value & "'")
                    End If
                    ' A second field bound to the same column throws here. No catch exists in this
                    ' function, so the exception goes to the caller.
                    dicBUcolumns.Add(ClsBu.ColumnName, BUColumnID)
                End If
            End If
        Next
        For i = 0 To dicValues.Count - 1
            SaveValues.Add("@" & dicValues.Keys(i) & "," & dicValues.Values(i))
        Next
        If CheckClientID Then
            SaveValues.Add("@ClientID," & lngActClientID)
        End If
        If CheckYear Then
            SaveValues.Add("@Year," & lngActYear)
        End If
        Return SaveValues
    End Function

#End Region
#End Region
End Module
