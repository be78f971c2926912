Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' clsTags keeps Tags.json and Colors.json in the program's own folder under ApplicationData,
''' which these tests remove afterwards.
''' </summary>
Public Class clsTagsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit runs the constructor before each test and Dispose after it, so every test starts from
    ''' Load and ends with the files and registry key gone.
    ''' </summary>
    Public Sub New()
        clsTags.Load()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete and DeleteSubKeyTree with False both pass over a file or key that does not
        ' exist.
        Dim Folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EpisodeCheck")
        File.Delete(Path.Combine(Folder, "Tags.json"))
        File.Delete(Path.Combine(Folder, "Colors.json"))
        Registry.CurrentUser.DeleteSubKeyTree("Software\Jane Doe\EpisodeCheck", False)
    End Sub

    <Fact>
    Public Sub Save_ThenLoad_GivesBackTagsAndKeepsIDsUnique()
        ' Add returns the new tag's ID. After Save and Load, a new Add must give a different ID,
        ' so the reloaded tags keep IDs from repeating.
        Dim Drama As Integer = clsTags.Add("Drama", "#FFFF0000")
        clsTags.Save()

        clsTags.Load()
        Assert.Equal("Drama", clsTags.Item(Drama))
        Assert.Equal("#FFFF0000", clsTags.Color(Drama))
        Assert.NotEqual(Drama, clsTags.Add("Crime", "#FF00FF00"))
    End Sub

    <Fact>
    Public Sub Color_WithoutStoredColour_IsWhite()
        ' 12345 was never added, so it has no stored colour and opaque white is returned.
        Assert.Equal("#FFFFFFFF", clsTags.Color(12345))
    End Sub

    <Fact>
    Public Sub Remove_DropsTheName()
        Dim Drama As Integer = clsTags.Add("Drama", "#FFFF0000")
        clsTags.Remove(Drama)

        ' Remove must drop both the ID and its name.
        Assert.DoesNotContain(Drama, clsTags.Keys)
        Assert.DoesNotContain("Drama", clsTags.Values)
    End Sub
End Class
