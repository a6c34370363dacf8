' Stands in for the rest of 006's ModFunctions module that ModThreads.vb, ModFunctions.ProxyContextMenu.vb, ModFunctions.ExportShape.vb and
' Mod_LockScreen.vb reach (see ModFunctions.vb), and for the WPF names they use: brushes, the MahApps dialogs, the
' message box (which here throws its text), the lock screen's border, frame and blur; ModFunctions.Sensorik's sensor load and the
' panels its POI info fills (SP_TeleInfo, the window's SP_PoiInfo).
Partial Friend Module ModFunctions
    Public DataAdapter_GISKarteninfos, DataAdapter_Legende, DataAdapter_Telematik, DataAdapter_Tracking, DataAdapter_Kataster, DataAdapter_Aufträge, DataAdapter_TelePOI As SqlClient.SqlDataAdapter
    Public DataTable_GISKarteninfos, DataTable_Legende, DataTable_Telematik, DataTable_Tracking, DataTable_Kataster, DataTable_Aufträge, DataTable_TelePOI As DataTable
    Public DicTeleEinsatzTypColors As New Dictionary(Of String, Object) ' Object: the POI info (ModFunctions.Sensorik) hands a colour on to WPF's Brush
    Public DicTrackingInfo As New Dictionary(Of Long, String)
    Public AryMultiTeleGPSID As New ArrayList
    Public lstCheckboxes As New List(Of Object)
    Public boolAdminMode As Boolean
    Public strActClient As String
    Public DT_EinsatzSensorik As DataTable
    Public SP_TeleInfo As Object
    Private boolUseNewProc As Boolean = True
    Public boolRemoveAllPOIs, boolUseProxy, boolProxyRestart As Boolean
    Public strActProxyServer As String
    Public lstActiveThreads As New List(Of Threading.Thread)
    Public ActBorderLock, ActBorderSmallCenter As New Rahmen
    Public ActFrameSmallCenter As New Rahmen

    Public Sub RemoveTelePOIArea()
    End Sub
    Public Sub CheckKarteninfos(sender As Object, e As Object)
    End Sub
    Public Sub UpdateLegende()
    End Sub
    Public Function SaveProxy() As Boolean
        Return False
    End Function
    Public Function CheckGIS(FindVersion As Long, RequiredVersion As Long) As Task(Of Boolean)
        Return Task.FromResult(FindVersion >= RequiredVersion OrElse boolAdminMode)
    End Function
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Throw New InvalidOperationException(CStr(Prompt))
    End Function
End Module

' A brush holds its colour; ToString gives #AARRGGBB as WPF's does.
Public Class SolidColorBrush
    Public Color As System.Drawing.Color
    Public Sub New(Optional Farbe As Object = Nothing)
        If TypeOf Farbe Is System.Drawing.Color Then Color = Farbe
    End Sub
    Public Overrides Function ToString() As String
        Return "#" & Color.ToArgb().ToString("X8")
    End Function
End Class

Public Class BrushConverter
    Public Function ConvertFrom(Wert As Object) As Object
        Return New SolidColorBrush(System.Drawing.ColorTranslator.FromHtml(CStr(Wert)))
    End Function
End Class

Partial Public MustInherit Class MainWindow
    Public TeBloLoadTracking As New Element, brdLoadTracking As New Rahmen
    Public brdMain, MenuMain, SP_InfoMain As New Rahmen
    Public SP_PoiInfo As Object
    Public ResizeMode As ResizeMode = ResizeMode.CanResize
    Public ShowCloseButton As Boolean = True
End Class

Public Enum Visibility
    Visible
    Hidden
    Collapsed
End Enum

' A border, frame or panel: its visibility, the page a frame shows (Navigate/Source), an effect.
Public Class Rahmen
    Public Visibility As Visibility = Visibility.Collapsed
    Public Source As Uri
    Public Effect As Object
    Public Sub Navigate(Seite As Uri)
        Source = Seite
    End Sub
End Class

Public Class BlurEffect
    Public Radius As Double
End Class

Public Enum ResizeMode
    NoResize
    CanMinimize
    CanResize
End Enum

' MahApps' message dialog: no user answers here, so every dialog counts as cancelled (Negative) and is recorded.
Public Class DialogManager
    Public Shared Meldungen As New List(Of String)
    Public Shared Function ShowMessageAsync(Fenster As Object, Titel As String, Text As String, Optional Stil As Object = Nothing, Optional Einstellungen As Object = Nothing) As Task(Of MessageDialogResult)
        Meldungen.Add(Titel)
        Return Task.FromResult(MessageDialogResult.Negative)
    End Function
End Class

Public Class MetroDialogSettings
    Public AffirmativeButtonText, NegativeButtonText As String
    Public DefaultButtonFocus As MessageDialogResult
    Public AnimateHide, AnimateShow As Boolean
End Class

Public Enum MessageDialogResult
    Negative
    Affirmative
End Enum

Public Enum MessageDialogStyle
    Affirmative
    AffirmativeAndNegative
End Enum

Public Class Application
    Public Shared Current As Object = New With {.MainWindow = New Object}
End Class
