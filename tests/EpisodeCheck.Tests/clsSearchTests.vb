Imports Xunit

Public Class clsSearchTests
    ''' <summary>
    ''' Takes the arguments as pairs of episode title and notes. Only the first episode (i = 0) is
    ''' marked watched.
    ''' </summary>
    Private Shared Function MakeSeason(Title As String, ParamArray EpisodesAndNotes As String()) As clsSeason
        Dim Season As New clsSeason With {.Title = Title}
        For i = 0 To EpisodesAndNotes.Length - 1 Step 2
            Season.Episodes.Add(New clsEpisode With {.Title = Title, .Episode = EpisodesAndNotes(i), .Notes = EpisodesAndNotes(i + 1), .Watched = (i = 0)})
        Next
        Return Season
    End Function

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the season that SearchNotes adds does not
    ''' reach the other tests.
    ''' </summary>
    Private ReadOnly Seasons As New SortedDictionary(Of String, clsSeason) From {
        {"Lost", MakeSeason("Lost", "Pilot", "crash", "Tabula Rasa", "Kate's past")},
        {"Wire", MakeSeason("Wire", "The Target", "Great PILOT episode", "The Detail", "")}}

    <Fact>
    Public Sub SearchTitle_MatchesCaseInsensitiveSubstringInEverySeason()
        Dim Search As New clsSearch

        ' "TA" matches "Tabula Rasa", "The Target" and "The Detail" whatever the case.
        ' EpisodeNumber is the zero-based index within the season, and Lost comes before Wire.
        Assert.True(Search.SearchTitle(Seasons, "TA"))
        Assert.Equal({"Lost 1 Tabula Rasa False", "Wire 0 The Target True", "Wire 1 The Detail False"},
                     Search.SearchResult.Select(Function(r) $"{r.SeasonTitle} {r.EpisodeNumber} {r.EpisodeTitle} {r.IsWatched}"))
    End Sub

    <Fact>
    Public Sub SearchNotes_MatchesNotesNotTitles()
        Dim Search As New clsSearch
        ' Imported episodes are never given notes, and this season is searched first.
        Dim Imported As New clsSeason With {.Title = "Alias"}
        ' This episode's Notes is Nothing, so the search must pass over it and go on to the other
        ' seasons.
        Imported.Episodes.Add(New clsEpisode With {.Title = "Alias", .Episode = "Pilot"})
        Seasons.Add(Imported.Title, Imported)

        ' "pilot" matches Wire's note "Great PILOT episode" but not the episodes titled Pilot, so
        ' only notes are searched.
        Assert.True(Search.SearchNotes(Seasons, "pilot"))
        Dim Result As clsSearchResult = Assert.Single(Search.SearchResult)
        Assert.Equal("Wire", Result.SeasonTitle)
        Assert.Equal(0, Result.EpisodeNumber)
        Assert.Equal("The Target", Result.EpisodeTitle)
    End Sub

    <Fact>
    Public Sub Search_WithoutMatch_ReturnsFalse()
        Dim Search As New clsSearch

        ' With no match the result is False and SearchResult is left empty.
        Assert.False(Search.SearchTitle(Seasons, "xyz"))
        Assert.Empty(Search.SearchResult)
    End Sub
End Class
