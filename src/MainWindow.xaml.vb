' Tracks seasons of episodes and their watched state, keeping every season in m_SeasonData keyed
' by normalized title; the data is loaded when the window loads and written back when it closes,
' unless the no-update exit was chosen. New seasons arrive from the clipboard, a clipboard watcher
' or an XML export, and all three paths end in AddToSeasonData, which splits the flat episode list
' into seasons. The window moves through three tabs: 0 lists seasons matching txtSearch, 1 lists
' the episodes of the selected season, and 2 edits the single episode held in m_SelectedEpisode,
' which is written back when Back is pressed. Each season TextBlock carries its dictionary key in
' Tag, and txtSelectedSeason holds the key of the season being worked on, so both must agree with
' m_SeasonData. Two DispatcherTimers defer work: one hides the info banner, and the other scrolls
' the episode list once layout has run.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Input

Public Class MainWindow
    ''' <summary>
    ''' Exists only between mnuGetEpisodes_Click and StopWaiting; because it is declared WithEvents,
    ''' assigning a new watcher attaches EpisodeReceived, and setting it to Nothing detaches it.
    ''' </summary>
    Private WithEvents m_ClipboardWatcher As clsClipboardWatcher
    ''' <summary>
    ''' A new timer is created for each info banner; because the field is WithEvents, the Tick
    ''' handler is attached on assignment, and the handler discards the timer after the first tick.
    ''' </summary>
    Private WithEvents m_infoTimer As DispatcherTimer
    ''' <summary>
    ''' Set only by the no-update exit; when True, Closing skips saving seasons, the last season and
    ''' the scroll interval, but tags are still saved.
    ''' </summary>
    Private m_NoUpdate As Boolean = False
    Private m_SaveRestore As ClsSaveRestore = New ClsSaveRestore
    ''' <summary>
    ''' Index of the item that m_ScrollTimer_Tick brings into view; ScrollToTop sets it one before
    ''' the first unwatched episode.
    ''' </summary>
    Private m_ScrollIndex As Integer
    ''' <summary>
    ''' Delay in milliseconds before the episode list is scrolled; it is read from settings in
    ''' Loaded and saved again in Closing.
    ''' </summary>
    Private m_ScrollInterval As Integer
    Private WithEvents m_ScrollTimer As DispatcherTimer
    ''' <summary>
    ''' Keys are season titles after TitleFix, so "The X" and "X" share one entry, and the sorted
    ''' keys make ListSeasons list titles alphabetically.
    ''' </summary>
    Private m_SeasonData As SortedDictionary(Of String, clsSeason) = New SortedDictionary(Of String, clsSeason)
    ''' <summary>
    ''' Set by EditEpisode; chkWatched_Click, sldRating_ValueChanged and txtWatchDate_MouseDown
    ''' write to it directly, so it must be set before the edit tab's controls are used.
    ''' </summary>
    Private m_SelectedEpisode As clsEpisode
#Region "Private Functions"
    ''' <summary>
    ''' Gives disc DiscNum to NumEps episodes starting at StartIndex, and returns True once the
    ''' range runs past the end of the season, which tells AssignDiscNumbers to stop. Example: with
    ''' 10 episodes, StartIndex 8 and NumEps 4, indexes 8 and 9 get the disc, while 10 and 11 only
    ''' set the flag, so the result is True. A range that stays inside the list returns False.
    ''' </summary>
    Private Function AddOneDisc(Season As clsSeason, DiscNum As Integer, NumEps As Integer, StartIndex As Integer) As Boolean
        AddOneDisc = False
        Try
            For i = StartIndex To StartIndex + NumEps - 1
                If i >= Season.Episodes.Count Then
                    AddOneDisc = True
                Else
                    Season.Episodes(i).Disc = DiscNum
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the season was stored; a title that is already a key is logged and
    ''' skipped, leaving the stored season untouched. AddToSeasonData counts the True results.
    ''' </summary>
    Private Function AddSeasonData(Season As clsSeason) As Boolean
        AddSeasonData = False
        Try
            If m_SeasonData.ContainsKey(Season.Title) Then
                clsLog.AddToLog($"*** NOT ADDED: {Season.Title} already exists.")
            Else
                m_SeasonData.Add(Season.Title, Season)
                clsLog.AddToLog($"Added: {Season.Title}.")
                Return True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Walks the episode list once and starts a new season whenever the TitleFix'd title changes,
    ''' so the episodes of one season must be contiguous. Example: titles A, A, B, A give seasons
    ''' A(2) and B(1), then a second A(1) that AddSeasonData rejects as a duplicate, so nAdded is 2.
    ''' Episodes(0) is read before the loop, so an empty list throws and ends in the error handler.
    ''' </summary>
    Private Sub AddToSeasonData(Episodes As List(Of clsEpisode))
        Try
            Dim index As Integer = 0
            Dim Episode As clsEpisode = Episodes(0)
            Dim Season As New clsSeason
            Dim nAdded As Integer = 0
            ' The first season is named from the first episode, so that episode never triggers a
            ' season change.
            Season.Title = TitleFix(Episode.Title)
            While True
                ' A title change closes the season built so far and starts a new one named after
                ' the current episode, before that episode is added.
                If TitleFix(Episode.Title) <> Season.Title Then
                    If AddSeasonData(Season) Then
                        nAdded += 1
                    End If
                    Season = New clsSeason
                    Season.Title = TitleFix(Episode.Title)
                End If
                Season.Episodes.Add(Episode)
                index += 1
                ' Leaves the loop after the last episode, so Episodes(index) is read only while
                ' index is in range.
                If index > Episodes.Count - 1 Then
                    Exit While
                End If
                Episode = Episodes(index)
            End While
            ' The last season is never closed inside the loop, so it is offered here.
            If AddSeasonData(Season) Then
                nAdded += 1
            End If
            ' The log is written before the prompt that may display it.
            clsLog.WriteLog()
            ' Several new seasons get a question about the log; one or none gets a five-second
            ' coloured banner instead, green for an addition and red when nothing was added.
            If nAdded > 1 Then
                If MessageBox.Show(String.Format("{0} seasons added. Show log?", nAdded), "EpisodeCheck", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    clsLog.ShowLog()
                End If
            Else
                Dim bc As BrushConverter = New BrushConverter
                If nAdded = 1 Then
                    ' Season here is the last season built by the loop.
                    txbInfo.Text = String.Format("{0} added.", Season.Title)
                    txbInfo.Background = DirectCast(bc.ConvertFrom("#FFAFEFAF"), Windows.Media.Brush)
                Else
                    txbInfo.Text = "No season(s) added. Alreday exists."
                    txbInfo.Background = DirectCast(bc.ConvertFrom("#FFD48787"), Windows.Media.Brush)
                End If
                txbInfo.Visibility = Visibility.Visible
                ' Each banner starts its own timer; m_infoTimer_Tick stops it, hides the banner
                ' and drops the timer.
                m_infoTimer = New DispatcherTimer
                m_infoTimer.Interval = New TimeSpan(0, 0, 5)
                m_infoTimer.Start()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Numbers the discs of the season selected in lstSeasons: the first disc gets NumFirst
    ''' episodes and each later disc gets NumEps, until NumDiscs discs are done or the episodes run
    ''' out. With FromStart False, it resumes after the leading run of episodes that already have a
    ''' disc. Example: 6 episodes, the first two on disc 1, NumFirst 2, NumEps 3, NumDiscs 2: Index
    ''' starts at 2 and Disc at 2, so episodes 2 and 3 get disc 2 and episodes 4 and 5 get disc 3.
    ''' </summary>
    Private Sub AssignDiscNumbers(FromStart As Boolean, NumFirst As Integer, NumEps As Integer, NumDiscs As Integer)
        Try
            Dim Season As clsSeason = m_SeasonData.Item(CType(lstSeasons.SelectedItem, TextBlock).Tag)
            Dim Index As Integer = 0
            Dim Disc As Integer = 1
            If Not FromStart Then
                ' Stops at the first episode with no disc; Disc ends one past the disc of the last
                ' numbered episode in the leading run, and Index is that episode's position.
                For Each Episode In Season.Episodes
                    If Episode.Disc = 0 Then
                        Exit For
                    End If
                    Index += 1
                    Disc = Episode.Disc + 1
                Next
            End If
            ' Count includes the first disc, which is assigned before the loop.
            Dim Count As Integer = 1
            Dim Done As Boolean
            Done = AddOneDisc(Season, Disc, NumFirst, Index)
            Index += NumFirst
            ' Ends when AddOneDisc reports that the season is exhausted, or when Count reaches
            ' NumDiscs.
            While Not (Done Or Count = NumDiscs)
                Disc += 1
                Done = AddOneDisc(Season, Disc, NumEps, Index)
                Count += 1
                Index += NumEps
            End While
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collects seasons that have been watched at some point (excluding the current one) and still
    ''' have an unwatched episode, newest LastWatchDate first. SortedList keeps the dates ascending,
    ''' so it is read backwards. SortedList keys must be unique, so two such seasons with the same
    ''' LastWatchDate make Add throw, and this function has no handler of its own.
    ''' </summary>
    Private Function BuildRecentlyList() As List(Of String)
        Dim SortedList As SortedList(Of DateTime, String) = New SortedList(Of Date, String)
        For Each Season In m_SeasonData.Values
            ' Dates on or before this literal count as never watched.
            If Season.LastWatchDate > #1/1/2000# Then
                ' The season currently shown is left out, since the list is for switching to
                ' another season.
                If Season.Title <> txtSelectedSeason.Text Then
                    Dim Unwatched = False
                    For Each Episode In Season.Episodes
                        If Not Episode.Watched Then
                            Unwatched = True
                            Exit For
                        End If
                    Next
                    If Unwatched Then
                        SortedList.Add(Season.LastWatchDate, Season.Title)
                    End If
                End If
            End If
        Next
        BuildRecentlyList = New List(Of String)
        For i = SortedList.Count - 1 To 0 Step -1
            BuildRecentlyList.Add(SortedList.Values(i))
        Next
    End Function

    ''' <summary>
    ''' Returns True only when no episode is unwatched, including a season with no episodes; it
    ''' returns False at the first unwatched episode or when the lookup fails. cmnRemoveSeason_Click
    ''' removes a season without asking when this is True.
    ''' </summary>
    Private Function CheckSeasonForUnwatched(SeasonName As String) As Boolean
        CheckSeasonForUnwatched = True
        Dim Season As clsSeason
        Try
            Season = m_SeasonData.Item(SeasonName)
            For Each Episode In Season.Episodes
                If Not Episode.Watched Then
                    Return False
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets Disc to 0 from StartAt to the end of the selected season, where 0 clears every
    ''' episode. StartAt is an lstEpisodes index, which matches Season.Episodes because ListEpisodes
    ''' adds the items in the same order.
    ''' </summary>
    Private Sub ClearDiscNumbers(StartAt As Integer)
        Try
            Dim Season As clsSeason = m_SeasonData.Item(CType(lstSeasons.SelectedItem, TextBlock).Tag)
            If StartAt = 0 Then
                For Each Episode In Season.Episodes
                    Episode.Disc = 0
                Next
            Else
                For i = StartAt To Season.Episodes.Count - 1
                    Season.Episodes(i).Disc = 0
                Next
            End If
            ListEpisodes()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the unwatched episodes of one season; if the key is not found, the error is shown and
    ''' 0 is returned.
    ''' </summary>
    Private Function CountUnwatched(SeasonName As String) As Integer
        CountUnwatched = 0
        Try
            Dim Season As clsSeason = m_SeasonData.Item(SeasonName)
            For Each Episode In Season.Episodes
                If Not Episode.Watched Then
                    CountUnwatched += 1
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Copies the selected episode into the edit tab's controls and shows tab 2. Returns with
    ''' nothing changed when no episode is selected.
    ''' </summary>
    Private Sub EditEpisode()
        Try
            If lstEpisodes.SelectedIndex < 0 Then Exit Sub
            Dim Item As ListBoxItem = lstEpisodes.SelectedItem
            ' Assigned before the slider is set, because setting sldRating raises ValueChanged,
            ' which writes the rating back to m_SelectedEpisode.
            m_SelectedEpisode = CType(Item.Tag, clsEpisode)
            txtTitle.Text = m_SelectedEpisode.Title
            txtEpisode.Text = m_SelectedEpisode.Episode
            chkWatched.IsChecked = m_SelectedEpisode.Watched
            If m_SelectedEpisode.Watched Then
                txtWatchDate.Text = m_SelectedEpisode.WatchDate.ToString
            Else
                txtWatchDate.Text = String.Empty
            End If
            ' Stored ratings are twice the slider value, so a stored 7 shows as 3.5; btnBack_Click
            ' and sldRating_ValueChanged double it again.
            sldRating.Value = m_SelectedEpisode.Rating / 2
            txtNotes.Text = m_SelectedEpisode.Notes
            ' Disc 0 means no disc and is shown as an empty field, which txtDiscNo_TextChanged
            ' accepts while it rejects "0".
            If m_SelectedEpisode.Disc > 0 Then
                txtDiscNo.Text = m_SelectedEpisode.Disc.ToString
            Else
                txtDiscNo.Text = String.Empty
            End If
            tabMain.SelectedIndex = 2
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub GetClipboardData()
        Try
            Dim ClipboardData As New clsClipboardData
            ' Result -1 and result 0 are reported as errors; any other result passes the parsed
            ' episodes to AddToSeasonData.
            Select Case ClipboardData.GetClipboardData
                Case -1
                    MessageBox.Show("Data on clipboard is not cast information", "EpisodeCheck", MessageBoxButton.OK, MessageBoxImage.Error)
                Case 0
                    MessageBox.Show("Data on clipboard does not contain episode dividers", "EpisodeCheck", MessageBoxButton.OK, MessageBoxImage.Error)
                Case Else
                    AddToSeasonData(ClipboardData.Episodes)
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the tag strip and episode list for the season selected in lstSeasons, bolds and
    ''' scrolls to the first unwatched episode, then shows tab 1. Does nothing when no season is
    ''' selected.
    ''' </summary>
    Private Sub ListEpisodes()
        Try
            If lstSeasons.SelectedIndex < 0 Then Exit Sub
            lstEpisodes.Items.Clear()
            wrpTags.Children.Clear()
            Dim SeasonName As String = CType(lstSeasons.SelectedItem, TextBlock).Tag
            Dim Season As clsSeason = m_SeasonData.Item(SeasonName)
            If Season.TagIDs.Count = 0 Then
                wrpTags.Visibility = Visibility.Collapsed
            Else
                wrpTags.Visibility = Visibility.Visible
                For Each TagID In Season.TagIDs
                    ' Tag IDs that have no definition in clsTags are skipped rather than shown.
                    If clsTags.Keys.Contains(TagID) Then
                        Dim txt As TextBox = New TextBox
                        txt.Text = clsTags.Item(TagID)
                        txt.IsReadOnly = True
                        txt.Margin = New Thickness(5, 0, 5, 1)
                        Dim bc As BrushConverter = New BrushConverter
                        ' The stored colour string is turned into a brush for the tag's
                        ' background.
                        txt.Background = DirectCast(bc.ConvertFromString(clsTags.Color(TagID)), Windows.Media.Brush)
                        wrpTags.Children.Add(txt)
                    End If
                Next
            End If
            Dim index As Integer = 0

            For Each Episode In Season.Episodes
                index += 1
                Dim Item As ListBoxItem = New ListBoxItem
                Dim txt As TextBlock = New TextBlock
                ' A disc number is shown as a prefix only when it is above 0.
                If Episode.Disc > 0 Then
                    txt.Text = String.Format("[Disc {0}]  {1}", Episode.Disc, Episode.Episode)
                Else
                    txt.Text = Episode.Episode
                End If
                If Episode.Watched Then
                    txt.Foreground = Windows.Media.Brushes.Gray
                End If
                Item.Content = txt
                ' Tag holds the episode object itself, so edit, remove and watched actions change
                ' the season's list entries directly.
                Item.Tag = Episode
                lstEpisodes.Items.Add(Item)
            Next
            ' Runs after the items are added, because ScrollToLastWatched indexes lstEpisodes by
            ' episode position.
            ScrollToLastWatched(Season)
            tabMain.SelectedIndex = 1
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows tab 0 and refills lstSeasons with the keys that contain the search text, ignoring
    ''' case. Each item reads as title plus unwatched count, for example "Star Trek (3)", and a
    ''' fully watched season is grey. An empty search leaves the list empty.
    ''' </summary>
    Private Sub ListSeasons()
        Try
            tabMain.SelectedIndex = 0
            lstSeasons.Items.Clear()
            If txtSearch.Text.Length < 1 Then Exit Sub
            Dim SearchText As String = txtSearch.Text.ToLower
            For Each Season In m_SeasonData.Keys
                If Season.ToLower.Contains(SearchText) Then
                    Dim txt As TextBlock = New TextBlock
                    Dim nUnwatched As Integer = CountUnwatched(Season)
                    txt.Text = String.Format("{0} ({1})", Season, nUnwatched)
                    ' Tag keeps the bare key, because the displayed text includes the count and
                    ' cannot be used for lookups.
                    txt.Tag = Season
                    If nUnwatched = 0 Then
                        txt.Foreground = Windows.Media.Brushes.Gray
                    End If
                    lstSeasons.Items.Add(txt)
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The season is reopened only if it still exists and has at least one unwatched episode.
    ''' Setting txtSearch.Text runs ListSeasons through TextChanged, so the list is filled before
    ''' the season's own item is selected, as other titles that contain it may be listed before it.
    ''' TextChanged also empties txtSelectedSeason, so the double-click handler is called afterwards
    ''' to set it again.
    ''' </summary>
    Private Sub RestoreLastSession(SeasonName As String)
        Try
            If SeasonName <> String.Empty AndAlso m_SeasonData.ContainsKey(SeasonName) Then
                Dim index As Integer = 0
                Dim lastEpisode As Integer = -1
                ' lastEpisode only records whether an unwatched episode exists; the scroll
                ' position is found again later by ScrollToLastWatched.
                For Each Episode In m_SeasonData.Item(SeasonName).Episodes
                    If Not Episode.Watched Then
                        lastEpisode = index
                        Exit For
                    End If
                    index += 1
                Next
                If lastEpisode <> -1 Then
                    txtSearch.Text = SeasonName
                    ' First throws when no listed item has this tag; the Catch below then shows
                    ' the error.
                    lstSeasons.SelectedItem = lstSeasons.Items.Cast(Of TextBlock).First(Function(t) t.Tag = SeasonName)
                    lstSeasons_MouseDoubleClick(lstSeasons, Nothing)
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first unwatched episode, bolds its list item and scrolls near it; when every
    ''' episode is watched, nothing is bolded or scrolled. It relies on lstEpisodes holding the
    ''' episodes in the same order.
    ''' </summary>
    Private Sub ScrollToLastWatched(Season As clsSeason)
        Try
            Dim index As Integer = 0
            Dim LastWatched As Integer = -1
            For Each Episode In Season.Episodes
                If Not Episode.Watched Then
                    LastWatched = index
                    Dim lstItem As ListBoxItem = lstEpisodes.Items(index)
                    Dim Item As TextBlock = lstItem.Content
                    Item.FontWeight = FontWeights.Bold
                    Exit For
                End If
                index += 1
            Next
            If LastWatched <> -1 Then
                ScrollToTop(LastWatched)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Defers the scroll by m_ScrollInterval milliseconds using a new timer, so it runs after the
    ''' new items are laid out. The target is one item before Index, so the last watched episode
    ''' stays in view: a first unwatched index of 5 scrolls to 4, while 0 stays 0.
    ''' </summary>
    Private Sub ScrollToTop(Index As Integer)
        Try
            m_ScrollTimer = New DispatcherTimer
            m_ScrollTimer.Interval = New TimeSpan(0, 0, 0, 0, m_ScrollInterval)
            m_ScrollIndex = Index
            If m_ScrollIndex > 0 Then
                m_ScrollIndex -= 1
            End If
            m_ScrollTimer.Start()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One-shot: stops at once, then scrolls to the last item and back. Coming from the end makes
    ''' ScrollIntoView place the target at the top of the view, and UpdateLayout makes the first
    ''' scroll take effect before the second.
    ''' </summary>
    Private Sub m_ScrollTimer_Tick(sender As Object, e As EventArgs) Handles m_ScrollTimer.Tick
        Try
            m_ScrollTimer.Stop()
            lstEpisodes.ScrollIntoView(lstEpisodes.Items(lstEpisodes.Items.Count - 1))
            lstEpisodes.UpdateLayout()
            lstEpisodes.ScrollIntoView(lstEpisodes.Items(m_ScrollIndex))
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This uses the same search-then-select steps as RestoreLastSession, and
    ''' txtSelectedSeason is set after the search text changes, because that change clears it.
    ''' </summary>
    Private Sub ShowRecent()
        Dim win As winRecent = New winRecent(BuildRecentlyList())
        win.Owner = Me
        win.ShowDialog()
        ' An empty choice leaves the window as it was.
        Dim TheSeason As String = win.SelectedSeason
        If TheSeason <> String.Empty Then
            tabMain.SelectedIndex = 0
            txtSearch.Text = TheSeason
            ' The titles come from m_SeasonData, so searching the full title always lists that
            ' season, possibly alongside longer titles that contain it.
            lstSeasons.SelectedItem = lstSeasons.Items.Cast(Of TextBlock).First(Function(t) t.Tag = TheSeason)
            txtSelectedSeason.Text = CType(lstSeasons.SelectedItem, TextBlock).Tag
            ListEpisodes()
        End If
    End Sub

    ''' <summary>
    ''' Stops and drops the watcher and restores the menu to its idle state; it is called after an
    ''' episode is received, when GetEpisodes fails, or from the menu.
    ''' </summary>
    Private Sub StopWaiting()
        Try
            m_ClipboardWatcher.StopWatching()
            m_ClipboardWatcher = Nothing
            mnuGetEpisodes.Visibility = Visibility.Visible
            mnuStopWaiting.Visibility = Visibility.Collapsed
            mnuWaiting.Visibility = Visibility.Collapsed
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Drops a leading "The " in any letter case, so "The Crown" becomes "Crown"; other titles are
    ''' returned unchanged. A Nothing title throws in ToLower, and Nothing is returned after the
    ''' error is shown.
    ''' </summary>
    Private Function TitleFix(Title As String) As String
        Dim retTitle As String = Title
        Try
            If Title.ToLower.StartsWith("the ") Then
                retTitle = Title.Substring(4)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return retTitle
    End Function
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' On tab 2, writes the edit controls back into m_SelectedEpisode and returns to the episode
    ''' list; on any other tab, it returns to the season list.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As RoutedEventArgs) Handles btnBack.Click
        Try
            If tabMain.SelectedIndex = 2 Then
                Dim Episode As clsEpisode = m_SelectedEpisode
                Episode.Episode = txtEpisode.Text
                Episode.Notes = txtNotes.Text
                Episode.Rating = sldRating.Value * 2
                Episode.Watched = chkWatched.IsChecked
                If Episode.Watched Then
                    ' The text is converted to a Date implicitly; text that does not parse throws,
                    ' and fields set before this line keep their new values.
                    Episode.WatchDate = txtWatchDate.Text
                Else
                    ' Date.MinValue marks an episode as never watched throughout the program.
                    Episode.WatchDate = Date.MinValue
                End If
                ' txtDiscNo_TextChanged disables this button for bad input, so only an empty field
                ' or a positive whole number normally reaches here, and an empty field becomes 0.
                If IsNumeric(txtDiscNo.Text) Then
                    Episode.Disc = CInt(txtDiscNo.Text)
                Else
                    Episode.Disc = 0
                End If
                Episode = Nothing

                tabMain.SelectedIndex = 1
                ListEpisodes()
            Else
                tabMain.SelectedIndex = 0
                ListSeasons()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Checking stamps the current time and enables the rating; unchecking zeroes the slider, which
    ''' also zeroes the episode's rating through ValueChanged, and clears the date. The Watched flag
    ''' itself is written only by btnBack_Click.
    ''' </summary>
    Private Sub chkWatched_Click(sender As Object, e As RoutedEventArgs) Handles chkWatched.Click
        If chkWatched.IsChecked Then
            sldRating.IsEnabled = True
            m_SelectedEpisode.WatchDate = Now
            txtWatchDate.Text = Now.ToString
        Else
            sldRating.Value = 0
            sldRating.IsEnabled = False
            m_SelectedEpisode.WatchDate = Date.MinValue
            txtWatchDate.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Removes each selected season, asking first when it has unwatched episodes; only an answer of
    ''' No keeps it. ListSeasons then rebuilds the list from m_SeasonData.
    ''' </summary>
    Private Sub cmnRemoveSeason_Click(sender As Object, e As RoutedEventArgs) Handles cmnRemoveSeason.Click
        Try
            If lstSeasons.SelectedItems.Count > 0 Then
                For i = lstSeasons.SelectedItems.Count - 1 To 0 Step -1
                    Dim Season As String = lstSeasons.SelectedItems(i).tag
                    If CheckSeasonForUnwatched(Season) OrElse MessageBox.Show(String.Format("{0} has unwatched episodes. Do you still want to remove it?", Season), "EpisodeCheck", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.No Then
                        m_SeasonData.Remove(Season)
                        lstSeasons.Items.Remove(Season)
                    End If
                Next
                ListSeasons()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnRemove_Click(sender As Object, e As RoutedEventArgs) Handles cmnRemove.Click
        Try
            If lstEpisodes.SelectedItems.Count > 0 Then
                ' The season key is rebuilt from the first selected episode's title with TitleFix,
                ' which is how AddToSeasonData keyed it; inserted episodes copy Season.Title, so
                ' they resolve the same way.
                Dim seasonName As String = TitleFix(CType(CType(lstEpisodes.SelectedItem, ListBoxItem).Tag, clsEpisode).Title)
                Dim Season As clsSeason = m_SeasonData.Item(seasonName)
                For Each Item As ListBoxItem In lstEpisodes.SelectedItems
                    Dim Episode As clsEpisode = CType(Item.Tag, clsEpisode)
                    Season.Episodes.Remove(Episode)
                Next
                ListEpisodes()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears disc numbers from the selected episode to the end of the season.
    ''' </summary>
    Private Sub cmnuClearDiscs_Click(sender As Object, e As RoutedEventArgs) Handles cmnuClearDiscs.Click
        If lstEpisodes.SelectedIndex >= 0 Then ClearDiscNumbers(lstEpisodes.SelectedIndex)
    End Sub

    Private Sub cmnuEdit_Click(sender As Object, e As RoutedEventArgs) Handles cmnuEdit.Click
        EditEpisode()
    End Sub

    ''' <summary>
    ''' Inserts a placeholder episode after the selected one; with nothing selected, SelectedIndex
    ''' -1 makes the index 0, the start of the season.
    ''' </summary>
    Private Sub cmnuInsert_Click(sender As Object, e As RoutedEventArgs) Handles cmnuInsert.Click
        Try
            Dim index As Integer = lstEpisodes.SelectedIndex + 1
            Dim newEpisode As clsEpisode = New clsEpisode
            Dim Season As clsSeason = m_SeasonData.Item(lstSeasons.SelectedItem.tag)
            Season.Episodes.Insert(index, newEpisode)
            newEpisode.Episode = ">>> Inserted Episode <<<"
            ' The season title is copied so cmnRemove_Click can find the season from this episode.
            newEpisode.Title = Season.Title
            ListEpisodes()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuSelectSeason_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSelectSeason.Click
        Try
            ' Makes the highlighted season the current one, as a double-click does.
            txtSelectedSeason.Text = CType(lstSeasons.SelectedItem, TextBlock).Tag
            ListEpisodes()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuSetTags_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSetTags.Click
        Try
            If lstSeasons.SelectedIndex < 0 Then Exit Sub
            Dim item As TextBlock = lstSeasons.SelectedItem
            Dim season As clsSeason = m_SeasonData.Item(item.Tag)
            ' The dialog receives the season object itself; the tag strip is redrawn the next time
            ' ListEpisodes runs.
            Dim win As winTagSet = New winTagSet(season)
            win.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the watched state and date of every selected episode; the season's LastWatchDate is
    ''' left as it was.
    ''' </summary>
    Private Sub cmnuSetUnwatched_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSetUnwatched.Click
        Try
            If lstEpisodes.SelectedItems.Count > 0 Then
                For Each Item As ListBoxItem In lstEpisodes.SelectedItems
                    Dim Ep As clsEpisode = CType(Item.Tag, clsEpisode)
                    Ep.Watched = False
                    Ep.WatchDate = Date.MinValue
                Next
                ListEpisodes()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marks every selected episode watched now, then stamps the current season's LastWatchDate,
    ''' which BuildRecentlyList sorts on. An empty txtSelectedSeason makes the lookup throw after
    ''' the episodes have already changed.
    ''' </summary>
    Private Sub cmnuSetWatched_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSetWatched.Click
        Try
            If lstEpisodes.SelectedItems.Count > 0 Then
                For Each Item As ListBoxItem In lstEpisodes.SelectedItems
                    Dim Ep As clsEpisode = CType(Item.Tag, clsEpisode)
                    Ep.Watched = True
                    Ep.WatchDate = Now
                Next
                ListEpisodes()
            End If
            Dim Season As clsSeason = m_SeasonData.Item(txtSelectedSeason.Text)
            Season.LastWatchDate = Now
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub lstEpisodes_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles lstEpisodes.ContextMenuOpening
        Try
            ' Insert is enabled only for a single selection, because it inserts relative to
            ' SelectedIndex.
            cmnuInsert.IsEnabled = (lstEpisodes.SelectedItems.Count = 1)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstEpisodes_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles lstEpisodes.MouseDoubleClick
        Try
            EditEpisode()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstSeasons_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles lstSeasons.MouseDoubleClick
        Try
            ' txtSelectedSeason becomes the current-season key that F2, set watched, ShowRecent
            ' exclusion and Closing rely on.
            txtSelectedSeason.Text = CType(lstSeasons.SelectedItem, TextBlock).Tag
            ListEpisodes()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_ClipboardWatcher_EpisodeReceived() Handles m_ClipboardWatcher.EpisodeReceived
        ' Imports first and then stops, so each watch request handles one received episode.
        GetClipboardData()
        StopWaiting()
    End Sub

    ''' <summary>
    ''' One-shot: hides the info banner and drops the timer, so the next banner creates a fresh one.
    ''' </summary>
    Private Sub m_infoTimer_Tick(sender As Object, e As EventArgs) Handles m_infoTimer.Tick
        m_infoTimer.Stop()
        txbInfo.Visibility = Visibility.Collapsed
        m_infoTimer = Nothing
    End Sub

    ''' <summary>
    ''' Saves the seasons, the current season and the scroll interval unless the no-update exit set
    ''' m_NoUpdate; tag definitions are saved in either case.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            If Not m_NoUpdate Then
                m_SaveRestore.Save(m_SeasonData)
                m_SaveRestore.SaveLastSeason(txtSelectedSeason.Text)
                m_SaveRestore.SaveScrollInterval(m_ScrollInterval)
            End If
            clsTags.Save()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The order matters: seasons load before RestoreLastSession looks one up, and m_ScrollInterval
    ''' is read before it because restoring can start a scroll timer. The update check runs last.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            m_SaveRestore.Load(m_SeasonData)
            clsTags.Load()
            m_ScrollInterval = m_SaveRestore.GetScrollInterval
            RestoreLastSession(m_SaveRestore.GetLastSeason)
            txtSearch.Focus()
            Dim NewVer As String = clsUpdate.CheckUpdate()
            If NewVer <> String.Empty Then
                MessageBox.Show($"Version {NewVer} is available.", "EpisodeCheck", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' F1 opens help and F3 shows recent seasons. On tab 1, F2 marks the first unwatched episode
    ''' watched and stamps the season, while Ctrl+F2 unmarks the last watched episode; both then
    ''' relist and save at once.
    ''' </summary>
    Private Sub MainWindow_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyUp
        Try
            If e.Key = System.Windows.Input.Key.F1 Then
                mnuHelp_Click(mnuHelp, Nothing)
            ElseIf e.Key = System.Windows.Input.Key.F2 Then
                If tabMain.SelectedIndex = 1 Then
                    Dim Season As clsSeason = m_SeasonData.Item(txtSelectedSeason.Text)
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        ' Walks from the end so the most recently marked episode, in list order,
                        ' is the one undone.
                        For i = Season.Episodes.Count - 1 To 0 Step -1
                            Dim ep As clsEpisode = Season.Episodes(i)
                            If ep.Watched Then
                                ep.Watched = False
                                ep.WatchDate = Date.MinValue
                                Exit For
                            End If
                        Next

                    Else
                        For Each Episode In Season.Episodes
                            If Not Episode.Watched Then
                                Episode.Watched = True
                                Episode.WatchDate = Now
                                Season.LastWatchDate = Now
                                Exit For
                            End If
                        Next
                    End If
                    ListEpisodes()
                    ' Saves immediately, unlike the other edits, which are saved only in Closing.
                    m_SaveRestore.Save(m_SeasonData)
                End If

            ElseIf e.Key = System.Windows.Input.Key.F3 Then
                ShowRecent()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuClearDiscNum_Click(sender As Object, e As RoutedEventArgs) Handles mnuClearDiscNum.Click
        ClearDiscNumbers(0)
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Try
            Dim win As winAbout = New winAbout
            win.Show()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Disc numbers apply to the season selected in lstSeasons; the list is refreshed even when the
    ''' dialog is cancelled.
    ''' </summary>
    Private Sub mnuAddDiscNum_Click(sender As Object, e As RoutedEventArgs) Handles mnuAddDiscNum.Click
        Try
            Dim win As winAddDiscNumbers = New winAddDiscNumbers
            If win.ShowDialog Then
                With win
                    AssignDiscNumbers(.StartAtFirst, .NumFirstDisc, .NumPerDisc, .DiscsToNumber)
                End With
            End If
            ListEpisodes()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuDefineTags_Click(sender As Object, e As RoutedEventArgs) Handles mnuDefineTags.Click
        Dim win As winTagDefinitons = New winTagDefinitons
        win.ShowDialog()
    End Sub

    Private Sub mnuExitNoupdate_Click(sender As Object, e As RoutedEventArgs) Handles mnuExitNoupdate.Click
        Try
            If MessageBox.Show("This will exit the program, leaving your data file" & vbCrLf _
                               & "the same as when you started the program." & vbCrLf _
                               & "Any changes you have made will be undone." & vbCrLf _
                               & "Is this what you want to do?", "EpisodeCheck", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.Yes Then
                ' The flag must be set before Close, because Closing reads it to skip saving.
                m_NoUpdate = True
                Close()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Close()
    End Sub

    Private Sub mnuGetClipboard_Click(sender As Object, e As RoutedEventArgs) Handles mnuGetClipboard.Click
        GetClipboardData()
    End Sub

    ''' <summary>
    ''' The menu switches to its waiting state before the watcher starts; if GetEpisodes returns
    ''' False, StopWaiting restores the menu at once.
    ''' </summary>
    Private Sub mnuGetEpisodes_Click(sender As Object, e As RoutedEventArgs) Handles mnuGetEpisodes.Click
        Try
            mnuGetEpisodes.Visibility = Visibility.Collapsed
            mnuStopWaiting.Visibility = Visibility.Visible
            mnuWaiting.Visibility = Visibility.Visible
            m_ClipboardWatcher = New clsClipboardWatcher(m_SaveRestore)
            If Not m_ClipboardWatcher.GetEpisodes() Then
                StopWaiting()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuGetXML_Click(sender As Object, e As RoutedEventArgs) Handles mnuGetXML.Click
        Try
            Dim xml As New clsXmlData
            ' Uses the same result codes as the clipboard import: -1 and 0 are errors, and
            ' anything else adds the episodes.
            Select Case xml.GetXmlData
                Case -1
                    MessageBox.Show("That file does not seem to contain exported profiles", "EpisodeCheck", MessageBoxButton.OK, MessageBoxImage.Error)
                Case 0
                    MessageBox.Show("No episode dividers found in the exported file", "EpisodeCheck", MessageBoxButton.OK, MessageBoxImage.Error)
                Case Else
                    AddToSeasonData(xml.Episodes)
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
        Dim HelpFile As String
        Try
            ' The help file is expected beside the executable and is opened only if it exists and
            ' clsBlockTest.BlockTest returns True; otherwise nothing is shown.
            HelpFile = My.Application.Info.DirectoryPath & "\EpisodeCheck.chm"
            If System.IO.File.Exists(HelpFile) Then
                If clsBlockTest.BlockTest(HelpFile) Then
                    Process.Start(HelpFile)
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuOpenFolder_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpenFolder.Click
        clsLog.OpenFolder()
    End Sub

    Private Sub mnuRecent_Click(sender As Object, e As RoutedEventArgs) Handles mnuRecent.Click
        ShowRecent()
    End Sub

    Private Sub mnuSearchNotes_Click(sender As Object, e As RoutedEventArgs) Handles mnuSearchNotes.Click
        Try
            ' The second argument picks the search mode: True here and False in
            ' mnuSearchTitles_Click.
            Dim win As winSearch = New winSearch(m_SeasonData, True)
            win.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuSearchTitles_Click(sender As Object, e As RoutedEventArgs) Handles mnuSearchTitles.Click
        Try
            Dim win As winSearch = New winSearch(m_SeasonData, False)
            win.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click
        Try
            Dim win As winSettings = New winSettings(m_SaveRestore)
            win.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuStopWaiting_Click(sender As Object, e As RoutedEventArgs) Handles mnuStopWaiting.Click
        StopWaiting()
    End Sub

    Private Sub OneDiscAdded()
        ListEpisodes()
    End Sub

    ''' <summary>
    ''' Shows the slider value and stores it doubled; CInt rounds halves to even, so 1.25 becomes
    ''' 2.5 and then 2.
    ''' </summary>
    Private Sub sldRating_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldRating.ValueChanged
        Try
            txtRating.Text = sldRating.Value.ToString
            m_SelectedEpisode.Rating = CInt(sldRating.Value * 2)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Tab 0 hides the top panel, tab 1 shows it with the season name, and tab 2 keeps the panel
    ''' but hides the name; Hidden still reserves its space.
    ''' </summary>
    Private Sub tabMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tabMain.SelectionChanged
        Try
            Select Case tabMain.SelectedIndex
                Case 0
                    spTop.Visibility = Visibility.Collapsed
                    Exit Select
                Case 1
                    spTop.Visibility = Visibility.Visible
                    txtSelectedSeason.Visibility = Visibility.Visible
                    Exit Select
                Case 2
                    txtSelectedSeason.Visibility = Visibility.Hidden
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rejects decimal points, commas, non-numeric text and "0", disabling Back and turning the
    ''' text red; an empty field is accepted and means no disc. The separator checks come first
    ''' because IsNumeric alone accepts values such as "2.5".
    ''' </summary>
    Private Sub txtDiscNo_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtDiscNo.TextChanged
        Try
            Dim isBad As Boolean = False
            If txtDiscNo.Text.Contains(".") Then
                isBad = True
            ElseIf txtDiscNo.Text.Contains(",") Then
                isBad = True
            ElseIf Not (IsNumeric(txtDiscNo.Text) Or txtDiscNo.Text = String.Empty) Then
                isBad = True
            ElseIf txtDiscNo.Text.Trim = "0" Then
                isBad = True
            End If
            If isBad Then
                btnBack.IsEnabled = False
                txtDiscNo.Foreground = Windows.Media.Brushes.Red
            Else
                btnBack.IsEnabled = True
                txtDiscNo.Foreground = Windows.Media.Brushes.Black
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub txtSearch_KeyUp(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyUp
        Try
            ' Clearing the text raises TextChanged, which empties the season list and the current
            ' season.
            If e.Key = System.Windows.Input.Key.Escape Then
                txtSearch.Text = String.Empty
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtSearch.TextChanged
        ' Every change, including one made in code, rebuilds the season list and switches to tab
        ' 0.
        ListSeasons()
        txtSelectedSeason.Text = String.Empty
    End Sub

    ''' <summary>
    ''' A double-click opens the date dialog on the episode's current watch date; a confirmed value
    ''' is stored on the episode at once, and a cancelled dialog changes nothing.
    ''' </summary>
    Private Sub txtWatchDate_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles txtWatchDate.MouseDown
        If e.ClickCount = 2 Then
            Dim wd As winWatched = New winWatched
            wd.Value = m_SelectedEpisode.WatchDate
            wd.Owner = Me
            If wd.ShowDialog Then
                m_SelectedEpisode.WatchDate = wd.Value
                txtWatchDate.Text = m_SelectedEpisode.WatchDate.ToString
            End If
        End If
    End Sub

#End Region

End Class
