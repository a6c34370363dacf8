''' <summary>
''' Schlüssel in DicSubPages: die Benutzerverwaltung meldet sich mit ihrer DBObjectID 129 an
''' (MainPage_Benutzerverwaltung.lngDBObjectID), ihre Unterseiten lesen sie darüber.
''' </summary>
Public Enum SubPages As Long
    SubP_Benutzerverwaltung_Benutzer = 129
End Enum

''' <summary>
''' AreaID der Tabellen in tblDragAndDrop (Benutzerbilder: 26, wie in MainWindow/Page_MainSettings).
''' </summary>
Public Enum TableID As Long
    tblUser = 26
End Enum

Module Mod_AdminDeclarations
    ''' <summary>
    ''' Zugangsdaten des Download-Servers (Page_Download); die Werte stehen nicht im Quelltext.
    ''' </summary>
    Public strFTPUser As String = "<FTP_USER>"
    Public strFTPPassword As String = "<FTP_PASSWORD>"
End Module

''' <summary>
''' Basisklasse für Klassen, die Änderungen ihrer Eigenschaften melden (clsDynamicAdminFunctions).
''' </summary>
Public MustInherit Class PropertyChangedMeldungImpl
    Implements System.ComponentModel.INotifyPropertyChanged
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
