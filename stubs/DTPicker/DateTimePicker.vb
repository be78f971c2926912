' Stand-in for the DTPicker date and time picker, which no package registry serves: a text box
' that holds the date and time as text in the current culture.
Imports System.Windows.Controls

Public Class DateTimePicker
    Inherits TextBox

    Private m_SelectedDate As Date

    ''' <summary>
    ''' Setting it writes the date to the text. Typed text that is no date leaves it at its last value.
    ''' </summary>
    Public Property SelectedDate As Date
        Get
            Return m_SelectedDate
        End Get
        Set(value As Date)
            ' The text goes first, so that OnTextChanged's reading of it, to the second, doesn't
            ' replace the date that was set.
            Text = value.ToString
            m_SelectedDate = value
        End Set
    End Property

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        Dim Typed As Date
        If Date.TryParse(Text, Typed) Then m_SelectedDate = Typed
    End Sub
End Class
