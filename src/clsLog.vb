Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' The import log, Log.txt, in the data folder that ClsSaveRestore keeps EpData.xml in. The folder
''' is read from the registry, so a data path chosen in Settings counts once it has been saved.
''' </summary>
Public Class clsLog
    Private Shared m_Lines As New List(Of String)

    ''' <summary>
    ''' The line is kept until the next WriteLog.
    ''' </summary>
    Public Shared Sub AddToLog(Text As String)
        m_Lines.Add(Text)
    End Sub

    ''' <summary>
    ''' Appends the kept lines after a line with the date and time, then forgets them.
    ''' </summary>
    Public Shared Sub WriteLog()
        Try
            Dim Lines As New List(Of String) From {Now.ToString}
            Lines.AddRange(m_Lines)
            File.AppendAllLines(DataFolder() & "Log.txt", Lines)
            m_Lines.Clear()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub ShowLog()
        Try
            Process.Start(DataFolder() & "Log.txt")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub OpenFolder()
        Try
            Process.Start(DataFolder())
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Shared Function DataFolder() As String
        Dim DefFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\EpisodeCheck\"
        Using RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Jane Doe\EpisodeCheck")
            Return RegKey.GetValue("DataPath", DefFolder)
        End Using
    End Function
End Class
