' Loads two per-user toggle settings from the database when the page initializes and remembers
' whether each stored row exists, along with its id. Saving then either updates each existing row
' or inserts a new one. Afterwards it copies the toggle states into the current main page entry
' and reloads it. A context-menu item on the standstill toggle opens an input dialog to change the
' minutes threshold, which is written to that setting's row.
Imports System.Data.SqlClient
Imports cyneren.base
Imports Esri.ArcGISRuntime.Geometry
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Public Class SubPage_Einsatzmanager_Settings


    ''' <summary>
    ''' Set during Page_Initialized when a settings row was found. BtnSave_Click uses it to choose
    ''' UpdateFieldValue on the known id over SetFieldValue, which creates the row.
    ''' </summary>
    Dim boolFindUserIDInSettings_LoadEinsatzDirect As Boolean = False
    Dim boolFindUserIDInSettings_ShowStandzeiten As Boolean = False
    ''' <summary>
    ''' Row id of the found setting. It is only meaningful when the matching flag is True.
    ''' </summary>
    Dim lngFieldValueID_LoadEinsatzDirect As Int64
    Dim lngFieldValueID_ShowStandzeiten As Int64

    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        Using sqlConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Dim results1 As List(Of List(Of String)) = cyneren.base.Functions.GetFieldValue_Settings(
               lngActUserID,
               "",
               lngActClientID,
               lngActDBObjectID,
               "",
               "ValtaRel_LoadEinsatzDirect",
               "",
               "",
               sqlConn
               )

            ' No stored row means the toggle defaults to off. The flag stays False, so saving
            ' creates the row.
            If results1.Count = 0 Then
                UC_TS_LoadDirect.UC_IsChecked = False
            Else
                boolFindUserIDInSettings_LoadEinsatzDirect = True
                lngFieldValueID_LoadEinsatzDirect = CLng(results1(0)(1)) 'id
                ' SetFieldValue stores Boolean.ToString, which gives "True" or "False", so CBool
                ' reads the stored value back as a Boolean.
                UC_TS_LoadDirect.UC_IsChecked = CBool(results1(0)(0)) 'boolValue
            End If

            Dim results2 As List(Of List(Of String)) = cyneren.base.Functions.GetFieldValue_Settings(
               lngActUserID,
               "",
               lngActClientID,
               lngActDBObjectID,
               "",
               "ValtaRel_ShowEinsatzStandzeiten",
               "",
               "",
               sqlConn
               )

            If results2.Count = 0 Then
                UC_TS_ShowStandzeiten.UC_IsChecked = False
            Else
                boolFindUserIDInSettings_ShowStandzeiten = True
                lngFieldValueID_ShowStandzeiten = CLng(results2(0)(1)) 'id
                UC_TS_ShowStandzeiten.UC_IsChecked = CBool(results2(0)(0)) 'boolValue

                ' The minutes come from column 8 of the row, with 3 given to Nz as the fallback.
                ' Without a row, lngStandzeit keeps whatever value the main page already holds.
                DicMainPages(lngActDBObjectID).lngStandzeit = cyneren.base.Functions.Nz(results2(0)(8), 3)
            End If
            ' Runs in both branches, so the subtitle always shows the threshold currently held on
            ' the main page.
            UC_TS_ShowStandzeiten.UC_SubTitle = "Zeigt die Fahrzeug-Standzeiten des Einsatzes ab " & DicMainPages(lngActDBObjectID).lngStandzeit & " Minuten an."

            ' Adds an edit entry to the toggle's dropdown and wires it to MI_EditStandzeit_Click.
            Dim myDDBMenuItem As New MenuItem
            myDDBMenuItem.Header = "Standzeit editieren"
            myDDBMenuItem.Template = Me.FindResource("Template_DDBMenuItem_Edit")
            UC_TS_ShowStandzeiten.DDB.Items.Add(myDDBMenuItem)
            AddHandler myDDBMenuItem.Click, AddressOf MI_EditStandzeit_Click

        End Using

    End Sub

    ''' <summary>
    ''' Leaves the page through SwitchLockScreen without writing anything, so toggle changes are
    ''' discarded.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen("", NavigationService.Source.ToString, False)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)

        Using sqlConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

            If boolFindUserIDInSettings_LoadEinsatzDirect = True Then
                cyneren.base.Functions.UpdateFieldValue(
                           lngFieldValueID_LoadEinsatzDirect,
                           "", "", "", "", "", "", "", "",
                           "FieldValue",
                           UC_TS_LoadDirect.UC_IsChecked.ToString,
                           False,
                           sqlConn
                           )
            Else

                ' New rows store the toggle title and subtitle joined by "|" as extra data.
                cyneren.base.Functions.SetFieldValue(
                           lngActUserID,
                           UC_TS_LoadDirect.UC_IsChecked.ToString,
                           lngActClientID,
                           lngActDBObjectID,
                           "",
                           "ValtaRel_LoadEinsatzDirect",
                           "ToggleSwitch",
                           UC_TS_LoadDirect.UC_Title &
                                                   "|" & UC_TS_LoadDirect.UC_SubTitle,
                           sqlConn
                           )
            End If

            If boolFindUserIDInSettings_ShowStandzeiten = True Then
                cyneren.base.Functions.UpdateFieldValue(
                   lngFieldValueID_ShowStandzeiten,
                   "", "", "", "", "", "", "", "",
                   "FieldValue",
                   UC_TS_ShowStandzeiten.UC_IsChecked.ToString,
                   False,
                   sqlConn
                   )
            Else
                ' At the position where the LoadDirect insert passes title and subtitle, this call
                ' passes the current minutes instead. A threshold edited before the row existed is
                ' therefore saved here.
                cyneren.base.Functions.SetFieldValue(
                   lngActUserID,
                   UC_TS_ShowStandzeiten.UC_IsChecked.ToString,
                   lngActClientID,
                   lngActDBObjectID,
                   "",
                   "ValtaRel_ShowEinsatzStandzeiten",
                   "ToggleSwitch",
                   DicMainPages(lngActDBObjectID).lngStandzeit,
                   sqlConn
                   )
            End If
        End Using

        ' The main page entry is updated only after the database writes. LoadEinsatz then reloads
        ' with the new settings before the page closes.
        DicMainPages(lngActDBObjectID).boolLoadEinsatzDirect = UC_TS_LoadDirect.UC_IsChecked
        DicMainPages(lngActDBObjectID).boolShowStandzeiten = UC_TS_ShowStandzeiten.UC_IsChecked
        DicMainPages(lngActDBObjectID).LoadEinsatz()
        SwitchLockScreen("", NavigationService.Source.ToString, False)

    End Sub

    ''' <summary>
    ''' Prefills the input dialog with the current minutes.
    ''' </summary>
    Private Async Sub MI_EditStandzeit_Click(sender As Object, e As RoutedEventArgs)
        Dim mySettings As New LoginDialogSettings With {
            .AffirmativeButtonText = "Speichern",
            .NegativeButtonText = "Abbrechen",
            .AnimateHide = False,
            .AnimateShow = False,
            .DefaultText = CStr(DicMainPages(lngActDBObjectID).lngStandzeit),
            .NegativeButtonVisibility = True
        }

        Dim result As String = Await DialogManager.ShowInputAsync(MainWindow_Global, "Standzeit-Minuten anpassen", "Tragen Sie die Minuten ein, ab wann die Standzeit eines Fahrzeugs markiert werden soll.", mySettings)
        ' Select Case True takes the first case that is true, in order. A cancelled dialog does
        ' nothing, and input such as "abc" only shows the message. Input such as "5" reaches Case
        ' Else.
        Select Case True
            Case result = Nothing
            Case Not IsNumeric(result)
                Await ShowMessageBox(CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)

            Case Else
                Using sqlConn As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                    ' The minutes are written to the database only when the row already exists.
                    ' Otherwise they stay in memory until BtnSave_Click inserts the row.
                    If boolFindUserIDInSettings_ShowStandzeiten = True Then
                        cyneren.base.Functions.UpdateFieldValue(
                           lngFieldValueID_ShowStandzeiten,
                           "", "", "", "", "", "", "", "",
                           "fourthFieldValue",
                           result,
                           False,
                           sqlConn
                           )
                    End If
                End Using
                ' The page state and subtitle change whether or not a database write happened.
                DicMainPages(lngActDBObjectID).lngStandzeit = result
                UC_TS_ShowStandzeiten.UC_SubTitle = "Zeigt die Fahrzeug-Standzeiten des Einsatzes ab " & DicMainPages(lngActDBObjectID).lngStandzeit & " Minuten an."
        End Select
    End Sub
End Class
