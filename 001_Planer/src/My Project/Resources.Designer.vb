Namespace My.Resources

    ''' <summary>
    ''' Bilder des Planers, eingebettet aus dem Ordner Resources (Name = Dateiname ohne .png).
    ''' </summary>
    <HideModuleName()>
    Friend Module Resources

        Private Function GetImage(strName As String) As Bitmap
            Using stream As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("Planer.Resources." & strName & ".png")
                Return New Bitmap(stream)
            End Using
        End Function

        Friend ReadOnly Property calendar As Bitmap
            Get
                Return GetImage("calendar")
            End Get
        End Property

        Friend ReadOnly Property Refresh As Bitmap
            Get
                Return GetImage("Refresh")
            End Get
        End Property

        Friend ReadOnly Property doubleArrowRight As Bitmap
            Get
                Return GetImage("doubleArrowRight")
            End Get
        End Property

        Friend ReadOnly Property delete As Bitmap
            Get
                Return GetImage("delete")
            End Get
        End Property

        Friend ReadOnly Property leftBlue As Bitmap
            Get
                Return GetImage("leftBlue")
            End Get
        End Property

        Friend ReadOnly Property rightBlue As Bitmap
            Get
                Return GetImage("rightBlue")
            End Get
        End Property

        Friend ReadOnly Property leftLight As Bitmap
            Get
                Return GetImage("leftLight")
            End Get
        End Property

        Friend ReadOnly Property rightLight As Bitmap
            Get
                Return GetImage("rightLight")
            End Get
        End Property

        Friend ReadOnly Property icon_antragsplaner_laden As Bitmap
            Get
                Return GetImage("icon_antragsplaner_laden")
            End Get
        End Property

    End Module

End Namespace
