' Creates login accounts in tblUser from personnel master data, either for one staff number or for
' all eligible staff of the active year, and links each account back to its personnel details row.
' TransformUsersToNTUsers asks for the number and checks it. It then runs a fixed chain of SQL
' statements on one connection: insert accounts, make login names unique, fill and deduplicate
' RepPin, write logins back, grant client access and mark the new accounts. The later statements
' find new accounts only through createFrom holding the PersID and datCreate being today, so their
' order matters.
Imports ValtaRel.HtmlUtilities
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.Win32
Imports LiveCharts.Defaults
Imports LiveCharts.Wpf
Imports System.IO.Compression
Imports System.Windows
Imports System.Xml.Serialization
Imports cyneren.base
Imports DotSpatial.Topology
Imports DotSpatial.Data
Imports Esri.ArcGISRuntime.Geometry
Imports ClosedXML.Excel
Imports OsmSharp.Streams
Imports Syncfusion.Data
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports MahApps.Metro.Controls
Imports ValtaRel.clsDynamicAdminFunctions

Partial Public Class clsDynamicAdminFunctions

    ''' <summary>
    ''' The PersNr argument is overwritten by the dialog input on every path that reaches the SQL,
    ''' so a value passed by a caller is never used.
    ''' </summary>
    Public Async Sub TransformUsersToNTUsers(Optional PersNr As String = "")

        ' The default text is 0, so confirming without typing transfers all persons.
        Dim Nutzername = Await DialogManager.ShowInputAsync(Mod_Funktionen.MainWindow_Global, "Personalstammdaten in tblUser übertragen", "Tragen Sie die PersNr der Person ein, die in die tblUser übertagen werden soll." + vbNewLine +
                                                                    "Tragen Sie eine 0 ein, wenn alle Personen übertragen werden sollen.",
                                                                    New LoginDialogSettings With {.AffirmativeButtonText = "Übertragen", .NegativeButtonText = "Abbrechen",
                                                                    .AnimateHide = False, .AnimateShow = False, .DefaultText = 0, .NegativeButtonVisibility = Visibility.Visible})

        ' Cancel returns Nothing, and in VB comparing a String with = Nothing is also true for an
        ' empty string, so a cleared field aborts as well.
        If Nutzername = Nothing Then
            Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Return
        ElseIf Not IsNumeric(Nutzername) Then
            Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Abbruch", " Vorgang abgebrochen.", "Ok", "", "", "", 0)
            Return
        ElseIf CDbl(Nutzername) > 0 Then
            PersNr = Nutzername
            Dim PersName As String = ""
            ' This connection serves only the name lookup and is disposed before the confirmation
            ' dialog is shown.
            Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5L, True, True, Nothing, -1)
                PersName = cyneren.base.GetValues.GetPersName(PersNr, Mod_Funktionen.lngActYear, Mod_Funktionen.lngActClientID, SQLConn)
            End Using

            ' An empty name means no person with this number exists for the active year and
            ' client.
            If Len(PersName) = 0 Then
                Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Person nicht gefunden", "Die Person mit dieser PersNr konnte nicht gefunden werden.", "Ok", "", "", "", 0)
                Return
            End If

            If Not Await ShowMessageBox(Mod_Funktionen.CurrentWindow, PersName + " übertragen", "Soll " + PersName + " nun in die tblUser übertragen werden?", "Ja", "Nein", "", "", 0) Then Exit Sub
        Else
            ' PersNr keeps the raw text, and the check below compares it with 0 numerically, so
            ' "0" selects the all-persons statement.
            PersNr = Nutzername
        End If

        ' The statements below run one after another without an explicit transaction, so the
        ' changes of each step stay in place even if a later one throws.
        Using SQLConn = cyneren.base.SQL.MakeNewSQLConnection(Mod_Funktionen.strActServer, Mod_Funktionen.strActDatabase, Mod_Funktionen.strActSQLUser, Mod_Funktionen.strActSQLPassword, 5L, True, True, Nothing, -1)
            Dim strSQL As String
            If PersNr = 0 Then
                ' The login is the first letter of Vorname plus Name, lowercased with spaces
                ' removed: "Anna" and "Van Berg" give "avanberg". Only undeleted persons of the
                ' active year with a first name and no NTUser are taken, and only if no account
                ' already has that generated name. createFrom temporarily stores the PersID so
                ' later steps can find the person again.
                strSQL = "INSERT INTO dbo.tblUser (NTUser, LastYear, LastClientID, HideStartup, LastName, isDeleted, ChristianName, datCreate, createFrom) 
                SELECT REPLACE(LOWER(LEFT([tbl Personaldaten].Vorname, 1) + LOWER([tbl Personaldaten].Name)), ' ', ''), Year(GETDATE()), [tbl Personaldaten].ClientID, 1, [tbl Personaldaten].Name, 0, [tbl Personaldaten].Vorname, CURRENT_TIMESTAMP, [tbl Personaldaten].PersID 
                FROM dbo.tblPersonaldetails INNER JOIN dbo.[tbl Personaldaten] On [tbl Personaldaten].ClientID = tblPersonaldetails.ClientID And [tbl Personaldaten].[Pers Nr] = tblPersonaldetails.[Pers Nr] And [tbl Personaldaten].Year = tblPersonaldetails.Year LEFT JOIN dbo.tblUser On tblUser.NTUser = REPLACE(LOWER(LEFT([tbl Personaldaten].Vorname, 1) + LOWER([tbl Personaldaten].Name)), ' ', '') OR tblUser.NTUser = tblPersonaldetails.NTUser 
                WHERE tblPersonaldetails.Year = @Year AND [tbl Personaldaten].Vorname IS NOT NULL AND [tbl Personaldaten].Löschen = 0 AND tblPersonaldetails.NTUser IS NULL AND tblUser.NTUser IS NULL"
                Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                    SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = Mod_Funktionen.lngActYear
                    SQLComm.ExecuteNonQuery()
                End Using
            Else
                ' Same insert limited to one person; @PersNr is added with AddWithValue, so it is
                ' sent as the entered string.
                strSQL = "INSERT INTO dbo.tblUser (NTUser, LastYear, LastClientID, HideStartup, LastName, isDeleted, ChristianName, datCreate, createFrom) 
                SELECT REPLACE(LOWER(LEFT([tbl Personaldaten].Vorname, 1) + LOWER([tbl Personaldaten].Name)), ' ', ''), Year(GETDATE()), [tbl Personaldaten].ClientID, 1, [tbl Personaldaten].Name, 0, [tbl Personaldaten].Vorname, CURRENT_TIMESTAMP, [tbl Personaldaten].PersID 
                FROM dbo.tblPersonaldetails INNER JOIN dbo.[tbl Personaldaten] On [tbl Personaldaten].ClientID = tblPersonaldetails.ClientID And [tbl Personaldaten].[Pers Nr] = tblPersonaldetails.[Pers Nr] And [tbl Personaldaten].Year = tblPersonaldetails.Year LEFT JOIN dbo.tblUser On tblUser.NTUser = REPLACE(LOWER(LEFT([tbl Personaldaten].Vorname, 1) + LOWER([tbl Personaldaten].Name)), ' ', '') OR tblUser.NTUser = tblPersonaldetails.NTUser 
                WHERE tblPersonaldetails.Year = @Year AND [tbl Personaldaten].[Pers Nr]=@PersNr AND [tbl Personaldaten].Vorname IS NOT NULL AND [tbl Personaldaten].Löschen = 0 AND tblPersonaldetails.NTUser IS NULL AND tblUser.NTUser IS NULL"
                Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                    SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = Mod_Funktionen.lngActYear
                    SQLComm.Parameters.AddWithValue("@PersNr", PersNr)
                    SQLComm.ExecuteNonQuery()
                End Using
            End If

            ' For each login used more than once, the row with the lowest UserID keeps it and the
            ' others get a suffix from one ROW_NUMBER ordered by NTUser across all duplicates.
            ' With "amueller" for UserIDs 5 and 9 and "bschmidt" for 3 and 7, UserID 9 becomes
            ' "amueller1" and UserID 7 becomes "bschmidt2".
            strSQL = "UPDATE dbo.tblUser Set tblUser.NTUser = Prep.New_Name
            FROM dbo.tblUser INNER Join ( SELECT tblUser.UserID, tblUser.NTUser + CAST(ROW_NUMBER() OVER (ORDER BY tblUser.NTUser) AS NVARCHAR(5)) AS New_Name FROM dbo.tblUser INNER JOIN ( SELECT MIN(tblUser.UserID) As MinUser, tblUser.NTUser FROM dbo.tblUser GROUP BY tblUser.NTUser HAVING COUNT(dbo.tblUser.NTUser) > 1 ) AS FirstUser ON FirstUser.NTUser = tblUser.NTUser
            WHERE MinUser <> tblUser.UserID ) AS Prep ON Prep.UserID = tblUser.UserID"

            Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLComm.ExecuteNonQuery()
            End Using

            ' RepPin is the Pers Nr with '.', '-' and '/' removed, left-padded with zeros and cut
            ' to the last five characters. "12-3" becomes "00123", and "1234567" becomes "34567".
            strSQL = "Update tblPersonaldetails SET tblPersonaldetails.RepPin = RIGHT('00000'+REPLACE(REPLACE(REPLACE(tblPersonaldetails.[Pers Nr],'.',''),'-',''),'/',''),5)
            FROM dbo.tblPersonaldetails INNER JOIN dbo.[tbl Personaldaten] ON [tbl Personaldaten].ClientID = tblPersonaldetails.ClientID AND [tbl Personaldaten].[Pers Nr] = tblPersonaldetails.[Pers Nr] AND [tbl Personaldaten].Year = tblPersonaldetails.Year
            WHERE tblPersonaldetails.Year = @Year And tblPersonaldetails.RepPin Is Null And [tbl Personaldaten].Löschen = 0"
            Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = Mod_Funktionen.lngActYear
                SQLComm.ExecuteNonQuery()
            End Using

            ' RepPins that occur more than once in the active year keep their value only on the
            ' row with the lowest PersID. The other rows get a suffix from a ROW_NUMBER ordered by
            ' NTUser, so a second "00123" numbered first becomes "001231".
            strSQL = "UPDATE dbo.tblPersonaldetails Set tblPersonaldetails.RepPin = Prep.New_Name FROM dbo.tblPersonaldetails INNER Join dbo.[tbl Personaldaten] ON [tbl Personaldaten].ClientID = tblPersonaldetails.ClientID AND [tbl Personaldaten].[Pers Nr] = tblPersonaldetails.[Pers Nr] AND [tbl Personaldaten].Year = tblPersonaldetails.Year INNER Join ( SELECT [tbl Personaldaten].PersID, tblPersonaldetails.RepPin + CAST(ROW_NUMBER() OVER (ORDER BY tblPersonaldetails.NTUser) AS NVARCHAR(5)) AS New_Name
            FROM dbo.tblPersonaldetails INNER JOIN dbo.[tbl Personaldaten] ON [tbl Personaldaten].ClientID = tblPersonaldetails.ClientID AND [tbl Personaldaten].[Pers Nr] = tblPersonaldetails.[Pers Nr] AND [tbl Personaldaten].Year = tblPersonaldetails.Year INNER Join (SELECT MIN(dbo.[tbl Personaldaten].PersID) As MinPersID, tblPersonaldetails.RepPin 
            FROM dbo.tblPersonaldetails INNER JOIN dbo.[tbl Personaldaten] ON [tbl Personaldaten].ClientID = tblPersonaldetails.ClientID AND [tbl Personaldaten].[Pers Nr] = tblPersonaldetails.[Pers Nr] AND [tbl Personaldaten].Year = tblPersonaldetails.Year 
            WHERE tblPersonaldetails.Year = @Year 
            GROUP BY tblPersonaldetails.RepPin 
            HAVING COUNT(dbo.tblPersonaldetails.RepPin) > 1 ) AS FirstUser ON FirstUser.RepPin = tblPersonaldetails.RepPin
            WHERE MinPersID <> dbo.[tbl Personaldaten].PersID ) AS Prep ON Prep.PersID = [tbl Personaldaten].PersID"

            Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = Mod_Funktionen.lngActYear
                SQLComm.ExecuteNonQuery()
            End Using

            ' Copies each new login into the details row of the person that createFrom points to.
            ' This must run before createFrom is reset, because it is the only link between
            ' account and person.
            strSQL = "UPDATE tblPersonaldetails Set tblPersonaldetails.NTUser = tblUser.NTUser
            FROM dbo.tblUser INNER JOIN dbo.[tbl Personaldaten] ON tblUser.createFrom = [tbl Personaldaten].PersID INNER JOIN  dbo.tblPersonaldetails ON tblPersonaldetails.ClientID = [tbl Personaldaten].ClientID AND tblPersonaldetails.[Pers Nr] = [tbl Personaldaten].[Pers Nr] AND tblPersonaldetails.Year = [tbl Personaldaten].Year
            WHERE CAST(tblUser.datCreate AS DATE) = CAST(GETDATE() AS DATE) AND tblPersonaldetails.NTUser IS Null"
            Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = Mod_Funktionen.lngActYear
                SQLComm.ExecuteNonQuery()
            End Using

            ' Grants each new account, still without a password hash, access to its person's
            ' client. The join requires the details NTUser to equal the login, so it depends on
            ' the write-back above.
            strSQL = "INSERT INTO dbo.tblUserClientAccess(UserID, ClientID) SELECT tblUser.UserID, [tbl Personaldaten].ClientID
            FROM dbo.tblUser INNER JOIN dbo.[tbl Personaldaten] ON [tbl Personaldaten].PersID = tblUser.createFrom INNER JOIN dbo.tblPersonaldetails ON tblPersonaldetails.ClientID = [tbl Personaldaten].ClientID AND tblPersonaldetails.NTUser = tblUser.NTUser AND tblPersonaldetails.[Pers Nr] = [tbl Personaldaten].[Pers Nr] AND tblPersonaldetails.Year = [tbl Personaldaten].Year
            WHERE tblUser.HashPW IS NULL AND CAST(tblUser.datCreate AS DATE) = CAST(GETDATE() AS DATE)"
            Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = Mod_Funktionen.lngActYear
                SQLComm.ExecuteNonQuery()
            End Using

            ' Setting createFrom to -1 breaks the PersID link. From here on it marks accounts for
            ' the dot step, which also includes accounts marked on earlier runs.
            strSQL = "UPDATE tblUser Set tblUser.createFrom = -1
            FROM dbo.tblUser INNER JOIN dbo.[tbl Personaldaten] ON tblUser.createFrom = [tbl Personaldaten].PersID INNER JOIN  dbo.tblPersonaldetails ON tblPersonaldetails.ClientID = [tbl Personaldaten].ClientID AND tblPersonaldetails.[Pers Nr] = [tbl Personaldaten].[Pers Nr] AND tblPersonaldetails.Year = [tbl Personaldaten].Year
            WHERE CAST(tblUser.datCreate AS DATE) = CAST(GETDATE() AS DATE)"
            Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                SQLComm.Parameters.Add("@Year", SqlDbType.Int).Value = Mod_Funktionen.lngActYear
                SQLComm.ExecuteNonQuery()
            End Using

            ' Optional renaming from "amueller" to "a.mueller" for marked accounts.
            If Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Übertrag", "Soll der Vorname durch einen Punkt mit dem Nachnamen getrennt werden?", "Ja", "Nein", "", "", 0) Then

                ' The details rows are renamed first because their join matches on equal NTUser
                ' values, which would no longer match once tblUser was changed. The CHARINDEX
                ' check skips names that already contain a dot, so rerunning does not add a second
                ' one.
                strSQL = "UPDATE tblPersonaldetails SET tblPersonaldetails.NTUser = LEFT(tblPersonaldetails.NTUser,1)+'.'+ SUBSTRING(tblPersonaldetails.NTUser,2,50)
                FROM dbo.tblUser INNER JOIN dbo.tblPersonaldetails ON tblPersonaldetails.NTUser = tblUser.NTUser
                WHERE tblUser.createFrom = -1 AND CHARINDEX('.',tblPersonaldetails.NTUser,1) = 0;
                Update tblUser SET tblUser.NTUser = LEFT(tblUser.NTUser,1)+'.'+ SUBSTRING(tblUser.NTUser,2,50)
                FROM dbo.tblUser
                WHERE tblUser.createFrom = -1 AND CHARINDEX('.',tblUser.NTUser,1) = 0"
                Using SQLComm = New SqlClient.SqlCommand(strSQL, SQLConn)
                    SQLComm.ExecuteNonQuery()
                End Using
            End If
        End Using

        ' Runs only after every SQL step, including the optional renaming, has finished and the
        ' connection is closed.
        SetDefaultUserPasswords(0)

        Await ShowMessageBox(Mod_Funktionen.CurrentWindow, "Fertig", " Vorgang abgeschlossen.", "Ok", "", "", "", 0)

    End Sub

End Class
