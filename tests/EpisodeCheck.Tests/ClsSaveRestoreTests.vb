Imports System.IO
Imports Xunit

''' <summary>
''' Each test runs with the DataPath registry value pointing at its own new temp folder, so Load and
''' Save work on an empty folder that is removed afterwards.
''' </summary>
Public Class ClsSaveRestoreTests
    Inherits DataFolderTest

    ''' <summary>
    ''' A new ClsSaveRestore reads the data back, so the assertions check what the second instance
    ''' loads and not the objects the test built.
    ''' </summary>
    Private Shared Function LoadSeasons() As SortedDictionary(Of String, clsSeason)
        Dim Seasons As New SortedDictionary(Of String, clsSeason)
        Dim SaveRestore As New ClsSaveRestore
        SaveRestore.Load(Seasons)
        Return Seasons
    End Function

    <Fact>
    Public Sub Save_ThenLoad_GivesBackEveryField()
        Dim Seasons As New SortedDictionary(Of String, clsSeason)
        Dim SaveRestore As New ClsSaveRestore
        SaveRestore.Load(Seasons)
        ' Both dates carry non-zero seconds, so the round trip must keep times to the second and
        ' not just to the minute.
        Dim Season As New clsSeason With {.Title = "Wire", .LastWatchDate = New Date(2026, 3, 5, 20, 15, 30)}
        Season.TagIDs.AddRange({2, 5})
        ' Every field is set away from its default (Watched True, Rating 7, Disc 3), so a field
        ' that was not saved or not read would fail its assertion.
        Season.Episodes.Add(New clsEpisode With {.Title = "Wire", .Episode = "Pilot", .Watched = True,
            .WatchDate = New Date(2026, 3, 4, 21, 0, 5), .Rating = 7, .Notes = "Good start", .Disc = 3})
        Seasons.Add(Season.Title, Season)
        SaveRestore.Save(Seasons)

        Dim Loaded As clsSeason = LoadSeasons()("Wire")
        Assert.Equal(Season.LastWatchDate, Loaded.LastWatchDate)
        ' The IDs are compared as a sequence, so their order {2, 5} must come back unchanged.
        Assert.Equal({2, 5}, Loaded.TagIDs)
        Dim Episode As clsEpisode = Assert.Single(Loaded.Episodes)
        Assert.Equal("Wire", Episode.Title)
        Assert.Equal("Pilot", Episode.Episode)
        Assert.True(Episode.Watched)
        Assert.Equal(New Date(2026, 3, 4, 21, 0, 5), Episode.WatchDate)
        Assert.Equal(7, Episode.Rating)
        Assert.Equal("Good start", Episode.Notes)
        Assert.Equal(3, Episode.Disc)
    End Sub

    <Fact>
    Public Sub Save_AfterDataPathChanged_WritesToTheNewFolder()
        Dim Seasons As New SortedDictionary(Of String, clsSeason)
        Dim SaveRestore As New ClsSaveRestore
        SaveRestore.Load(Seasons)
        Seasons.Add("Wire", New clsSeason With {.Title = "Wire"})
        ' The second folder is removed in Finally because Dispose deletes only DataPath.
        Dim NewPath As String = NewTempFolder()
        Try
            ' Only DataPath is changed before Save. The file must then exist in NewPath, and a
            ' fresh instance must find the season.
            SaveRestore.DataPath = NewPath
            SaveRestore.Save(Seasons)

            Assert.Equal({"Wire"}, LoadSeasons().Keys)
            Assert.True(File.Exists(NewPath & "EpData.xml"))
        Finally
            Directory.Delete(NewPath, True)
        End Try
    End Sub

    <Fact>
    Public Sub Load_EpisodeWithoutDisc_HasDiscZero()
        ' The episode has no Disc element. Its WatchDate text comes from Date.ToString in the
        ' current culture.
        File.WriteAllText(DataPath & "EpData.xml",
            "<EpisodeCheck><Season Title=""Wire""><Episode><Title>Pilot</Title><Watched>False</Watched>" &
            "<WatchDate>" & New Date(2026, 1, 2).ToString & "</WatchDate><Rating>0</Rating><Notes /></Episode></Season></EpisodeCheck>")

        Assert.Equal(0, Assert.Single(LoadSeasons()("Wire").Episodes).Disc)
    End Sub

    <Fact>
    Public Sub RegistrySettings_AreStoredAndHaveDefaults()
        Dim SaveRestore As New ClsSaveRestore
        ' At this point the key holds only DataPath, so 500 is the value given when no interval is
        ' stored.
        Assert.Equal(500, SaveRestore.GetScrollInterval)
        SaveRestore.SaveScrollInterval(750)
        SaveRestore.SaveLastSeason("Wire")

        ' A new instance must see 750 and "Wire", so both values outlast the instance that saved
        ' them.
        Dim Restored As New ClsSaveRestore
        Assert.Equal(750, Restored.GetScrollInterval)
        Assert.Equal("Wire", Restored.GetLastSeason)
    End Sub
End Class
