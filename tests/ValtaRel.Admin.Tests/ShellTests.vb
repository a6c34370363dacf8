' The statements of 011's shell after the licence, as the pages send them (WPF pages: their text, values as
' parameters), against the stand-in with sample rows: login (Page_Login, Mod_Startup, LogUser), main menu favourites
' (Mod_CreateMenu), portal with widgets and favourites (Page_Portal, Page_AddWidgets, MainWindow.CleanWidgets, the
' logged-in users' widgets and Page_LoggedUser), the notification centre (ModNotifications) and the error log.
Public Class ShellTests
    Implements IClassFixture(Of SqlServerFixture)

    ''' <summary>
    ''' Only the fixture's Server is read, to open the one connection the test uses.
    ''' </summary>
    Private ReadOnly Db As SqlServerFixture

    ''' <summary>
    ''' xUnit hands in the single SqlServerFixture it creates for the class through IClassFixture,
    ''' so every test of this class works against the same server and database.
    ''' </summary>
    Public Sub New(Fixture As SqlServerFixture)
        Db = Fixture
    End Sub

    <Fact>
    Public Sub Login_Menue_Portal_und_Benachrichtigungen()
        ' Every statement of the test runs on this one connection, in order. Each later step reads
        ' rows an earlier step wrote, so the steps cannot be reordered without changing the
        ' expected counts.
        Using conn = SQL.MakeNewSQLConnection(Db.Server, SqlServerFixture.Database, "sa", "", 5, True)
            SQL.ExecuteSQLString("INSERT INTO tblClient (Client, ClientDescription, [Level]) VALUES ('Muster', 'Muster GmbH', 1)", conn)
            ' Takes the first row of the unfiltered result as the client that all later rows refer
            ' to.
            Dim lngClient = CLng(Lies(conn, "SELECT ClientID FROM tblClient").Rows(0)(0))
            ' IDENTITY_INSERT is switched on only around this insert so the user gets the fixed ID
            ' 7, which later statements pass literally. It is switched off in the same batch.
            Lies(conn, "SET IDENTITY_INSERT tblUser ON; INSERT INTO tblUser (UserID, NTUser, LastClientID, ChristianName, LastName, [Timeout]) VALUES (7, 'mmuster', @p0, 'Max', 'Muster', 30); SET IDENTITY_INSERT tblUser OFF", lngClient)
            Lies(conn, "INSERT INTO tblUserClientAccess (UserID, ClientID) VALUES (7, @p0)", lngClient)
            ' Two years are inserted, so the year list below must return two rows.
            SQL.ExecuteSQLString("INSERT INTO tblYear ([Year]) VALUES (2025), (2026)", conn)

            ' Login: clients, years, the user of the client, the sign-in (Mod_Funktionen.LogUser), the timeout.
            Assert.Equal("Muster GmbH", Lies(conn, "SELECT ClientDescription FROM dbo.tblClient WHERE Level = 1").Rows(0)(0))
            ' Zeilen returns only the row count, so these asserts check how many rows each login
            ' statement finds, not their content.
            Assert.Equal(1, Zeilen(conn, "Select Client, ClientID FROM tblClient WHERE Level=1 ORDER BY Client"))
            Assert.Equal(2, Zeilen(conn, "SELECT [Year] From tblYear ORDER BY [Year] DESC"))
            Assert.Equal(1, Zeilen(conn, "SELECT UserID FROM tblUser WHERE NTUser=@p0 AND LastClientID=@p1", "mmuster", lngClient))
            ' InsertInto takes its values as ready SQL literals, which is why the strings are
            ' wrapped in single quotes here.
            SQL.InsertInto("tblLogUser", New Dictionary(Of String, String) From {{"User", "'mmuster'"}, {"eingelogged", "'" & FormatDateToSQLDateTime(Now) & "'"}}, conn)
            ' The sign-in row must yield a CurID other than 0, the value also passed as the last
            ' argument.
            Assert.NotEqual(0, SQL.GetSingleIntFromSQL("SELECT CurID FROM tblLogUser WHERE [User]='mmuster'", conn, 0))
            Assert.Equal(30, CInt(Lies(conn, "SELECT tblUser.Timeout FROM tblUser WHERE (((tblUser.UserID)=@p0))", 7).Rows(0)(0)))

            ' Main menu: a page as favourite (the server's copy of Base.db's menu is tblSQLObjectMenu).
            Lies(conn, "INSERT INTO tblSQLObjectMenu (DBObjectMenuID, DBObjectMenuParentID, DBObjectID, MenuName) VALUES (1601, 1600, 81, 'Einstellungen')")
            ' Before the favourite is written, user 7 has none for menu 1601.
            Assert.Equal(0, CInt(Lies(conn, "SELECT COUNT(*) FROM tblDBUserFavMenu WHERE UserID = @p0 AND DBObjectMenuID = @p1", 7, 1601).Rows(0)(0)))
            ' The new favourite's position is one past the user's highest. ISNULL turns the NULL
            ' maximum of a user with no favourites into 0, so the first favourite gets position 1.
            Lies(conn, "INSERT INTO tblDBUserFavMenu (UserID, DBObjectMenuID, MenuPosition)
                SELECT @p0, @p1, ISNULL(MAX(MenuPosition), 0) + 1 FROM tblDBUserFavMenu WHERE UserID = @p0", 7, 1601)

            ' Portal: first widgets of the user, their order, the favourites, the history.
            Assert.Equal(0, Zeilen(conn, "SELECT tblDBUserWidgets.DBWidgetID, PageName, DBWidgetID FROM tblDBUserWidgets WHERE (((tblDBUserWidgets.UserID)=@p0)) ORDER BY tblDBUserWidgets.MenuPosition", 7))
            ' The same rule applies in VB: with no widgets yet, lngMax is 0, so Tipps is inserted
            ' at position 1.
            Dim lngMax = CLng(Lies(conn, "SELECT ISNULL(MAX(tblDBUserWidgets.MenuPosition), 0) FROM tblDBUserWidgets WHERE tblDBUserWidgets.UserID = @p0", 7).Rows(0)(0))
            SQL.InsertInto("tblDBUserWidgets", New Dictionary(Of String, String) From {{"WidgetCaption", "'Tipps'"}, {"PageName", "'FavPage_Tipps.xaml'"},
                {"UserID", "7"}, {"MenuPosition", (lngMax + 1).ToString()}, {"DBWidgetID", "16"}}, conn)
            ' Renames every FavPage_ page to its Widget_ name, for example FavPage_Tipps.xaml
            ' becomes Widget_Tipps.xaml, which the order check below expects.
            Lies(conn, "UPDATE dbo.tblDBUserWidgets SET PageName = REPLACE(PageName, 'FavPage_', 'Widget_') WHERE PageName LIKE 'FavPage_%';")
            ' This is an upsert keyed by user and widget. Widget 19 does not exist for user 7 yet,
            ' so the ELSE branch inserts Wetter at position 2.
            Lies(conn, "IF EXISTS (SELECT 1 FROM tblDBUserWidgets WHERE UserID = @p0 AND DBWidgetID = @p1)
                BEGIN UPDATE tblDBUserWidgets SET MenuPosition = @p2, WidgetCaption = @p3, PageName = @p4 WHERE UserID = @p0 AND DBWidgetID = @p1 END
                ELSE BEGIN INSERT INTO tblDBUserWidgets (WidgetCaption, PageName, UserID, MenuPosition, DBWidgetID) VALUES (@p3, @p4, @p0, @p2, @p1) END",
                7, 19, 2, "Wetter", "Widget_Wetter.xaml")
            ' Puts Tipps (widget 16) at position 1, so ordering by MenuPosition returns Tipps
            ' before Wetter.
            Lies(conn, "UPDATE tblDBUserWidgets SET tblDBUserWidgets.MenuPosition = 1 WHERE (((tblDBUserWidgets.UserID)=@p0) AND ((tblDBUserWidgets.DBWidgetID)=@p1))", 7, 16)
            Assert.Equal({"Widget_Tipps.xaml", "Widget_Wetter.xaml"}, Lies(conn, "SELECT tblDBUserWidgets.DBWidgetID, PageName, DBWidgetID FROM tblDBUserWidgets WHERE (((tblDBUserWidgets.UserID)=@p0)) ORDER BY tblDBUserWidgets.MenuPosition", 7).AsEnumerable().Select(Function(r) CStr(r("PageName"))))
            Dim Favoriten = Lies(conn, "SELECT tblSQLObjectMenu.DBObjectID, tblDBUserFavMenu.DBUserFavMenuID
                FROM tblDBUserFavMenu INNER JOIN tblSQLObjectMenu ON tblDBUserFavMenu.DBObjectMenuID = tblSQLObjectMenu.DBObjectMenuID
                WHERE (((tblDBUserFavMenu.UserID)=@p0)) ORDER BY tblDBUserFavMenu.MenuPosition", 7)
            ' The inner join maps the favourite's menu 1601 back to its page object 81.
            Assert.Equal(81, CInt(Favoriten.Rows(0)("DBObjectID")))
            ' The UPDATE with FROM and JOIN picks the favourite by its page object 81 rather than
            ' by its menu ID.
            Lies(conn, "UPDATE tblDBUserFavMenu SET tblDBUserFavMenu.MenuPosition = 1 FROM tblDBUserFavMenu
                INNER JOIN tblSQLObjectMenu ON tblDBUserFavMenu.DBObjectMenuID = tblSQLObjectMenu.DBObjectMenuID
                WHERE tblSQLObjectMenu.DBObjectID = @p0 AND tblDBUserFavMenu.UserID = @p1", 81, 7)
            SetFieldValue(Now.ToString("dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.GetCultureInfo("de-DE")), "81", lngClient, "7", "", "ValtaRel_Verlauf", "", "", conn)
            ' The CAST of secondFieldValue to datetime makes the ORDER BY sort the history by time
            ' rather than as text. The filter finds the entry by client, group and identity 7.
            Assert.Equal(1, Zeilen(conn, "SELECT FieldIdentity, FieldValue, secondFieldValue, FieldValueID FROM tblFieldValue
                WHERE (((tblFieldValue.ClientID)=@p0) AND ((tblFieldValue.[Group])=@p1) AND ((tblFieldValue.FieldIdentity)=@p2))
                ORDER BY CAST(secondFieldValue AS datetime) DESC", lngClient, "ValtaRel_Verlauf", 7))

            ' Widgets and page of the logged-in users.
            Assert.Equal(1, Zeilen(conn, "SELECT tblLogUser.eingelogged, tblLogUser.ausgelogged, tblUser.NTUser
                FROM tblLogUser RIGHT JOIN tblUser ON tblLogUser.[User] = tblUser.NTUser
                WHERE (((tblLogUser.AuftragsUser)=0 Or (tblLogUser.AuftragsUser) Is Null) AND ((tblUser.LastClientID)=@p0))
                GROUP BY tblLogUser.eingelogged, tblLogUser.ausgelogged, tblUser.NTUser ORDER BY tblLogUser.eingelogged DESC , tblUser.NTUser", lngClient))
            ' The RIGHT JOIN keeps users without a login row. The NOT NULL test on eingelogged
            ' then keeps only users who signed in, and HAVING restricts them to those with access
            ' to the client; mmuster is the one match.
            Assert.Equal(1, Zeilen(conn, "SELECT tblUser.UserID FROM (tblLogUser RIGHT JOIN tblUser ON tblLogUser.[User] = tblUser.NTUser) INNER JOIN tblUserClientAccess ON tblUser.UserID = tblUserClientAccess.UserID
                WHERE (((tblLogUser.AuftragsUser)=0 Or (tblLogUser.AuftragsUser) Is Null) AND (Not (tblLogUser.eingelogged) Is Null))
                GROUP BY tblUser.UserID, tblUserClientAccess.ClientID HAVING (((tblUserClientAccess.ClientID)=@p0))", lngClient))
            ' The space is added only when both names are non-empty, and NULLIF turns an all-blank
            ' result into NULL. Max and Muster give "Max Muster".
            Assert.Equal("Max Muster", Lies(conn, "SELECT tblUser.UserID, tblUser.NTUser, NULLIF( LTRIM(RTRIM( COALESCE(NULLIF(tblUser.ChristianName, ''), '')
                + CASE WHEN tblUser.ChristianName <> '' AND tblUser.LastName <> '' THEN ' ' ELSE '' END + COALESCE(NULLIF(tblUser.LastName, ''), '') )), '' ) AS FullName,
                tblLogUser.eingelogged FROM tblLogUser INNER JOIN tblUser ON tblLogUser.[User] = tblUser.NTUser
                WHERE (((tblUser.isDeleted)=0) AND ((tblUser.LastClientID)=@p0)) ORDER BY NTUser", lngClient).Rows(0)("FullName"))
            ' The count of Widget_AngemeldeteBenutzerAnzahl: not another client's user, not an ended session.
            Lies(conn, "INSERT INTO tblUser (NTUser, LastClientID) VALUES ('fremd', @p1), ('ehemals', @p0);
                INSERT INTO tblLogUser ([User], eingelogged) VALUES ('fremd', GETDATE()); INSERT INTO tblLogUser ([User], eingelogged, ausgelogged) VALUES ('ehemals', GETDATE(), GETDATE())", lngClient, lngClient + 1)
            ' The widget's statement is read from its source and its @ClientID renamed to @p0 so
            ' Lies can bind the value. 'fremd' belongs to client lngClient + 1 and 'ehemals' has
            ' logged out, so only mmuster is counted.
            Assert.Equal(1, CInt(Lies(conn, Anweisung("Widget_AngemeldeteBenutzerAnzahl.xaml.vb", "SELECT COUNT(").Replace("@ClientID", "@p0"), lngClient).Rows(0)(0)))

            ' Notification centre: a message, its update by title prefix, the list, the outdated services.
            SQL.InsertInto("tblNotifications", New Dictionary(Of String, String) From {{"Title", "'Prüftermine'"}, {"SubTitle", "'3 fällig'"},
                {"Timestamp", "'" & FormatDateToSQLDateTime(Now) & "'"}, {"ImageSource", "''"}, {"DynamicFunction", "''"}, {"ClientID", lngClient}, {"UserID", "7"}}, conn)
            ' With a prefix given, the update matches a title equal to the prefix or LIKE "prefix
            ' (%)". When @@ROWCOUNT is 0 afterwards, no row matched and the insert runs.
            Dim strUpsert = "UPDATE tblNotifications SET Title=@Title, SubTitle=@SubTitle, ImageSource=@ImageSource, DynamicFunction=@DynamicFunction
                WHERE ClientID=@ClientID AND UserID=@UserID AND ((@TitlePrefix='' AND Title=@Title) OR (@TitlePrefix<>'' AND (Title=@TitlePrefix OR Title LIKE @TitlePattern)));
                IF @@ROWCOUNT = 0
                BEGIN
                    INSERT INTO tblNotifications (Title, SubTitle, [Timestamp], ImageSource, DynamicFunction, ClientID, UserID)
                    VALUES (@Title, @SubTitle, @Timestamp, @ImageSource, @DynamicFunction, @ClientID, @UserID)
                END"
            ' On the first title no matching row exists, so it is inserted. On the second, the
            ' LIKE pattern matches "Veraltete Dienste (1)", so that row is renamed to "(2)"
            ' instead of a new row being added.
            For Each strTitel In {"Veraltete Dienste (1)", "Veraltete Dienste (2)"}
                Using cmd As New SqlClient.SqlCommand(strUpsert, conn)
                    cmd.Parameters.AddWithValue("@Title", strTitel) : cmd.Parameters.AddWithValue("@TitlePrefix", "Veraltete Dienste")
                    cmd.Parameters.AddWithValue("@TitlePattern", "Veraltete Dienste (%)") : cmd.Parameters.AddWithValue("@SubTitle", "Dienst A")
                    cmd.Parameters.AddWithValue("@Timestamp", Now) : cmd.Parameters.AddWithValue("@ImageSource", "/ValtaRel;component/Medien/Icons/warning_red_24px.png")
                    cmd.Parameters.AddWithValue("@DynamicFunction", "OpenWiki_DiensteUpdate") : cmd.Parameters.AddWithValue("@ClientID", lngClient)
                    cmd.Parameters.AddWithValue("@UserID", 7)
                    cmd.ExecuteNonQuery()
                End Using
            Next
            ' Rows whose ImageSource contains "_red_" sort first, each group newest first. The
            ' services warning uses warning_red_24px.png, so it precedes Prüftermine.
            Dim Liste = Lies(conn, "SELECT * FROM tblNotifications WHERE UserID=@p0 AND ClientID=@p1
                ORDER BY CASE WHEN CHARINDEX('_red_', ISNULL(ImageSource, '')) > 0 THEN 0 ELSE 1 END, Timestamp DESC", 7, lngClient)
            Assert.Equal({"Veraltete Dienste (2)", "Prüftermine"}, Liste.AsEnumerable().Select(Function(r) CStr(r("Title"))))
            ' Looks up the first listed notification again by its NotificationsID; exactly one row
            ' must come back.
            Assert.Equal(1, Zeilen(conn, "SELECT DynamicFunction, ActionID FROM tblNotifications WHERE NotificationsID=@p0", Liste.Rows(0)("NotificationsID")))

            ' Required versions as MainWindow.CheckServices writes them, the services' reports (service_Heartbeat).
            SetFieldValue("Dienst A", "2026-01-01 00:00:00", "1000000", "", "", "Dienst_Soll_Version", "", "", conn)
            SetFieldValue("Dienst B", "2020-01-01 00:00:00", "1000000", "", "", "Dienst_Soll_Version", "", "", conn)
            ' The heartbeats carry the prefixes "Servername: " and "Install-Pfad: ". The
            ' procedure's result checked below holds srv1 and C:\Dienste\A without them.
            SetFieldValue("2025-06-01 10:00:00", "Dienst A", lngClient, "", "", "service_Heartbeat", "Servername: srv1", "Install-Pfad: C:\Dienste\A", conn)
            SetFieldValue("2025-06-01 10:00:00", "Dienst B", lngClient, "", "", "service_Heartbeat", "Servername: srv1", "Install-Pfad: C:\Dienste\B", conn)
            ' An outdated service of another client is not this client's.
            SetFieldValue("Dienst C", "2026-01-01 00:00:00", "1000000", "", "", "Dienst_Soll_Version", "", "", conn)
            SetFieldValue("2025-06-01 10:00:00", "Dienst C", lngClient + 1, "", "", "service_Heartbeat", "Servername: srv2", "Install-Pfad: C:\Dienste\C", conn)
            Dim Dienste As New DataTable
            ' The procedure call is taken from ModNotifications.vb's text, with the client bound
            ' as an Int parameter.
            Using cmd As New SqlClient.SqlCommand(Anweisung("ModNotifications.vb", "EXEC dbo.Dienste_CheckUpdate"), conn)
                cmd.Parameters.Add("@ClientID", SqlDbType.Int).Value = lngClient
                Using rd = cmd.ExecuteReader()
                    Dienste.Load(rd)
                End Using
            End Using
            ' Of the three services only Dienst A comes back. Dienst C reports for another client,
            ' and Dienst B, whose required entry carries an older date than A's, is not returned
            ' either.
            Assert.Equal({"Dienst A|srv1|C:\Dienste\A"}, Dienste.AsEnumerable().Select(Function(r) r("DienstName") & "|" & r("ServerName") & "|" & r("Installpfad")))
            ' TRY_CONVERT with style 120 reads the yyyy-mm-dd hh:mi:ss text. Both of this client's
            ' heartbeats are older than three hours (@p2 = -3), and COUNT DISTINCT counts the two
            ' services, not their rows.
            Assert.Equal(2, CInt(Lies(conn, "SELECT COUNT(DISTINCT FieldValue) FROM dbo.tblFieldValue WHERE [Group]=@p0 AND ClientID=@p1
                AND TRY_CONVERT(datetime, secondFieldValue, 120) < DATEADD(HOUR, @p2, GETDATE())", "service_Heartbeat", lngClient, -3).Rows(0)(0)))

            ' A failing start step is logged (Mod_Funktionen.WriteCynerenErrorLog).
            Using cmd As New SqlClient.SqlCommand("EXECUTE [dbo].[Write_Log] @ErrorNumber = @ErrorNumber, @UserInfo = @UserInfo, @ErrorState = @ErrorState, @ErrorInfo = @ErrorInfo, @SourceProcedure = @SourceProcedure ", conn)
                ' The check below finds the logged row by NTUser, so the value given as @UserInfo
                ' ends up in that column.
                cmd.Parameters.AddWithValue("@ErrorNumber", 0) : cmd.Parameters.AddWithValue("@UserInfo", "mmuster")
                cmd.Parameters.AddWithValue("@ErrorState", "Hintergrundroutine") : cmd.Parameters.AddWithValue("@ErrorInfo", "StartUpdate fehlgeschlagen")
                cmd.Parameters.AddWithValue("@SourceProcedure", "RunBackgroundStartupStep")
                cmd.ExecuteNonQuery()
            End Using
            ' Exactly one log row must exist for this user and source procedure.
            Assert.Equal(1, Zeilen(conn, "SELECT * FROM tblCynerenErrorLog WHERE NTUser = @p0 AND SourceProcedure = @p1", "mmuster", "RunBackgroundStartupStep"))
        End Using
    End Sub
End Class
