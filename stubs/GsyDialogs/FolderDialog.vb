' Stand-in for the GsyDialogs folder dialog, which no package registry serves: it hands on to the
' Windows Forms folder browser.
Imports System.Windows.Forms

Public Class FolderDialog
    Public Property InitialFolder As String
    Public Property Description As String
    Public Property SelectedFolder As String

    ''' <summary>
    ''' Returns True when the user chose a folder with OK.
    ''' </summary>
    Public Function ShowDialog() As Boolean
        Using Dialog As New FolderBrowserDialog
            Dialog.SelectedPath = InitialFolder
            Dialog.Description = Description
            If Dialog.ShowDialog() <> DialogResult.OK Then Return False
            SelectedFolder = Dialog.SelectedPath
            Return True
        End Using
    End Function
End Class
