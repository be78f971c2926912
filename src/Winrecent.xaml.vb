' Lists up to nine entries of the recent list, numbered from 1, and returns the chosen entry in
' SelectedSeason. Pressing digit 1 to 9 on the top row or the keypad, or clicking an item, picks
' that entry and closes the window. Escape sets SelectedSeason to empty. Closing the window any
' other way leaves SelectedSeason as Nothing.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

Public Class winRecent
    Private m_RecentList As List(Of String)
    Public SelectedSeason As String

    Public Sub New(ByVal RecentList As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_RecentList = RecentList

    End Sub


    Private Sub winRecent_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Nine matches the single digit keys 1 to 9 used to pick an entry.
        Dim MaxShown As Integer = 9
        Dim MaxSeasons As Integer

        If m_RecentList.Count < MaxShown Then
            MaxSeasons = m_RecentList.Count
        Else
            MaxSeasons = MaxShown
        End If

        If MaxSeasons > 0 Then
            For index As Integer = 0 To MaxSeasons - 1
                lstSeasons.Items.Add(String.Format("{0}. {1}", index + 1, m_RecentList(index)))
            Next
        Else
            ' With an empty list the window shows a message and closes while it is still loading.
            MessageBox.Show("No seasons flagged as recently watched yet.")
            Me.Close()
        End If
    End Sub

    Private Sub winRecent_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        Dim CloseWindow As Boolean = False
        Dim SeasonIndex As Integer = 0

        If e.Key = Key.Escape Then
            SelectedSeason = String.Empty
            CloseWindow = True
        Else
            ' The digit keys follow D0 and NumPad0 in order, so D3 minus D0 gives 3. Zero is
            ' excluded, and any other key leaves SeasonIndex at 0, which selects nothing.
            If e.Key > Key.D0 And e.Key <= Key.D9 Then
                SeasonIndex = e.Key - Key.D0
            ElseIf e.Key > Key.NumPad0 And e.Key <= Key.NumPad9 Then
                SeasonIndex = e.Key - Key.NumPad0
            End If
            ' With three entries, pressing 5 gives index 5, which is past the count, so nothing is
            ' selected. With twelve entries, only the first nine can be reached by key.
            If SeasonIndex > 0 And SeasonIndex <= m_RecentList.Count Then
                SelectedSeason = m_RecentList(SeasonIndex - 1)
                CloseWindow = True
            End If
        End If

        ' Every key release is marked handled, so the KeyUp event does not reach the list box.
        e.Handled = True

        If CloseWindow Then Me.Close()

    End Sub

    Private Sub lstSeasons_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles lstSeasons.MouseUp
        If lstSeasons.SelectedIndex > -1 Then
            ' SelectedIndex maps straight onto m_RecentList because the items were added in list
            ' order from index 0.
            SelectedSeason = m_RecentList(lstSeasons.SelectedIndex)
            Me.Close()
        End If
    End Sub
End Class
