Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Threading

''' <summary>
''' Starts TmdbTvShowCheck, which places an episode list on the clipboard as cast information, and
''' raises EpisodeReceived when that text arrives. Only text that differs from the clipboard's text
''' at the start counts, so cast information already there is not taken again.
''' </summary>
Public Class clsClipboardWatcher
    Public Event EpisodeReceived()

    Private m_SaveRestore As ClsSaveRestore
    Private m_StartText As String
    Private WithEvents m_Timer As DispatcherTimer

    Public Sub New(SaveRestore As ClsSaveRestore)
        m_SaveRestore = SaveRestore
    End Sub

    ''' <summary>
    ''' Returns False, after telling the user, when no TmdbTvShowCheck program is chosen in Settings.
    ''' </summary>
    Public Function GetEpisodes() As Boolean
        Try
            If m_SaveRestore.TmdbPath = String.Empty OrElse Not File.Exists(m_SaveRestore.TmdbPath) Then
                MessageBox.Show("Please choose TmdbTvShowCheck in Settings first.", "EpisodeCheck", MessageBoxButton.OK, MessageBoxImage.Information)
                Return False
            End If
            m_StartText = Clipboard.GetText
            Process.Start(m_SaveRestore.TmdbPath)
            m_Timer = New DispatcherTimer
            m_Timer.Interval = New TimeSpan(0, 0, 0, 0, 500)
            m_Timer.Start()
            Return True
        Catch ex As Exception
            clsError.ShowError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The timer is Nothing when GetEpisodes returned False.
    ''' </summary>
    Public Sub StopWatching()
        Try
            If m_Timer IsNot Nothing Then m_Timer.Stop()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        Try
            Dim Text As String = Clipboard.GetText
            If Text <> m_StartText AndAlso Text.Contains("<CastInformation>") Then
                m_Timer.Stop()
                RaiseEvent EpisodeReceived()
            End If
        Catch ex As COMException
            ' Another program holds the clipboard open. The next tick reads it again.
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
