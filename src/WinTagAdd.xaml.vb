' Asks for one tag name, which the caller reads from TagName after the dialog closes: the typed
' text on OK, or an empty string on Cancel.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class winTagAdd
    Friend TagName As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        TagName = String.Empty
        Me.DialogResult = False
    End Sub
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        TagName = txtTagName.Text
        Me.DialogResult = True
    End Sub


    Private Sub txtTagName_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtTagName.TextChanged
        ' Whitespace-only text keeps OK disabled, but the name that OK stores is not trimmed.
        btnOK.IsEnabled = txtTagName.Text.Trim.Length > 0
    End Sub
    Private Sub winTagAdd_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtTagName.Focus()
    End Sub
End Class
