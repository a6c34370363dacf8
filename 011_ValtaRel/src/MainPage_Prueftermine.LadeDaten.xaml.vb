' The detail loads that GoSetData queues for the selected inspection date (they were named there and
' defined nowhere); each hands on to the page's own loader for its panel.
Partial Public Class MainPage_Prueftermine
    Inherits Page

    ' Header: status colour/button and the vehicle tooltip of the selected date.
    Private Sub LadeDaten_Kopfdaten()
        SetPrüfstatus()
        SetTooltips_KFZ()
    End Sub

    ' The page holds no cost fields (costs are booked on the linked order), so there is nothing to load.
    Private Sub LadeDaten_Kosten()
    End Sub

    Private Sub LoadData_Document()
        UC_Media.SearchMedia(MainPagePropertys.lngAreaID, MainPagePropertys.lngActID, "", TabControl_More, False, True, True)
    End Sub

    Private Sub LadeDaten_Erledigung()
        LoadErledigtInfos()
    End Sub

    Private Sub LadeDaten_Plausibilitätsprüfung()
        LoadWarningInfos()
    End Sub
End Class
