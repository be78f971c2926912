Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' The tests share the program's registry key, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the program's DataPath at a temp folder of the test's own, and removes the folder and
''' the program's registry key afterwards.
''' </summary>
Public MustInherit Class DataFolderTest
    Implements IDisposable

    Protected Const KeyName As String = "Software\Jane Doe\EpisodeCheck"
    Protected ReadOnly DataPath As String = NewTempFolder()

    Protected Sub New()
        Registry.CurrentUser.CreateSubKey(KeyName).SetValue("DataPath", DataPath)
    End Sub

    Protected Shared Function NewTempFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(KeyName, False)
        Directory.Delete(DataPath, True)
    End Sub
End Class
