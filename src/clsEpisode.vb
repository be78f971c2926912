''' <summary>
''' One episode with its season title, watched state, date, rating, notes and disc.
''' </summary>
Public Class clsEpisode
    Public Title As String
    Public Episode As String
    Public Watched As Boolean = False
    Public WatchDate As Date
    Public Rating As Integer
    Public Notes As String = String.Empty
    Public Disc As Integer
End Class
