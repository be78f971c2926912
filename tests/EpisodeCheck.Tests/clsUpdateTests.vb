Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class clsUpdateTests
    Inherits DataFolderTest

    ''' <summary>
    ''' Writes Version.txt into the test's data folder and points UpdateUrl at it as a file URI,
    ''' which WebClient reads like a web address. With Nothing, no file is written.
    ''' </summary>
    Private Function CheckUpdate(VersionText As String) As String
        Dim FileName As String = DataPath & "Version.txt"
        If VersionText IsNot Nothing Then File.WriteAllText(FileName, VersionText)
        Registry.CurrentUser.CreateSubKey(KeyName).SetValue("UpdateUrl", New Uri(FileName).AbsoluteUri)
        Return clsUpdate.CheckUpdate()
    End Function

    <Fact>
    Public Sub CheckUpdate_GivesOnlyANewerVersion()
        ' The trailing line break is trimmed. An older version and text that is no version both
        ' give String.Empty.
        Assert.Equal("1.13.0", CheckUpdate("1.13.0" & vbCrLf))
        Assert.Equal(String.Empty, CheckUpdate("1.12.0"))
        Assert.Equal(String.Empty, CheckUpdate("no version"))
    End Sub

    <Fact>
    Public Sub CheckUpdate_WithoutFile_GivesEmpty()
        ' The missing file raises a WebException, which CheckUpdate turns into String.Empty.
        Assert.Equal(String.Empty, CheckUpdate(Nothing))
    End Sub
End Class
