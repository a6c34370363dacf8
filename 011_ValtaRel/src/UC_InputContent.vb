' Inhalt der Eingabe-Elemente als Eigenschaft (SubPage_Vorlage_InputWindow liest und setzt ihn so).
Partial Public Class UC_TextboxNumbers
    Public Property UC_Content As String
        Get
            Return TeBo.Text
        End Get
        Set(value As String)
            TeBo.Text = value
        End Set
    End Property
    Public ReadOnly Property UC_IsEmpty As Boolean
        Get
            ' Len returns 0 for Nothing as well as for an empty string, so a text that is not set
            ' also counts as empty.
            Return Len(TeBo.Text) = 0
        End Get
    End Property
End Class

Partial Public Class UC_Combobox
    Public Property UC_Content As String
        Get
            Return TeBo.Text
        End Get
        Set(value As String)
            TeBo.Text = value
        End Set
    End Property
End Class

Partial Public Class UC_DatePicker
    Public Property UC_Content As Object
        Get
            ' Gives back the displayed text rather than the date, so a value read here and written
            ' back goes through CDate in the setter.
            Return DatePicker.Text
        End Get
        Set(value As Object)
            ' CDate accepts a Date or date text; any other value throws instead of changing the
            ' selection.
            DatePicker.SelectedDate = CDate(value)
        End Set
    End Property
End Class
