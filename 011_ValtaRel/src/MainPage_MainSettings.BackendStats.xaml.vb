Partial Public Class MainPage_MainSettings
    Inherits Page

    ''' <summary>
    ''' Ordnerstatistik eines Backend-Ordners (Pfad, Dateien, Ordner, Größe, größte Datei, Ordner mit den
    ''' meisten Dateien), für Grid_IsVisibleChanged. Ohne Ordner gilt der Backendpfad selbst.
    ''' </summary>
    Private Function GetBackendStats(Optional strFolder As String = "") As Task(Of List(Of String))
        Return GetFolderStats(IO.Path.Combine(strActBackendPath, strFolder))
    End Function

    ' Initializing_LoadDrives reiht diese drei Abschnitte ein; welche Elemente sie füllten, nennt die
    ' Seite nicht mehr (ihre XAML fehlte), daher bleiben sie ohne Wirkung. Auch die Feldliste der Seite
    ' (die Friend WithEvents aus ihrem generierten Code, im ersten Stand von MainPage_MainSettings.xaml.vb)
    ' hat kein Element für Themes, Startfunktionen oder Beschleuniger: die Schalter der Reiter Anpassen
    ' (Tablet, Maximiert, Benachrichtigungen, Bilder, GridSplitter, Zoom) und Entwicklung (Admin-, Dark Mode)
    ' setzt LoadParameter.
    Private Sub SetThemes()
    End Sub

    Private Sub SetStartupFunctions()
    End Sub

    Private Sub BeschleunigerPositionierung()
    End Sub

End Class
