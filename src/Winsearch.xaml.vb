' Searches the season dictionary either by notes or by titles, chosen once by the constructor
' flag, and lists each match as "season: episode". Pressing the button or Enter in the box runs a
' search, but only if the trimmed text has at least three characters. Each search uses a new
' clsSearch object. Its SearchResult collection is read only when the chosen search method returns
' True. Watched episodes are shown in grey.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class winSearch
    Private m_SearchNotes As Boolean
    Private m_SeasonData As SortedDictionary(Of String, clsSeason)

    Public Sub New(ByVal SeasonData As SortedDictionary(Of String, clsSeason), ByVal SearchNotes As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_SearchNotes = SearchNotes
        m_SeasonData = SeasonData

    End Sub

    Private Sub btnSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnSearch.Click
        Try

            ' Only the length check uses trimmed text, so " ab " is rejected while " abc " is
            ' passed on untrimmed.
            If txtSearchArg.Text.Trim.Length < 3 Then
                txtMessage.Text = "Search argument should be at least 3 characters"
            Else
                txtMessage.Text = String.Empty
                Search(txtSearchArg.Text)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub Search(ByVal Argument As String)
        Try
            Dim search As New clsSearch
            Dim item As ListBoxItem
            Dim result As Boolean
            Dim content As TextBlock

            ' The list is cleared first, so a search with no matches leaves it empty beside the
            ' message.
            lstResult.Items.Clear()

            If m_SearchNotes Then
                result = search.SearchNotes(m_SeasonData, Argument)
            Else
                result = search.SearchTitle(m_SeasonData, Argument)
            End If

            If result = True Then
                For Each searchResult As clsSearchResult In search.SearchResult
                    item = New ListBoxItem()
                    content = New TextBlock
                    content.Text = String.Format("{0}: {1}", searchResult.SeasonTitle, searchResult.EpisodeTitle)
                    If searchResult.IsWatched = True Then content.Foreground = Brushes.Gray
                    item.Content = content
                    ' Tag carries the episode number of the match for whatever reads the list
                    ' items.
                    item.Tag = searchResult.EpisodeNumber
                    lstResult.Items.Add(item)
                Next
            Else
                txtMessage.Text = "No matches found!"
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub txtSearchArg_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles txtSearchArg.PreviewKeyUp
        Try
            ' Enter calls the click handler directly with Nothing as its arguments, which the
            ' handler never reads.
            If e.Key = Key.Enter Then btnSearch_Click(btnSearch, Nothing)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub winSearch_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The window title and the label text follow the same flag that picks the search
            ' method.
            If m_SearchNotes Then
                Title = "Search Notes"
                txtSearchTitel.Text = "Search notes:"
            Else
                Title = "Search Titles"
                txtSearchTitel.Text = "Search titles:"
            End If
            txtSearchArg.Focus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
