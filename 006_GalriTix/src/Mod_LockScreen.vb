Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects

''' <summary>
''' Lock screen of the main window (brdLockScreen / BrdCenterSmall / Frame_CenterSmall, handed on in
''' FrmMain_Loaded as ActBorderLock, ActBorderSmallCenter, ActFrameSmallCenter). A call with a page Uri
''' while the lock screen is hidden lays it over the blurred window and shows the page strUri in the centre
''' frame; any other call (the page's own close, with an empty Uri) hides it and unloads the page.
''' </summary>
Module Mod_LockScreen

    Public Sub SwitchLockScreen(ByVal ModulName As String, ByVal strUri As String, ByVal OpenPage As Boolean)

        If OpenPage = True AndAlso Len(strUri & "") > 0 AndAlso ActBorderLock.Visibility <> Visibility.Visible Then
            SetEffectsAndVisibility(True)
            ActFrameSmallCenter.Navigate(New Uri(strUri, UriKind.RelativeOrAbsolute))
        Else
            SetEffectsAndVisibility(False)
        End If

    End Sub

    ''' <summary>
    ''' Shows or hides the lock screen; while it is shown the main content is blurred and the window
    ''' cannot be resized or closed by its close button.
    ''' </summary>
    Public Sub SetEffectsAndVisibility(ByVal ShowChildWindow As Boolean)

        Dim blurEffect As BlurEffect = Nothing
        If ShowChildWindow = True Then
            blurEffect = New BlurEffect With {.Radius = 20}
            ActBorderLock.Visibility = Visibility.Visible
            ActBorderSmallCenter.Visibility = Visibility.Visible
            Member_MainWindows.ResizeMode = ResizeMode.NoResize
        Else
            ActFrameSmallCenter.Source = Nothing
            ActBorderLock.Visibility = Visibility.Collapsed
            ActBorderSmallCenter.Visibility = Visibility.Collapsed
            Member_MainWindows.ResizeMode = ResizeMode.CanResize
        End If

        Member_MainWindows.brdMain.Effect = blurEffect
        Member_MainWindows.MenuMain.Effect = blurEffect
        Member_MainWindows.SP_InfoMain.Effect = blurEffect
        Member_MainWindows.ShowCloseButton = Not ShowChildWindow

    End Sub

End Module
