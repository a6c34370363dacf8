' Empties the Merkliste of the active main page after a yes/no confirmation, then reuses the Flexi
' menu click handler to reload the view.
Imports System.Data.Common
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports ClosedXML.Excel
Imports cyneren.base
Imports ValtaRel.Cyneren_SharedItems
Imports ValtaRel.Mod_Funktionen
Imports ValtaRel.Mod_Variablen
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.Win32
Imports Syncfusion.Data
Imports Syncfusion.Data.Extensions
Imports Syncfusion.UI.Xaml.Grid
Imports Path = System.IO.Path

Partial Public Class UC_Flexi
    Inherits UserControl

    Private Async Sub ResetMerkliste(sender As Object, e As RoutedEventArgs)
        Dim result = Await ShowMessageBox(CurrentWindow, "Merkliste leeren", "Möchten Sie die Merkliste wirklich leeren?",
                                    "Ja", "Nein")

        If result = True Then

            Dim lstMerkliste As List(Of Long)

            ' The main page key comes from strActFlexiModul, converted to Long, when the Flexi
            ' module is active, and from lngActDBObjectID otherwise.
            If strActModul = "Flexi" Then
                lstMerkliste = DicMainPages(CLng(strActFlexiModul)).MainPagePropertys.lstMerkliste
            Else
                lstMerkliste = DicMainPages(lngActDBObjectID).MainPagePropertys.lstMerkliste
            End If

            ' Clear works on the list object held by the page's MainPagePropertys, so the stored
            ' Merkliste itself is emptied.
            lstMerkliste.Clear()
            ' A throwaway menu item with the "Flexi" header stands in as the sender, so the
            ' existing click handler can be called directly.
            Dim Flexi As New MenuItem With {
                .Header = "Flexi"
            }
            DDB_Flexi_Click(Flexi, Nothing)
        End If
    End Sub
End Class
