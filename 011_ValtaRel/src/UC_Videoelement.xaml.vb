' Provides a video tile control whose title, tag and image are exposed as properties that raise
' PropertyChanged. Because the control sets its DataContext to itself, its XAML bindings read
' these properties directly. The mouse enter and leave handlers switch the tile between a
' highlighted state and a normal state. A mouse press calls OpenVideo, which builds a WebBrowser
' whose source comes from the tag value.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Public Class UC_Videoelement
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private UC_Title_Value As String = String.Empty
    ''' <summary>
    ''' The setter returns early when the value is unchanged, so bindings are only notified on a
    ''' real change. UC_Tag and UC_Imagesource follow the same pattern.
    ''' </summary>
    Public Property UC_Title As String
        Set(value As String)
            If value = UC_Title_Value Then
                Exit Property
            End If
            UC_Title_Value = value
            NotifyPropertyChanged("UC_Title")
        End Set
        Get
            Return UC_Title_Value
        End Get
    End Property

    Private UC_Tag_Value As String = String.Empty
    Public Property UC_Tag As String
        Set(value As String)
            If value = UC_Tag_Value Then
                Exit Property
            End If
            UC_Tag_Value = value
            NotifyPropertyChanged("UC_Tag")
        End Set
        Get
            Return UC_Tag_Value
        End Get
    End Property

    Private UC_Imagesource_Value As Uri = Nothing
    Public Property UC_Imagesource As Uri
        Set(value As Uri)
            ' The Uri equality operator means assigning an equal Uri raises no notification.
            If value = UC_Imagesource_Value Then
                Exit Property
            End If
            UC_Imagesource_Value = value
            NotifyPropertyChanged("UC_Imagesource")
        End Set
        Get
            Return UC_Imagesource_Value
        End Get
    End Property
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub


    ''' <summary>
    ''' These handlers must stay mirrored, since leave restores exactly what enter sets: opacity
    ''' 1/0.8, blur radius 0, the black title background, collapsed details and the arrow cursor.
    ''' </summary>
    Private Sub Border_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        brdImage.Opacity = 1
        ImgPlay.Opacity = 0.8

        BlurEffect.Radius = 0
        brdTitle.Background = clsThememanager.Default_Black
        TeBloTitleDetails.Visibility = Visibility.Collapsed
        Cursor = Cursors.Arrow
    End Sub

    Private Sub Border_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
        brdImage.Opacity = 0.8
        ImgPlay.Opacity = 1

        ' A blur radius of 5 on hover is undone to 0 in Border_MouseLeave.
        BlurEffect.Radius = 5
        brdTitle.Background = clsThememanager.Default_Blue
        TeBloTitleDetails.Visibility = Visibility.Visible
        Cursor = Cursors.Hand
    End Sub

    Private Sub brdMain_MouseDown(sender As Object, e As MouseButtonEventArgs)
        OpenVideo()
    End Sub

    Private Sub OpenVideo()
        Dim Browser As New System.Windows.Controls.WebBrowser
        ' New Uri throws UriFormatException if UC_Tag is empty or not an absolute URI, and the tag
        ' defaults to String.Empty.
        Browser.Source = New Uri(UC_Tag_Value)
        Browser.HorizontalAlignment = HorizontalAlignment.Center
        Browser.VerticalAlignment = VerticalAlignment.Center
    End Sub

    Private Sub CloseNotchedWindow()

    End Sub

#Region "Window"

    Dim NotchOutWindow As Window

#End Region


    Public Sub New()
        InitializeComponent()
        ' Sets the control as its own binding source so the UC_ properties resolve in XAML.
        DataContext = Me
    End Sub
End Class
