' A WPF user control that shows one order-reminder entry. It binds its title, subtitles, status
' text, status colour and two visibility flags to itself. When the drop-down button is clicked, it
' fills that button with the status values for the current client. Choosing one of those statuses
' asks for confirmation, writes the status to tblAuftragserinnerung and refreshes the owning page.
' Every query and page call works on the public lngActAuftragsErinnID and on shared module state
' such as lngActDBObjectID, strActModul and DicMainPages, so the owner must set the id before the
' user interacts with the control.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports cyneren.base

Public Class UC_ElementAufträge
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Each property setter calls this only when the value actually changes, so bindings refresh
    ''' only on real changes.
    ''' </summary>
    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Private UC_Title_Value As String = String.Empty
    Public Property UC_Title() As String
        Get
            Return UC_Title_Value
        End Get
        Set(ByVal value As String)
            ' VB's string = treats Nothing as equal to an empty string, so setting Nothing while
            ' the value is "" raises no notification.
            If Not value = UC_Title_Value Then
                UC_Title_Value = value
                NotifyPropertyChanged("UC_Title")
            End If
        End Set
    End Property

    Private UC_SubTitle_Value As String = String.Empty
    Public Property UC_SubTitle() As String
        Get
            Return UC_SubTitle_Value
        End Get
        Set(ByVal value As String)
            If Not value = UC_SubTitle_Value Then
                UC_SubTitle_Value = value
                NotifyPropertyChanged("UC_SubTitle")
            End If
        End Set
    End Property

    Private UC_SubTitle2_Value As String = String.Empty
    Public Property UC_SubTitle2() As String
        Get
            Return UC_SubTitle2_Value
        End Get
        Set(ByVal value As String)
            If Not value = UC_SubTitle2_Value Then
                UC_SubTitle2_Value = value
                NotifyPropertyChanged("UC_SubTitle2")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both Visibility flags start as Collapsed, so their elements stay hidden until the owner sets
    ''' them.
    ''' </summary>
    Private UC_IsLeftHinweisBorderVisibility_Value As Visibility = Visibility.Collapsed
    Public Property UC_IsLeftHinweisBorderVisibility() As Visibility
        Get
            Return UC_IsLeftHinweisBorderVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsLeftHinweisBorderVisibility_Value Then
                UC_IsLeftHinweisBorderVisibility_Value = value
                NotifyPropertyChanged("UC_IsLeftHinweisBorderVisibility")
            End If
        End Set
    End Property

    Private UC_Status_Value As String = String.Empty
    Public Property UC_Status() As String
        Get
            Return UC_Status_Value
        End Get
        Set(ByVal value As String)
            If Not value = UC_Status_Value Then
                UC_Status_Value = value
                NotifyPropertyChanged("UC_Status")
            End If
        End Set
    End Property

    Private UC_IsEditDDBVisibility_Value As Visibility = Visibility.Collapsed
    Public Property UC_IsEditDDBVisibility() As Visibility
        Get
            Return UC_IsEditDDBVisibility_Value
        End Get
        Set(ByVal value As Visibility)
            If Not value = UC_IsEditDDBVisibility_Value Then
                UC_IsEditDDBVisibility_Value = value
                NotifyPropertyChanged("UC_IsEditDDBVisibility")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resolved by a field initializer, which runs before the constructor body and
    ''' InitializeComponent. The resource key must therefore be reachable at construction, or
    ''' FindResource throws.
    ''' </summary>
    Private UC_StatusColor_Value As SolidColorBrush = Me.FindResource("Default_Blue_Light")
    Public Property UC_StatusColor() As SolidColorBrush
        Get
            Return UC_StatusColor_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            ' Nothing is ignored and keeps the previous brush.
            If IsNothing(value) Then Exit Property
            ' Brushes are compared by ToString, which for a SolidColorBrush is its colour text, so
            ' two different brush objects with the same colour count as unchanged.
            If Not value.ToString = UC_StatusColor_Value.ToString Then
                ' Stores a new brush rebuilt from the colour text. Only the colour of the passed
                ' brush is kept, and later changes to the caller's brush do not reach this
                ' control.
                UC_StatusColor_Value = New BrushConverter().ConvertFromString(value.ToString)
                NotifyPropertyChanged("UC_StatusColor")
            End If
        End Set
    End Property

    Private UC_ElementBackground_Value As SolidColorBrush = Me.FindResource("Default_Blue_Light")
    Public Property UC_ElementBackground() As SolidColorBrush
        Get
            Return UC_ElementBackground_Value
        End Get
        Set(ByVal value As SolidColorBrush)
            If IsNothing(value) Then Exit Property
            If Not value.ToString = UC_ElementBackground_Value.ToString Then
                UC_ElementBackground_Value = New BrushConverter().ConvertFromString(value.ToString)
                NotifyPropertyChanged("UC_ElementBackground")
            End If
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' The XAML bindings resolve to this control's own properties through this DataContext.
        DataContext = Me
    End Sub

    ''' <summary>
    ''' Record id used by the status update, the Kataster lookup and the page calls below.
    ''' </summary>
    Public lngActAuftragsErinnID As Long

    Private Sub MI_Delete_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Rebuilds the menu on every click, so the list reflects the database at that moment.
    ''' </summary>
    Private Sub DDB_Click(sender As Object, e As RoutedEventArgs)
        LoadAuftragsstatus()
    End Sub

    ''' <summary>
    ''' One brush is shared by enter and leave, so the leave animation takes over the same brush the
    ''' enter animation was driving.
    ''' </summary>
    Private AniBrush2 As New SolidColorBrush
    Private Sub Border_MouseEnter(sender As Object, e As MouseEventArgs)

        Dim border As Border = DirectCast(sender, Border)

        Dim animation3 As New ColorAnimation With {
            .Duration = New Duration(TimeSpan.FromSeconds(0.1)),
            .AutoReverse = False,
            .From = ConstantWhite,
            .To = UC_MouseOverColor
        }
        ' BeginAnimation replaces any running animation on ColorProperty. For example, leaving
        ' during the 0.1 s fade-in starts the 0.15 s fade-out at once from the full hover colour.
        AniBrush2.BeginAnimation(SolidColorBrush.ColorProperty, animation3)
        border.Background = AniBrush2

        Me.Cursor = Cursors.Hand

    End Sub

    Private ReadOnly ConstantWhite As Color = clsThememanager.Color_White

    Private UC_MouseOverColor As Color = clsThememanager.Color_Default_Blue_Light3
    Private Sub Border_MouseLeave(sender As Object, e As MouseEventArgs)

        Dim border As Border = DirectCast(sender, Border)

        Dim animation3 As New ColorAnimation With {
            .Duration = New Duration(TimeSpan.FromSeconds(0.15)),
            .AutoReverse = False,
            .From = UC_MouseOverColor,
            .To = ConstantWhite
        }
        AniBrush2.BeginAnimation(SolidColorBrush.ColorProperty, animation3)
        border.Background = AniBrush2

        Me.Cursor = System.Windows.Input.Cursors.Arrow


    End Sub

    Private Sub LoadAuftragsstatus()

        ' Cleared first so that repeated clicks do not pile up duplicate entries.
        DDB.Items.Clear()

        ' Soll der Task auf Storno gesetzt werden, oder auf checkt, zukunft Überfällig ....
        Dim strSQL = "SELECT tblFieldValue.FieldValue, tblFieldValue.FieldIdentity, tblFieldValue.secondFieldValue
        FROM tblFieldValue
        WHERE (((tblFieldValue.[Group])='Auftragsstatus') AND ((tblFieldValue.ClientID)=@ClientID))"

        Using MyConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

            Using mycommand As New SqlClient.SqlCommand(strSQL, MyConnection)
                ' Restricts the Auftragsstatus values to the current client.
                mycommand.Parameters.AddWithValue("@ClientID", lngActClientID)

                Using Reader = mycommand.ExecuteReader

                    Do While Reader.Read = True

                        ' Tag keeps FieldIdentity (column 1), which MenuItem_Click later writes as
                        ' the new status. FieldValue (column 0) serves as both the label and the
                        ' key for the dot colour.
                        Dim mi As New MenuItem With {
                            .Height = 35,
                              .Tag = Reader.GetValue(1)
                        }

                        Dim SP = New StackPanel With {
                            .Orientation = Orientation.Horizontal
                        }
                        ' The coloured dot gets a left margin of -25, which shifts it 25 units to
                        ' the left of the text.
                        SP.Children.Add(New UC_BorderRound With {
                            .UC_Background = cyneren.base.Colors.GetAuftragsColors(Reader.GetValue(0)),
                            .UC_BorderThickness = 0,
                            .UC_Size = 12,
                            .Margin = New Thickness(-25, 0, 0, 0)
                    })

                        SP.Children.Add(New TextBlock With {
                            .Text = Reader.GetValue(0),
                            .FontSize = 13,
                            .FontWeight = FontWeights.SemiBold,
                            .Foreground = clsThememanager.Default_SlateGray,
                            .VerticalAlignment = VerticalAlignment.Center,
                            .Margin = New Thickness(5, 0, 0, 0)
                    })
                        mi.Header = SP
                        DDB.Items.Add(mi)

                        ' Every status entry is routed to the same confirmation and update
                        ' handler.
                        AddHandler mi.Click, AddressOf MenuItem_Click

                    Loop

                End Using

            End Using

        End Using


        ' InStr returns 0 when "Kataster" is absent, so this entry appears only in such modules
        ' and only when lngActGISVersion is 2 or higher.
        If InStr(strActModul, "Kataster") > 0 AndAlso lngActGISVersion >= 2 Then

            Dim mi As New MenuItem With {
                .Header = "Zur Maßnahmenliste hinzufügen",
                .Icon = "Medien\Icons\plus_gray_32px.png",
                .Template = Me.FindResource("Template_DDBMenuItem")
            }

            DDB.Items.Add(New Separator With {
                        .Template = Application.Current.FindResource("VsMenuSep")
                      })
            DDB.Items.Add(mi)
            AddHandler mi.Click, AddressOf MIAufträge_Click
        End If

        ' The map entry and its separator are added only when lngActDBObjectID is 73.
        If lngActDBObjectID = 73 Then
            Dim mi As New MenuItem With {
                .Header = "Auftrag auf Karte anzeigen",
                .Icon = "Medien\ContextMenu\gis_32px.png",
                .Template = Me.FindResource("Template_DDBMenuItem")
            }
            DDB.Items.Add(New Separator With {
                        .Template = Application.Current.FindResource("VsMenuSep")
                      })
            DDB.Items.Add(mi)
            AddHandler mi.Click, AddressOf MIAufträge_ShowOnMap_Click
        End If

    End Sub

    Public Sub MIAufträge_Click(sender As Object, e As RoutedEventArgs)

        ' The current record id is passed, late-bound, to the page registered under the current
        ' object id.
        DicMainPages(lngActDBObjectID).addmassnahme(lngActAuftragsErinnID)

    End Sub
    Public Sub MIAufträge_ShowOnMap_Click(sender As Object, e As RoutedEventArgs)

        Try
            DicMainPages(lngActDBObjectID).JumpToTeleGPSID(lngActAuftragsErinnID)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' A double click acts only in modules whose name begins with the nine characters "Kataster-".
    ''' </summary>
    Private Sub Border_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' Schnellaufruf für Kataster
        If e.ClickCount = 2 AndAlso Left(strActModul, 9) = "Kataster-" Then

            Dim uc_flexi = DicMainPages(lngActDBObjectID).getUC_Flexi()

            Dim cb_aufträge = DirectCast(DicMainPages(lngActDBObjectID).getUCAufträge().GetCBAufträge, CheckBox)
            Dim TeleGPSID As Long
            ' The focus jump happens only when the orders checkbox is ticked, and the checkbox is
            ' cleared first.
            If cb_aufträge.IsChecked = True Then
                cb_aufträge.IsChecked = False

                Dim strSQL = "SELECT KatObjGen
                FROM vw_Aufträge_ohne_Prüftermine
                WHERE (KatObjGen IS NOT NULL) AND AuftragsErinnID=@AuftragsErinnID
                ORDER BY AuftragsErinnID DESC"
                Using MyConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True)

                    Using mycommand As New SqlClient.SqlCommand(strSQL, MyConnection)
                        mycommand.Parameters.AddWithValue("@AuftragsErinnID", lngActAuftragsErinnID)

                        Using Reader = mycommand.ExecuteReader

                            Do While Reader.Read = True
                                ' The text after the first "|" is taken as the id; for example,
                                ' "abc|1234" gives 1234. All rows share the same AuftragsErinnID,
                                ' so the last row read wins.
                                TeleGPSID = Split(Reader.GetValue(0), "|")(1)
                            Loop

                        End Using

                    End Using

                End Using

                ' TeleGPSID stays 0 when no row has a KatObjGen, and in that case the focus falls
                ' back to the order id itself.
                If TeleGPSID > 0 Then
                    uc_flexi.SetFocusonID(TeleGPSID)
                Else
                    uc_flexi.SetFocusonID(lngActAuftragsErinnID)
                End If

            End If
        End If


        ' This check sits outside the double-click test, so any mouse down on the border with
        ' object id 73 also triggers the map jump.
        If lngActDBObjectID = 73 Then
            MIAufträge_ShowOnMap_Click(Nothing, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Async Sub, so the confirmation dialog is awaited without blocking. Nothing changes if the
    ''' user declines.
    ''' </summary>
    Public Async Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)

        If Await ShowMessageBox(CurrentWindow, "Auftragsstatus ändern", "Soll der Auftragsstatus wirklich geändert werden?", "Ja", "Nein", "", "", 0) Then

            ' sender is read late-bound, and its Tag holds the FieldIdentity stored by
            ' LoadAuftragsstatus.
            Dim lngStatus As Long = sender.tag

            Using MyConnection = SQL.MakeNewSQLConnection(strActServer, strActDatabase, strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)

                ' Status tag 5 is the only case that also stamps ErledigtAm with the current time
                ' and sets Erledigt to 1. The date is wrapped in single quotes, while the numeric
                ' values are not.
                If lngStatus = 5 Then
                    Dim dicValues As New Dictionary(Of String, String)
                    dicValues.Add("Status", lngStatus)
                    dicValues.Add("ErledigtAm", "'" & Functions.FormatDateToSQLDate(Now) & "'")
                    dicValues.Add("Erledigt", "1")
                    SQL.UpdateTable("tblAuftragserinnerung", "AuftragsErinnID", lngActAuftragsErinnID, "", dicValues, MyConnection)
                Else
                    ' Any other status clears ErledigtAm and resets Erledigt to 0, which undoes an
                    ' earlier completion.
                    strSQL = "UPDATE [tblAuftragserinnerung] SET  [Status] = " & lngStatus & ", [ErledigtAm] = Null, [Erledigt] = 0 
                WHERE [tblAuftragserinnerung].[AuftragsErinnID] = " & lngActAuftragsErinnID & ""
                    SQL.ExecuteSQLString(strSQL, MyConnection, 0, Nothing)
                End If

            End Using

            ' When lngActDBObjectID is 73, the page's damage data and status drop-down are
            ' refreshed as well.
            If lngActDBObjectID = 73 Then
                DicMainPages(lngActDBObjectID).SetSchaeden()
                DicMainPages(lngActDBObjectID).SetDDBAuftragsstatus()
            End If

            ' After every confirmed change, the order list redraws the border of this record.
            DirectCast(DicMainPages(lngActDBObjectID).GetUCAufträge(), UC_Aufträge).RefreshAuftragsBorder(lngActAuftragsErinnID)

        End If

    End Sub

End Class
