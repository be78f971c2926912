' Reads the clipboard text and, if it holds a CastInformation XML block, parses its episode
' dividers into Episodes. GetClipboardData returns 0 for an empty clipboard and -1 for text
' without that marker. Otherwise it returns the episode count, which can also be 0. Errors open
' the error dialog instead of propagating.
Imports System.Windows
Imports System.Xml

Public Class clsClipboardData
    Public Episodes As List(Of clsEpisode)

    Public Function GetClipboardData() As Integer
        Dim res As Integer = 0
        Try

            Dim data As String = Clipboard.GetText
            If data.Length = 0 Then
                res = 0
            ElseIf Not data.Contains("<CastInformation>") Then
                res = -1
            Else
                res = ExtractDividers(data)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return (res)
    End Function

    Private Function ExtractDividers(ByVal Data As String) As Integer
        Dim EpisodeCount As Integer = 0
        Try
            ' Episodes is replaced on each parse; if parsing fails partway, the list keeps the
            ' episodes added so far and the returned count matches them.
            Episodes = New List(Of clsEpisode)
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.LoadXml(Data)
            Dim Title As String = doc.SelectSingleNode("CastInformation/Title").InnerText
            Dim dividers As XmlNodeList = doc.SelectSingleNode("CastInformation/Actors").SelectNodes("Divider")
            For Each divider As XmlNode In dividers
                ' Only Episode dividers are kept, each pairing the document-wide title with its
                ' Caption.
                If divider.Attributes("Type").Value = "Episode" Then
                    Dim clsEp As New clsEpisode
                    clsEp.Title = Title
                    clsEp.Episode = divider.Attributes("Caption").Value
                    Episodes.Add(clsEp)
                    EpisodeCount += 1
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return (EpisodeCount)
    End Function

End Class
