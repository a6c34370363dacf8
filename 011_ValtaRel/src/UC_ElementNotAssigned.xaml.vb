' Backs a card-like user control whose text, spacing, colour and image come from its own
' change-notifying properties. Each setter stores the new value and raises PropertyChanged only
' when the value differs from the stored one, so bindings in the control's XAML refresh once per
' real change. Strings are compared directly, while the margin and brush are compared by their
' text form, and the brush also by opacity.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class UC_ElementNotAssigned
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()

        InitializeComponent()
        ' Bindings in the control's XAML resolve against this instance, so the PropertyChanged
        ' events raised below are what refresh the displayed values.
        Me.DataContext = Me
    End Sub

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub


    Private UC_Title_Value As String = String.Empty
    Public Property UC_Title As String
        Get
            Return UC_Title_Value
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing like an empty string, so assigning Nothing to an
            ' empty title raises no notification.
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

    Private UC_SubtitleMargin_Value As Thickness = New Thickness(15, 0, 15, 0)
    Public Property UC_SubtitleMargin As Thickness
        Get
            Return UC_SubtitleMargin_Value
        End Get
        Set(value As Thickness)
            ' Equality is judged by the text form, for example "15,0,15,0", so assigning the same
            ' four sides again raises no notification.
            If IsNothing(value) = False AndAlso value.ToString <> UC_SubtitleMargin_Value.ToString Then
                UC_SubtitleMargin_Value = value
                NotifyPropertyChanged("UC_SubtitleMargin")
            End If
        End Set
    End Property


    Private UC_Background_Value As SolidColorBrush = clsThememanager.Default_Transparent
    Public Property UC_Background As SolidColorBrush
        Get
            Return UC_Background_Value
        End Get
        Set(value As SolidColorBrush)
            ' A brush's text form holds only its colour, so opacity is compared separately; a
            ' brush with the same colour but a different opacity still counts as a change.
            If IsNothing(value) = False AndAlso (value.ToString <> UC_Background_Value.ToString OrElse value.Opacity <> UC_Background_Value.Opacity) Then

                ' This stores a copy of the given brush, so later changes
                ' to the caller's brush do not reach this card.
                UC_Background_Value = value.Clone()
                NotifyPropertyChanged("UC_Background")
            End If
        End Set
    End Property

    ' Image beside the title; empty shows none.
    Private UC_ImageSource_Value As String = String.Empty
    Public Property UC_ImageSource As String
        Get
            Return UC_ImageSource_Value
        End Get
        Set(value As String)
            If value <> UC_ImageSource_Value Then
                UC_ImageSource_Value = value
                NotifyPropertyChanged("UC_ImageSource")
            End If
        End Set
    End Property

End Class
