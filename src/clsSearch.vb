' Finds episodes whose name or notes contain a given text, ignoring case, across all seasons, and
' adds one result per match to SearchResult. SearchTitle and SearchNotes both call Search, which
' only differs in the episode field it tests.
Imports System.Collections.Generic

Public Class clsSearch
    ''' <summary>
    ''' Nothing here clears it, so each call adds its results after those of earlier calls on the
    ''' same instance.
    ''' </summary>
    Public SearchResult As New List(Of clsSearchResult)

    Public Function SearchTitle(SeasonData As SortedDictionary(Of String, clsSeason), Argument As String) As Boolean
        Return Search(SeasonData, Argument, False)
    End Function

    Public Function SearchNotes(SeasonData As SortedDictionary(Of String, clsSeason), Argument As String) As Boolean
        Return Search(SeasonData, Argument, True)
    End Function

    Private Function Search(SeasonData As SortedDictionary(Of String, clsSeason), Argument As String, SearchNotes As Boolean) As Boolean
        Dim Found As Boolean = False

        Try
            For Each Season In SeasonData.Values
                ' i is the episode's zero-based position in its season, stored as EpisodeNumber: a
                ' match on the third episode gives 2.
                For i = 0 To Season.Episodes.Count - 1
                    Dim Episode = Season.Episodes(i)
                    If SearchNotes Then
                        ' Both sides are lowered, so "pilot" matches "The Pilot"; an empty
                        ' Argument matches every episode.
                        If Episode.Notes.ToLower.Contains(Argument.ToLower) Then
                            Found = True
                            Dim Result As New clsSearchResult
                            Result.SeasonTitle = Season.Title
                            Result.EpisodeNumber = i
                            Result.EpisodeTitle = Episode.Episode
                            Result.IsWatched = Episode.Watched
                            SearchResult.Add(Result)
                        End If
                    Else
                        If Episode.Episode.ToLower.Contains(Argument.ToLower) Then
                            Found = True
                            Dim Result As New clsSearchResult
                            Result.SeasonTitle = Season.Title
                            Result.EpisodeNumber = i
                            Result.EpisodeTitle = Episode.Episode
                            Result.IsWatched = Episode.Watched
                            SearchResult.Add(Result)
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            ' The loop stops on an error, and matches found before it stay in SearchResult and in
            ' the returned flag.
            Call ShowError(ex)
        End Try

        Return Found

    End Function

End Class
