' Edits two paths held by the ClsSaveRestore object passed in by the caller: a data folder and the
' location of TmdbTvShowCheck.exe. The Loaded handler copies both values into text boxes, and the
' browse buttons refill those boxes from a folder picker or a file picker. Only OK writes the
' boxes back to the object and sets DialogResult to True, so Cancel leaves the object unchanged.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports GsyDialogs
Imports Microsoft.Win32

Partial Public Class winSettings
    Private m_SaveRestore As ClsSaveRestore

    Public Sub New(ByVal SaveRestore As ClsSaveRestore)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_SaveRestore = SaveRestore

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' Both boxes are copied exactly as they stand, so typed or empty text is stored too.
        m_SaveRestore.DataPath = txtDataPath.Text
        m_SaveRestore.TmdbPath = txtTmdbPath.Text
        Me.DialogResult = True
    End Sub
    Private Sub btnDataPath_Click(sender As Object, e As RoutedEventArgs) Handles btnDataPath.Click
        Try
            Dim dialog As New FolderDialog
            dialog.InitialFolder = txtDataPath.Text
            dialog.Description = "Select data path"
            If dialog.ShowDialog Then
                txtDataPath.Text = dialog.SelectedFolder
                ' A folder chosen here gets a trailing backslash, so C:\Data is stored as
                ' C:\Data\.
                If txtDataPath.Text.EndsWith("\") = False Then txtDataPath.Text &= "\"
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            txtDataPath.Text = m_SaveRestore.DataPath
            txtTmdbPath.Text = m_SaveRestore.TmdbPath
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub btnTmdbPath_Click(sender As Object, e As RoutedEventArgs) Handles btnTmdbPath.Click
        Try

            Dim dlg As New OpenFileDialog
            dlg.Filter = "TmdbTvShowCheck|TmdbTvShowCheck.exe"
            dlg.FilterIndex = 0
            ' ShowDialog returns a nullable Boolean, and Nothing or False leaves the box as it
            ' was.
            If dlg.ShowDialog() Then
                txtTmdbPath.Text = dlg.FileName
            End If
            dlg = Nothing

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
