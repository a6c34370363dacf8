''' <summary>
''' Code-behind class for this XAML page; it declares no members of its own.
''' </summary>
Class Page_AufträgeStatistik_Objekte

End Class
