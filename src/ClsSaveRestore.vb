' Keeps the season list in an XML file and a few settings in a per-user registry key between runs.
' Load reads DataPath and TmdbPath from the key, then either creates the data folder or reads the
' XML file into the caller's dictionary. Save writes the dictionary back through WriteDictionary
' and then stores both paths. GetDictionary and WriteDictionary share DataFile, which Load and
' Save rebuild from DataPath before each use, and every public method reports its own exceptions
' through ShowError.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' Saves seasons to EpData.xml and settings to the registry. Load must run before Save, because
''' Load sets DataPath.
''' </summary>
Public Class ClsSaveRestore
    ''' <summary>
    ''' File names are appended to it directly, so it must end with a path separator, as the default
    ''' folder built in Load does.
    ''' </summary>
    Public DataPath As String
    Public TmdbPath As String
    Private DataFile As String
    ''' <summary>
    ''' Opened, or created if absent, when the object is built, and used writable by every setting
    ''' method here.
    ''' </summary>
    Private RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Jane Doe\EpisodeCheck")

    Public Sub Save(Dict As SortedDictionary(Of String, clsSeason))
        Try
            ' The data file follows DataPath, which Settings may have changed since Load.
            DataFile = DataPath & "EpData.xml"
            ' WriteDictionary catches its own errors, so the paths below are still stored when the
            ' XML write fails.
            WriteDictionary(Dict)
            RegKey.SetValue("DataPath", DataPath, RegistryValueKind.String)
            RegKey.SetValue("TmdbPath", TmdbPath, RegistryValueKind.String)
        Catch ex As Exception
            Call ShowError(ex)
        End Try
    End Sub

    Public Sub Load(dict As SortedDictionary(Of String, clsSeason))
        Try
            Dim DefFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\EpisodeCheck\"
            ' Falls back to the per-user application data folder when the key holds no DataPath
            ' value.
            DataPath = RegKey.GetValue("DataPath", DefFolder)
            TmdbPath = RegKey.GetValue("TmdbPath", String.Empty)
            DataFile = DataPath & "EpData.xml"

            ' A newly created folder has no data file yet, so the dictionary is left untouched;
            ' the same holds for an existing folder without EpData.xml.
            If Not Directory.Exists(DataPath) Then
                Directory.CreateDirectory(DataPath)
            Else
                If File.Exists(DataFile) Then
                    ' Seasons are added to the caller's dictionary, so a title already in it makes
                    ' Add throw and ends the read.
                    GetDictionary(dict)
                End If
            End If
        Catch ex As Exception
            Call ShowError(ex)
        End Try
    End Sub

    Public Sub SaveLastSeason(ByVal Name As String)
        Try
            RegKey.SetValue("LastSeason", Name)
        Catch ex As Exception
            Call ShowError(ex)
        End Try
    End Sub

    Public Function GetLastSeason() As String
        Try
            Return RegKey.GetValue("LastSeason", String.Empty)
        Catch ex As Exception
            Call ShowError(ex)
            Return String.Empty
        End Try
    End Function

    Public Sub SaveScrollInterval(ByVal Interval As Integer)
        Try
            RegKey.SetValue("ScrollInterval", Interval, RegistryValueKind.DWord)
        Catch ex As Exception
            Call ShowError(ex)
        End Try
    End Sub

    Public Function GetScrollInterval() As Integer
        Try
            ' 500 is returned both when no value is stored and when the read fails.
            Return RegKey.GetValue("ScrollInterval", 500)
        Catch ex As Exception
            Call ShowError(ex)
            Return 500
        End Try
    End Function

    ''' <summary>
    ''' Expects the layout WriteDictionary produces: Season elements with a Title attribute, an
    ''' optional LastWatched attribute, optional Tags, then Episode children. Any parse failure
    ''' copies the file to EpData.xml.bak, because Save overwrites it with the seasons read so far,
    ''' and then shows an error and keeps those seasons in Dict.
    ''' </summary>
    Private Sub GetDictionary(Dict As SortedDictionary(Of String, clsSeason))
        Try
            Dim xDoc As New XmlDocument
            xDoc.Load(DataFile)
            ' Without an EpisodeCheck root, nRoot is Nothing and the next line throws.
            Dim nRoot As XmlNode = xDoc.SelectSingleNode("EpisodeCheck")
            Dim SeasonList As XmlNodeList = nRoot.SelectNodes("Season")

            For Each nTitle As XmlNode In SeasonList
                Dim Season As New clsSeason
                Season.Title = nTitle.Attributes("Title").Value
                Dim xAttr As XmlAttribute = nTitle.Attributes("LastWatched")

                If xAttr IsNot Nothing Then
                    Season.LastWatchDate = xAttr.Value
                End If

                Dim TagRoot As XmlNode = nTitle.SelectSingleNode("Tags")

                If TagRoot IsNot Nothing Then
                    Dim TagList = TagRoot.SelectNodes("Tag")

                    For Each nTagID As XmlNode In TagList
                        Season.TagIDs.Add(CInt(nTagID.InnerText))
                    Next
                End If

                Dim Episodenodes As XmlNodeList = nTitle.SelectNodes("Episode")

                For Each nEpisode As XmlNode In Episodenodes
                    Dim Episode As New clsEpisode
                    With Episode
                        .Title = Season.Title
                        ' Title, Watched, WatchDate, Rating and Notes must all exist, or
                        ' SelectSingleNode returns Nothing and InnerText throws; the text becomes
                        ' Boolean, Date or Integer by implicit conversion, so "True" gives True
                        ' and "3" gives 3.
                        .Episode = nEpisode.SelectSingleNode("Title").InnerText
                        .Watched = nEpisode.SelectSingleNode("Watched").InnerText
                        .WatchDate = nEpisode.SelectSingleNode("WatchDate").InnerText
                        .Rating = nEpisode.SelectSingleNode("Rating").InnerText
                        .Notes = nEpisode.SelectSingleNode("Notes").InnerText
                        Dim xDisc As XmlNode = nEpisode.SelectSingleNode("Disc")

                        ' Disc may be absent, and the episode then keeps Disc 0.
                        If xDisc IsNot Nothing Then
                            .Disc = xDisc.InnerText
                        End If
                    End With

                    Season.Episodes.Add(Episode)
                Next

                ' A second season with the same title makes Add throw, leaving the seasons before
                ' it in Dict.
                Dict.Add(Season.Title, Season)
            Next
        Catch ex As Exception
            ' True lets the copy replace an older backup.
            File.Copy(DataFile, DataFile & ".bak", True)
            Call ShowError(ex)
        End Try

    End Sub

    Private Sub WriteDictionary(Dict As SortedDictionary(Of String, clsSeason))
        Try
            Dim xDoc As New XmlDocument
            Dim dec As XmlDeclaration = xDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
            ' The document has no element yet, so DocumentElement is Nothing and the declaration
            ' becomes the first child, ahead of the root appended next.
            xDoc.InsertBefore(dec, xDoc.DocumentElement)
            Dim nRoot As XmlElement = xDoc.CreateElement("EpisodeCheck")
            xDoc.AppendChild(nRoot)

            ' A SortedDictionary yields its values in key order, so seasons are written sorted by
            ' key.
            For Each Season As clsSeason In Dict.Values
                Dim nTitle As XmlElement = xDoc.CreateElement("Season")
                Dim xAttr = xDoc.CreateAttribute("Title")
                Dim zAttr = xDoc.CreateAttribute("LastWatched")
                xAttr.Value = Season.Title
                nTitle.Attributes.Append(xAttr)
                ' LastWatched is written for every season, as text converted from the Date, so
                ' GetDictionary always finds it in files written here.
                zAttr.Value = Season.LastWatchDate
                nTitle.Attributes.Append(zAttr)

                ' Tags is written even when the season has none and then reads back as an empty
                ' list.
                Dim nTags = xDoc.CreateElement("Tags")

                For Each TagID As Integer In Season.TagIDs
                    Dim nTagID = xDoc.CreateElement("Tag")
                    nTagID.InnerText = TagID.ToString
                    nTags.AppendChild(nTagID)
                Next

                nTitle.AppendChild(nTags)

                For Each Episode As clsEpisode In Season.Episodes
                    Dim nEpisode As XmlElement = xDoc.CreateElement("Episode")
                    Dim nEpisodeTitle As XmlElement = xDoc.CreateElement("Title")
                    nEpisodeTitle.InnerText = Episode.Episode
                    Dim nWatched As XmlElement = xDoc.CreateElement("Watched")
                    nWatched.InnerText = Episode.Watched
                    Dim nWatchDate As XmlElement = xDoc.CreateElement("WatchDate")
                    nWatchDate.InnerText = Episode.WatchDate
                    Dim nRating As XmlElement = xDoc.CreateElement("Rating")
                    nRating.InnerText = Episode.Rating
                    Dim nNotes As XmlElement = xDoc.CreateElement("Notes")
                    nNotes.InnerText = Episode.Notes
                    Dim nDisc As XmlElement = xDoc.CreateElement("Disc")
                    nDisc.InnerText = Episode.Disc.ToString

                    nEpisode.AppendChild(nEpisodeTitle)
                    nEpisode.AppendChild(nWatched)
                    nEpisode.AppendChild(nWatchDate)
                    nEpisode.AppendChild(nRating)
                    nEpisode.AppendChild(nNotes)
                    nEpisode.AppendChild(nDisc)
                    nTitle.AppendChild(nEpisode)
                Next

                nRoot.AppendChild(nTitle)
            Next

            ' Overwrites the whole file, which Save names from DataPath.
            xDoc.Save(DataFile)
        Catch ex As Exception
            Call ShowError(ex)
        End Try

    End Sub
End Class
