' Builds a settings page listing the Infocenter categories, each row holding a colored dot, the
' category name and an on/off toggle, and saves which categories are switched off. The hidden
' categories live in the page settings of the DicMainPages entry keyed by lngDBObjectID, under
' "strHiddenCategories", as a pipe-separated list of names. Initialization reads that list to
' preset the toggles. Saving rebuilds the list from the toggles, stores it, reloads the settings,
' then rebuilds the calendar and refills the Infocenter before releasing the lock screen.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports MahApps.Metro.Controls
Imports Syncfusion.Data.Extensions

Class SubPage_Infocenter_Settings
    ''' <summary>
    ''' Passed to SwitchLockScreen when the page closes.
    ''' </summary>
    Dim strModulname As String = "Infocenter"
    ''' <summary>
    ''' Key of the DicMainPages entry whose page settings, calendar and Fill are used throughout
    ''' this page.
    ''' </summary>
    Dim lngDBObjectID As Long = 76

#Region "Presetting für die einzelnen Elemente"

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Dim arrCacheValues() As String = Nothing
        'Aktuell versteckte Kategorien abrufen.
        If DicMainPages(lngDBObjectID).GetDicPageSettings.ContainsKey("strHiddenCategories") Then
            ' Lowercased so the lookup when setting toggles ignores case, since saving stores the
            ' names as displayed, e.g. "Geburtstage|Termine" becomes {"geburtstage", "termine"}.
            arrCacheValues = Split(DicMainPages(lngDBObjectID).GetDicPageSettings("strHiddenCategories").ToLower, "|")
            ' An empty stored value splits into one empty element; it is treated as no hidden
            ' categories, so every toggle starts on.
            If Len(arrCacheValues(0) & "") = 0 Then arrCacheValues = Nothing
        End If
        'Kategorien auflisten.
        SP_Main.Children.Clear()
        Dim liste As New List(Of String)
        liste.Add("Offene Aufträge")
        liste.Add("Personal abwesend")
        liste.Add("Geburtstage")
        liste.Add("Fällige Rechnungen")
        liste.Add("Termine")
        liste.Add("Prüftermine")
        liste.Add("Spezialitäten")
        liste.Add("Dienstplan")
        liste.Add("Freie Lagerausgabe")
        liste.Add("Weiterbildung")
        liste.Add("Personal ausscheidend")
        liste.Add("Jahrestage")
        liste.Add("Sonstiges")
        liste.Add("Schichtplaner")
        ' Sorting only sets the display order; saving reads the rows themselves, not this list.
        liste.Sort()
        For i = 0 To liste.Count - 1
            Dim brdColorDot As New Border() With {.CornerRadius = New CornerRadius(2.5), .BorderThickness = New Thickness(1), .Margin = New Thickness(0, 0, 0, 5), .BorderBrush = BorderLine_GrayLight, .Background = White}
            Dim spColorDot As New StackPanel() With {.Orientation = Orientation.Horizontal}
            ' Replace is case-sensitive here, so "Termine" becomes "-Termine" while "Prüftermine"
            ' passes unchanged.
            Dim brdColorDotBackground As New Border() With {.Height = 10, .Width = 10, .CornerRadius = New CornerRadius(10), .Margin = New Thickness(10, 0, 5, 0), .Background = cyneren.base.Colors.GetColors_Infocenter(Replace(liste(i), "Termine", "-Termine"))}
            Dim tbModuleNr As New TextBlock() With {.Text = liste(i), .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(0, 10, 0, 10), .FontSize = 13, .Foreground = Default_Black, .Width = 215, .FontWeight = FontWeights.SemiBold}
            Dim toggleHidden As New ToggleSwitch() With {.Foreground = Default_Black, .ContentDirection = FlowDirection.LeftToRight, .Margin = New Thickness(0, 0, 10, 0), .FontSize = 11, .FontWeight = FontWeights.SemiBold, .OnContent = "An", .OffContent = "Aus"}
            If Not IsNothing(arrCacheValues) Then
                If arrCacheValues.Contains(liste(i).ToLower) Then
                    toggleHidden.IsOn = False
                Else
                    toggleHidden.IsOn = True
                End If
            Else
                toggleHidden.IsOn = True
            End If
            ' Child order dot, name, toggle is relied on by btnSaveSettings_Click, which reads
            ' indices 1 and 2.
            spColorDot.Children.Add(brdColorDotBackground)
            spColorDot.Children.Add(tbModuleNr)
            spColorDot.Children.Add(toggleHidden)
            brdColorDot.Child = spColorDot
            SP_Main.Children.Add(brdColorDot)
        Next
    End Sub

#End Region

    Sub SetComboboxen(ByVal SQLConn As SqlConnection)

    End Sub

    Private Sub Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim blnPageNowVisible As Boolean = CBool(e.NewValue)
    End Sub

    ''' <summary>
    ''' Leaves without saving; toggle changes are discarded.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strModulname, NavigationService.Source.ToString, False)
    End Sub

    Private Sub btnSaveSettings_Click(sender As Object, e As RoutedEventArgs)
        Dim strNewHiddenCategories As String = ""
        For i = 0 To SP_Main.Children.Count - 1
            ' Assumes every child of SP_Main is a Border wrapping a StackPanel, as
            ' Page_Initialized builds them.
            Dim spActKategorie As StackPanel = CType(SP_Main.Children(i), Border).Child
            If CType(spActKategorie.Children(2), ToggleSwitch).IsOn = False Then
                Dim tbActKategorie As TextBlock = spActKategorie.Children(1)
                strNewHiddenCategories &= tbActKategorie.Text & "|"
            End If
        Next
        ' Drops the trailing pipe, e.g. "Geburtstage|Termine|" becomes "Geburtstage|Termine"; with
        ' nothing switched off the empty string is saved.
        If Len(strNewHiddenCategories & "") > 0 Then strNewHiddenCategories = Strings.Left(strNewHiddenCategories, Len(strNewHiddenCategories) - 1)
        'Calendar einstellungen in DicPageSettings speichern.
        SavePageSettings(lngDBObjectID, strActModul, "strHiddenCategories", strNewHiddenCategories)
        Dim dicActPageSettings As Object = DicMainPages(lngDBObjectID).GetDicPageSettings
        ' Reloads from storage so the in-memory settings match what was just saved before the
        ' calendar and list are rebuilt.
        dicActPageSettings = LoadPageSettings(strActModul)
        DicMainPages(lngDBObjectID).SetDicPageSettings(dicActPageSettings)
        DicMainPages(lngDBObjectID).GetUC_Calendar.BuildCalender(DicMainPages(lngDBObjectID).strActMonth, lngActYear)
        'Infocenter neuladen.
        DicMainPages(lngDBObjectID).Fill()
        ' Unlocks only after the Infocenter has been refilled with the new settings.
        SwitchLockScreen(strModulname, NavigationService.Source.ToString, False)
    End Sub
End Class
