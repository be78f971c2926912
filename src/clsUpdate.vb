Imports System.Net
Imports Microsoft.Win32

Public Class clsUpdate
    ''' <summary>
    ''' Reads the newest version number, a plain text file such as "1.13.0", from the registry
    ''' value UpdateUrl or else the maker's site, and returns it when it is newer than this
    ''' program. It runs at every start, so a file that can't be read or holds no version number
    ''' gives String.Empty without an error window.
    ''' </summary>
    Public Shared Function CheckUpdate() As String
        Try
            Dim Url As String
            Using RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Jane Doe\EpisodeCheck")
                Url = RegKey.GetValue("UpdateUrl", "http://www.maker-site.example/episodecheck/Version.txt")
            End Using
            Dim Newest As Version = Nothing
            Using Client As New WebClient
                If Version.TryParse(Client.DownloadString(Url).Trim, Newest) AndAlso Newest > My.Application.Info.Version Then
                    Return Newest.ToString
                End If
            End Using
        Catch ex As WebException
            ' No network or no such file: no update is shown.
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return String.Empty
    End Function
End Class
