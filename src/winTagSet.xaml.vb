' Shows one checkbox per tag in clsTags, pre-checked when the season already has that tag. On OK,
' the season's TagIDs are replaced with the keys of the checked boxes. Each checkbox's Tag holds
' its tag key.
Imports System.Windows
Imports System.Windows.Controls

Public Class winTagSet
    Private Season As clsSeason

    Sub New(Season As clsSeason)
        InitializeComponent()
        Me.Season = Season
    End Sub

    Private Sub winTagSet_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Me.Title = String.Format("Set tags for {0}", Season.Title)
            For count = 0 To clsTags.Count() - 1
                Dim dyn As New CheckBox
                dyn.Content = clsTags.Values(count)
                dyn.Tag = clsTags.Keys(count)
                If Season.TagIDs.Contains(dyn.Tag) Then
                    dyn.IsChecked = True
                End If
                spTags.Children.Add(dyn)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private WithEvents dummy As CheckBox

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' Clearing first makes unchecked tags drop out, while Cancel leaves TagIDs untouched.
            Season.TagIDs.Clear()
            For count = 0 To clsTags.Count() - 1
                ' Boxes are read by position, which relies on spTags holding exactly the boxes
                ' added in Loaded, in clsTags order.
                Dim c As CheckBox = spTags.Children(count)
                Dim k As Integer = c.Tag
                If c.IsChecked Then
                    Season.TagIDs.Add(k)
                End If
            Next
            Me.DialogResult = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
