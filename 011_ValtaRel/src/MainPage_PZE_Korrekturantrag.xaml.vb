' Shows the stored time-correction requests from table tblPZEKorrektur as a list on a WPF page. On
' initialization the page registers itself through SubPageLoadStartParameter, hides the top grid
' row in single mode and then calls LoadElements. LoadElements reads every row and builds a
' UC_ElementAssigned for each one. Each element shows the changing user, a coloured badge with the
' old code, the old and new time, and a drop-down of actions. The other handlers pass work on to
' shared helpers for cancelling, tab colouring and a loading overlay.
Imports System.ComponentModel

Public Class MainPage_PZE_Korrekturantrag

    Dim ByteStatus As Byte = 0
    Dim TxtSearch As TextBox
    Dim TimerSearchFlexiFields As New System.Windows.Threading.DispatcherTimer
    Public boolRefreshUsersDeleted As Boolean = False
    Public boolRefreshUsers As Boolean = False
    Public boolRefreshGroups As Boolean = False
    ''' <summary>
    ''' Passed as the page's object number to SubPageLoadStartParameter during initialization, so
    ''' changing it changes what that call is given.
    ''' </summary>
    Dim lngDBObjectID As Long = 154
    Private Sub Page_Initialized(sender As Object, e As EventArgs)

        'Buchung von Page
        SubPageLoadStartParameter(Me, lngDBObjectID, TeBloTitle, "PZE-Korrekturanträge", True)

        ' Setting the first row to zero pixels hides its content in single mode while the grid
        ' keeps its row layout.
        If BoolSingleMode = True Then
            Me.RD_0.Height = New GridLength(0, GridUnitType.Pixel)
        End If

        LoadElements()

    End Sub


    Private Sub LoadElements()

        ' Clearing the panel first means a reload replaces the list instead of appending to it,
        ' and the search box text is reset along with it.
        SP_Elements.Children.Clear()
        ' Uses late binding on the first child of the search control's content, so that child must
        ' expose a Text property at runtime.
        UC_Search.Content.children(0).text = ""

        strSQL = "SELECT * FROM tblPZEKorrektur"

        ' The nested Using blocks dispose the reader, the command and the connection in reverse
        ' order, even when reading throws.
        Using SQLConn = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using SQLcmd As New SqlClient.SqlCommand(strSQL, SQLConn)

                Using sqlreader As SqlClient.SqlDataReader = SQLcmd.ExecuteReader
                    While sqlreader.Read

                        ' Columns are read by name and converted implicitly to Date or String.
                        Dim dtmDefDate As Date = sqlreader.Item("ChangeTime")

                        Dim strChangeUser As String = sqlreader.Item("ChangeUser")
                        Dim strOldKennung As String = sqlreader.Item("OldKennung")
                        Dim dtmOldDate As Date = sqlreader.Item("OldDateTime")
                        Dim dtmNewDate As Date = sqlreader.Item("NewDateTime")


                        Dim UC_Element As New UC_ElementAssigned With {.UC_Title = strChangeUser, .UC_IsBorderVisibility = Visibility.Collapsed, .Margin = New Thickness(5, 2.5, 5, 2.5), .UC_IsEditDDBVisibility = Visibility.Visible, .UC_DDBEditText = "Bearbeiten"}
                        UC_Element.UC_ShowMouseOverEffect = True
                        UC_Element.UC_SubBorderRightWidth = 50
                        UC_Element.UC_SubBorderRightText = strOldKennung
                        UC_Element.UC_SubBorderRightVisible = Visibility.Visible
                        UC_Element.UC_IsCheckBoxVisibility = Visibility.Visible
                        UC_Element.UC_IsChecked = False

                        Dim DDB As MahApps.Metro.Controls.DropDownButton = UC_Element.ObjDDB

                        ' Only the codes "K" and "G" get badge colours, and any other code keeps
                        ' the control's defaults. The "K" background comes from a page resource,
                        ' while the other colours come from clsThememanager.
                        Select Case strOldKennung
                            Case "K"
                                UC_Element.UC_SubBorderRightBackcolor = Me.FindResource("Default_Green_Light1")
                                UC_Element.UC_SubBorderRightForeground = clsThememanager.Default_Green
                            Case "G"
                                UC_Element.UC_SubBorderRightBackcolor = clsThememanager.Default_Red_Light1
                                UC_Element.UC_SubBorderRightForeground = clsThememanager.Default_Red
                        End Select

                        ' The text uses the current culture's short date followed by the short
                        ' time. The old value is struck through and shown left of the arrow, with
                        ' the new value on its right.
                        Dim RTB_OldDate As New TextBlock With {.Text = dtmOldDate.ToShortDateString & " " & dtmOldDate.ToShortTimeString, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray_Subtitle, .TextDecorations = TextDecorations.Strikethrough}
                        Dim RTB_NewDate As New TextBlock With {.Text = dtmNewDate.ToShortDateString & " " & dtmNewDate.ToShortTimeString, .FontSize = 11, .FontWeight = FontWeights.SemiBold, .Foreground = clsThememanager.Default_SlateGray_Subtitle}

                        Dim ArrowRight As New Image With {.Height = 12, .Width = 12, .Margin = New Thickness(5, 0, 5, 0), .Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/arrow_right_yellow_24px.png"))}

                        ' The negative top margin pulls the date row up 5 units towards the title.
                        Dim StPa_Date As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(5, -5, 0, 5)}
                        StPa_Date.Children.Add(RTB_OldDate)
                        StPa_Date.Children.Add(ArrowRight)
                        StPa_Date.Children.Add(RTB_NewDate)
                        UC_Element.GrObjects.Children.Add(StPa_Date)

                        ' These items only get headers and templates here, and no click handlers
                        ' are attached.
                        Dim Item1 As New MenuItem With {.Header = "Als Ok erklären", .Template = Me.FindResource("Template_DDBMenuItem")}
                        Dim Item2 As New MenuItem With {.Header = "Zeit editieren", .Template = Me.FindResource("Template_DDBMenuItem_Edit")}
                        Dim Item3 As New MenuItem With {.Header = "Löschen", .Template = Me.FindResource("Template_DDBMenuItem_Delete")}

                        DDB.Items.Add(Item1)
                        DDB.Items.Add(Item2)
                        DDB.Items.Add(Item3)

                        Dim lstGroups As New List(Of String)

                        SP_Elements.Children.Add(UC_Element)
                    End While
                End Using
            End Using
        End Using

        ' The element count decides whether the no-data control or the list is visible.
        If SP_Elements.Children.Count = 0 Then
            UC_NoData.Visibility = Visibility.Visible
        Else
            UC_NoData.Visibility = Visibility.Collapsed

        End If

        ' The count equals the number of rows read, because each row adds exactly one element.
        TeBloAnzahl.Text = "Anzahl: " & SP_Elements.Children.Count


    End Sub

    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        ' Passes the current module, the page's navigation source URI and False to the shared
        ' lock-screen helper.
        SwitchLockScreen(strActModul, Me.NavigationService.Source.ToString, False)
    End Sub

    ''' <summary>
    ''' Forwards the event unchanged to the shared SetMTCForecolor helper.
    ''' </summary>
    Private Sub MTC_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        SetMTCForecolor(sender, e)
    End Sub

    ''' <summary>
    ''' When showing, the overlay is made visible and the thread's pending Windows messages are
    ''' pumped four times, with a 5 ms sleep before each pass (about 20 ms in all). Hiding only
    ''' collapses the overlay.
    ''' </summary>
    Private Sub SetLoading(Show As Boolean)

        If Show = True Then
            brdLoading.Visibility = Visibility.Visible
            For i As Integer = 0 To 3
                Threading.Thread.Sleep(5)
                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            brdLoading.Visibility = Visibility.Collapsed
        End If

    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)

    End Sub

End Class
