' Builds a hidden, red, rounded border tagged "ToolTipError" for callers to use as an error
' tooltip.
Imports System.Windows
Imports System.Windows.Controls

Module Mod_UC_Funktionen


    Public Function CreateToolTipErrorBorder() As Border
        Dim ToolTipBorder As New Border
        Try
            ' The negative top margin lifts the border by the Sizes_TextMinHeight resource, and
            ' Opacity 0 keeps it invisible until shown. If building it fails, the untagged Border
            ' from the declaration is returned.
            ToolTipBorder = New Border With {.Tag = "ToolTipError",
                                            .Background = clsThememanager.Default_Red,
                                            .CornerRadius = New CornerRadius(5),
                                            .Margin = New Thickness(-50, MainWindow_Global.FindResource("Sizes_TextMinHeight") * -1, 0, 0),
                                           .Height = 20,
                                            .HorizontalAlignment = HorizontalAlignment.Right,
                                            .Opacity = 0
                                            }
        Catch ex As Exception

        End Try
        Return ToolTipBorder
    End Function


End Module
