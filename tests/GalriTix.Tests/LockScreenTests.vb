' Mod_LockScreen.SwitchLockScreen: a page opened on the lock screen (e.g. the shape import from the mini flyout) and
' the page's own close with an empty Uri, which leaves no blank lock screen behind when none is showing.
Public Class LockScreenTests
    Friend Class Fenster
        Inherits MainWindow
    End Class

    <Fact>
    Public Sub Leere_Uri_schliesst_und_oeffnet_nie()
        Member_MainWindows = New Fenster
        ActBorderLock = New Rahmen : ActBorderSmallCenter = New Rahmen : ActFrameSmallCenter = New Rahmen

        SwitchLockScreen("ShapeImport", "", True)
        Assert.Equal(Visibility.Collapsed, ActBorderLock.Visibility)
        Assert.True(Member_MainWindows.ShowCloseButton)

        SwitchLockScreen("ShapeImport", "/GalriTix;component/Page_ShapeImport.xaml", True)
        Assert.Equal({Visibility.Visible, Visibility.Visible}, {ActBorderLock.Visibility, ActBorderSmallCenter.Visibility})
        Assert.Equal("/GalriTix;component/Page_ShapeImport.xaml", ActFrameSmallCenter.Source.OriginalString)
        Assert.Equal(ResizeMode.NoResize, Member_MainWindows.ResizeMode)
        Assert.False(Member_MainWindows.ShowCloseButton)
        Assert.NotNull(Member_MainWindows.brdMain.Effect)

        SwitchLockScreen("ShapeImport", "", True)
        Assert.Equal({Visibility.Collapsed, Visibility.Collapsed}, {ActBorderLock.Visibility, ActBorderSmallCenter.Visibility})
        Assert.Null(ActFrameSmallCenter.Source)
        Assert.Equal(ResizeMode.CanResize, Member_MainWindows.ResizeMode)
        Assert.Null(Member_MainWindows.brdMain.Effect)
    End Sub
End Class
