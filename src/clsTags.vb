' Keeps two shared tables keyed by integer ID, tag names and tag colours, stored as JSON files in
' the per-user application data folder, plus the next free ID in the registry. Load must run
' first, because it creates both dictionaries, reads the files and sets NextID; until then the
' dictionaries are Nothing. Add hands out IDs from NextID, and Save writes NextID to the registry
' and rewrites the files.
Imports System.IO
Imports Microsoft.Win32
Imports Newtonsoft.Json

Public Class clsTags
    Private Const cNextID As String = "NextID"

    Private Shared tagDataPath As String
    Private Shared colorDataPath As String
    ''' <summary>
    ''' After Load only Add changes it, by incrementing it, so an ID freed by Remove is not handed
    ''' out again in the same run.
    ''' </summary>
    Private Shared NextID As Integer
    Private Shared regKey As RegistryKey

    Private Shared tagDict As Dictionary(Of Integer, String)
    Private Shared colorDict As Dictionary(Of Integer, String)

    Friend Shared Property Item(ID As Integer) As String
        Get
            Try
                ' An unknown ID throws KeyNotFoundException, which is reported and answered with
                ' an empty string.
                Return tagDict(ID)
            Catch ex As Exception
                ShowError(ex)
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                ' The indexer adds an unknown ID, so setting a name for a new ID creates a tag
                ' without moving NextID.
                tagDict(ID) = value
            Catch ex As Exception
                Call ShowError(ex)
            End Try

        End Set
    End Property

    Friend Shared Function Add(Name As String, Color As String) As Integer
        ' The return value is set before the add, so the ID is returned even if the add fails.
        ' NextID only advances when the name was added. A colour left for this ID is replaced.
        Add = NextID

        Try
            tagDict.Add(NextID, Name)
            colorDict(NextID) = Color
            NextID += 1
        Catch ex As Exception
            Call ShowError(ex)
            Exit Function
        End Try
    End Function

    Friend Shared Function Count() As Integer
        Return tagDict.Count
    End Function

    Friend Shared Function Keys() As Integer()
        Return tagDict.Keys.ToArray
    End Function

    Friend Shared Sub Load()

        Try
            tagDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\EpisodeCheck\Tags.json"
            colorDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\EpisodeCheck\Colors.json"
            tagDict = New Dictionary(Of Integer, String)
            colorDict = New Dictionary(Of Integer, String)
            regKey = Registry.CurrentUser.CreateSubKey("Software\Jane Doe\EpisodeCheck", True)
            ' NextID comes from the registry, and is moved past the highest loaded key when the
            ' registry value is behind the JSON files.
            NextID = CInt(regKey.GetValue(cNextID, 0))

            If File.Exists(tagDataPath) Then
                ' The file's content replaces the empty dictionary created above.
                tagDict = JsonConvert.DeserializeObject(Of Dictionary(Of Integer, String))(My.Computer.FileSystem.ReadAllText(tagDataPath))
                ' Registry value 3 with tag keys 0 and 5 gives NextID 6; registry value 8 with the
                ' same keys keeps 8.
                If tagDict.Count > 0 Then NextID = Math.Max(NextID, tagDict.Keys.Max + 1)
            End If

            If File.Exists(colorDataPath) Then
                colorDict = JsonConvert.DeserializeObject(Of Dictionary(Of Integer, String))(My.Computer.FileSystem.ReadAllText(colorDataPath))
            End If
        Catch ex As Exception
            Call ShowError(ex)
        End Try
    End Sub

    Friend Shared Sub Remove(ID As Integer)
        Try
            ' Dictionary.Remove returns False for an unknown ID instead of throwing, and the tag's
            ' colour stays in colorDict.
            tagDict.Remove(ID)
        Catch ex As Exception
            Call ShowError(ex)
            Exit Sub
        End Try
    End Sub

    Friend Shared Sub Save()
        Dim theDir As String
        Dim theString As String

        Try
            ' NextID is stored first, so it is kept even when writing the files fails.
            regKey.SetValue(cNextID, NextID, RegistryValueKind.DWord)
            theDir = Path.GetDirectoryName(tagDataPath)

            If Not Directory.Exists(theDir) Then
                Directory.CreateDirectory(theDir)
            End If

            theString = JsonConvert.SerializeObject(tagDict, Formatting.Indented)
            My.Computer.FileSystem.WriteAllText(tagDataPath, theString, False)

            ' Colors.json is written only when at least one colour exists, so an empty table
            ' leaves any earlier file as it is.
            If colorDict.Count > 0 Then
                theString = JsonConvert.SerializeObject(colorDict, Formatting.Indented)
                My.Computer.FileSystem.WriteAllText(colorDataPath, theString, False)
            End If
        Catch ex As Exception
            Call ShowError(ex)
        End Try

    End Sub

    Friend Shared Function Values() As String()
        Return tagDict.Values.ToArray
    End Function

    Friend Shared Property Color(ID As Integer) As String
        Get
            ' IDs without a stored colour get this fixed fallback, and the getter never adds one.
            If colorDict.ContainsKey(ID) Then
                Return colorDict(ID)
            Else
                Return "#FFFFFFFF"
            End If
        End Get

        Set(value As String)
            If colorDict.ContainsKey(ID) Then
                colorDict(ID) = value
            Else
                colorDict.Add(ID, value)
            End If
        End Set
    End Property
End Class
