' Dialog for adding, deleting, renaming and recolouring the tags held in clsTags. DisplayTags
' rebuilds the list box from clsTags and stores each tag's key in the TextBlock's Tag. Every edit
' writes to clsTags and then redraws. listIndex remembers the last selected row, so edits made on
' Enter or on focus loss reach the right tag. Colours are kept as the strings produced by
' Color.ToString.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class winTagDefinitons
    ''' <summary>
    ''' Set only while a row is selected and kept after the selection clears, so ModifyTag and
    ''' colPick_LostFocus act on the last selected row.
    ''' </summary>
    Private listIndex As Integer
    Friend TagNames As List(Of String)

    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs) Handles btnAdd.Click
        Try
            Dim win As New winTagAdd
            win.Owner = Me
            Dim res As Boolean? = win.ShowDialog()
            If res Then
                ' New tags start white, and the list is redrawn even when the add dialog was
                ' cancelled.
                clsTags.Add(win.TagName, Colors.White.ToString)
            End If
            DisplayTags()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnDel_Click(sender As Object, e As RoutedEventArgs) Handles btnDel.Click
        Try
            ' Deletes by the key stored in the selected row's Tag; SelectionChanged disables this
            ' button whenever no row is selected.
            clsTags.Remove(CType(lstTags.SelectedItem, TextBlock).Tag)
            DisplayTags()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click
        Me.DialogResult = True
    End Sub

    Private Sub colPick_LostFocus(sender As Object, e As RoutedEventArgs) Handles colPick.LostFocus
        Try
            clsTags.Color(CType(lstTags.Items(listIndex), TextBlock).Tag) = colPick.SelectedColor.ToString()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub DisplayTags()
        Try
            lstTags.Items.Clear()
            ' Values and Keys are read at the same index, so each row pairs a display name with
            ' its key.
            For count = 0 To clsTags.Count - 1
                Dim txtBlk As New TextBlock
                txtBlk.Text = clsTags.Values(count)
                txtBlk.Tag = clsTags.Keys(count)
                lstTags.Items.Add(txtBlk)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstTags_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstTags.SelectionChanged
        Try
            btnDel.IsEnabled = lstTags.SelectedIndex >= 0
            If lstTags.SelectedIndex >= 0 Then
                ' Loads the selected tag's name and stored colour string into the editors.
                ' ColorConverter parses what Color.ToString wrote, e.g. white is stored as
                ' #FFFFFFFF.
                Dim txtBlk As TextBlock = lstTags.SelectedItem
                txtName.Text = txtBlk.Text
                txtName.IsEnabled = True
                listIndex = lstTags.SelectedIndex
                Dim clr As Color = ColorConverter.ConvertFromString(clsTags.Color(txtBlk.Tag))
                colPick.SelectedColor = clr
                colPick.IsEnabled = True
            Else
                txtName.Text = String.Empty
                txtName.IsEnabled = False
                colPick.SelectedColor = Colors.White
                colPick.IsEnabled = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ModifyTag()
        Try
            ' Writes both the name and the colour to the tag at listIndex. The redraw in
            ' DisplayTags then clears the list, which drops the selection.
            Dim txtBlk As TextBlock = lstTags.Items(listIndex)
            Dim key As Integer = txtBlk.Tag
            clsTags.Item(key) = txtName.Text
            clsTags.Color(key) = colPick.SelectedColor.ToString
            DisplayTags()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtName_KeyUp(sender As Object, e As KeyEventArgs) Handles txtName.KeyUp
        Try
            If e.Key = Key.Enter Then
                ModifyTag()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtName_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtName.LostFocus
        ModifyTag()
    End Sub

    Private Sub winTagDefinitons_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        DisplayTags()
    End Sub
End Class
