' Imports episode names from an XML collection file the user picks, filling Episodes with one
' clsEpisode per episode divider. GetXmlData shows the file dialog and passes the chosen path to
' GetEpisodes, whose count it returns.
Imports System.Xml

Public Class clsXmlData
    Public Episodes As List(Of clsEpisode)

    Public Function GetXmlData() As Integer
        Dim EpCount As Integer = 0

        Try
            ' Episodes is replaced on every call, so a cancelled dialog leaves it empty and
            ' returns 0.
            Episodes = New List(Of clsEpisode)

            Dim ofd As New Microsoft.Win32.OpenFileDialog()
            ofd.Filter = "Exported profile(s) (*.xml)|*.xml"
            ofd.FilterIndex = 0
            ofd.Title = "Open XML file exported from Profiler"

            ' ShowDialog returns a nullable Boolean, and only a confirmed choice compares equal to
            ' True.
            If ofd.ShowDialog = True Then
                EpCount = GetEpisodes(ofd.FileName)
            End If

            ofd = Nothing
        Catch ex As Exception
            Call ShowError(ex)
        End Try

        Return EpCount
    End Function

    Private Function GetEpisodes(Filename As String) As Integer
        Dim EpCount As Integer = 0

        Try
            Dim xDoc As New XmlDocument
            xDoc.Load(Filename)
            Dim nRoot As XmlNode = xDoc.SelectSingleNode("Collection")

            If nRoot Is Nothing Then
                ' -1 marks a file without a Collection root, as distinct from 0 for a file with no
                ' episodes.
                Return -1
            End If
            Dim DvdList As XmlNodeList = nRoot.SelectNodes("DVD")

            If DvdList.Count > 0 Then
                For Each nTitle As XmlNode In DvdList
                    Dim Title As String = nTitle.SelectSingleNode("Title").InnerText
                    Dim Episodenodes As XmlNodeList = nTitle.SelectNodes("Actors/Divider")

                    For Each nEpisode As XmlNode In Episodenodes
                        ' A divider without a Type attribute throws here, ending the read with the
                        ' episodes gathered so far, whose count is returned.
                        If nEpisode.Attributes("Type").Value = "Episode" Then
                            Dim Episode As New clsEpisode
                            Episode.Title = Title
                            Episode.Episode = nEpisode.Attributes("Caption").Value
                            Episodes.Add(Episode)
                            EpCount += 1
                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            Call ShowError(ex)
        End Try

        Return EpCount
    End Function

End Class
