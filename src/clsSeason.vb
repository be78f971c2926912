' One season: title, last watched date, episodes and tag IDs.
Imports System.Collections.Generic

Public Class clsSeason
    Public Title As String
    Public LastWatchDate As Date
    Public Episodes As New List(Of clsEpisode)
    Public TagIDs As New List(Of Integer)
End Class
