' Builds a read-only system information list for the settings page. LoadSystem appends label/value
' rows to the SPSystem panel in a fixed order. The values come from the runtime environment, from
' two SQL Server queries and from helpers such as GetWindowsVersion, GetProductID, GetGeräteID and
' the CPUItem collection. Each row is built in its own Try block, so a failing row shows its
' exception message in a message box and the remaining rows are still added. Two click handlers
' route the notch buttons by the sender's Name to NotchPageOut or NotchPageIn, and another
' switches the page to dark mode.
Imports ValtaRel.Base
Imports cyneren.base
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Text.RegularExpressions
Partial Public Class MainPage_MainSettings
    Inherits Page

    ''' <summary>
    ''' Only ever adds children to SPSystem and never removes any, so calling it a second time
    ''' appends a second full set of rows below the first. Rows appear in the order of the Try
    ''' blocks, and top margins of 20 plus Separator elements split them into visual groups.
    ''' </summary>
    Private Sub LoadSystem()

        Try

            ' Every row uses the same shape: a vertical outer panel holding one horizontal panel.
            ' The title TextBlock inside has a fixed width of 185, so the values of all rows start
            ' in the same column.
            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
            .Margin = New Thickness(0, 0, 15, 0)
            }
            Dim TeBloTitle As New TextBlock With {
                .Text = "Computername",
                .Width = 185,
                .FontWeight = FontWeights.SemiBold,
                .FontSize = 13,
                .Foreground = Default_Black
            }
            ' Only this first value carries a bottom margin of 15, which leaves extra space
            ' between the computer name and the rows below it.
            Dim TeBlo As New TextBlock With {
                .Text = Environment.MachineName.ToString,
                .Margin = New Thickness(0, 0, 0, 15),
                .FontSize = 13,
                .Foreground = Default_SlateGray
            }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)

        Catch ex As Exception

            ' Shows the exception message and falls through to the next block, so only this row is
            ' lost.
            MsgBox(ex.Message)

        End Try

        Try

            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
                .Margin = New Thickness(0, 0, 15, 0)
            }
            Dim TeBloTitle As New TextBlock With {
                .Text = "SQL-Server",
                .Width = 185,
                .FontWeight = FontWeights.SemiBold,
                .FontSize = 13,
                .Foreground = Default_Black
            }
            Dim TeBlo As New TextBlock With {
                .Text = strActServer,
                .Margin = New Thickness(0, 0, 0, 0),
                .FontSize = 13,
                .Foreground = Default_SlateGray
            }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        Try

            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
                .Margin = New Thickness(0, 0, 15, 0)
            }
            ' Stays empty when the query returns no row, which leaves an empty value next to the
            ' title.
            Dim SQLVersion As String = ""
            ' No Open call is made here, and ExecuteReader throws if the connection it is given is
            ' not open. Any such exception lands in this block's Catch and skips only the version
            ' row. The Using blocks dispose the reader, command and connection even when a read
            ' throws.
            Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' strSQL is a shared member that this method overwrites. The single result row has
                ' ProductVersion at ordinal 0, ProductLevel at 1, Edition at 2 and the multi-line
                ' @@VERSION text at 3.
                strSQL = "SELECT SERVERPROPERTY('ProductVersion') AS ProductVersion, SERVERPROPERTY('ProductLevel') AS ProductLevel, SERVERPROPERTY('Edition') AS Edition, @@VERSION AS FullVersion"
                Using cmd As SqlCommand = New SqlCommand(strSQL, conn)
                    Using objReaderDatabaseFiles As SqlDataReader = cmd.ExecuteReader
                        While objReaderDatabaseFiles.Read
                            Dim FullVersion As String = (objReaderDatabaseFiles("FullVersion").ToString)

                            ' Regulärer Ausdruck, um den Server-Namen zu finden
                            Dim ServerNameRegex As Regex = New Regex("Microsoft SQL Server \d{4}")
                            ' Keeps only "Microsoft SQL Server" followed by a space and four
                            ' digits from the @@VERSION text, dropping the build details and OS
                            ' lines after it. When the pattern does not match, the full text is
                            ' kept unchanged.
                            Dim ServerNameMatch As Match = ServerNameRegex.Match(FullVersion)

                            ' Überprüfen Sie, ob der Server-Name gefunden wurde
                            If ServerNameMatch.Success Then
                                ' Verwenden Sie den gefundenen Server-Namen
                                FullVersion = ServerNameMatch.Value
                            End If

                            ' Produces text in the form "<short name> | <ProductVersion>,
                            ' <ProductLevel> (<Edition>)". The values are read by ordinal, so
                            ' reordering the SELECT columns would change the output. If several
                            ' rows were read, the last one would win.
                            SQLVersion = FullVersion & " | " & objReaderDatabaseFiles.GetValue(0) & ", " & objReaderDatabaseFiles.GetValue(1) & " (" & objReaderDatabaseFiles.GetValue(2) & ")"
                        End While
                    End Using
                End Using
            End Using

            Dim TeBloTitle As New TextBlock With {
                    .Text = "SQL-Server (Version)",
                    .Width = 185,
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 13,
                    .Foreground = Default_Black
                }
            Dim TeBlo As New TextBlock With {
                .Text = SQLVersion,
                .Margin = New Thickness(0, 0, 0, 0),
                .FontSize = 13,
                .Foreground = Default_SlateGray
            }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        Try

            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
                .Margin = New Thickness(0, 0, 15, 0)
            }
            Dim TeBloTitle As New TextBlock With {
                    .Text = "Datenbank",
                    .Width = 185,
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 13,
                    .Foreground = Default_Black
                }
            Dim TeBlo As New TextBlock With {
                .Text = strActDatabase,
                .Margin = New Thickness(0, 0, 0, 0),
                .FontSize = 13,
                .Foreground = Default_SlateGray
            }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        Try

            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
                .Margin = New Thickness(0, 0, 15, 0)
            }

            ' Both strings start as Nothing. If no row has file_id 1 or 2, the value and the
            ' tooltip stay empty. Despite its name, DbSizeLogs holds a file path plus size text,
            ' and it ends up as the tooltip.
            Dim DbSizeFiles As String
            Dim DbSizeLogs As String

            Using conn As SqlConnection = MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
                ' sys.master_files reports size in 8 KB pages, so size * 8 gives kilobytes.
                ' DB_ID() restricts the rows to the connection's current database, and ORDER BY
                ' [type] lists data files before log files.
                strSQL = "SELECT name AS Name, physical_name AS FileName, size * CONVERT(float, 8) AS Size, file_id AS ID, [type] 
                FROM sys.master_files AS s 
                WHERE (database_id = DB_ID()) ORDER BY [type]"

                Using cmd As SqlCommand = New SqlCommand(strSQL, conn)
                    Using objReaderDatabaseFiles As SqlDataReader = cmd.ExecuteReader
                        While objReaderDatabaseFiles.Read
                            ' Converts kilobytes to a decimal approximation of gigabytes. For
                            ' example, 131072 pages give 1,048,576 KB, which becomes 1.048576 and
                            ' is shown by N2 as "1.05 GB" (formatted with the current culture,
                            ' e.g. "1,05").
                            Dim DbSize As Double = (CDbl(objReaderDatabaseFiles.GetValue(2)) / 1000000)
                            ' The branch is chosen by file_id (ordinal 3), not by type. file_id 1
                            ' starts the text and sets the tooltip to that file's physical path.
                            ' file_id 2 appends " / <size> GB", and files with any other id are
                            ' ignored. If the file_id 2 row were read before file_id 1, the later
                            ' row would overwrite the text. The comparison is late-bound against
                            ' the Object returned by GetValue.
                            If objReaderDatabaseFiles.GetValue(3) = 1 Then
                                DbSizeFiles = DbSize.ToString("N2") & " GB"
                                DbSizeLogs = objReaderDatabaseFiles.GetValue(1)
                            ElseIf objReaderDatabaseFiles.GetValue(3) = 2 Then
                                DbSizeFiles = DbSizeFiles & " / " & DbSize.ToString("N2") & " GB"
                                ' Replaces the tooltip instead of appending to it, so after both
                                ' rows it holds the unformatted double of file 2, " / ", and file
                                ' 2's path. File 1's path no longer appears.
                                DbSizeLogs = CStr(DbSize) & " / " & objReaderDatabaseFiles.GetValue(1)
                            End If
                        End While
                    End Using
                End Using
            End Using

            Dim TeBloTitle As New TextBlock With {
                    .Text = "Datenbankgröße (File/Log)",
                    .Width = 185,
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 13,
                    .Foreground = Default_Black
                }
            Dim TeBlo As New TextBlock With {
                .Text = DbSizeFiles,
                .ToolTip = DbSizeLogs,
                .Margin = New Thickness(0, 0, 0, 0),
                .FontSize = 13,
                .Foreground = Default_SlateGray
            }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try

            Dim SP_Item As New StackPanel
            ' The top margin of 20 opens a new visual group for the operating system rows.
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
                .Margin = New Thickness(0, 20, 15, 0)
            }
            Dim TeBloTitle As New TextBlock With {
                    .Text = "Betriebssystem",
                    .Width = 185,
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 13,
                    .Foreground = Default_Black
                }

            Dim TeBlo As New TextBlock With {
                .Text = GetValues.GetWindowsVersion(),
                .Margin = New Thickness(0, 0, 0, 0),
                .FontSize = 13,
                .Foreground = Default_SlateGray
            }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try

            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
                .Margin = New Thickness(0, 0, 15, 0)
            }
            Dim TeBloTitle As New TextBlock With {
                    .Text = "64-Bit",
                    .Width = 185,
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 13,
                    .Foreground = Default_Black
                }

            ' Starts with the green check icon from the application's resources and swaps it for
            ' the yellow warning icon only when the operating system is 32-bit. The row shows no
            ' text value, just the icon.
            Dim Img As New Image With {
                .Height = 14,
                .Width = 14,
                .Margin = New Thickness(0, 0, 0, 0),
                .Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/check_green_24px.png"))
            }

            ' Is64BitOperatingSystem reports the bitness of Windows itself, independent of whether
            ' this process runs as 32- or 64-bit.
            If Not Environment.Is64BitOperatingSystem Then
                Img.Source = New BitmapImage(New Uri("pack://application:,,,/ValtaRel;component/Medien/Icons/warning_yellow_24px.png"))
            End If

            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(Img)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try

            Dim SP_Item As New StackPanel
            ' Another top margin of 20 separates the product and device ID rows from the operating
            ' system group.
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
                .Margin = New Thickness(0, 20, 15, 0)
            }
            Dim TeBloTitle As New TextBlock With {
                    .Text = "Produkt-ID",
                    .Width = 185,
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 13,
                    .Foreground = Default_Black
                }
            Dim TeBlo As New TextBlock With {
                .Text = GetProductID(),
                .Margin = New Thickness(0, 0, 0, 0),
                .FontSize = 13,
                .Foreground = Default_SlateGray
            }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try

            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                .Orientation = Orientation.Horizontal,
                .Margin = New Thickness(0, 0, 15, 0)
            }
            Dim TeBloTitle As New TextBlock With {
                    .Text = "Geräte-ID",
                    .Width = 185,
                    .FontWeight = FontWeights.SemiBold,
                    .FontSize = 13,
                    .Foreground = Default_Black
                }
            Dim TeBlo As New TextBlock With {
                .Text = GetGeräteID(),
                .Margin = New Thickness(0, 0, 0, 0),
                .FontSize = 13,
                .Foreground = Default_SlateGray
            }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)
            ' Fully qualified because both imported namespaces, System.Windows.Controls and
            ' LiveCharts.Wpf, define a Separator type. It sits inside the same Try, so a failure
            ' in the device ID row also drops this divider.
            SPSystem.Children.Add(New LiveCharts.Wpf.Separator With {
                .Margin = New Thickness(0, 10, 0, 10)
            })

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Try
            If Err.Number = 0 Then

                ' CPUItem is enumerated late-bound, adding one "Prozessor" row per element. A
                ' machine whose collection lists several processors therefore shows several rows
                ' with the same title.
                For Each CPU As Object In CPUItem
                    Dim SP_Item As New StackPanel
                    Dim SP_ItemTitleContent As New StackPanel With {
                        .Orientation = Orientation.Horizontal,
                        .Margin = New Thickness(0, 0, 15, 0)
                    }
                    Dim TeBloTitle As New TextBlock With {
                        .Text = "Prozessor",
                        .Width = 185,
                        .FontWeight = FontWeights.SemiBold,
                        .FontSize = 13,
                        .Foreground = Default_Black
                    }
                    ' CPU.Name is resolved at run time. An element without a Name member throws,
                    ' which ends the loop; rows already added for earlier processors stay in the
                    ' panel.
                    Dim TeBlo As New TextBlock With {
                        .Text = Trim(CPU.Name),
                        .Margin = New Thickness(0, 0, 0, 0),
                        .FontSize = 13,
                        .Foreground = Default_SlateGray
                    }
                    SP_ItemTitleContent.Children.Add(TeBloTitle)
                    SP_ItemTitleContent.Children.Add(TeBlo)
                    SP_Item.Children.Add(SP_ItemTitleContent)
                    SPSystem.Children.Add(SP_Item)
                Next
            End If

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        Try
            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                    .Orientation = Orientation.Horizontal,
                    .Margin = New Thickness(0, 0, 15, 0)
                }
            Dim TeBloTitle As New TextBlock With {
                        .Text = "Logische Prozessoren",
                        .Width = 185,
                        .FontWeight = FontWeights.SemiBold,
                        .FontSize = 13,
                        .Foreground = Default_Black
                    }
            ' The Integer from ProcessorCount is converted to text implicitly. It counts logical
            ' processors, so hyper-threaded cores are counted individually.
            Dim TeBlo As New TextBlock With {
                    .Text = Environment.ProcessorCount,
                    .Margin = New Thickness(0, 0, 0, 0),
                    .FontSize = 13,
                    .Foreground = Default_SlateGray
                }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)
            SPSystem.Children.Add(New LiveCharts.Wpf.Separator With {
                .Margin = New Thickness(0, 10, 0, 10)
            })

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        Try
            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                    .Orientation = Orientation.Horizontal,
                    .Margin = New Thickness(0, 0, 15, 0)
                }
            Dim TeBloTitle As New TextBlock With {
                        .Text = "Arbeitsspeicher (Physisch)",
                        .Width = 185,
                        .FontWeight = FontWeights.SemiBold,
                        .FontSize = 13,
                        .Foreground = Default_Black
                    }
            ' Bytes are divided by 1024*1024 to get MiB and then by 1000, and CLng rounds the
            ' result. For example, 17,179,869,184 bytes give 16384 MiB, then 16.384, shown as "16
            ' GB".
            Dim TeBlo As New TextBlock With {
                    .Text = CLng(My.Computer.Info.TotalPhysicalMemory / (1024 * 1024) / 1000).ToString("N0") & " GB",
                    .Margin = New Thickness(0, 0, 0, 0),
                    .FontSize = 13,
                    .Foreground = Default_SlateGray
                }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)
        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        Try
            Dim SP_Item As New StackPanel
            Dim SP_ItemTitleContent As New StackPanel With {
                    .Orientation = Orientation.Horizontal,
                    .Margin = New Thickness(0, 0, 15, 0)
                }
            Dim TeBloTitle As New TextBlock With {
                        .Text = "Arbeitsspeicher (Virtuell)",
                        .Width = 185,
                        .FontWeight = FontWeights.SemiBold,
                        .FontSize = 13,
                        .Foreground = Default_Black
                    }
            ' Uses the same arithmetic as the physical memory row on
            ' My.Computer.Info.TotalVirtualMemory. This Try also adds the separator that closes
            ' the memory group.
            Dim TeBlo As New TextBlock With {
                    .Text = CLng(My.Computer.Info.TotalVirtualMemory / (1024 * 1024) / 1000).ToString("N0") & " GB",
                    .Margin = New Thickness(0, 0, 0, 0),
                    .FontSize = 13,
                    .Foreground = Default_SlateGray
                }
            SP_ItemTitleContent.Children.Add(TeBloTitle)
            SP_ItemTitleContent.Children.Add(TeBlo)
            SP_Item.Children.Add(SP_ItemTitleContent)
            SPSystem.Children.Add(SP_Item)
            SPSystem.Children.Add(New LiveCharts.Wpf.Separator With {
                .Margin = New Thickness(0, 10, 0, 10)
            })

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        ' Runs after all rows and outside any Try, so an exception here reaches the caller instead
        ' of a message box.
        TeBloNetworkPerformane.UC_Title = ""

    End Sub

    ''' <summary>
    ''' One handler serves both notch buttons and branches on the sender's Name, resolved
    ''' late-bound. "btnNotchOut" passes the main window's currently selected tab to NotchPageOut.
    ''' "btnNotchIn" passes the button's own Tag to NotchPageIn. Any other name does nothing.
    ''' </summary>
    Private Sub btnNotch_Click(sender As Object, e As RoutedEventArgs)

        Select Case sender.name

            Case Is = "btnNotchOut"
                NotchPageOut(MainWindow_Global.TabControl_Main.SelectedItem, Nothing)
            Case Is = "btnNotchIn"
                NotchPageIn(sender.tag, Nothing)

        End Select

    End Sub

    ''' <summary>
    ''' Ignores the sender and event arguments and only calls SetDarkMode.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        SetDarkMode()

    End Sub

End Class
