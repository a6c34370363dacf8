''' <summary>
''' One file of UC_Media's detail view: picture, description, date, favourite mark and the row's
''' menu (which UC_Media fills).
''' </summary>
Public Class UC_ElementMediaDetail

    ''' <summary>
    ''' Off by default; when True, the background turns WhiteSmoke on mouse enter and White on mouse
    ''' leave.
    ''' </summary>
    Public Property UC_ShowMouseOverEffect As Boolean = False

    Public Property UC_Title As String
        Get
            Return TeBloTitle.Text
        End Get
        Set(value As String)
            TeBloTitle.Text = value
        End Set
    End Property

    Public Property UC_SubTitle As String
        Get
            Return TeBloSubTitle.Text
        End Get
        Set(value As String)
            TeBloSubTitle.Text = value
        End Set
    End Property

    Public Property UC_ImageSource As ImageSource
        Get
            Return ImgMedia.Source
        End Get
        Set(value As ImageSource)
            ImgMedia.Source = value
        End Set
    End Property

    ' Edge length of the picture.
    Public Property UC_MediaSize As Double
        Get
            ' Returns only the width, since the setter keeps the picture square by giving Height
            ' the same value.
            Return ImgMedia.Width
        End Get
        Set(value As Double)
            ImgMedia.Width = value
            ImgMedia.Height = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the favourite mark's visibility directly on TeBloFavorite; Collapsed also frees its
    ''' space.
    ''' </summary>
    Public Property UC_VisibilityFavorite As Visibility
        Get
            Return TeBloFavorite.Visibility
        End Get
        Set(value As Visibility)
            TeBloFavorite.Visibility = value
        End Set
    End Property

    Private Sub brdMain_MouseEnter(sender As Object, e As MouseEventArgs)
        If UC_ShowMouseOverEffect Then brdMain.Background = clsThememanager.Default_WhiteSmoke
    End Sub

    Private Sub brdMain_MouseLeave(sender As Object, e As MouseEventArgs)
        If UC_ShowMouseOverEffect Then brdMain.Background = clsThememanager.White
    End Sub
End Class
