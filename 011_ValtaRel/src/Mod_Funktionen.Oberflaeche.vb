' Shared WPF user-interface helpers for the active main page, its tabs, data grids, external apps
' and COM objects. Several routines read the current page from DicMainPages, keyed by
' lngActDBObjectID, and take their context from the global lngAct* and strAct* values.
' RefreshUCFlexi rebuilds the page's UC_Flexi grid, restores focus to the previously active ID and
' then refreshes the page. NotchPageInOut starts a new instance of the running executable for the
' current context and closes the tab in this one. The tab-header helpers handle two header
' layouts: a StackPanel of TextBlocks, or a UC_TabItemHaeder.
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports cyneren.Base
Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows.Controls.Primitives
Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports Syncfusion.Windows.Controls.Grid
Imports DotSpatial
Imports DotSpatial.Data
Imports System.Globalization.CultureInfo
Imports ClosedXML.Excel
Imports System.Windows.Media.Animation
Imports PdfSharp.Pdf
Imports Page = System.Windows.Controls.Page
Imports Syncfusion.SfSkinManager
Imports System.Windows.Automation.Text
Imports System.Windows.Documents
Imports Syncfusion.Pdf
Imports Syncfusion.UI.Xaml.ScrollAxis
Imports Syncfusion.Windows.Controls.Input
Imports System.Security.Cryptography

Partial Module Mod_Funktionen

#Region "App Informationen"

#End Region

#Region "Page-Dictionary"

#End Region


    ''' <summary>
    ''' Aktualisiert eine UC_Flexi
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub RefreshUCFlexi(sender As Object, e As RoutedEventArgs)
        'Verhindert Mehrfachdurchlauf
        If Not IsNothing(sender) Then sender.isenabled = False

        ' -1 means no ID is known. If the lookup fails, the value stays negative and the focus
        ' step below is skipped. The ID is read before the grid is rebuilt so that focus can
        ' return to it afterward.
        Dim actID As Long = -1
        Try
            actID = DicMainPages.Item(lngActDBObjectID).MainPagePropertys.lngactid
        Catch
        End Try

        ' Each step has its own Try, so a failure in one step still lets focus, page refresh and
        ' re-enabling of the sender run.
        Try
            'UC_Flexi
            DicMainPages.Item(lngActDBObjectID).getUC_Flexi.BuildGrid(strActModul, lngActSourceID, lngActDBObjectID)
        Catch
        End Try

        'Fokus auf bestimmter ID
        Try
            ' This runs only after BuildGrid, so the focus is set on the freshly built rows.
            If actID >= 0 Then
                DicMainPages.Item(lngActDBObjectID).getUC_Flexi.SetFocusonID(actID)
            End If
        Catch
        End Try

        'Aktualisiert die MainPage
        Try
            DicMainPages.Item(lngActDBObjectID).RefreshPage()
        Catch
        End Try

        'Freigeben
        If Not IsNothing(sender) Then sender.isenabled = True

    End Sub
    ''' <summary>
    ''' Ruft die MainPage erneut auf
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub NotchPageInOut(sender As Object, e As RoutedEventArgs)

        Dim paramProcess As ProcessStartInfo = New ProcessStartInfo()
        paramProcess.FileName = Process.GetCurrentProcess.MainModule.FileName
        ' The argument string is pipe-delimited: client, user, DB object and year sit at fixed
        ' positions, and some positions are left empty on purpose. A receiving parser that counts
        ' fields depends on this exact order.
        paramProcess.Arguments = "1||" & lngActClientID & "|" & lngActUserID & "||" & lngActDBObjectID & "|" & lngActYear & "|0"
        paramProcess.UseShellExecute = True

        Process.Start(paramProcess)

        ' The tab is removed only after the new process has been started. If Process.Start throws,
        ' the exception propagates and the tab stays open.
        RemoveTabItem()
    End Sub
    ''' <summary>
    ''' Setzt Metro-Tabitem-Headerforecolor bei Touch zurück
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub SetMTCForecolor(sender As Object, e As SelectionChangedEventArgs)

        'Zur Vermeidung von Problemen
        Try
            ' SelectionChanged bubbles up from ComboBoxes inside the tab content, so those events
            ' are ignored and do not count as a tab switch.
            If Not IsNothing(e) AndAlso e.OriginalSource.GetType.Name = "ComboBox" Then
                Exit Sub
            End If
        Catch
        End Try

        ' tc is late-bound, so any sender that exposes Items and SelectedIndex works here. Every
        ' tab is first reset to slate grey, then only the selected tab is highlighted.
        Dim tc = sender

        'Zurücksetzen
        For Each obj As Object In tc.Items
            Dim item As MetroTabItem = TryCast(obj, MetroTabItem)
            ' TryCast returns Nothing for non-MetroTabItem entries, so this test skips them.
            If TypeOf (item) Is MetroTabItem Then
                If TypeOf (item.Header) Is StackPanel Then

                    Dim sp As StackPanel = CType(item.Header, StackPanel)

                    If sp.Children.Count > 0 AndAlso TypeOf sp.Children(0) Is TextBlock Then
                        CType(sp.Children.Item(0), TextBlock).Foreground = clsThememanager.Default_SlateGray
                    End If

                    If sp.Children.Count > 1 AndAlso TypeOf sp.Children(1) Is TextBlock Then
                        CType(sp.Children.Item(1), TextBlock).Foreground = clsThememanager.Default_SlateGray
                    End If

                ElseIf TypeOf (item.Header) Is UC_TabItemHaeder Then

                    With CType(item.Header, UC_TabItemHaeder)
                        .UC_SymbolForecolor = clsThememanager.Default_SlateGray
                        .UC_TitleForecolor = clsThememanager.Default_SlateGray
                        .UC_FontWeight = FontWeights.Normal
                    End With

                End If
            End If
        Next

        'Aktueller Tab
        Dim mtiSelected As MetroTabItem = Nothing
        If IsNothing(tc.SelectedIndex) Then
            mtiSelected = tc.Items(0)
        ElseIf tc.SelectedIndex <> -1 Then
            mtiSelected = tc.Items(tc.SelectedIndex)
        End If
        If Not IsNothing(mtiSelected) Then
            ' Unlike the reset loop, these checks compare exact type names, so subclasses of
            ' StackPanel or UC_TabItemHaeder are reset but not highlighted.
            If mtiSelected.Header.GetType.Name = "StackPanel" Then
                'Aktuellen TabHeader in Blau
                Dim sp As StackPanel = CType(mtiSelected.Header, StackPanel)
                If sp.Children.Count > 0 AndAlso sp.Children(0).GetType.Name = "TextBlock" Then
                    CObj(sp.Children(0)).foreground = clsThemeManager.Default_Blue
                End If
                If sp.Children.Count > 1 AndAlso sp.Children(1).GetType.Name = "TextBlock" Then
                    CObj(sp.Children(1)).foreground = clsThemeManager.Default_Blue
                End If
            End If
            If mtiSelected.Header.GetType.Name = "UC_TabItemHaeder" Then
                'Aktuellen TabHeader in Blau
                With CType(mtiSelected.Header, UC_TabItemHaeder)
                    .UC_SymbolForecolor = clsThemeManager.Default_Blue
                    .UC_TitleForecolor = clsThemeManager.Default_Blue
                    .UC_FontWeight = FontWeights.SemiBold
                End With
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True, meaning the change may proceed, unless more than one row is selected and the
    ''' confirmation dialog's first result is 0. Each entry of lst must be a control whose third
    ''' parent is a StackPanel with a UC_TextblockTitle as its first child. If any such title is
    ''' clientid or isdeleted, the dialog is skipped and True is returned. Example: three rows
    ''' selected, fields "Name" and "Ort", dialog returns 0, so the result is False.
    ''' </summary>
    Public Function CheckAndShowMassenänderung(DG As DataGrid, lst As List(Of Object)) As Boolean

        'Rückgabewert
        Dim retval As Boolean = True

        If IsNothing(DG) Then Return retval

        'Massenänderung
        If DG.SelectedItems.Count > 1 Then
            'Prüfen, ob Felder vorhanden
            For x = 0 To lst.Count - 1
                ' Lowercasing makes the clientid and isdeleted match case-insensitive.
                Dim feldname = CType(CType(lst.Item(x).parent.parent.parent, StackPanel).Children(0), UC_TextblockTitle).UC_Text.ToLower
                If feldname = "clientid" OrElse feldname = "isdeleted" Then Return retval
            Next
            'Prüfen wegen Massenänderung anzeigen
            If LoadInputWindow(New Page_CheckAndShowMassenänderung, False)(0) = 0 Then
                retval = False
            End If
        End If

        Return retval

    End Function

#Region "Update TabItem"

    ''' <summary>
    ''' Appends a counter to the header of the tab named Tabname. For example, Count "7" on a
    ''' StackPanel header whose second child reads "Kontakte (3)" gives "Kontakte (7)".
    ''' UC_TabItemHaeder titles must match exactly, and every match is updated. StackPanel headers
    ''' are matched on their first word, and only the first match is updated.
    ''' </summary>
    Public Sub UpdateTabItemHeader(TabControl As Object, Tabname As String, Count As String)

        'TabControl nicht leer
        If IsNothing(TabControl) Then Exit Sub

        'Alle Tabitems durchlaufen
        Try

            ' Any exception, such as a non-MetroTabItem entry or a header without a second child,
            ' ends the whole loop silently through the Catch.
            For Each mti As MetroTabItem In TabControl.Items
                'nach UC_TabitemHeader in Tabitem
                If mti.Header.GetType.Name = "UC_TabItemHaeder" Then
                    With CType(mti.Header, UC_TabItemHaeder)
                        'nach erstem Wort im Title
                        If .UC_Title = Tabname Then
                            .UC_Counter = " (" & Count & ")"

                        End If
                    End With
                Else
                    'nach erstem Wort im Title normales HeaderTitle
                    If Split(mti.Header.children(1).text, " ")(0) = Tabname Then
                        ' The previous counter is discarded because the text is rebuilt from
                        ' Tabname.
                        mti.Header.children(1).text = Tabname & " (" & Count & ")"
                        Exit For
                    End If
                End If
            Next
        Catch
        End Try

    End Sub

#End Region

#Region "Hole aktuelle Headerdata im Page"

    ''' <summary>
    ''' Reads column DGFieldName from the selected row at position Index. Any error, such as an
    ''' index out of range or an unknown column, yields an empty string.
    ''' </summary>
    Private Function GetHeaderData(DG As DataGrid, Index As Long, DGFieldName As String) As String

        Dim strData As String = ""

        Try
            strData = Nz(DG.SelectedItems(Index)(DGFieldName), Nothing)
        Catch
        End Try

        Return strData

    End Function

#End Region

#Region "OpenCamera"

    Public Sub OpenCamera()

        'Win8
        If InStr(My.Computer.Info.OSFullName, "8") > 0 Then
            ' InStr is positive whenever "8" appears anywhere in the OS name. In that case the
            ' camera app is opened through its shell AppsFolder ID; otherwise the code falls back
            ' to a Kamera.lnk shortcut in the application folder.
            Process.Start("explorer", "shell:AppsFolder\Microsoft.MoCamera_cw5n1h2txyewy!Microsoft.Camera")

        ElseIf File.Exists(strActApplicationPath & "\" & "Kamera.lnk") Then
            Process.Start(strActApplicationPath & "\" & "Kamera")

        Else
            MessageBox.Show("Keine Kamera-App gefunden")

        End If

    End Sub

#End Region

#Region "Release COM-Object"

    ''' <summary>
    ''' Freigabe aller COM-Objekte
    ''' </summary>
    ''' <param name="o">Objekt, das freigegeben werden soll</param>
    ''' <remarks></remarks>
    Public Sub NAR(ByVal o As Object)
        ' ReleaseComObject returns the remaining reference count, so the loop repeats until the
        ' runtime wrapper holds no references. Non-COM or Nothing arguments throw, and the Catch
        ' ignores that.
        Try
            Do
            Loop While Marshal.ReleaseComObject(o) > 0
        Catch
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Durchsucht rekursiv ein Objekt und sperrt die übergebenen Elemente.
    ''' </summary>
    ''' <param name="depObject">übergebenes Dependencyobject.</param>
    Public Sub LockObjects(lstObjects As List(Of Object), depObject As DependencyObject)

        ' gehe durch alle Kinder rekursiv folgender UI-Elemente
        If Not IsNothing(lstObjects) Then
            'liste für hinzufügen
            Dim lstHinzu As New List(Of Object)
            'durchlaufe als Grid übergebene Objekte auch
            For x = 0 To lstObjects.Count - 1
                ' Each requested object is looked up by reference inside depObject's logical tree.
                ' Only objects found there are collected and disabled; others are left untouched.
                Dim item = lstObjects(x)
                'Grid
                Select Case item.GetType.Name
                    ' The dispatch uses the exact runtime type name. Subclasses of these controls
                    ' fall through to Case Else, which searches all DependencyObjects.
                    Case "Grid"
                        For Each child As Grid In FindLogicalChildren(Of Grid)(depObject)
                            If CType(child, Object) Is item Then
                                lstHinzu.Add(child)
                                ' Exit Select leaves both the For Each and the Select, so each
                                ' requested object is added at most once.
                                Exit Select
                            End If
                        Next
                    Case "WrapPanel"
                        For Each child As WrapPanel In FindLogicalChildren(Of WrapPanel)(depObject)
                            If CType(child, Object) Is item Then
                                lstHinzu.Add(child)
                                Exit Select
                            End If
                        Next
                    Case "StackPanel"
                        For Each child As StackPanel In FindLogicalChildren(Of StackPanel)(depObject)
                            If CType(child, Object) Is item Then
                                lstHinzu.Add(child)
                                Exit Select
                            End If
                        Next
                    Case "MetroTabItem"
                        For Each child As MetroTabItem In FindLogicalChildren(Of MetroTabItem)(depObject)
                            If CType(child, Object) Is item Then
                                lstHinzu.Add(child)
                                Exit Select
                            End If
                        Next
                    Case "Button"
                        For Each child As Button In FindLogicalChildren(Of Button)(depObject)
                            If CType(child, Object) Is item Then
                                lstHinzu.Add(child)
                                Exit Select
                            End If
                        Next
                    Case "Border"
                        For Each child As Border In FindLogicalChildren(Of Border)(depObject)
                            If CType(child, Object) Is item Then
                                lstHinzu.Add(child)
                                Exit Select
                            End If
                        Next
                    Case "DropDownButton"
                        For Each child As DropDownButton In FindLogicalChildren(Of DropDownButton)(depObject)
                            If CType(child, Object) Is item Then
                                lstHinzu.Add(child)
                                Exit Select
                            End If
                        Next
                    Case Else
                        For Each child As DependencyObject In FindLogicalChildren(Of DependencyObject)(depObject)
                            If CType(child, Object) Is item Then
                                lstHinzu.Add(child)
                                Exit Select
                            End If
                        Next
                End Select
            Next
            'lock
            For y = 0 To lstHinzu.Count - 1
                ' Disabling happens in a second pass, after all searches have finished. IsEnabled
                ' is set through late binding on each collected element.
                lstHinzu(y).IsEnabled = False
            Next
        End If
    End Sub

End Module
