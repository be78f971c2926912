Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' The parsers sit behind a WPF file dialog and the WPF clipboard, so their Private members are
''' called by reflection.
''' </summary>
Public Class ImportTests
    ''' <summary>
    ''' Finds a non-public instance method by name and invokes it with one string argument. The
    ''' Object it returns is converted to Integer. A wrong name makes GetMethod return Nothing, so
    ''' Invoke then fails.
    ''' </summary>
    Private Shared Function CallPrivate(Target As Object, Name As String, Argument As String) As Integer
        Return Target.GetType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {Argument})
    End Function

    ''' <summary>
    ''' Gives one "Title: Episode" string per episode in list order, so the assertions also check
    ''' the order.
    ''' </summary>
    Private Shared Function Describe(Episodes As List(Of clsEpisode)) As String()
        Return Episodes.Select(Function(e) $"{e.Title}: {e.Episode}").ToArray
    End Function

    <Fact>
    Public Sub XmlData_GetEpisodes_ReadsEpisodeDividersOfEveryDvd()
        Dim FileName As String = Path.GetTempFileName
        File.WriteAllText(FileName,
            "<Collection><DVD><Title>Lost</Title><Actors><Divider Type=""Episode"" Caption=""Pilot"" />" &
            "<Actor FirstName=""Matthew"" /><Divider Type=""Group"" Caption=""Guests"" /><Divider Type=""Episode"" Caption=""Tabula Rasa"" />" &
            "</Actors></DVD><DVD><Title>Wire</Title><Actors><Divider Type=""Episode"" Caption=""The Target"" /></Actors></DVD></Collection>")
        ' The parser adds to the Episodes list that is supplied here.
        Dim XmlData As New clsXmlData With {.Episodes = New List(Of clsEpisode)}
        Try
            Assert.Equal(3, CallPrivate(XmlData, "GetEpisodes", FileName))
            Assert.Equal({"Lost: Pilot", "Lost: Tabula Rasa", "Wire: The Target"}, Describe(XmlData.Episodes))

            File.WriteAllText(FileName, "<CastInformation />")
            ' A file whose root is CastInformation and not Collection gives -1.
            Assert.Equal(-1, CallPrivate(XmlData, "GetEpisodes", FileName))
        Finally
            File.Delete(FileName)
        End Try
    End Sub

    <Fact>
    Public Sub ClipboardData_ExtractDividers_ReadsEpisodeDividers()
        Dim ClipboardData As New clsClipboardData

        ' The clipboard text follows the same rule: the Group divider is skipped and the
        ' CastInformation Title names both episodes, so the result is 2.
        Assert.Equal(2, CallPrivate(ClipboardData, "ExtractDividers",
            "<CastInformation><Title>Lost</Title><Actors><Divider Type=""Episode"" Caption=""Pilot"" />" &
            "<Divider Type=""Group"" Caption=""Guests"" /><Divider Type=""Episode"" Caption=""Tabula Rasa"" /></Actors></CastInformation>"))
        Assert.Equal({"Lost: Pilot", "Lost: Tabula Rasa"}, Describe(ClipboardData.Episodes))
    End Sub
End Class
