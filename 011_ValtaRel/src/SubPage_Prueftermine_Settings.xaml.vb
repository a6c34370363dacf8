Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base
Imports MahApps.Metro.Controls

''' <summary>
''' Settings page for the current user: one toggle per "ToggleSwitch" row of ValtaRel_Settings. Rows
''' under user "0" are the defaults, and missing user rows are filled from them.
''' </summary>
Public Class SubPage_Prueftermine_Settings
    ''' <summary>
    ''' True means the user already has rows and save updates them by row ID. False means the
    ''' toggles show default rows, so save inserts new user rows instead.
    ''' </summary>
    Dim boolFindUserIDInSettings As Boolean = True

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        LoadElements()
    End Sub
    
#Region "Elemente laden"
    Private Sub LoadElements()
        'Elemente clearen, damit es nicht zu Problemen kommt, bei mehrmaligen Aufruf
        SP_Elements.Children.Clear()

        Using conn As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            'Lade Standardeigenschaften aus tblFieldValues
            Dim lstFieldValueSettings_Default As List(Of List(Of String)) = Functions.GetFieldValue_Settings("0", "", lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", "", "", conn)

            'Schauen ob User bereits Einstellungen erstellt hat
            Dim lstFieldValueSettings As List(Of List(Of String)) = Functions.GetFieldValue_Settings(lngActUserID, "", lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", "", "", conn)
            'Wenn nein, dann lade Defaultinformationen in lstFieldValueSettings, da keine UserID Informationen in DB vorhanden sind
            If lstFieldValueSettings.Count = 0 Then
                ' Updating here would overwrite the shared default rows, because the toggle Tags
                ' then hold default row IDs.
                boolFindUserIDInSettings = False '-> boolean auf False, sodass später NICHT in DB geupdated wird sondern INSERTED
                lstFieldValueSettings = Functions.GetFieldValue_Settings("0", "", lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", "", "", conn)
            Else 'Wenn ja, schauen, ob alle Defaulteinstellungen vom User bereits angelegt sind
                'Elemente in Default und UserSettings vergleichen. Wenn User weniger Einstellungselemente hat,
                'als Standarteinstellungen vorhanden sind, dann die, vom User bereits getätigten Einstellungen
                'übernehmen und alle Dinge, die ein User noch nicht eingestellt hat, mit Default füllen.

                Dim tmpString As String
                'Elemente vom User und Default vergleichen
                If lstFieldValueSettings_Default.Count <> lstFieldValueSettings.Count Then
                    'Schleife über Default liste und schauen, ob
                    For i = 0 To lstFieldValueSettings_Default.Count - 1
                        'Alle getätigten Einstellungselemente des User zu vergleichszwecken in einem String übernehmen
                        tmpString = lstFieldValueSettings_Default(i)(8) 'Dies ist der DefaultWert für die Abfrage unten!

                        ' A default is matched to a user row by its text (element 8). Changing a
                        ' default's text makes it look missing, so a new user row is added. This
                        ' check only runs when the counts differ.
                        Dim sqlcmd As String = "SELECT *
                        FROM tblFieldValue
                        WHERE (((tblFieldValue.fourthFieldValue)=@fourthFieldValue) AND ((tblFieldValue.secondFieldValue)=@secondFieldValue))"
                        Using cmd As New SqlCommand(sqlcmd, conn)
                            ' A Nothing value would leave the parameter without a value, so it is
                            ' sent as an empty string.
                            cmd.Parameters.AddWithValue("@fourthFieldValue", If(tmpString, ""))
                            ' The user ID column is compared as text.
                            cmd.Parameters.AddWithValue("@secondFieldValue", CStr(lngActUserID))
                            Using reader As SqlDataReader = cmd.ExecuteReader
                                'Wenn für den Nutzer eine Einstellung NICHT vorhanden ist, dann mit DefaultEinst. befüllen
                                If Not reader.HasRows Then
                                    ' The new user row copies the default's value (element 0) and
                                    ' text (element 8).
                                    Functions.SetFieldValue(lngActUserID,
                                                            lstFieldValueSettings_Default(i)(0).ToString,
                                                            lngActClientID,
                                                            lngActDBObjectID,
                                                            "",
                                                            "ValtaRel_Settings",
                                                            "ToggleSwitch",
                                                            lstFieldValueSettings_Default(i)(8),
                                                            conn)
                                End If
                            End Using
                        End Using
                    Next
                    'Mit neu gefüllten List neu befüllen
                    lstFieldValueSettings = Functions.GetFieldValue_Settings(lngActUserID, "", lngActClientID, lngActDBObjectID, "", "ValtaRel_Settings", "", "", conn)
                End If
            End If

            For i = 0 To lstFieldValueSettings.Count - 1
                ' Element 7 is the row type, compared case-insensitively. Element 8 must hold
                ' "Title|SubTitle"; without a "|", reading the subtitle throws.
                If lstFieldValueSettings(i)(7).ToLower = "toggleswitch" Then
                    'FieldValue
                    '--------------------------------------
                    Dim tmpToggleSwitch As New UC_SettingsToggleSwitch With {
                    .UC_Title = Split(lstFieldValueSettings(i)(8), "|")(0),
                    .UC_SubTitle = Split(lstFieldValueSettings(i)(8), "|")(1),
                    .Tag = lstFieldValueSettings(i)(1),
                    .Margin = New Thickness(0, 2.5, 0, 2.5)
                    }
                    ' Element 0 is the stored value. Save writes it back as UC_IsOn.ToString.
                    tmpToggleSwitch.UC_IsOn = lstFieldValueSettings(i)(0)
                    ' Toggles appear in the order the rows are returned.
                    SP_Elements.Children.Add(tmpToggleSwitch)
                End If
            Next
        End Using

    End Sub
#End Region

#Region "Alle Panels wieder deaktivieren"
    ''' <summary>
    ''' Leaves the page without writing anything.
    ''' </summary>
    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        'Panel wieder deaktivieren
        SwitchLockScreen("", NavigationService.Source.ToString)
    End Sub
#End Region

#Region "SPEICHERN"
    ''' <summary>
    ''' Tag holds the row ID from element 1, and a non-numeric Tag makes the Long conversion throw.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As RoutedEventArgs)
        Using connSettings As SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5)
            For i = 0 To SP_Elements.Children.Count - 1
                Dim tmp As UIElement = SP_Elements.Children(i)
                If tmp.GetType.Name = "UC_SettingsToggleSwitch" Then
                    Dim TmpToggleSwitch As UC_SettingsToggleSwitch = tmp
                    Dim FieldValueID = CType(TmpToggleSwitch.Tag, Long)
                    'FieldValue

                    'Wenn UserID vorhanden ist, dann update, sonst die ersten Einstellungen eintragen
                    If boolFindUserIDInSettings = True Then
                        ' Only the FieldValue column changes; the title text stays as stored.
                        Functions.UpdateFieldValue(FieldValueID, , , , , , , , , "FieldValue", TmpToggleSwitch.UC_IsOn.ToString, , connSettings)
                    Else
                        ' Rebuilds the "Title|SubTitle" text in the same format LoadElements
                        ' splits.
                        Functions.SetFieldValue(lngActUserID,
                                                TmpToggleSwitch.UC_IsOn.ToString,
                                                lngActClientID,
                                                lngActDBObjectID,
                                                "",
                                                "ValtaRel_Settings",
                                                "ToggleSwitch",
                                               TmpToggleSwitch.UC_Title & "|" & TmpToggleSwitch.UC_SubTitle,
                                               connSettings)
                    End If
                End If
            Next
        End Using
        'Panel deaktivieren
        SwitchLockScreen("", NavigationService.Source.ToString)
    End Sub
#End Region

End Class
