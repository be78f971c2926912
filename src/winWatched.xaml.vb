' Modal date dialog: the caller sets Value, shows the window and reads Value back after OK.
Imports System.Windows

Public Class winWatched
    Friend Property Value As Date
        Set(value As Date)
            ' The date picker holds the value; the property stores nothing of its own.
            dtPick.SelectedDate = value
        End Set
        Get
            Return (dtPick.SelectedDate)
        End Get
    End Property

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.DialogResult = True
    End Sub
End Class
