' Builds the admin-command panel from the visible rows of tblDBAdminCommands, sorted by category,
' position and title. Each new category gets a heading, and each Button row becomes a settings
' button wired to ExecuteAdminCommand and stored in AdminCommandSearchItems with its lowercase
' title and description. Both collections are cleared first, so a repeat call rebuilds the panel
' instead of appending to it.
Imports cyneren.base
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Markup
Imports System.Data.Common

Partial Public Class MainPage_MainSettings
	Inherits System.Windows.Controls.Page
	Implements System.Windows.Markup.IComponentConnector

#Region "AdminCommands"
	Private Async Sub CreateAdminCommands()
		SP_AdminCommands.Children.Clear()
		AdminCommandSearchItems.Clear()
		Dim last As String = ""
		Dim strSQL As String = "SELECT *
        FROM tblDBAdminCommands
		WHERE Visible=1
        ORDER BY tblDBAdminCommands.Kategorie, tblDBAdminCommands.OrderPosition, tblDBAdminCommands.Title"
		Dim l_Timer As Long = 0
		Using connection As SQLiteConnection = cyneren.base.SQLite.MakeNewSQLiteConnection(strActSQLiteDatabase, "", True)
			Using command As New SQLiteCommand(strSQL, connection)
				Using dr As SQLiteDataReader = Await command.ExecuteReaderAsync()
					Do While Await dr.ReadAsync()
						' Rows are sorted by Kategorie, so a heading is added only when the
						' category changes from the previous row.
						If last <> dr("Kategorie") Then
							last = dr("Kategorie")
							Dim nText = New TextBlock With {.Text = dr("Kategorie"),
																.FontSize = 13,
																.Foreground = clsThememanager.Default_Blue,
																.FontWeight = FontWeights.SemiBold
															}
							' The first heading gets no top margin, and later headings get 15 to
							' set their group apart.
							If SP_AdminCommands.Children.Count = 0 Then
								nText.Margin = New Thickness With {.Top = 0}
							Else
								nText.Margin = New Thickness With {.Top = 15}
							End If
							SP_AdminCommands.Children.Add(nText)
						End If
						If dr("FieldTyp") = "Button" Then
							Dim myButtonColor As SolidColorBrush = Nothing
							' A missing or unparseable Color leaves myButtonColor as Nothing, so
							' the button keeps its default background.
							Try
								myButtonColor = CType(New BrushConverter().ConvertFromString(dr("Color")), SolidColorBrush)
							Catch
							End Try
							Dim nButton As Object = New UC_SettingsButton With {.UC_Title = dr("Title"),
																		.UC_SubTitle = dr("Description"),
																		.UC_ButtonMinWidth = 151,
																		.Tag = dr("DynamicFunction"),
																		.UC_Settings_Function = Nz(dr("DynamicFunction"), ""),
																		.UC_IsImageVisibility = Visibility.Visible,
																		.UC_ImageHeight = 16,
																		.UC_ImageSource = "/ValtaRel;component/Medien/Images/admin_gray_24px.png",
																		.Margin = New Thickness With {.Top = 5, .Bottom = 5}
																		}
							If Not IsNothing(myButtonColor) Then nButton.UC_ButtonBackground = myButtonColor
							' The handler goes on the third child of the control's inner panel,
							' reached through late binding because nButton is typed as Object.
							AddHandler CType(nButton.Content.child.children(2), Button).Click, AddressOf ExecuteAdminCommand

							AdminCommandSearchItems.Add(New AdminCommandSearchItem With {.Element = nButton,
																						  .SearchText = (Nz(dr("Title"), "") & " " & Nz(dr("Description"), "")).ToLower})
							SP_AdminCommands.Children.Add(nButton)
							' Only buttons are counted, so two categories holding three buttons
							' show "(3)".
							l_Timer += 1
						End If

					Loop
				End Using

			End Using
		End Using
		TeBlo_AdminBefehle.Text = "Admin-Befehle (" & l_Timer & ")"
	End Sub


#End Region

End Class
