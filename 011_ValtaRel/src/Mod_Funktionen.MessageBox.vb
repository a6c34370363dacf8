' Shared UI helpers for a WPF application built on MahApps.Metro, covering logical-tree searches,
' MessageBox-style dialogs and a licence-tier gate. ShowMessageBox builds MetroDialogSettings,
' picks a dialog style from which button captions were filled in, and turns the clicked button
' into a Boolean. ShowMessageChangePreise and CheckGIS both show their messages through
' DialogManager on a MetroWindow. When no window is given, they fall back to
' Application.Current.MainWindow.
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient
Imports System.Diagnostics.Eventing.Reader
Imports System.IO.Compression
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports System.Windows.Threading

Partial Module Mod_Funktionen

    ''' <summary>
    ''' Walks the logical tree depth-first and lazily, yielding a matching node before any of its
    ''' descendants. Children that are not DependencyObjects, such as plain content objects, are
    ''' skipped, and a Nothing root yields nothing.
    ''' </summary>
    Public Iterator Function FindLogicalChildren(Of T As DependencyObject)(depObj As DependencyObject) As IEnumerable(Of T)
        If depObj IsNot Nothing Then
            For Each child As Object In LogicalTreeHelper.GetChildren(depObj)
                Dim dependencyObject = TryCast(child, DependencyObject)
                If dependencyObject IsNot Nothing Then
                    Dim result = TryCast(dependencyObject, T)
                    If result IsNot Nothing Then
                        Yield result
                    End If

                    ' The walk recurses whether or not the current node matched T, so matches
                    ' nested inside non-matching containers are still found.
                    For Each childOfChild In FindLogicalChildren(Of T)(dependencyObject)
                        Yield childOfChild
                    Next
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' As an Async Sub it cannot be awaited, so callers continue before the user closes the dialog.
    ''' If CurrentWindow is Nothing, ShowMessageBox falls back to the main window.
    ''' </summary>
    Public Async Sub ShowMessageChangePreise(Optional Title As String = "Preise geändert",
                                             Optional Message As String = "Die geänderten Preise werden erst bei zukünftigen Buchungen berücksichtigt.")
        Dim dialogResult As Boolean = Await ShowMessageBox(CurrentWindow, Title, Message, "Ok")
    End Sub

    ''' <summary>
    ''' Returns False without showing anything when no window is available or when the message or
    ''' affirmative caption is empty. Otherwise it returns False only for the Negative result, so
    ''' the Affirmative and both auxiliary buttons all yield True.
    ''' </summary>
    Public Async Function ShowMessageBox(MW As MetroWindow, Title As String, MsgText As String, Optional AffirmativeText As String = "Ok", Optional NegativeButtonText As String = "", Optional FirstAuxiliaryButtonText As String = "", Optional SecondAuxiliaryButtonText As String = "", Optional DefaultButtonFocus As Byte = 0) As Task(Of Boolean)
        Dim result As MessageDialogResult
        If IsNothing(MW) Then
            ' DirectCast throws if the main window is not a MetroWindow.
            MW = DirectCast(Application.Current.MainWindow, MahApps.Metro.Controls.MetroWindow)
        End If
        ' Nothing strings are treated as empty through If(x, ""), so a Nothing caption counts as
        ' missing.
        If IsNothing(MW) Or Len(If(MsgText, "")) = 0 Or Len(If(AffirmativeText, "")) = 0 Then
            Return False
        End If

        Dim AmountOfOptions As Byte = 0
        Dim Dlg As MetroDialogSettings = New MetroDialogSettings With {.AffirmativeButtonText = AffirmativeText, .AnimateShow = False, .AnimateHide = False}
        ' Values outside 0–3 leave the library's default focus in place.
        Select Case DefaultButtonFocus
            Case 0
                Dlg.DefaultButtonFocus = MessageDialogResult.Affirmative
            Case 1
                Dlg.DefaultButtonFocus = MessageDialogResult.Negative
            Case 2
                Dlg.DefaultButtonFocus = MessageDialogResult.FirstAuxiliary
            Case 3
                Dlg.DefaultButtonFocus = MessageDialogResult.SecondAuxiliary
        End Select

        ' Each later non-empty caption overwrites AmountOfOptions, so the highest filled slot
        ' picks the style. For example, an empty negative caption with FirstAuxiliary "Mehr" gives
        ' 2, which selects AffirmativeAndNegativeAndSingleAuxiliary.
        If Len(If(NegativeButtonText, "")) > 0 Then
            Dlg.NegativeButtonText = NegativeButtonText
            AmountOfOptions = 1
        End If
        If Len(If(FirstAuxiliaryButtonText, "")) > 0 Then
            Dlg.FirstAuxiliaryButtonText = FirstAuxiliaryButtonText
            AmountOfOptions = 2
        End If
        If Len(If(SecondAuxiliaryButtonText, "")) > 0 Then
            Dlg.SecondAuxiliaryButtonText = SecondAuxiliaryButtonText
            AmountOfOptions = 3
        End If
        ' Any exception from showing the dialog is swallowed, and result then keeps the value it
        ' had before the call.
        Try
            Select Case AmountOfOptions

                Case 1
                    result = Await DialogManager.ShowMessageAsync(MW, Title, MsgText, MessageDialogStyle.AffirmativeAndNegative, Dlg)
                Case 2
                    result = Await DialogManager.ShowMessageAsync(MW, Title, MsgText, MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary, Dlg)
                Case 3
                    result = Await DialogManager.ShowMessageAsync(MW, Title, MsgText, MessageDialogStyle.AffirmativeAndNegativeAndDoubleAuxiliary, Dlg)
                Case 0
                    result = Await DialogManager.ShowMessageAsync(MW, Title, MsgText, MessageDialogStyle.Affirmative, Dlg)
                Case Else
                    Return False
            End Select
        Catch
        End Try
        Return result <> MessageDialogResult.Negative
    End Function

#Region "GIS"

    ''' <summary>
    ''' Returns True with no UI when the found tier is at least the required one. Otherwise it shows
    ''' an Ok dialog and returns False. Per the case comments, tiers 1–3 are Lite, Basic and Pro.
    ''' </summary>
    Public Async Function CheckGIS(FindVersion As Long, RequiredVersion As Long) As Task(Of Boolean)
        If FindVersion < RequiredVersion Then
            Dim SCompare As String = ""
            Dim SWanted As String
            Select Case RequiredVersion
                Case 1 'Lite
                    SWanted = "GalriTix|Lite"
                Case 2 'Basic
                    SWanted = "GalriTix|Basic"
                Case 3 'Pro
                    SWanted = "GalriTix|Pro"
            End Select

            Select Case FindVersion
                Case 1 'Lite
                    SCompare = "GalriTix|Lite"
                Case 2 'Basic
                    SCompare = "GalriTix|Basic"
                Case 3 'Pro
                    SCompare = "GalriTix|Pro"
            End Select

            Dim Dlg As MetroDialogSettings = New MetroDialogSettings With {.AffirmativeButtonText = "Ok", .AnimateShow = False, .AnimateHide = False}
            Dim MW As MetroWindow = DirectCast(Application.Current.MainWindow, MahApps.Metro.Controls.MetroWindow)
            ' A found version of 0 gets the message asking for the wanted licence. Any other
            ' version is named as the current one; for example, FindVersion 1 with RequiredVersion
            ' 3 reports Lite, asks for an upgrade to Pro, and returns False.
            If FindVersion = "0" Then
                Await DialogManager.ShowMessageAsync(MW, "Funktion nicht freigeschaltet", "Diese Funktionalität steht Ihnen leider nicht zur Verfügung!" & vbCrLf & $"Sie benötigen eine {SWanted}-Lizenz um diese und weitere praktische Funktionen in vollem Umfang nutzen zu können.", MessageDialogStyle.Affirmative, Dlg)
            Else
                Await DialogManager.ShowMessageAsync(MW, "Funktion nicht freigeschaltet", $"Diese Funktionalität steht Ihnen mit Ihrer Version ({SCompare}) leider nicht zur Verfügung!" & vbCrLf & $"Aktualisieren Sie Ihre Version auf {SWanted} um diese und weitere praktische Funktionen in vollem Umfang nutzen zu können.", MessageDialogStyle.Affirmative, Dlg)
            End If
            Return False
        End If
        Return True
    End Function

#End Region

End Module
