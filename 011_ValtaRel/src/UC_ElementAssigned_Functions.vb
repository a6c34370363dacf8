' Builds a ranked analysis list in a WPF panel from a SQL query. Each row with a non-null title
' becomes an assigned-element control showing its count, the count's share of the total as a
' percentage, and a 360-degree gauge. Rows are added while the reader is open, but gauge maxima
' and percentages are only filled in afterward, once the total of all counts is known. An empty
' result or a failure leaves a "no data" notice instead, and the heading gets a Top suffix when
' the row count matches the requested limit.
Imports Esri.ArcGISRuntime.Geometry
Imports LiveCharts
Imports LiveCharts.Wpf
Imports LiveCharts.Definitions.Charts
Imports System.Windows
Imports System.Windows.Controls
Imports cyneren.base

Public Class UC_ElementAssigned_Functions

    ''' <summary>
    ''' strSQL must return both named columns, and the subtitle column must hold a number, since it
    ''' is summed and converted with CLng. A lngTOP of zero means no limit is shown in the heading.
    ''' </summary>
    Public Async Sub BuildAnalyse(strSQL As String, ColumnName_Title As String, ColumnName_SubTitle As String, Title As String, SP As StackPanel, TeBlo As TextBlock, lngTOP As Long)

        SP.Children.Clear()

        ' These lists are filled row by row so the second pass can set gauge ranges and percentage
        ' text after the total is known.
        Dim GAUGES As New List(Of Gauge)
        Dim TEXTBLOCKS As New List(Of TextBlock)

        Try

            Dim lng_SUM As Long
            Dim Index As Integer

            Using conSQL As SqlClient.SqlConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                Using cmdSQL As New SqlClient.SqlCommand(strSQL, conSQL)

                    Using drSQL As SqlClient.SqlDataReader = cmdSQL.ExecuteReader

                        Do While drSQL.Read

                            ' Rows without a title are skipped entirely, so their counts never
                            ' enter the total.
                            If IsDBNull(drSQL(ColumnName_Title)) Then

                                Continue Do

                            End If

                            Dim UC As New UC_ElementAssigned With {.UC_Title = ReplaceLinebreaks(drSQL(ColumnName_Title)),
                                                                   .UC_SubTitle = "Anzahl: " & drSQL(ColumnName_SubTitle),
                                                                   .Margin = New Thickness(0, 2.5, 0, 2.5),
                                                                   .UC_IsBorderVisibility = Visibility.Collapsed}

                            Dim SP_Gauge As New StackPanel With {.Orientation = Orientation.Horizontal,
                                                                 .VerticalAlignment = VerticalAlignment.Center,
                                                                 .Margin = New Thickness(0, 0, 10, 0)}

                            ' The raw count is kept in Tag because the percentage text can only be
                            ' computed after the loop.
                            Dim TXB As New TextBlock With {.Tag = drSQL(ColumnName_SubTitle),
                                                           .Foreground = clsThememanager.Default_SlateGray_Subtitle,
                                                           .FontWeight = FontWeights.SemiBold,
                                                           .FontSize = 13,
                                                           .TextAlignment = TextAlignment.Center,
                                                           .VerticalAlignment = VerticalAlignment.Center,
                                                           .Margin = New Thickness(0, 0, 15, 0)}

                            ' To starts at zero and is replaced by the grand total below, so each
                            ' gauge shows its row's share of the sum.
                            Dim CG As New Gauge With {.From = 0, .To = 0, .Value = drSQL(ColumnName_SubTitle),
                                                      .FromColor = clsThememanager.Color_Default_Red,
                                                      .ToColor = clsThememanager.Color_Default_Green,
                                                      .Uses360Mode = True,
                                                      .Foreground = clsThememanager.Default_Transparent,
                                                      .Height = 30, .Width = 30,
                                                      .Margin = New Thickness(0, 0, 0, 0)}

                            GAUGES.Add(CG)
                            TEXTBLOCKS.Add(TXB)

                            SP_Gauge.Children.Add(TXB)
                            SP_Gauge.Children.Add(CG)

                            UC.GrObjects_Right.Children.Add(SP_Gauge)
                            SP.Children.Add(UC)

                            lng_SUM += drSQL(ColumnName_SubTitle)
                            Index += 1

                            ' Index Mod 2 is nonzero for odd values, so the message pump runs
                            ' after the 1st, 3rd, 5th row and so on, letting the UI repaint during
                            ' long reads.
                            If Index Mod 2 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                        Loop

                    End Using

                End Using

            End Using

            ' Every gauge gets the same maximum, the sum of all counted rows.
            For Index = 0 To GAUGES.Count - 1
                GAUGES(Index).To = lng_SUM
            Next

            For Index = 0 To TEXTBLOCKS.Count - 1

                Dim TB As TextBlock = TEXTBLOCKS(Index)
                ' For counts 3 and 1, the total is 4, giving 3*100/4 = 75 and 1*100/4 = 25.
                Dim PER As Double = CLng(TB.Tag) * 100 / lng_SUM

                ' The value is rounded to two decimals, so a share of 2 out of 3 shows as 66.67 %.
                TB.Text = Math.Round(PER, 2, MidpointRounding.AwayFromZero) & " %"

            Next

        Catch ex As Exception
            ' Rows added before the failure are discarded so that only the notice below is shown.
            SP.Children.Clear()
            MessageBox.Show(ex.Message)
        End Try

        ' Also reached after any exception, which removes the rows already added, so the notice
        ' appears whenever no row remains.
        If SP.Children.Count = 0 Then

            SP.VerticalAlignment = VerticalAlignment.Center

            Dim UC As New UC_ElementNotAssigned With {.UC_Title = "Keine Analysedaten",
                                                      .UC_SubTitle = "Aufgrund fehlender Daten ist eine Analyse nicht möglich.",
                                                      .VerticalAlignment = VerticalAlignment.Center,
                                                      .HorizontalAlignment = HorizontalAlignment.Center}
            SP.Children.Add(UC)

        Else

            ' Rows stack from the top, while the notice is centered vertically instead.
            SP.VerticalAlignment = VerticalAlignment.Top

        End If

        If lngTOP = 0 Then

            TeBlo.Text = Title

        Else

            '_____________________________________________________________________________________________________________________________________________________________________________________________

            If SP.Children.Count = lngTOP Then
                ' The suffix appears only when the panel holds exactly lngTOP controls; with a
                ' limit of 10 and 7 rows, the plain title is used.
                TeBlo.Text = Title & " (Top " & lngTOP & ")"
            Else
                TeBlo.Text = Title
            End If

            '_____________________________________________________________________________________________________________________________________________________________________________________________

        End If

    End Sub

End Class
