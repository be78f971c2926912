''' <summary>
''' One search match: season title, episode position, name and watched state.
''' </summary>
Public Class clsSearchResult
    Public SeasonTitle As String
    Public EpisodeNumber As Integer
    Public EpisodeTitle As String
    Public IsWatched As Boolean
End Class
