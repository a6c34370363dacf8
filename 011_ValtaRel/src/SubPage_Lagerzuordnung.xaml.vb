' Builds a list of storage types for the active client, each row a checkbox with a coloured round
' marker and the type's name, and filters that list from a search box after a short delay.
' LoadZuordnung runs on Loaded and whenever the page becomes visible; each time it clears the
' panel and lstSearchBorders and rebuilds both from the database. Typing in the search box
' restarts a DispatcherTimer whose tick calls Search. Search shows or collapses each border by its
' Tag. lstSearchBorders is the state shared between building and filtering, so it must be cleared
' and filled together with SP_Settings.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports cyneren.base
Imports cyneren.base.Functions

Public Class SubPage_Lagerzuordnung
    Private UC_FlexiAct As UC_Flexi

    Private lstColSettings As New List(Of String)

    Dim TimerSearchFlexiFields As New DispatcherTimer
    Private TxtSearch As TextBox
    Private lstSearchBorders As New List(Of Border)


    Private Sub Abort(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)
    End Sub
    Private Sub Grid_Page_Loaded(sender As Object, e As RoutedEventArgs)
        ' The search box is taken as the first child of UC_Search's content. Until Loaded runs,
        ' TxtSearch is Nothing, which is why the visibility handler and Search both check it.
        TxtSearch = UC_Search.Content.children(0)
        AddHandler TxtSearch.TextChanged, AddressOf TxtSearch_TextChanged

        LoadZuordnung()
    End Sub


    Private Sub Grid_Page_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If e.NewValue = True Then
            Try

                ' The Flexi control comes from the main page registered under the active object
                ' ID. A missing key throws, and the catch below shows the message.
                UC_FlexiAct = DicMainPages(lngActDBObjectID).getUC_Flexi

                If Not IsNothing(TxtSearch) Then
                    ' Clearing the text raises TextChanged with empty text, which schedules an
                    ' immediate filter pass over the rebuilt rows.
                    TxtSearch.Text = ""
                End If


                LoadZuordnung()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End If
    End Sub

    Private Sub TxtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If Not IsNothing(TimerSearchFlexiFields) Then
            TimerSearchFlexiFields.Stop()
        End If

        ' Empty text uses a zero interval, so the rows reappear at once. Any other text waits one
        ' second, and each keystroke stops the pending timer first. For example, typing "ab"
        ' quickly makes Search run once, one second after "b".
        If Len("" & TxtSearch.Text) = 0 Then
            TimerSearchFlexiFields = New DispatcherTimer With {
                .Tag = sender,
                .Interval = New TimeSpan(0, 0, 0)
            }
        Else
            TimerSearchFlexiFields = New DispatcherTimer With {
            .Tag = sender,
            .Interval = New TimeSpan(0, 0, 1)
            }
        End If
        TimerSearchFlexiFields.Start()
        AddHandler TimerSearchFlexiFields.Tick, AddressOf SearchFields
    End Sub
    ''' <summary>
    ''' The timer is stopped so that one text change leads to one Search call rather than repeated
    ''' calls.
    ''' </summary>
    Private Sub SearchFields(sender As Object, e As EventArgs)
        If Not IsNothing(TimerSearchFlexiFields) Then
            TimerSearchFlexiFields.Stop()
        End If

        Search()
    End Sub

    Private Sub Search()

        If Not IsNothing(TxtSearch) Then

            For i As Integer = 0 To lstSearchBorders.Count - 1
                ' Both sides are lowercased, and InStr gives a 1-based position or 0 when the text
                ' is not found. For a Tag of "Kühllager" and the text "LAGER", "lager" is found at
                ' position 5, so the row stays visible. Empty search text also gives a position
                ' above 0, so every row is shown.
                If InStr(lstSearchBorders(i).Tag.ToLower, TxtSearch.Text.ToLower) > 0 Then
                    lstSearchBorders(i).Visibility = Visibility.Visible
                Else
                    lstSearchBorders(i).Visibility = Visibility.Collapsed
                End If

            Next
        End If

    End Sub

    Private Sub LoadZuordnung()

        SP_Settings.Children.Clear()
        lstSearchBorders.Clear()

        Dim sqlText As String

        ' Column 0 is the storage type's name and column 1 its colour; the loop below reads them
        ' by these positions.
        sqlText = "SELECT tblLagerart.Lagerart AS LAGER, tblLagerart.Farbe
        FROM tblLagerart
        WHERE (((tblLagerart.ClientID)=" & lngActClientID & "))"



        Using SQLConn = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            Using CMD = New SqlCommand(sqlText, SQLConn)
                Using SDA = CMD.ExecuteReader
                    While SDA.Read


                        Dim GridMain As New Grid

                        Dim ColDef1 As New ColumnDefinition With {
                        .Width = New GridLength(1, GridUnitType.Star)
                        }
                        Dim ColDef2 As New ColumnDefinition With {
                        .Width = New GridLength(1, GridUnitType.Auto)
                        }


                        GridMain.ColumnDefinitions.Add(ColDef1)
                        GridMain.ColumnDefinitions.Add(ColDef2)

                        Dim spMain As New StackPanel With {
                            .Orientation = Orientation.Horizontal
                        }


                        ' A null colour falls back to "#14A4F9" through Nz. BrushConverter raises
                        ' an exception for text it cannot parse.
                        Dim c As SolidColorBrush = New BrushConverter().ConvertFromString(Nz(SDA.GetValue(1), "#14A4F9"))
                        Dim uc_Round As New UC_BorderRound With {
                            .UC_Size = 15,
                            .UC_Background = c
                        }
                        Dim teBlo As New TextBlock With {
                            .Text = SDA.GetValue(0),
                            .Foreground = clsThememanager.Default_Black,
                            .FontWeight = FontWeights.SemiBold,
                            .Margin = New Thickness(5, 0, 0, 0),
                            .FontSize = 13,
                            .TextTrimming = TextTrimming.CharacterEllipsis
                        }

                        spMain.Children.Add(uc_Round)
                        spMain.Children.Add(teBlo)


                        ' Each row starts unchecked, because 0 converts to False. The checkbox's
                        ' content is the marker-and-name panel.
                        Dim CheckMain As New CheckBox With {
                            .IsChecked = 0,
                            .Margin = New Thickness(0, 0, 0, 0),
                            .Content = spMain,
                            .FontSize = 13,
                            .Foreground = clsThememanager.Default_SlateGray,
                            .Background = clsThememanager.Default_Red
                        }

                        ' Tag holds the name that Search matches against. FindResource throws if
                        ' the Sizes_TextMinHeight resource cannot be found.
                        Dim brdMain As New Border With {
                        .Child = GridMain,
                        .Tag = SDA.GetValue(0),
                        .BorderThickness = New Thickness(1),
                        .BorderBrush = clsThememanager.BorderLine_GrayLight,
                        .Height = CDbl(Me.FindResource("Sizes_TextMinHeight")),
                        .Padding = New Thickness(10, 0, 0, 0),
                        .CornerRadius = New CornerRadius(0, 2.5, 0, 2.5),
                        .Margin = New Thickness(2.5),
                        .Background = clsThememanager.White
                    }


                        ' The checkbox fills the star-sized column 0, while the auto-sized column
                        ' 1 is left empty.
                        CheckMain.SetValue(Grid.ColumnProperty, 0)

                        GridMain.Children.Add(CheckMain)

                        SP_Settings.Children.Add(brdMain)
                        ' The same border goes into the panel and into the search list, so Search
                        ' can toggle what is displayed.
                        lstSearchBorders.Add(brdMain)

                    End While
                End Using
            End Using
        End Using

    End Sub

    Private Sub SaveGrid(sender As Object, e As RoutedEventArgs)
        SwitchLockScreen(strActModul, NavigationService.Source.ToString, False)


    End Sub


End Class
