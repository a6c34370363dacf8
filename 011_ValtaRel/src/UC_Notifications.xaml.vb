' Shows one notification as a clickable card with a title, subtitle, relative age and an action
' string. Clicking the card looks up the first part of the action string by name on
' ClsDynamicFunctions and calls it through reflection, passing the second part if there is one.
' The delete routine then runs: it removes the notification's row from tblNotifications by its ID
' and takes this control out of its parent StackPanel. The delete button's handler runs the same
' routine directly, without calling any function. Hovering animates the card background between
' white and a light blue.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows.Markup
Imports MahApps.Metro.Controls.Dialogs
Imports Syncfusion.UI.Xaml.Grid
Imports System.Windows.Threading
Imports cyneren.base.SQL
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Public Class UC_Notifications
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()

        InitializeComponent()
        ' Bindings in the control's XAML resolve against this instance, so each PropertyChanged
        ' raised here refreshes the matching display.
        Me.DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub


    Private UC_NotificationsID_Value As String = String.Empty
    Public Property UC_NotificationsID As String
        Get
            Return UC_NotificationsID_Value
        End Get
        Set(value As String)
            If value <> UC_NotificationsID_Value Then
                UC_NotificationsID_Value = value
                NotifyPropertyChanged("UC_NotificationsID")
            End If
        End Set
    End Property

    Private UC_Function_Value As String = String.Empty
    Public Property UC_Function As String
        Get
            Return UC_Function_Value
        End Get
        Set(value As String)
            If value <> UC_Function_Value Then
                UC_Function_Value = value
                NotifyPropertyChanged("UC_Function")
            End If
        End Set
    End Property

    Public UC_TimeStampOriginal As String = String.Empty

    Private UC_TimeStamp_Value As String = String.Empty
    Public Property UC_TimeStamp As String
        Get
            Return UC_TimeStamp_Value
        End Get
        Set(value As String)
            ' The stored value is the formatted text such as "Vor 5 Minuten", not the raw
            ' timestamp, so an incoming value rarely matches it. Any non-empty value is formatted
            ' and notified on either branch, which lets the same timestamp be set again to refresh
            ' its relative age.
            If value <> UC_TimeStamp_Value And Len(value) > 0 Then
                UC_TimeStamp_Value = SetTimeStringToString(value)
                NotifyPropertyChanged("UC_TimeStamp")
            Else

                ' Len of Nothing is 0 in VB, so both an empty string and Nothing hide the
                ' timestamp text block and leave the stored value unchanged.
                If Len(value) = 0 Then
                    TeBloTimeStamp.Visibility = Windows.Visibility.Collapsed
                Else
                    UC_TimeStamp_Value = SetTimeStringToString(value)
                    NotifyPropertyChanged("UC_TimeStamp")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Turns a date string into a German "time ago" phrase measured from the current local time.
    ''' Text that IsDate rejects is returned unchanged.
    ''' </summary>
    Private Function SetTimeStringToString(strDateTime As String) As String
        If IsDate(strDateTime) = False Then
            Return strDateTime
        End If
        Dim strOutput As String = ""

        Dim dtStampDateTime As DateTime = CDate(strDateTime)
        Dim diffTS As TimeSpan = Now - dtStampDateTime

        ' Only the largest non-zero unit is shown, and Days, Hours, Minutes and Seconds are the
        ' components of the span, not its totals. For example, a stamp 1 day and 5 hours old gives
        ' "Vor 1 Tag", and one 90 minutes old gives "Vor 1 Stunde".
        If diffTS.Days > 0 Then
            If diffTS.Days = 1 Then
                strOutput = "Vor " & diffTS.Days & " Tag"
            Else
                strOutput = "Vor " & diffTS.Days & " Tagen"
            End If

        ElseIf diffTS.Hours > 0 Then
            If diffTS.Hours = 1 Then
                strOutput = "Vor " & diffTS.Hours & " Stunde"
            Else
                strOutput = "Vor " & diffTS.Hours & " Stunden"
            End If
        ElseIf diffTS.Minutes > 0 Then
            If diffTS.Minutes = 1 Then
                strOutput = "Vor " & diffTS.Minutes & " Minute"
            Else
                strOutput = "Vor " & diffTS.Minutes & " Minuten"
            End If
        ElseIf diffTS.Seconds > 0 Then
            If diffTS.Seconds = 1 Then
                strOutput = "Vor " & diffTS.Seconds & " Sekunde"
            Else
                strOutput = "Vor " & diffTS.Seconds & " Sekunden"
            End If
        Else
            ' Reached when the span is under one second or the stamp lies in the future, since all
            ' of its components are then zero or negative.
            strOutput = "Vor 1 Sekunde"
        End If
        Return strOutput
    End Function

    Private UC_Title_Value As String = String.Empty
    Public Property UC_Title As String
        Get
            Return UC_Title_Value
        End Get
        Set(value As String)
            If value <> UC_Title_Value Then
                UC_Title_Value = value
                NotifyPropertyChanged("UC_Title")
            End If
        End Set
    End Property

    Private UC_SubTitle_Value As String = String.Empty
    Public Property UC_SubTitle As String
        Get
            Return UC_SubTitle_Value
        End Get
        Set(value As String)
            If value <> UC_SubTitle_Value Then
                UC_SubTitle_Value = value
                NotifyPropertyChanged("UC_SubTitle")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Field initializers run before the constructor calls InitializeComponent, so this lookup
    ''' cannot use resources defined in this control's own XAML. FindResource throws if the key is
    ''' found nowhere.
    ''' </summary>
    Private UC_ElementBackground_Value As SolidColorBrush = DirectCast(FindResource("Default_Blue_Light"), SolidColorBrush)

    Public Property UC_ElementBackground As SolidColorBrush
        Get
            Return UC_ElementBackground_Value
        End Get
        Set(value As SolidColorBrush)
            If IsNothing(value) = False AndAlso value.ToString <> UC_ElementBackground_Value.ToString Then
                ' The incoming brush is rebuilt from its colour text, so the stored brush is a
                ' separate object and does not keep the caller's opacity or transforms.
                UC_ElementBackground_Value = New BrushConverter().ConvertFromString(value.ToString)
                NotifyPropertyChanged("UC_ElementBackground")
            End If
        End Set
    End Property

    Public UC_EditTag_Value As String = String.Empty

    Private Sub Border_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)

        '### Zuweisung des Funktionsnamens und falls vorhanden eines Parameters
        Dim strFunctionname As String = Split(UC_Function, "|")(0)
        ' The action string has the form "Name|Param", and any part after the second "|" is
        ' ignored. For example, "ShowItem|42" calls ShowItem("42") on a new ClsDynamicFunctions
        ' instance.
        Dim clsDynamicFunctions As New ClsDynamicFunctions
        Dim strFunctionParam As String = ""
        If Split(UC_Function, "|").Length > 1 Then
            strFunctionParam = Split(UC_Function, "|")(1)
        End If
        '#### Aufruf der Funktion
        '############################################################################################
        Dim methode As System.Reflection.MethodInfo =
            clsDynamicFunctions.GetType().GetMethod(strFunctionname)
        ' GetMethod matches a public method by exact name. If none matches, nothing is called, but
        ' the notification is still deleted and removed right after.
        If Not IsNothing(methode) Then
            If Len(strFunctionParam & "") > 0 Then
                methode.Invoke(clsDynamicFunctions, {strFunctionParam})
            Else
                methode.Invoke(clsDynamicFunctions, Nothing)
            End If
        End If
        '############################################################################################
        btnDeleteNotification_Click(sender, e)


    End Sub

    Private Sub btnDeleteNotification_Click(sender As Object, e As RoutedEventArgs)
        '#### Benachrichtigung in Datenbank abräumen
        '############################################################################################

        Dim lngNotificationsID As Long
        ' If the ID text is not a whole number, TryParse leaves the value at 0, and the DELETE
        ' statement then targets ID 0.
        Long.TryParse(UC_NotificationsID, lngNotificationsID)
        Dim strSQL As String = "DELETE FROM tblNotifications
        WHERE NotificationsID=" & lngNotificationsID & ""
        Dim ucParent As UC_Notifications
        Dim intAffectedRows As Integer

        ' The Using block disposes the connection before the control is removed from the screen,
        ' so the database row is gone first.
        Using sqlconMain As SqlConnection = cyneren.base.SQL.MakeNewSQLConnection(strActServer, strActDatabase,
                                                                                    strActSQLUser, strActSQLPassword, 5, True, True, Nothing, -1)
            intAffectedRows = cyneren.base.SQL.ExecuteSQLString_rowsAffected(strSQL, sqlconMain, 0)
        End Using

        '############################################################################################

        '### Toastelement aus Benachrichtigungenstapel entfernen!
        '############################################################################################
        '########################################################
        If sender.GetType.Name = "Border" Then
            ' The sender's type decides how far up the tree the handler walks to find this
            ' control. A Border sender is the card's direct child, while a Button sender sits
            ' three levels below it.
            ucParent = DirectCast(sender.parent, UC_Notifications)
        ElseIf sender.GetType.Name = "Button" Then
            ucParent = CType(CType(CType(sender, Object).parent, Object).parent, Object).parent
        End If
        ' The card must be hosted directly in a StackPanel; removing it there takes the
        ' notification out of the visible stack.
        DirectCast(ucParent.Parent, StackPanel).Children.Remove(ucParent)
        '########################################################
        '############################################################################################
    End Sub

    ''' <summary>
    ''' A new brush is created on each hover, so no earlier animation is still attached to it.
    ''' Because From is set explicitly, the colour restarts at white even if the leave animation had
    ''' not finished.
    ''' </summary>
    Private Sub Border_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        Dim brBorder As Border = DirectCast(sender, Border)
        Dim scbr As New SolidColorBrush

        Dim MyAnimation2 As New ColorAnimation
        MyAnimation2.Duration = New Duration(TimeSpan.FromSeconds(0.1))
        MyAnimation2.AutoReverse = False
        MyAnimation2.From = clsThememanager.Color_White
        MyAnimation2.To = clsThememanager.Color_Default_Blue_Light3
        scbr.BeginAnimation(SolidColorBrush.ColorProperty, MyAnimation2)
        brBorder.Background = scbr
    End Sub

    ''' <summary>
    ''' This mirrors the enter animation in reverse and runs slightly longer, 0.15 seconds against
    ''' 0.1, moving from the light blue back to white.
    ''' </summary>
    Private Sub Border_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        Dim brBorder As Border = DirectCast(sender, Border)
        Dim scbr As New SolidColorBrush

        Dim MyAnimation2 As New ColorAnimation
        MyAnimation2.Duration = New Duration(TimeSpan.FromSeconds(0.15))
        MyAnimation2.AutoReverse = False
        MyAnimation2.From = clsThememanager.Color_Default_Blue_Light3
        MyAnimation2.To = clsThememanager.Color_White
        scbr.BeginAnimation(SolidColorBrush.ColorProperty, MyAnimation2)
        brBorder.Background = scbr
    End Sub
End Class
