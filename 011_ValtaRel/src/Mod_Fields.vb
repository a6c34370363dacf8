' Binds database-driven field metadata and record values to the input controls of a page, and
' tracks the edits a user makes to them. initializeBUColumns loads column metadata into
' DicClsMainBUColumnDetails, keyed by column ID. SetFields and SetFields_SubPage then fetch a row
' and hand each field to SetFields_Text, which matches the field to its column through that ID and
' writes the value into the field's first child control. SetAllFieldSettings wires change handlers
' that add edited controls to the page's lstCheckChanges and call ShowPageSaveButton. While
' MainPagePropertys.boolAllowChanges is True, those handlers and ShowPageSaveButton do nothing, so
' programmatic fills are not counted as user edits. The mandatory-field checks colour empty fields
' and their tab items, and ShowPageSaveButton switches the page between edit and browse mode.
Imports System.ComponentModel
Imports System.Net.WebRequestMethods
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports cyneren.base
Imports System.Windows.Media
Imports MahApps.Metro.Controls
Imports Microsoft.SqlServer.Types
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Syncfusion.Windows.Controls.Notification
Module Mod_Fields

    Private DTColumns_SetFields As DataTable

    ''' <summary>
    ''' Type names of the user controls treated as data fields. Every scan below matches a control
    ''' by its runtime GetType.Name against this list, so a new field control class is ignored until
    ''' its exact name is added here. Most code also expects such a control to hold its input
    ''' control as Content.Children(0) and to sit in a panel whose first child is a
    ''' UC_TextblockTitle.
    ''' </summary>
    Public lstUC As List(Of String) = New List(Of String) From {"UC_TextboxText",
                                                                "UC_TextboxTextAutosize",
                                                                "UC_TextboxMail",
                                                                "UC_TextboxTime",
                                                                "UC_TextboxNumbers",
                                                                "UC_TextboxCurrency",
                                                                "UC_Combobox",
                                                                "UC_DatePicker",
                                                                "UC_ToggleSwitch",
                                                                "UC_TextboxLabel",
                                                                "UC_TextboxPassword"}

    'this hashset contains the pure type names like UC_Combobox
    Public ReadOnly ucHashSet As HashSet(Of String) = New HashSet(Of String)(lstUC)

    ''' <summary>
    ''' NTUser value looked up in tblUser to find the user whose stored element properties act as
    ''' defaults for everyone in getGuiProperties.
    ''' </summary>
    Private defaultGuiUserName As String = "default_Gui_User"

    ''' <summary>
    ''' Returns, for each GUI element of the named module, a map from property type ID to property
    ''' value. A value stored for the current user (lngActUserID) overrides the one stored for the
    ''' default GUI user. Three queries run in order on one connection: the module ID, the default
    ''' user ID, then the merged properties. Each of the first two lookups throws if it finds zero
    ''' rows or more than one. Elements with no stored property for either user do not appear in the
    ''' result.
    ''' </summary>
    Public Function getGuiProperties(moduleName As String) As Dictionary(Of SqlHierarchyId, Dictionary(Of Integer, String))

        ' The line breaks only make the generated SQL readable when logged or debugged; the query
        ' means the same on one line.
        Dim delimiter As String = Environment.NewLine
        Dim dictResult As New Dictionary(Of SqlHierarchyId, Dictionary(Of Integer, String))

        ' Both checks run before any connection is opened, so a missing module name or an unset
        ' user fails before any database work.
        If String.IsNullOrEmpty(moduleName) Then
            Throw New ArgumentException("Parameter moduleName is empty")
        End If

        ' -1 marks that no current user is set, and the third query needs a real ID for the
        ' per-user overrides.
        If lngActUserID = -1 Then
            Throw New System.Exception("Current userId is not set.")
        End If

        Dim strSQLModulId As String = "SELECT moduleId FROM [dbo].[tblModules] WHERE moduleName = @moduleName"
        Dim strSQLUserId As String = "SELECT UserID FROM dbo.tblUser WHERE NTUser = @userName"
        ' Each element mapped to the module is crossed with every property type its element type
        ' allows. Two LEFT JOINs fetch the default user's value and the current user's value,
        ' ISNULL prefers the current user's, and the WHERE drops pairs that neither user has
        ' stored. Example: default 'Red' and nothing for the current user gives 'Red'; a
        ' current-user 'Blue' gives 'Blue'. A current-user row whose value is NULL also falls back
        ' to the default.
        Dim strSQLEleProp As String = $"SELECT{delimiter}  eleModMap.elementId{delimiter}  ,eleTypePropTypeMap.elementPropertyTypeId{delimiter}  ,ISNULL(currentUserEleProp.elementPropertyValue, defaultEleProp.elementPropertyValue) AS elementPropertyValue{delimiter}FROM{delimiter}  dbo.tblModuleElementMapping eleModMap{delimiter}INNER JOIN{delimiter}  dbo.tblElements ele{delimiter}ON{delimiter}  eleModmap.elementId = ele.elementId{delimiter}  AND eleModMap.moduleId = @moduleId{delimiter}INNER JOIN{delimiter}  dbo.tblElementTypePorpertyTypMapping eleTypePropTypeMap{delimiter}ON{delimiter}  ele.elementTypeId = eleTypePropTypeMap.elementTypeId{delimiter}LEFT JOIN{delimiter}  dbo.tblElementsProperties defaultEleProp{delimiter}ON{delimiter}  defaultEleProp.elementId = eleModMap.elementId{delimiter}  AND defaultEleProp.elementPropertyTypeId = eleTypePropTypeMap.elementPropertyTypeId{delimiter}  AND defaultEleProp.UserId = @defaultUserId{delimiter}LEFT JOIN{delimiter}  dbo.tblElementsProperties currentUserEleProp{delimiter}ON{delimiter}  currentUserEleProp.elementId = eleModMap.elementId{delimiter}  AND currentUserEleProp.elementPropertyTypeId = eleTypePropTypeMap.elementPropertyTypeId{delimiter}  AND currentUserEleProp.UserId = @currentUserId{delimiter}WHERE{delimiter}  defaultEleProp.elementID IS NOT NULL{delimiter}  OR currentUserEleProp.elementID IS NOT NULL"

        Try
            ' The Using block disposes the connection after all three queries, also when one of
            ' the exceptions below is thrown.
            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Dim moduleId As Integer
                Using cmd As New SqlClient.SqlCommand(strSQLModulId, SQLConn)
                    cmd.Parameters.AddWithValue("@moduleName", moduleName)

                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        If reader.Read Then
                            moduleId = reader.GetInt32(0)
                        Else
                            Throw New System.Exception("No moduleId in DB found for given moduleName")
                        End If

                        ' A second row means the module name is not unique; throwing here keeps an
                        ' arbitrary moduleId from being chosen.
                        If reader.Read Then
                            Throw New System.Exception("Ambigous moduleName, more than one moduleId in DB found for given moduleName.")
                        End If
                    End Using
                End Using

                Dim defaultGuiUserId As Integer
                Using cmd As New SqlClient.SqlCommand(strSQLUserId, SQLConn)
                    cmd.Parameters.AddWithValue("@userName", defaultGuiUserName)

                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        If reader.Read Then
                            defaultGuiUserId = reader.GetInt32(0)
                        Else
                            Throw New System.Exception("No userID for default gui user found.")
                        End If

                        ' Same uniqueness rule as for the module: exactly one tblUser row must
                        ' carry the default user name.
                        If reader.Read Then
                            Throw New System.Exception("Ambigous default user name, more than one userId in DB found for the default user name.")
                        End If
                    End Using
                End Using

                Using cmd As New SqlClient.SqlCommand(strSQLEleProp, SQLConn)
                    cmd.Parameters.AddWithValue("@moduleId", moduleId)
                    cmd.Parameters.AddWithValue("@defaultUserId", defaultGuiUserId)
                    cmd.Parameters.AddWithValue("@currentUserId", lngActUserID)

                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        ' Ordinals are resolved once by column alias, so the loop below does not
                        ' look the names up for each row.
                        Dim indexElementId As Integer = reader.GetOrdinal("elementId")
                        Dim indexEleTypePropTypeId As Integer = reader.GetOrdinal("elementPropertyTypeId")
                        Dim indexEleTypePropValue As Integer = reader.GetOrdinal("elementPropertyValue")

                        While reader.Read
                            ' elementId is read as a SqlHierarchyId, so that column must be of
                            ' hierarchyid type. The value serves directly as the outer dictionary
                            ' key.
                            Dim guiElement As SqlHierarchyId = reader.GetFieldValue(Of SqlHierarchyId)(indexElementId)
                            Dim elePropDic As Dictionary(Of Integer, String)
                            ' Rows are grouped by element: the first row of an element creates its
                            ' inner dictionary, and later rows add to it.
                            If Not dictResult.TryGetValue(guiElement, elePropDic) Then
                                elePropDic = New Dictionary(Of Integer, String)
                                dictResult.Add(guiElement, elePropDic)
                            End If
                            ' Dictionary.Add throws if one element yields the same property type
                            ' twice. GetString throws when the merged value is NULL, which happens
                            ' when neither user has a non-NULL value stored.
                            elePropDic.Add(reader.GetInt32(indexEleTypePropTypeId), reader.GetString(indexEleTypePropValue))
                        End While
                    End Using
                End Using
            End Using

            Return dictResult
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Reloads the column metadata cache DicClsMainBUColumnDetails from every non-deleted row of
    ''' tblSQLBuColumn, keyed by BuColumnID. Errors are shown in a message box and not rethrown.
    ''' SetFields_Text, SetFields_Settings, SetAllFieldSettings and the bulk-update check all read
    ''' this cache, so it must be filled before they run.
    ''' </summary>
    Public Sub initializeBUColumns(SQLConn As SqlClient.SqlConnection)
        ' The cache is cleared before reading, so a failed load leaves only the rows read before
        ' the error, not the previous contents.
        DicClsMainBUColumnDetails.Clear()
        Try
            Using cmdGetBUColumns As New SqlClient.SqlCommand("SELECT ColumnName,ColumnType,LabelCaption,Editierbar,Pflichtfeld,
                    ToolTip,ColumnSizeSQL,ParentID,DefaultValue,BuColumnID, allowbulkupdate
                    FROM tblSQLBuColumn WHERE isDeleted=0", SQLConn)
                Using reader As SqlClient.SqlDataReader = cmdGetBUColumns.ExecuteReader
                    While reader.Read
                        Dim cls As New BUColumnDetails
                        cls.ColumnName = Functions.Nz(reader.Item("ColumnName"), Nothing)
                        cls.ColumnType = Functions.Nz(reader.Item("ColumnType"), Nothing)
                        cls.LabelCaption = Functions.Nz(reader.Item("LabelCaption"), Nothing)
                        cls.Editierbar = Functions.Nz(reader.Item("Editierbar"), Nothing)
                        cls.Pflichtfeld = Functions.Nz(reader.Item("Pflichtfeld"), Nothing)
                        cls.ToolTip = Functions.Nz(reader.Item("ToolTip"), Nothing)
                        cls.ColumnSizeSQL = Functions.Nz(reader.Item("ColumnSizeSQL"), Nothing)
                        cls.ParentID = Functions.Nz(reader.Item("ParentID"), Nothing)
                        cls.DefaultValue = Functions.Nz(reader.Item("DefaultValue"), Nothing)
                        cls.AllowBulkUpdate = Functions.Nz(reader.Item("allowbulkupdate"), Nothing)
                        ' Add throws on a duplicate BuColumnID; that lands in the catch below and
                        ' stops loading the remaining rows.
                        DicClsMainBUColumnDetails.Add(reader.Item("BuColumnID"), cls)
                    End While
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the input controls whose field title has its lock activated, so a caller can tell
    ''' which values are meant to survive a reset. The title is taken as the first child of the
    ''' field's parent panel and the input as the first child of the field's Content; a field laid
    ''' out differently throws here.
    ''' </summary>
    Public Function SetFields_NoticeLockFields(depObject As DependencyObject) As List(Of Object)

        Dim lstLocks As New List(Of Object)

        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)
            If lstUC.Contains(UC.GetType.Name) Then
                If CType(UC.parent.children(0), UC_TextblockTitle).boolLockActivated = True Then lstLocks.Add(UC.Content.children(0))
            End If
        Next

        Return lstLocks
    End Function

    ''' <summary>
    ''' Prepares the current page for entering a new record. It clears the grid selection and
    ''' current ID, sets boolnew, switches the tab control to its first tab, empties the fields
    ''' (optionally keeping locked ones), restores backgrounds and sets focus. boolAllowChanges is
    ''' True while the fields are cleared, so the change handlers from SetAllFieldSettings ignore
    ''' these programmatic edits. It is set back to False at the end, so user typing is tracked
    ''' again.
    ''' </summary>
    Public Sub SetFields_ToNew(depObject As DependencyObject, boolResetLockFields As Boolean, FocusField As Object, MTC As MetroAnimatedTabControl, Optional DG As DataGrid = Nothing)

        ' The page is looked up by the current object ID; DicMainPages must already contain that
        ' key or the indexer throws.
        Dim Page As Object = DicMainPages(lngActDBObjectID)

        If Not IsNothing(DG) Then
            ' Errors here are swallowed, so a page without lngactid or stractid members still goes
            ' on to the clearing below.
            Try
                Page.lngactid = 0
                Page.stractid = ""
                ' SelectedIndex -1 removes the grid selection, so no existing record stays
                ' selected while the new one is entered.
                DG.SelectedIndex = -1
            Catch ex As Exception
            End Try
        End If

        Page.MainPagePropertys.boolnew = True
        Page.MainPagePropertys.boolAllowChanges = True

        ' When a tab control is passed, entry starts on its first tab.
        If Not IsNothing(MTC) Then MTC.SelectedIndex = 0


        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)
            If lstUC.Contains(UC.GetType.Name) Then

                Dim Title As UC_TextblockTitle = CType(UC.parent.children(0), UC_TextblockTitle)

                ' 0 is Visibility.Visible, so lock icons become visible on every field whose title
                ' allows locking.
                If Title.UC_IsAllowLock = True Then Title.UC_IsLockVisibility = 0

                ' With boolResetLockFields True, fields whose lock is on keep their current value
                ' and skip the clearing below.
                If boolResetLockFields = True Then
                    If Title.boolLockActivated = True Then
                        Continue For
                    End If
                End If

                ' Each kind of control is cleared through its own member: toggles are switched
                ' off, combo boxes lose selection and text, date pickers lose their date and then
                ' their text, and all other fields get empty text.
                If TypeOf UC Is UC_ToggleSwitch Then
                    UC.Content.children(0).ison = False
                ElseIf TypeOf UC Is UC_Combobox Then
                    UC.Content.children(0).SelectedIndex = -1
                    UC.Content.children(0).text = ""
                Else
                    If TypeOf UC Is UC_DatePicker Then
                        UC.Content.children(0).selecteddate = Nothing
                    End If
                    UC.Content.children(0).text = ""
                End If

            End If
        Next

        ' Backgrounds are reset after clearing, so error colouring from an earlier mandatory check
        ' disappears.
        SetAllFields_Background(depObject)
        If Not IsNothing(FocusField) Then FocusField.focus()

        ' Tracking is switched back on only after focus is set, so the focus change is also not
        ' counted as an edit.
        Page.MainPagePropertys.boolAllowChanges = False

    End Sub

    ''' <summary>
    ''' Shows or hides the lock icon of every field title that allows locking. Unlike most scans
    ''' here, it takes the title from the visual parent panel and skips any field whose layout does
    ''' not match, instead of throwing.
    ''' </summary>
    Public Sub SetFields_LockVisibility(visibility As Visibility, depObject As DependencyObject)

        'store all UCs in a HashSet for faster "contains" performance
        Dim lookup As HashSet(Of String) = New HashSet(Of String)(lstUC)

        For Each UC As UserControl In FindLogicalChildren(Of UserControl)(depObject)
            Dim ucTypeName As String = UC.GetType.Name
            If lookup.Contains(ucTypeName) Then
                Try
                    Dim UCParent As Panel = TryCast(VisualTreeHelper.GetParent(UC), Panel)
                    ' The null-conditional makes the comparison Nothing when there is no Panel
                    ' parent, and If treats Nothing as False.
                    If UCParent?.Children.Count > 0 Then
                        Dim title As UC_TextblockTitle = TryCast(UCParent.Children(0), UC_TextblockTitle)
                        If title?.UC_IsAllowLock = True Then title.UC_IsLockVisibility = visibility
                    End If

                Catch
                End Try
            End If
        Next

    End Sub


    ''' <summary>
    ''' Runs the given SQL text as it is, loads the whole result into a table, and fills every field
    ''' control in the subtree from its first row through SetFields_Text. An empty result leaves all
    ''' fields untouched.
    ''' </summary>
    Public Sub SetFields_SubPage(Source As String, depObject As DependencyObject)

        Dim dt As DataTable
        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using cmd As New SqlClient.SqlCommand(Source, SQLConn)

                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                    dt = New DataTable("DT")
                    dt.Load(reader)
                End Using
            End Using
        End Using

        If dt.Rows.Count = 0 Then Exit Sub

        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)
            If lstUC.Contains(UC.GetType.Name) Then
                ' SetFields_Text picks each field's column by its metadata, so result columns
                ' without a matching field are ignored.
                SetFields_Text(UC, UC.Content.children(0), dt)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fills the page's fields with the record selected in the page's flexi grid, or with the
    ''' record ID the caller passes together with strExternSource. A single-row query is derived
    ''' from the grid's current source SQL. The part before WHERE becomes the SELECT and gets TOP 1,
    ''' and the original WHERE conditions are kept with the ID condition ANDed on. The row is then
    ''' written into each field through SetFields_Text, using a per-page list of field controls
    ''' cached in DicPageUCs.
    ''' </summary>
    Public Sub SetFields(IDField As String, depObject As DependencyObject, Optional strExternSource As String = "", Optional ID As Long = 0, Optional strWhereFromTableName As String = "", Optional SearchFieldsAndSetText As Boolean = True)

        Dim strSource As String
        Dim dt As New DataTable("DT")


        Dim Page As Object = DicMainPages(lngActDBObjectID)
        ' strSource of the page's UC_Flexi is the SQL currently behind its grid; every query below
        ' is derived from it.
        Dim strActualSQL As String = Page.getUC_Flexi.strSource

        Dim arrFullQuery As Object
        Dim strBaseQuery As Object

        ' Split cuts the lowercased text at every occurrence of the substring 'where'; only pieces
        ' 0 and 1 are used below, and the base query stays lowercased. Example: 'SELECT a FROM t
        ' WHERE x=1 ORDER BY a' gives the base 'select a from t ' and the condition ' x=1 order by
        ' a'.
        If UBound(Split(strActualSQL.ToLower, "where")) > 0 Then
            arrFullQuery = Split(strActualSQL.ToLower, "where")
            strBaseQuery = arrFullQuery(0)
        Else
            strBaseQuery = strActualSQL.ToLower
        End If

        'has been done in order to get an enhanced performance for table “jump to functions” provided it already has enough records
        Dim openFrom As Integer = strBaseQuery.IndexOf("select", StringComparison.OrdinalIgnoreCase)
        If openFrom >= 0 Then
            ' 6 is the length of 'select', so insertAt starts just past that keyword. It moves
            ' further past a following DISTINCT or ALL, and TOP 1 is inserted only if no TOP is
            ' already there. Example: 'select distinct a from t' becomes 'select distinct TOP 1 a
            ' from t'.
            Dim insertAt As Integer = openFrom + 6
            Dim modMatch As Match = Regex.Match(CStr(strBaseQuery).Substring(insertAt), "^\s+(distinct|all)\b", RegexOptions.IgnoreCase)
            If modMatch.Success Then insertAt += modMatch.Length
            If Not Regex.IsMatch(CStr(strBaseQuery).Substring(insertAt), "^\s+top\b", RegexOptions.IgnoreCase) Then
                strBaseQuery = strBaseQuery.Insert(insertAt, " TOP 1")
            End If
        End If


        ' arrFullQuery is only set when a WHERE was found. Without one, strSource stays Nothing
        ' and the fallback further down runs the base query.
        If Not IsNothing(arrFullQuery) = True Then
            If arrFullQuery.Length > 1 Then
                ' GROUP BY or ORDER BY and everything after it are cut from the condition, so the
                ' added ID test stays inside the WHERE; GROUP BY is checked first. Example: ' x=1
                ' order by a' becomes ' x=1 ', giving 'WHERE ( x=1 ) AND id=5'.
                If InStr(arrFullQuery(1).ToLower, "group by") > 0 Then
                    arrFullQuery(1) = Left(arrFullQuery(1), InStr(arrFullQuery(1).ToLower, "group by") - 1)
                ElseIf InStr(arrFullQuery(1).ToLower, "order by") > 0 Then
                    arrFullQuery(1) = Left(arrFullQuery(1), InStr(arrFullQuery(1).ToLower, "order by") - 1)
                End If

                ' Without an external source, the ID comes from the selected grid row; with one,
                ' the caller's ID is used.
                If Len(strExternSource) = 0 Then

                    ' The ID is read late-bound from the selected item under the column name
                    ' IDField, so the grid's items must expose that field.
                    Dim DGFlexi As DataGrid = Page.GetDGFlexi

                    Dim strWhere As String

                    ' Non-numeric IDs are compared as quoted strings with single quotes doubled.
                    ' Numeric IDs are inserted unquoted, qualified as [table].[field] when a table
                    ' name is given, so the column can be told apart from columns of other joined
                    ' tables.
                    If Not IsNumeric(DGFlexi.SelectedItem(IDField)) Then
                        strWhere = "WHERE (" & arrFullQuery(1) & ") AND " & IDField & "='" & Replace(Convert.ToString(DGFlexi.SelectedItem(IDField)), "'", "''") & "'"
                    Else
                        If Len(strWhereFromTableName) = 0 Then
                            strWhere = "WHERE (" & arrFullQuery(1) & ") AND " & IDField & "=" & DGFlexi.SelectedItem(IDField) & ""
                        Else
                            Dim IDFieldWhere As String = "[" & strWhereFromTableName & "].[" & IDField & "]"
                            strWhere = "WHERE (" & arrFullQuery(1) & ") AND " & IDFieldWhere & "=" & DGFlexi.SelectedItem(IDField) & ""
                        End If
                    End If

                    strSource = strBaseQuery & " " & strWhere
                Else

                    ' The caller's ID is a Long and is appended unquoted, so this path fits
                    ' numeric ID fields.
                    Dim strWhere As String = "WHERE (" & arrFullQuery(1) & ") AND " & IDField & "=" & ID & ""
                    strSource = strBaseQuery & " " & strWhere

                End If
            Else
                ' When the split produced no condition part, a WHERE on the bracketed ID field is
                ' placed before any GROUP BY of the full SQL.
                Dim strArrLeft As String() = Split(strActualSQL.ToLower, "group by")
                Dim strWhere As String

                strWhere = "WHERE [" & IDField & "]=" & ID & ""


                If strArrLeft.Length > 1 Then
                    ' Example: 'select a, count(*) from t group by a' with ID 5 on field id gives
                    ' 'select a, count(*) from t  WHERE [id]=5 GROUP BY a'.
                    strSource = strArrLeft(0) & " " & strWhere & " GROUP BY" & strArrLeft(1)
                Else
                    strSource = strArrLeft(0) & " " & strWhere
                End If

            End If
        End If

        ' Without a WHERE in the source, the TOP 1 base query runs unchanged and a message ('Where
        ' nicht gefunden') reports it.
        If IsNothing(strSource) = True Then
            strSource = strBaseQuery
            MsgBox("Where nicht gefunden")
        End If

        ' With SearchFieldsAndSetText False the query is built but neither loaded nor applied to
        ' the fields.
        If SearchFieldsAndSetText Then
            Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                Using cmd As New SqlClient.SqlCommand(strSource, SQLConn)

                    ' SingleRow asks the provider for one row only, which matches the TOP 1
                    ' inserted above.
                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
                        dt.Load(reader)

                    End Using
                End Using
            End Using

            If dt.Rows.Count <> 0 Then

                ' The field controls are collected once per object ID and reused on later calls,
                ' so controls added to the page afterwards are not filled until the DicPageUCs
                ' entry is removed.
                If DicPageUCs.ContainsKey(lngActDBObjectID) = False Then DicPageUCs(lngActDBObjectID) = FindLogicalChildren(Of UserControl)(depObject).Where(Function(u) ucHashSet.Contains(u.GetType.Name)).ToList

                For Each UC As UserControl In DicPageUCs(lngActDBObjectID)

                    Dim UCPanel As Panel = TryCast(UC.Content, Panel)

                    ' Fields whose Content is not a Panel with at least one child are skipped.
                    If Not UCPanel Is Nothing AndAlso UCPanel.Children.Count <> 0 Then SetFields_Text(UC, UCPanel.Children(0), dt)

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies dependency rules from tblSQLBuColumnProp. For each rule whose trigger column is this
    ''' field's column and whose PlausiValue equals the field's current text ignoring case, every
    ''' field bound to the rule's effect column is disabled. Nothing in this method enables a field
    ''' again, so a later change of the text does not undo the effect.
    ''' </summary>
    Private Sub SetFields_Specials(UC As Object, depObject As DependencyObject)


        Dim BUID As Long = GetBUColumnID(CType(UC, UserControl))
        Dim strCurrent As String = ""

        Try
            ' Controls without a text member leave strCurrent empty instead of failing.
            strCurrent = UC.Content.children(0).text
        Catch ex As Exception

        End Try

        Using SQLConn As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            ' BUID is a Long, so the text concatenated into the rule query is always a plain
            ' number.
            Dim strSQL As String = "SELECT tblSQLBuColumnProp.PlausiValue, tblSQLBuColumnProp.BuColumnIDEffekt, tblSQLBuColumnProp.EffektID
            FROM tblSQLBuColumnProp
            WHERE (((tblSQLBuColumnProp.BuColumnIDPlausi)=" & BUID & "))"

            Using cmd As New SqlClient.SqlCommand(strSQL, SQLConn)

                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                    While reader.Read
                        ' Rules without a PlausiValue never match.
                        If IsDBNull(reader.Item("PlausiValue")) Then Continue While
                        ' Both sides are lowercased before comparing, so 'Ja' matches a rule value
                        ' 'ja'.
                        If strCurrent.ToLower = reader.Item("PlausiValue").tolower = False Then Continue While

                        ' The whole subtree is scanned again for each matching rule, comparing
                        ' each field's column ID with BuColumnIDEffekt.
                        For Each UCX As Object In FindLogicalChildren(Of UserControl)(depObject)
                            If lstUC.Contains(UCX.GetType.Name) Then
                                If GetBUColumnID(UCX) = reader.Item("BuColumnIDEffekt") Then
                                    UCX.isenabled = False
                                End If
                            End If
                        Next
                    End While
                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Writes the value of the field's column, taken from the first table row, into one input
    ''' control. The field's column ID selects its metadata, and the column is looked up by
    ''' ColumnName or, if the table lacks it, by the view alias from GetViewColumnName. Each kind of
    ''' control then receives the value in its own form. Most writes are skipped when the control
    ''' already shows the value.
    ''' </summary>
    Private Sub SetFields_Text(UC As Object, Obj As Object, dt As DataTable)

        If UC Is Nothing Then Exit Sub
        If dt Is Nothing Then Exit Sub
        If dt.Rows.Count = 0 Then Exit Sub
        ' Fields with UC_CheckChanges False are never filled from data.
        If UC.UC_CheckChanges = False Then Exit Sub
        If Obj Is Nothing Then Exit Sub

        Dim ObjSet As Object = Obj

        Dim lngBUColumnID As Long = GetBUColumnID(CType(UC, UserControl))
        Dim ClsDeta As BUColumnDetails = Nothing

        ' Fields whose column ID has no metadata entry are left as they are.
        If Not DicClsMainBUColumnDetails.TryGetValue(lngBUColumnID, ClsDeta) Then Exit Sub
        If ClsDeta Is Nothing Then Exit Sub

        Dim strColName As String = ClsDeta.ColumnName
        If Not dt.Columns.Contains(strColName) Then
            strColName = GetViewColumnName(lngBUColumnID)
            ' A 'Feld nicht gefunden' message naming the metadata column appears only when both
            ' names fail.
            If String.IsNullOrEmpty(strColName) OrElse Not dt.Columns.Contains(strColName) Then
                MsgBox("Feld nicht gefunden (" & ClsDeta.ColumnName & ")", , "Fehler in ModFields")
                Exit Sub
            End If
        End If

        Dim row As DataRow = dt.Rows(0)
        Dim labelValue As Object = row(strColName)
        ' DBNull becomes an empty string; NZValue is True only when the value is non-empty.
        Dim strValue As String = If(IsDBNull(labelValue), "", labelValue.ToString())

        Dim NZValue As Boolean = Len(Functions.Nz(labelValue, Nothing)) > 0


        Dim isToggleSwitch As Boolean = TypeOf UC Is UC_ToggleSwitch
        Dim isCombobox As Boolean = TypeOf UC Is UC_Combobox
        Dim isDatePicker As Boolean = TypeOf UC Is UC_DatePicker

        If isToggleSwitch Then
            ' Toggle switches go on only for 'ja' or 'true' in any letter case; every other value,
            ' including empty, turns them off. Example: 'JA' gives on, '1' gives off.
            Dim isYes As Boolean = strValue.Equals("ja", StringComparison.OrdinalIgnoreCase) OrElse strValue.Equals("true", StringComparison.OrdinalIgnoreCase)

            If ObjSet.ison <> isYes Then ObjSet.ison = isYes

        ElseIf isCombobox Then
            ' The selection is cleared first, so a value that matches no item does not keep the
            ' previous record's selection.
            ObjSet.selectedindex = -1

            ' For ColumnType '4', a numeric value is set as SelectedValue, other non-empty values
            ' go into the text, and empty values clear the text.
            If ClsDeta.ColumnType = "4" Then
                If NZValue Then

                    If IsNumeric(labelValue) Then
                        ObjSet.SelectedValue = labelValue
                    ElseIf ObjSet.text <> strValue Then
                        ObjSet.text = strValue
                    End If

                Else
                    If ObjSet.text <> "" Then ObjSet.text = ""
                End If
            ElseIf UC.UC_OnlyListValues = False Then
                If ObjSet.text <> strValue Then ObjSet.text = strValue
            Else
                ' List-only combo boxes try SelectedValue first. If nothing ends up selected, or
                ' the assignment throws, the text is set instead so the stored value still shows.
                ' For object ID 67, a value without a matching item is not copied into the text.
                If NZValue Then
                    Try
                        'causes error if value is not in entries of combobox, in order to avoid throwing unhandled exception
                        ObjSet.SelectedValue = labelValue
                        If ObjSet.SelectedValue Is Nothing AndAlso Not lngActDBObjectID = 67 Then
                            If ObjSet.text <> strValue Then ObjSet.text = strValue
                        End If
                    Catch
                        If ObjSet.text <> strValue Then ObjSet.text = strValue
                    End Try
                Else
                    If ObjSet.text <> strValue Then ObjSet.text = strValue
                End If

            End If

        Else
            ' ColumnType '5' values are read as Decimal and formatted by GetDeziNumber; Field(Of
            ' Decimal) needs the column to hold a Decimal.
            If ClsDeta.ColumnType = "5" AndAlso Not IsDBNull(labelValue) Then
                Dim strWert As String = GetDeziNumber(row.Field(Of Decimal)(strColName))
                If ObjSet.text <> strWert Then ObjSet.text = strWert
            Else
                ' Date pickers lose their old date before receiving the text.
                If isDatePicker Then ObjSet.selecteddate = Nothing
                If ObjSet.text <> strValue Then ObjSet.text = strValue
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks up, in the local SQLite database, the name under which column ColumnID appears in the
    ''' current flexi source (lngActSourceID). It returns the first match, or an empty string when
    ''' there is none or the stored name is NULL.
    ''' </summary>
    Private Function GetViewColumnName(ColumnID As Long) As String

        Dim NeuerName As String = ""

        ' LIMIT is SQLite syntax; this query goes to the SQLite file, not to the SQL Server
        ' connection used elsewhere.
        Dim strSQL As String = "SELECT ColumnName FROM tblFlexiColumns WHERE BUColumnID=@BUColumnID AND FlexiSourceID=@FlexiSourceID LIMIT 1"

        Using SQLConn As System.Data.SQLite.SQLiteConnection = SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
            Using cmd As New System.Data.SQLite.SQLiteCommand(strSQL, SQLConn)
                cmd.Parameters.Add("@BUColumnID", DbType.Int64).Value = ColumnID
                cmd.Parameters.Add("@FlexiSourceID", DbType.Int64).Value = lngActSourceID

                Dim readValue As Object = cmd.ExecuteScalar()
                If Not readValue Is Nothing AndAlso Not readValue Is DBNull.Value Then

                    Return readValue
                End If
            End Using
        End Using

        GetViewColumnName = NeuerName
    End Function


    ''' <summary>
    ''' Applies column metadata to a field's title and input. Caption and tooltip are set only when
    ''' the title has none yet, editable and mandatory icons are shown when flagged, tooltips
    ''' starting with 'Achtung!' get a warning style, and plain text fields get a maximum length
    ''' from ColumnSizeSQL. The metadata entry must exist because the dictionary indexer throws
    ''' otherwise, which is why callers check ContainsKey first.
    ''' </summary>
    Public Sub SetFields_Settings(UC As UserControl, Obj As Object)

        Dim ClsDeta As BUColumnDetails = DicClsMainBUColumnDetails(GetBUColumnID(UC))

        ' The title is the first child of the StackPanel that hosts the field; any other parent
        ' type throws here.
        Dim Title As UC_TextblockTitle = CType(CType(UC.Parent, StackPanel).Children(0), UC_TextblockTitle)


        If Len(ClsDeta.LabelCaption) And Len(Title.UC_Text) = 0 Then Title.UC_Text = ClsDeta.LabelCaption 'Labeltext
        ' Both icons are only switched on here, never hidden, so their default visibility comes
        ' from the title control.
        If ClsDeta.Editierbar = True Then Title.UC_IsEditableVisibility = Visibility.Visible 'Symbol Feld ist nicht editierbar
        If ClsDeta.Pflichtfeld = True Then Title.UC_IsAllowNullVisibility = Visibility.Visible 'Symbol Pflichtfeld
        If Len(ClsDeta.ToolTip) And Len(Title.UC_ToolTip) = 0 Then
            Title.UC_ToolTip = ClsDeta.ToolTip 'Benutzerdefinierter ToolTip

            ' For warning tooltips, a ToolTip object styled with Style_ToolTipWarning is placed on
            ' the title's text block, reusing one already there. The resource must exist or
            ' FindResource throws.
            If ClsDeta.ToolTip.StartsWith("Achtung!") Then
                Dim tb As TextBlock = Title.TextBoxControl
                Dim warningStyle As Style = CType(Application.Current.FindResource("Style_ToolTipWarning"), Style)
                Dim existing As ToolTip = TryCast(tb.ToolTip, ToolTip)

                If existing Is Nothing Then
                    existing = New ToolTip()
                    tb.ToolTip = existing
                End If

                existing.Content = ClsDeta.ToolTip
                existing.Style = warningStyle
            End If
        End If

        Try
            ' Length limits apply only to text-like fields: combo boxes, numbers, mail, toggles
            ' and date pickers are excluded. Errors, such as a field without
            ' UC_CheckZeichenlaenge, are ignored.
            If Not TypeOf UC Is UC_Combobox AndAlso Not TypeOf UC Is UC_TextboxNumbers AndAlso Not TypeOf UC Is UC_TextboxMail AndAlso Not TypeOf UC Is UC_ToggleSwitch AndAlso Not TypeOf UC Is UC_DatePicker Then
                Dim objUC As Object = UC
                If objUC.UC_CheckZeichenlaenge = True AndAlso (TryCast(objUC, ComboBox) Is Nothing And TryCast(objUC, UC_TextboxNumbers) Is Nothing And TryCast(objUC, ToggleSwitch) Is Nothing And TryCast(objUC, UC_DatePicker) Is Nothing) Then
                    objUC.UC_IntZeichenlaenge = ClsDeta.ColumnSizeSQL
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Clears every field in the subtree. Combo boxes lose their selection, toggle switches go off,
    ''' date pickers lose their date, and all other fields get empty text. Callers that must not
    ''' trigger change tracking set boolAllowChanges first, as SetFieldsEmpty does.
    ''' </summary>
    Public Sub SetFields_Reset(depObject As DependencyObject)
        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)
            If lstUC.Contains(UC.GetType.Name) Then

                ' Select Case compares the exact runtime type, so subclasses of these controls
                ' fall into Case Else.
                Select Case UC.GetType

                    Case GetType(UC_Combobox)
                        UC.Content.children(0).selectedIndex = -1
                    Case GetType(UC_ToggleSwitch)
                        UC.Content.children(0).ison = False
                    Case Else
                        If TypeOf UC Is UC_DatePicker Then UC.Content.children(0).selecteddate = Nothing
                        UC.Content.children(0).text = ""
                End Select

            End If
        Next

    End Sub

    ''' <summary>
    ''' Like SetFields_Reset, but with per-type defaults: password boxes are emptied through
    ''' Password, and currency fields get '0,00 €' instead of empty text.
    ''' </summary>
    Public Sub SetFields_ResetSubPage(depObject As DependencyObject)
        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)

            If lstUC.Contains(UC.GetType.Name) Then

                Select Case UC.GetType

                    Case GetType(UC_DatePicker)
                        UC.Content.children(0).SelectedDate = Nothing
                    Case GetType(UC_Combobox)
                        UC.Content.children(0).SelectedIndex = -1
                    Case GetType(UC_TextboxPassword)
                        UC.Content.children(0).Password = ""
                    Case GetType(UC_TextboxCurrency)
                        UC.Content.children(0).text = "0,00 €"
                    Case GetType(UC_ToggleSwitch)
                        UC.Content.children(0).ison = False
                    Case Else
                        If Not TypeOf UC Is UC_ToggleSwitch Then
                            UC.Content.Children(0).text = ""
                        End If
                End Select

            End If
        Next

    End Sub

    ''' <summary>
    ''' Marks the fields of a freshly entered record as changed by adding their input controls to
    ''' the page's lstCheckChanges. Every combo box and toggle switch is added, and any other field
    ''' only when its text is non-empty. Entries are added without the duplicate check the change
    ''' handlers use.
    ''' </summary>
    Public Sub FillChangeList_New(depObject As DependencyObject, DBObjectID As Long)
        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)
            If lstUC.Contains(UC.GetType.Name) Then
                Select Case UC.GetType
                    Case Is = GetType(UC_Combobox)
                        DicMainPages(DBObjectID).MainPagePropertys.lstCheckChanges.add(UC.Content.children(0))
                    Case Is = GetType(UC_ToggleSwitch)
                        DicMainPages(DBObjectID).MainPagePropertys.lstCheckChanges.add(UC.Content.children(0))
                    Case Else
                        If Len(UC.Content.children(0).text & "") > 0 Then DicMainPages(DBObjectID).MainPagePropertys.lstCheckChanges.add(UC.Content.children(0))
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Wires change tracking and applies metadata for every tracked field. Each handler is removed
    ''' before it is added, so repeated calls on the same page leave exactly one subscription per
    ''' event. Label fields get no handler, and fields without metadata get handlers but no
    ''' settings.
    ''' </summary>
    Public Sub SetAllFieldSettings(depObject As DependencyObject, Page As Object)

        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)
            If lstUC.Contains(UC.GetType.Name) = False Then Continue For
            If UC.UC_CheckChanges = False Then Continue For

            Dim UCPanel As Panel = TryCast(UC.Content, Panel)
            If UCPanel Is Nothing OrElse UCPanel.Children.Count = 0 Then Continue For

            Dim Obj As Object = UCPanel.Children(0)


            Dim lngBUColumnID As Long = GetBUColumnID(CType(UC, UserControl))

            If TypeOf UC Is UC_Combobox Then
                Dim Cbo As ComboBox = TryCast(Obj, ComboBox)
                If Cbo IsNot Nothing Then
                    ' RemoveHandler for a handler that is not attached does nothing, which makes
                    ' this remove-then-add pair safe to repeat.
                    RemoveHandler Cbo.SelectionChanged, AddressOf Cbo_SelectionChanged
                    AddHandler Cbo.SelectionChanged, AddressOf Cbo_SelectionChanged
                End If

            ElseIf TypeOf UC Is UC_ToggleSwitch Then
                Dim TS As ToggleSwitch = TryCast(Obj, ToggleSwitch)
                If TS IsNot Nothing Then
                    ' Toggle switches are tracked through PreviewMouseDown rather than through a
                    ' value-change event.
                    RemoveHandler TS.PreviewMouseDown, AddressOf TS_CheckChanged
                    AddHandler TS.PreviewMouseDown, AddressOf TS_CheckChanged
                End If

            ElseIf TypeOf UC Is UC_DatePicker Then
                Dim DP As DatePicker = TryCast(Obj, DatePicker)
                If DP IsNot Nothing Then
                    RemoveHandler DP.SelectedDateChanged, AddressOf DatePicker_SelectedDateChanged
                    ' Date pickers are tracked on both date changes and key presses;
                    ' DatePicker_PreviewKeyDown ignores Tab.
                    RemoveHandler DP.PreviewKeyDown, AddressOf DatePicker_PreviewKeyDown
                    AddHandler DP.SelectedDateChanged, AddressOf DatePicker_SelectedDateChanged
                    AddHandler DP.PreviewKeyDown, AddressOf DatePicker_PreviewKeyDown
                End If

            ElseIf Not UC.GetType.Name = "UC_TextboxLabel" Then
                Dim Txt As TextBox = TryCast(Obj, TextBox)
                If Txt IsNot Nothing Then
                    RemoveHandler Txt.TextChanged, AddressOf Txt_TextChanged
                    AddHandler Txt.TextChanged, AddressOf Txt_TextChanged
                End If
            End If

            If DicClsMainBUColumnDetails.ContainsKey(lngBUColumnID) = True Then
                SetFields_Settings(UC, Obj)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Attaches handlers without removing them first, so each call on the same controls adds
    ''' another subscription. It also casts the input controls directly and throws when a field
    ''' holds a different control type.
    ''' </summary>
    Public Sub SetAllFieldSettings_OLD(depObject As DependencyObject, Page As Object)

        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)

            If lstUC.Contains(UC.GetType.Name) AndAlso UC.UC_CheckChanges Then

                Dim Obj As Object = UC.Content?.Children(0)

                Dim lngBUColumnID As Long = GetBUColumnID(CType(UC, UserControl))

                Select Case True
                    Case TypeOf UC Is UC_Combobox
                        AddHandler CType(Obj, ComboBox).SelectionChanged, AddressOf Cbo_SelectionChanged

                    Case TypeOf UC Is UC_ToggleSwitch
                        AddHandler CType(Obj, ToggleSwitch).PreviewMouseDown, AddressOf TS_CheckChanged

                    Case TypeOf UC Is UC_DatePicker
                        AddHandler TryCast(Obj, DatePicker).SelectedDateChanged, AddressOf DatePicker_SelectedDateChanged
                        AddHandler TryCast(Obj, DatePicker).PreviewKeyDown, AddressOf DatePicker_PreviewKeyDown

                    Case Else
                        If Not UC.GetType.Name = "UC_TextboxLabel" Then AddHandler CType(Obj, TextBox).TextChanged, AddressOf Txt_TextChanged
                End Select

                If DicClsMainBUColumnDetails.ContainsKey(lngBUColumnID) = True Then SetFields_Settings(UC, Obj)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same pattern for all change handlers below: unless the page is in a programmatic fill
    ''' (boolAllowChanges True), the sending control is added once to lstCheckChanges and the save
    ''' button is shown. This handler and Cbo_SelectionChanged swallow all errors; the date picker
    ''' and toggle handlers do not.
    ''' </summary>
    Private Sub Txt_TextChanged(sender As Object, e As TextChangedEventArgs)

        Try
            ' The page is the one of the current object ID at event time, not necessarily the page
            ' the control was wired on.
            Dim Page As Object = DicMainPages(lngActDBObjectID)

            If Not Page.MainPagePropertys.boolAllowChanges Then 'Bei einer Flexi-Subpage nicht ausführen
                If Not Page.MainPagePropertys.lstCheckChanges.Contains(sender) Then Page.MainPagePropertys.lstCheckChanges.Add(sender)
                ShowPageSaveButton(True, Page)
            End If

        Catch
        End Try

    End Sub

    Public Sub DatePicker_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)

        Dim Page As Object = DicMainPages(lngActDBObjectID)

        If Not Page.MainPagePropertys.boolAllowChanges Then 'Bei einer Flexi-Subpage nicht ausführen
            If Not Page.MainPagePropertys.lstCheckChanges.Contains(sender) Then Page.MainPagePropertys.lstCheckChanges.Add(sender)
            ShowPageSaveButton(True, Page)
        End If

    End Sub

    Public Sub DatePicker_PreviewKeyDown(sender As Object, e As KeyEventArgs)

        Dim Page As Object = DicMainPages(lngActDBObjectID)

        ' Tab only moves focus, so it does not mark the date picker as changed.
        If e.Key.ToString <> "Tab" AndAlso Not Page.MainPagePropertys.boolAllowChanges Then 'Bei einer Flexi-Subpage nicht ausführen
            If Not Page.MainPagePropertys.lstCheckChanges.Contains(sender) Then Page.MainPagePropertys.lstCheckChanges.Add(sender)
            ShowPageSaveButton(True, Page)
        End If

    End Sub

    Public Sub Cbo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            Dim Page As Object = DicMainPages(lngActDBObjectID)

            If Not Page.MainPagePropertys.boolAllowChanges Then 'Bei einer Flexi-Subpage nicht ausführen
                If Not Page.MainPagePropertys.lstCheckChanges.Contains(sender) Then Page.MainPagePropertys.lstCheckChanges.Add(sender)
                ShowPageSaveButton(True, Page)
            End If
        Catch
        End Try
    End Sub


    Private Sub TS_CheckChanged(sender As Object, e As RoutedEventArgs)

        Dim Page As Object = DicMainPages(lngActDBObjectID)

        If Not Page.MainPagePropertys.boolAllowChanges Then 'Bei einer Flexi-Subpage nicht ausführen
            If Not Page.MainPagePropertys.lstCheckChanges.Contains(sender) Then Page.MainPagePropertys.lstCheckChanges.Add(sender)
            ShowPageSaveButton(True, Page)
        End If

    End Sub

    ''' <summary>
    ''' Applies metadata to every field and, for mandatory fields, collects the input control into
    ''' lstPflichtfelder and attaches the page's Txt_Change handler, so the page can recheck
    ''' completeness with AllFields_Change. A field counts as mandatory when the title, the first
    ''' child of the StackPanel three parents above the input control, shows its mandatory icon
    ''' (visibility 0, Visible).
    ''' </summary>
    Public Sub SetAllFieldSettings_NEW(depObject As DependencyObject, lstPflichtfelder As List(Of Object), Page As Object)

        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)

            If lstUC.Contains(UC.GetType.Name) Then

                Select Case UC.GetType
                    Case GetType(UC_Combobox)
                        Dim Cbo As ComboBox = UC.Content.children(0)
                        Dim lngBUColumnID As Long = GetBUColumnID(CType(UC, UserControl))
                        If DicClsMainBUColumnDetails.ContainsKey(lngBUColumnID) = True Then SetFields_Settings(UC, Cbo)

                        'Hole alle Felder, welche Pflichtfelder sind und lege diese in eine Combox
                        'Weil immer einer Leer ist wird eine Prüfung, ob alle angefüllt sind an die Parent-Class gesandt
                        If CType(CType(CObj(Cbo).Parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = 0 Then
                            lstPflichtfelder.Add(Cbo)
                            ' Combo boxes limited to list values are checked when focus leaves
                            ' them; the others on each selection change.
                            If UC.UC_OnlyListValues_Value Then
                                AddHandler Cbo.LostFocus, AddressOf Page.Txt_Change
                            Else
                                AddHandler Cbo.SelectionChanged, AddressOf Page.Txt_Change
                            End If
                        End If

                    Case GetType(UC_ToggleSwitch)
                        Dim TS As ToggleSwitch = UC.Content.children(0)
                        Dim lngBUColumnID As Long = GetBUColumnID(CType(UC, UserControl))
                        If DicClsMainBUColumnDetails.ContainsKey(lngBUColumnID) = True Then SetFields_Settings(UC, TS)

                        If CType(CType(CObj(TS).Parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = 0 Then
                            lstPflichtfelder.Add(TS)
                            AddHandler TS.Toggled, AddressOf Page.Txt_Change
                        End If

                    Case GetType(UC_DatePicker)
                        Dim DP As DatePicker = UC.Content.children(0)
                        Dim lngBUColumnID As Long = GetBUColumnID(CType(UC, UserControl))
                        If DicClsMainBUColumnDetails.ContainsKey(lngBUColumnID) = True Then SetFields_Settings(UC, DP)

                        If CType(CType(CObj(DP).Parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = 0 Then
                            lstPflichtfelder.Add(DP)

                            ' Both date and key events are wired, so typing in the date box
                            ' triggers the check as well as picking a date.
                            AddHandler DP.SelectedDateChanged, AddressOf Page.Txt_Change
                            AddHandler DP.PreviewKeyDown, AddressOf Page.Txt_Change

                        End If

                    Case Else
                        Dim Txt As TextBox = UC.Content.children(0)
                        Dim lngBUColumnID As Long = GetBUColumnID(CType(UC, UserControl))
                        If DicClsMainBUColumnDetails.ContainsKey(lngBUColumnID) = True Then SetFields_Settings(UC, Txt)

                        If CType(CType(CObj(Txt).Parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_IsAllowNullVisibility = 0 Then
                            lstPflichtfelder.Add(Txt)
                            AddHandler Txt.TextChanged, AddressOf Page.Txt_Change
                        End If
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True when every collected mandatory control has a value, and False if any is empty.
    ''' Text boxes and date pickers count as empty by empty Text, combo boxes by no selection, and
    ''' toggle switches always count as filled. Matching is on the exact runtime type name, so
    ''' controls of derived types are not checked. Example: a TextBox with '' and a ComboBox at
    ''' index 2 give False.
    ''' </summary>
    Public Function AllFields_Change(lstPflichtfelder As List(Of Object)) As Boolean

        ' boolFehler starts True and is only cleared when an empty mandatory field is found.
        Dim boolFehler As Boolean = True 'Gehen Fehler aus, wenn ein Mandatory-Feld leer ist

        For i As Integer = 0 To lstPflichtfelder.Count - 1
            Select Case lstPflichtfelder.Item(i).GetType.Name
                Case "TextBox" : If Len(CType(lstPflichtfelder.Item(i), TextBox).Text & "") = 0 Then boolFehler = False
                Case "ComboBox" : If CType(lstPflichtfelder.Item(i), ComboBox).SelectedIndex = -1 Then boolFehler = False
                Case "DatePicker" : If Len(CType(lstPflichtfelder.Item(i), DatePicker).Text & "") = 0 Then boolFehler = False
                Case "ToggleSwitch"
            End Select
        Next i

        Return boolFehler

    End Function

    ''' <summary>
    ''' Switches a page between edit mode (abort and save visible, new hidden) and browse mode (the
    ''' reverse, plus cleanup). When the caller passes no btnAbort, the buttons and the UC_Flexi are
    ''' looked up by name in the page. If no abort button exists at all, only the flexi control is
    ''' enabled. Nothing happens while boolAllowChanges is True, so programmatic fills never toggle
    ''' the buttons.
    ''' </summary>
    Public Sub ShowPageSaveButton(Show As Boolean, depObject As Object, Optional boolShowLockScreen As Boolean = False, Optional btnAbort As System.Windows.Controls.Button = Nothing, Optional btnSave As System.Windows.Controls.Button = Nothing, Optional btnNew As System.Windows.Controls.Button = Nothing, Optional btnSaveAndNext As System.Windows.Controls.Button = Nothing, Optional UCFlexi As UC_Flexi = Nothing, Optional OldID As Long = 0)

        If depObject.MainPagePropertys.boolAllowChanges = True Then Exit Sub

        'Bei Flexi-Subsets kein SaveButton anzeigen
        If IsNothing(btnAbort) AndAlso Not IsNothing(depObject) Then

            'Variablen füllen
            For Each Btn As System.Windows.Controls.Button In FindLogicalChildren(Of System.Windows.Controls.Button)(depObject)
                ' Buttons are matched by their Name; a later match with the same name overwrites
                ' an earlier one.
                Select Case Btn.Name
                    Case "btnAbort"
                        btnAbort = Btn
                    Case "btnSave"
                        btnSave = Btn
                    Case "btnNew"
                        btnNew = Btn
                    Case "btnSaveAndNext"
                        btnSaveAndNext = Btn
                End Select
            Next

            For Each FC As UC_Flexi In FindLogicalChildren(Of UC_Flexi)(depObject)
                Select Case FC.Name
                    Case "UC_Flexi"
                        UCFlexi = FC
                End Select
            Next

        End If

        If IsNothing(btnAbort) Then
            Try
                UCFlexi.IsEnabled = True
            Catch
            End Try
            Exit Sub
        End If

        Dim boolNew As Boolean = depObject.MainPagePropertys.boolNew

        ' Show with abort already visible means the page is already in edit mode, so only the save
        ' buttons are enabled again.
        If Show And btnAbort.Visibility = Visibility.Visible Then

            'Sichtbarkeiten anpassen
            btnSave.IsEnabled = True
            If Not IsNothing(btnSaveAndNext) Then btnSaveAndNext.IsEnabled = True

        Else

            'Sichtbarkeiten anpassen
            If boolNew = True Then
                btnSave.IsEnabled = False
                If Not IsNothing(btnSaveAndNext) Then btnSaveAndNext.IsEnabled = False
            Else
                btnSave.IsEnabled = True
                If Not IsNothing(btnSaveAndNext) AndAlso Not IsNothing(btnSaveAndNext) Then btnSaveAndNext.IsEnabled = True
                UCFlexi.IsEnabled = False
            End If

            If Show Then
                btnAbort.Visibility = Visibility.Visible
                btnSave.Visibility = Visibility.Visible
                btnNew.Visibility = Visibility.Collapsed

                ' For a new record without lock screen, save-and-next appears and the page refuses
                ' selection changes until edit mode ends.
                If boolShowLockScreen = False And boolNew = True Then
                    If Not IsNothing(btnSaveAndNext) Then btnSaveAndNext.Visibility = Visibility.Visible
                    depObject.MainPagePropertys.boolDontAllowSelectionChange = True
                End If

                ' With a lock screen, the flexi control is disabled and the rest of the method is
                ' skipped.
                If boolShowLockScreen = True Then
                    UCFlexi.IsEnabled = False
                    Exit Sub
                End If
            Else

                ' Leaving edit mode: the buttons revert, selection changes are allowed again,
                ' error colours and tab markers are cleared, and the change list is emptied unless
                ' save-and-next is in progress.
                btnAbort.Visibility = Visibility.Collapsed
                btnSave.Visibility = Visibility.Collapsed
                btnNew.Visibility = Visibility.Visible
                depObject.MainPagePropertys.boolDontAllowSelectionChange = False

                If boolShowLockScreen = False Then
                    If Not IsNothing(btnSaveAndNext) Then btnSaveAndNext.Visibility = Visibility.Collapsed
                End If

                Try
                    UCFlexi.IsEnabled = True
                Catch ex As Exception
                End Try

                SetAllFields_Background(depObject)
                ClearTabMarkers(depObject)

                If depObject.MainPagePropertys.boolSaveAndNext = False Then
                    Try
                        depObject.MainPagePropertys.lstCheckChanges.Clear()
                    Catch
                    End Try
                End If

                ' A positive OldID reselects that record in the flexi grid; otherwise
                ' RefreshSingleFlexiColumn runs.
                If OldID > 0 Then
                    If Not IsNothing(UCFlexi) Then
                        UCFlexi.SetFocusonID(OldID, 0, "", True)
                    End If
                Else
                    RefreshSingleFlexiColumn()
                End If

                Try
                    ' If no grid row is selected afterwards, the fields are emptied so they do not
                    ' keep showing values of a record that is no longer selected.
                    If UCFlexi.GetDGMain.SelectedIndex = -1 Then SetFieldsEmpty(depObject)
                Catch
                End Try

                ' The new and copy flags are reset only after the refresh steps above.
                depObject.MainPagePropertys.boolNew = False
                depObject.MainPagePropertys.boolCopy = False

            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets all fields while boolAllowChanges is True, so the change handlers ignore the resets.
    ''' Finally restores False even if a reset throws; otherwise tracking would stay off for the
    ''' page.
    ''' </summary>
    Private Sub SetFieldsEmpty(depObject As DependencyObject)
        Dim Page As Object = DicMainPages(lngActDBObjectID)

        Try
            Page.MainPagePropertys.boolAllowChanges = True
            SetFields_Reset(depObject)
        Catch
        Finally
            Page.MainPagePropertys.boolAllowChanges = False
        End Try

    End Sub

    ''' <summary>
    ''' Restores a white background on every field except toggles and labels, and removes the error
    ''' tooltips added to the field's grid. Fields without a background are left alone, and errors
    ''' are ignored per field so one unusual control does not stop the loop.
    ''' </summary>
    Private Sub SetAllFields_Background(depObject As DependencyObject)

        Dim w As SolidColorBrush = clsThememanager.White

        For Each UC As Object In FindLogicalChildren(Of UserControl)(depObject)

            If lstUC.Contains(UC.GetType.Name) Then

                Select Case UC.GetType
                    Case Is = GetType(UC_ToggleSwitch)
                    Case Is = GetType(UC_TextboxLabel)
                    Case Else
                        Try
                            Dim obj As Object = UC.Content.children(0).Background
                            If Not IsNothing(obj) Then
                                ' The brush's string form is compared with opaque white
                                ' '#FFFFFFFF', so only differently coloured backgrounds are
                                ' replaced.
                                If Not obj.ToString = "#FFFFFFFF" Then UC.Content.children(0).Background = w
                            End If

                            ' The field's Content is passed where a Grid is expected, so it must
                            ' be a Grid; otherwise the conversion fails and the catch skips that
                            ' field.
                            ResetToolTipError(UC.content, UC.lstBrdToolTips)

                        Catch ex As Exception
                        End Try
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True when at least one mandatory field is empty, and colours each such field and its
    ''' tab item red. Mandatory fields are found through their titles (mandatory icon Visible), and
    ''' the field is the second child of the title's StackPanel. Markers from earlier runs are
    ''' cleared first, so fields that were filled in since then lose their marker.
    ''' </summary>
    Public Function SetAllFields_CheckPflichtfelder(depObject As DependencyObject) As Boolean
        Dim affectedTabs As New HashSet(Of TabItem)()
        Dim lstPflichtUC As New List(Of Object)

        Dim boolFehler As Boolean = False

        'tab markers from previous runs need to be removed
        ClearTabMarkers(depObject)

        For Each Title As UC_TextblockTitle In FindLogicalChildren(Of UC_TextblockTitle)(depObject)
            If Title.UC_IsAllowNullVisibility = 0 Then
                Dim Obj As Object = CType(Title.Parent, StackPanel).Children(1)

                Try
                    ' An empty Text marks the field. A combo box with text but no SelectedValue is
                    ' also marked unless UC_AllowAllValue is set. Example: text 'abc' that matches
                    ' no item counts as empty.
                    If Len(Obj.Content.children(0).text & "") = 0 Then
                        boolFehler = True
                        lstPflichtUC.Add(Obj)

                        SetTabControlAndIndex(Obj.Content.Children(0), affectedTabs)
                    ElseIf TypeOf Obj Is UC_Combobox Then

                        Dim obCombobox As UC_Combobox = CType(Obj, UC_Combobox)
                        Dim Cbo As ComboBox = Obj.Content.children(0)

                        If obCombobox.UC_AllowAllValue = False AndAlso IsNothing(Cbo.SelectedValue) Then
                            boolFehler = True
                            lstPflichtUC.Add(Obj)

                            SetTabControlAndIndex(Obj.Content.Children(0), affectedTabs)
                        End If
                    End If

                Catch
                    ' Controls without a Text member throw into this branch, which checks a
                    ' Password member instead; anything else is skipped.
                    Try
                        If Len(Obj.Content.children(0).password & "") = 0 Then
                            boolFehler = True
                            lstPflichtUC.Add(Obj)

                            SetTabControlAndIndex(Obj.Content.Children(0), affectedTabs)
                        End If
                    Catch
                    End Try
                End Try

            End If
        Next

        If boolFehler = True Then
            Dim clr As SolidColorBrush = clsThememanager.Default_Red_Light1

            For i As Integer = 0 To lstPflichtUC.Count - 1
                ' Colouring happens after the scan, so every empty field is marked, not just the
                ' first.
                lstPflichtUC(i).content.children(0).Background = clr
            Next


            MarkTabsWithErrors(affectedTabs)
        End If

        Return boolFehler

    End Function

    ''' <summary>
    ''' Walks up from element to the nearest TabControl, using the visual parent and falling back to
    ''' the logical one. It then finds the TabItem that contains the element, or else the selected
    ''' tab item, and adds it to affectedTabs. All errors are swallowed, so a failed walk simply
    ''' marks no tab.
    ''' </summary>
    Public Sub SetTabControlAndIndex(element As DependencyObject, Optional affectedTabs As HashSet(Of TabItem) = Nothing, Optional selectTab As Boolean = True)

        If element Is Nothing Then Return

        Try
            Dim foundTabControl As TabControl = Nothing
            Dim foundTabItem As TabItem = Nothing

            Dim current As DependencyObject = element
            While current IsNot Nothing
                If TypeOf current Is TabControl Then
                    foundTabControl = DirectCast(current, TabControl)
                    Exit While
                End If

                ' Use a hybrid parent lookup for efficiency
                Dim parent As DependencyObject = Nothing

                ' VisualTreeHelper.GetParent throws for objects that are not visuals; the catch
                ' lets the logical parent be tried instead.
                Try
                    parent = VisualTreeHelper.GetParent(current)
                Catch
                End Try

                If parent Is Nothing Then
                    parent = LogicalTreeHelper.GetParent(current)
                End If

                current = parent
            End While

            'if a tabcontrol has been found, try to find the tab item element as a container of tab items
            If Not foundTabControl Is Nothing Then
                ' ContainerFromElement returns the item container holding element, which for a
                ' TabControl with TabItem children is the TabItem itself.
                foundTabItem = TryCast(ItemsControl.ContainerFromElement(foundTabControl, element), TabItem)
                'if tab item has not been found as a container try it with the selected tab item
                If foundTabItem Is Nothing Then
                    ' Falls back to the currently selected tab item.
                    foundTabItem = TryCast(foundTabControl.SelectedItem, TabItem)
                End If
            End If


            ' The HashSet keeps each tab once, even when several of its fields are empty.
            If Not foundTabItem Is Nothing AndAlso Not affectedTabs Is Nothing Then
                affectedTabs.Add(foundTabItem)
            End If

            If selectTab AndAlso Not foundTabControl Is Nothing Then
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns through ByRef the innermost TabItem and the first TabControl above element, walking
    ''' visual parents and then logical parents. Both stay Nothing if none is found; on an error,
    ''' whatever was found before it is kept.
    ''' </summary>
    Private Sub GetTabInfo(element As DependencyObject, ByRef foundTabItem As TabItem, ByRef foundTabControl As TabControl)
        foundTabItem = Nothing
        foundTabControl = Nothing

        If element Is Nothing Then Return

        Try
            Dim current As DependencyObject = element
            While current IsNot Nothing
                If TypeOf current Is TabItem AndAlso foundTabItem Is Nothing Then
                    foundTabItem = DirectCast(current, TabItem)
                ElseIf TypeOf current Is TabControl Then
                    foundTabControl = DirectCast(current, TabControl)
                    Exit While
                End If

                Dim parent As DependencyObject = VisualTreeHelper.GetParent(current)
                If parent Is Nothing Then parent = LogicalTreeHelper.GetParent(current)
                current = parent
            End While
        Catch ex As Exception
        End Try
    End Sub

    ' Clear marker for tab items
    Private Sub ClearTabMarkers(depObject As DependencyObject)
        ' ClearValue removes the local background so the style's default applies again, undoing
        ' MarkTabsWithErrors.
        For Each tc As TabControl In FindLogicalChildren(Of TabControl)(depObject)
            For Each item In tc.Items
                Dim ti As TabItem = TryCast(item, TabItem)
                If ti IsNot Nothing Then
                    ti.ClearValue(TabItem.BackgroundProperty)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets each given tab's local background to the theme's light red; ClearTabMarkers reverts it.
    ''' </summary>
    Public Sub MarkTabsWithErrors(tabs As IEnumerable(Of TabItem))
        For Each ti In tabs
            ti.Background = clsThememanager.Default_Red_Light1
        Next
    End Sub

    ''' <summary>
    ''' Walks up to the first TabControl, keeping the last TabItem met on the way, and selects that
    ''' tab so the element becomes visible.
    ''' </summary>
    Private Sub SetTabControlAndIndex_OLD(element As DependencyObject)

        If element Is Nothing Then Return

        Try
            Dim foundTabControl As TabControl = Nothing
            Dim foundTabItem As TabItem = Nothing

            Dim current As DependencyObject = element

            While current IsNot Nothing
                ' Each TabItem met overwrites the previous one, so the tab nearest the TabControl
                ' wins, which is the one whose index is looked up below.
                If TypeOf current Is TabItem Then
                    foundTabItem = DirectCast(current, TabItem)
                ElseIf TypeOf current Is TabControl Then
                    foundTabControl = DirectCast(current, TabControl)
                    Exit While
                End If

                Dim parent As DependencyObject = VisualTreeHelper.GetParent(current)

                If parent Is Nothing Then
                    parent = LogicalTreeHelper.GetParent(current)
                End If

                current = parent
            End While



            Dim foundIndex As Integer = -1
            If Not foundTabControl Is Nothing AndAlso Not foundTabItem Is Nothing Then
                foundIndex = foundTabControl.Items.IndexOf(foundTabItem)
                foundTabControl.SelectedIndex = foundIndex
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' When several grid rows are selected, lists the titles of every changed field whose column is
    ''' not released for bulk update. Returns that message, or Nothing when all are allowed, only
    ''' one row is selected, or the current object ID is one of the listed exceptions. An error
    ''' returns whatever was collected up to that point.
    ''' </summary>
    Public Function SetAllFields_CheckAccessMassenänderung() As String
        Dim strMsg As String

        Select Case lngActDBObjectID
            ' For these object IDs the check is skipped entirely.
            Case 77, 101, 120 To 122, 130
            Case Else

                Try

                    If CType(DicMainPages(lngActDBObjectID).GetUC_Flexi, UC_Flexi).GetDGMain.SelectedItems.Count > 1 Then

                        Dim lstUCFields As List(Of Object) = DicMainPages(lngActDBObjectID).MainPagePropertys.lstCheckChanges

                        For i = 0 To lstUCFields.Count - 1
                            ' The changed entries are input controls; their grandparent is the
                            ' field user control (input, then its panel, then the field).
                            Dim UC As Object = lstUCFields(i).parent.parent
                            If lstUC.Contains(UC.GetType.Name) Then
                                Dim BUColumnID As Long = GetBUColumnID(CType(UC, UserControl))
                                ' The DicClsMainBUColumnDetails indexer throws for a field without
                                ' metadata, which ends the scan through the catch.
                                If DicClsMainBUColumnDetails(BUColumnID).AllowBulkUpdate = False Then
                                    Dim title As UC_TextblockTitle = CType(CType(UC.parent, StackPanel).Children(0), UC_TextblockTitle)
                                    ' strMsg starts as Nothing, for which Len returns 0, so the
                                    ' header text is added only once, before the first field name.
                                    If Len(strMsg) = 0 Then
                                        strMsg = "Es wurden Felder gefunden, die nicht für die Massenänderung freigeschaltet sind." & vbNewLine &
                                            "Bitte prüfen Sie nachfolgende Felder und versuchen es dann erneut."
                                        strMsg &= vbNewLine & "- " & title.TeBloTitle.Text
                                    Else
                                        strMsg &= vbNewLine & "- " & title.TeBloTitle.Text
                                    End If
                                End If
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try

        End Select

        Return strMsg

    End Function

    ''' <summary>
    ''' Removes every child of the grid tagged 'ToolTipError' and empties lstTooltips. Only a list
    ''' that exists but is empty returns early; a missing list still triggers the scan. Matches are
    ''' collected first and removed afterwards, because removing children while stepping through the
    ''' index range would shift later children and skip some of them.
    ''' </summary>
    Public Sub ResetToolTipError(Gr As Grid, lstTooltips As List(Of Border))

        If Not IsNothing(lstTooltips) AndAlso lstTooltips.Count = 0 Then Exit Sub

        Dim items As New List(Of Border)

        For i = 0 To Gr.Children.Count - 1
            Dim obj As Object = Gr.Children(i)

            Try
                ' Tag is compared late-bound; children whose Tag cannot be compared, or that are
                ' not Borders, are skipped by the catch.
                If obj.Tag = "ToolTipError" Then items.Add(obj)
            Catch ex As Exception

            End Try
        Next

        For i = 0 To items.Count - 1
            Gr.Children.Remove(items.Item(i))
        Next
        If Not IsNothing(lstTooltips) Then lstTooltips.Clear()
    End Sub
    ''' <summary>
    ''' Walks up Parent from sender to the nearest TabItem or TabControl. From a TabItem, locking
    ''' disables every sibling tab whose header UC_Title differs from the selected one, and
    ''' unlocking enables all tabs. Reaching a TabControl first, or running out of parents, does
    ''' nothing. The header must expose UC_Title, since it is read late-bound.
    ''' </summary>
    Public Sub LockTabItems(sender As Object, boolLockTabItems As Boolean)

        Do While sender Is Nothing = False AndAlso Not TypeOf sender Is TabItem AndAlso Not TypeOf sender Is TabControl
            sender = sender.Parent
        Loop

        If TypeOf sender Is TabItem Then

            Dim tbiSelected As TabItem = sender
            ' The TabItem's Parent must be a TabControl, or the conversion throws.
            Dim tbcParent As TabControl = tbiSelected.Parent

            For Each tbi As TabItem In tbcParent.Items
                If boolLockTabItems = False Then
                    tbi.IsEnabled = True
                ElseIf tbi.Header.UC_Title <> tbiSelected.Header.UC_Title Then
                    tbi.IsEnabled = False
                End If
            Next

        End If


    End Sub

    ''' <summary>
    ''' Runs strSQL on the given connection, which must already be open, and returns the full result
    ''' as a DataTable named 'DT'. The work runs synchronously; Async only wraps the finished table
    ''' in a completed Task.
    ''' </summary>
    Private Async Function LoadTable(strSQL As String, SQLConn As SqlClient.SqlConnection) As Task(Of DataTable)
        Dim dt As DataTable
        Using cmd As New SqlClient.SqlCommand(strSQL, SQLConn)
            Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                dt = New DataTable("DT")
                dt.Load(reader)
            End Using
        End Using
        Return dt
    End Function
End Module
