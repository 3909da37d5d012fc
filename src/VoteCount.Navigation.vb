' Drives navigation in a vote-count presentation window: choosing a scheduled presentation,
' stepping through rounds and matches, and revealing each match's vote getters one click at a
' time. The continue button is the central path. Depending on the screen flags and the reveal
' counter, it reveals the next vote, raises the next-match or next-round click, opens the results
' screen, moves to the next scheduled presentation, or offers to close the window. Handlers share
' fields such as ScheduleIndex, CurrentRound, CurrentMatch, CurrentVoteVisible and
' CurrentRevealIndex, and each reads and advances them. Round and match changes clear the shown
' names before new votes load, and revealed votes are added to the running Leaderboard dictionary.
Imports MigraDoc.RtfRendering
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles
Imports System.Printing
Imports System.Windows.Xps
Imports PdfSharp.Pdf
Imports MigraDoc.DocumentObjectModel.Visitors
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Data.SQLite
Imports System.Windows.Media.Animation

Partial Public Class VoteCount
    Inherits System.Windows.Window



    ''' <summary>
    ''' Auto-run starts on load only when three things hold: the preference asks for it, it is not
    ''' already running, and either no custom slide is showing or pausing on custom slides is off.
    ''' VB's And and Or evaluate every operand, not just enough to decide.
    ''' </summary>
    Private Sub VoteCount_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If Me.Controller.Preferences.AutoRunStartOnLoad = True And AutoRunActive = False And (CustomSlideActive = False Or Me.Controller.Preferences.AutoRunPauseOnCustomSlide = False) Then
            EnableAutoRun(False)
        End If
    End Sub

    ''' <summary>
    ''' Adds one entry per schedule item, in schedule order, so a combo box index matches the
    ''' Schedule index used by the selection handler. Items are appended, not replaced.
    ''' </summary>
    Private Sub UpdateScheduleList()
        For Each ScheduleItem As Dictionary(Of String, String) In Schedule
            Me.ComboBoxPresentationTitle.Items.Add(ScheduleItem("PresentationTitle"))
        Next
    End Sub

    Private Sub ComboBoxPresentationTitle_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxPresentationTitle.SelectionChanged
        ' The CurrentlyInitialised flag stops selection changes made before setup completes from
        ' reloading a presentation.
        If CurrentlyInitialised = True Then
            ClearVoteNames()
            ' ScheduleIndex is set before InitialisePresentation runs, so that call reads the
            ' newly chosen schedule entry.
            ScheduleIndex = Me.ComboBoxPresentationTitle.SelectedIndex
            Me.TextBlockPresentationTitle.Text = Me.ComboBoxPresentationTitle.SelectedValue
            ' A schedule title such as "Finals" gives the window title "Finals Presentation".
            Me.Title = Schedule(ScheduleIndex).Item("PresentationTitle") & " Presentation"
            InitialisePresentation()
        End If
    End Sub

    Public Sub SetFullScreen(ByVal SetFull As Boolean)
        ' Window chrome is removed before maximising, and topmost is cleared before restoring.
        ' IsFull records which mode is now active.
        If SetFull = True Then
            Me.WindowStyle = WindowStyle.None
            Me.WindowState = Windows.WindowState.Maximized
            Me.Topmost = True
            IsFull = True
        Else
            Me.Topmost = False
            Me.WindowState = WindowState.Normal
            Me.WindowStyle = WindowStyle.SingleBorderWindow
            IsFull = False
        End If
    End Sub

    Private Sub AnimateControl(ByVal ControltoAnimate As Object, ByVal ControlProperty As DependencyProperty, ByVal Milliseconds As Integer, ByVal FromValue As Integer, ByVal ToValue As Integer)
        ' Builds a one-off double animation from FromValue to ToValue over the given time. Every
        ' call in this file fades opacity from 0 to 1 over 200 ms. The target is typed Object, so
        ' BeginAnimation is resolved late-bound at run time.
        Dim newAnimation As New System.Windows.Media.Animation.DoubleAnimation()
        newAnimation.From = FromValue
        newAnimation.To = ToValue
        newAnimation.Duration = New Duration(TimeSpan.FromMilliseconds(Milliseconds))
        ControltoAnimate.BeginAnimation(ControlProperty, newAnimation)
    End Sub

    Private Sub ButtonContinuePresentation_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonContinuePresentation.Click, ButtonFinalResultsNextPresentation.Click
        Try
            ' The final results and full leaderboard screens are handled first. The vote reveal
            ' logic below runs only when neither screen is active.
            If (FullLeaderboardActive = True Or FinalResultsScreenActive = True) Then
                'can come in here from different screens so one if for it
                If FinalResultsScreenActive = True Then
                    ' While another schedule entry follows, the click hides the final results and
                    ' advances. On the last entry it stops auto-run and asks whether to close
                    ' instead. Neither happens while TimerPauseOnFinalResults is running.
                    If Schedule.Count > (ScheduleIndex + 1) Then
                        If TimerPauseOnFinalResults.IsEnabled = False Then 'dont want to skip the timer
                            FinalResultsScreenActive = False
                            MoveToNextScheduledPresentation()
                            Me.DockPanelFinalResults.Visibility = Windows.Visibility.Hidden
                            Me.ViewboxFinalResultsButtons.Visibility = Windows.Visibility.Hidden
                            Me.ContentControlFinalResults.Content = Nothing
                        End If
                    ElseIf Schedule.Count = (ScheduleIndex + 1) Then
                        If TimerPauseOnFinalResults.IsEnabled = False Then 'dont want to skip the timer
                            If AutoRunActive = True Then
                                DisableAutoRun()
                            End If
                            Dim EndMessageBox As MessageBoxResult = MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo)
                            If EndMessageBox = MessageBoxResult.Yes Then
                                Me.Close()
                            End If
                        End If
                    End If
                End If
                If FullLeaderboardActive = True Then 'this goes here rather than fall through to the full leaderboard bit incase there is another schedyled presenation after the first
                    Me.ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                    Exit Sub
                End If
            Else
                ' Votes are revealed only when the round box text is a known round name. Otherwise
                ' the Else branch logs it and tries the next round.
                If RoundNames.Contains(Me.TextBoxRound.Text) Then
                    Dim NonVoteSlideShown As Boolean = False
                    If CustomSlideActive = True Then
                        If CurrentCustomSlideObject.IsSlideContentHidden() Then 'if the content is hidden with a click
                            CurrentCustomSlideObject.ShowSlide() 'show slide content and return
                            NonVoteSlideShown = True
                        End If
                    End If
                    ' On a custom slide whose content is hidden, the first click only shows the
                    ' content and leaves the reveal state unchanged. Later clicks reveal votes.
                    If NonVoteSlideShown = False Then
                        ' The button stays disabled while the step runs and is re-enabled after
                        ' the Select Case; the Catch re-enables it too.
                        Me.ButtonContinuePresentation.IsEnabled = False
                        ' Control names are built from CurrentRevealIndex, so index 2 looks up
                        ' "TextBlock2VoteTitle", "Image2VotePlayerPicture" and so on. Controls
                        ' named in this pattern must exist in GridVotes for every slot reached.
                        Dim TextBlockVoteTitle As TextBlock = (Me.GridVotes.FindName("TextBlock" & CurrentRevealIndex & "VoteTitle"))
                        Dim TextBlockVoteTitleObscure As TextBlock = Me.GridVotes.FindName("TextBlock" & CurrentRevealIndex & "VoteTitleObscure")
                        Dim TextBlockVotePlayerName As TextBlock = Me.GridVotes.FindName("TextBlock" & CurrentRevealIndex & "VotePlayerName")
                        Dim TextBlockVoteTotal As TextBlock = Me.GridVotes.FindName("TextBlock" & CurrentRevealIndex & "VotePlayerTotal")
                        Dim ImageVotePlayerPicture As Image = Me.GridVotes.FindName("Image" & CurrentRevealIndex & "VotePlayerPicture")
                        'if LoadResults is false then the results screen will load
                        Select Case CurrentVoteVisible
                            Case -1
                                ' Advancing tries these in order: the next match in this round,
                                ' the next round, the results screen (when the leaderboard has
                                ' entries and FinalResultsPlayersToShow is not -1), the next
                                ' scheduled presentation, and finally the close prompt.
                                If CurrentMatch < (MatchesInAllRounds(CurrentRound) - 1) Then
                                    'load next match
                                    Me.TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    Me.ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                                ElseIf CurrentRound < Votes.GetTotalRounds Then
                                    'load next round
                                    Me.TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    Me.ButtonNextRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                                ElseIf Leaderboard.Count > 0 And Me.Controller.Preferences.FinalResultsPlayersToShow <> -1 Then
                                    ' The full leaderboard button is disabled before the results
                                    ' screen loads.
                                    Me.ButtonFullLeaderboard.IsEnabled = False
                                    LoadResultsScreen()
                                Else
                                    If Schedule.Count > ScheduleIndex + 1 Then
                                        MoveToNextScheduledPresentation()
                                    Else
                                        If AutoRunActive = True Then
                                            DisableAutoRun()
                                        End If
                                        Dim EndMessageBox As MessageBoxResult = MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo)
                                        If EndMessageBox = MessageBoxResult.Yes Then
                                            Me.Close()
                                        End If
                                    End If
                                End If
                            Case Is < CurrentVoteGetters - 1
                                TextBlockVotePlayerName.Visibility = Windows.Visibility.Visible
                                TextBlockVoteTotal.Visibility = Windows.Visibility.Visible
                                ' The picture is made visible only when it has an image source,
                                ' but its fade is started either way.
                                If ImageVotePlayerPicture.Source IsNot Nothing Then
                                    ImageVotePlayerPicture.Visibility = Windows.Visibility.Visible
                                End If
                                ' With "Hide", the title itself fades in. With "Obscure", the
                                ' obscuring block is hidden and the real title shown without a
                                ' fade. Any other value leaves the title as it is.
                                If Me.Controller.Preferences.VotesBeforeReveal = "Hide" Then
                                    TextBlockVoteTitle.Visibility = Windows.Visibility.Visible
                                    AnimateControl(TextBlockVoteTitle, TextBlock.OpacityProperty, 200, 0, 1)
                                ElseIf Me.Controller.Preferences.VotesBeforeReveal = "Obscure" Then
                                    TextBlockVoteTitleObscure.Visibility = Windows.Visibility.Hidden
                                    TextBlockVoteTitle.Visibility = Windows.Visibility.Visible
                                End If
                                AnimateControl(TextBlockVotePlayerName, TextBlock.OpacityProperty, 200, 0, 1)
                                AnimateControl(TextBlockVoteTotal, TextBlock.OpacityProperty, 200, 0, 1)
                                AnimateControl(ImageVotePlayerPicture, Image.OpacityProperty, 200, 0, 1)
                                ' RevealFromTop steps the slot index up by one per reveal;
                                ' otherwise it steps down.
                                If RevealFromTop = True Then
                                    CurrentRevealIndex += 1
                                Else
                                    CurrentRevealIndex -= 1
                                End If
                                CurrentVoteVisible += 1
                                Me.TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                ' The revealed player's votes in this match are added to their
                                ' running leaderboard total, creating the entry on first use. A
                                ' zero count adds nothing. Example: a player on 5 who gets 3 here
                                ' moves to 8. CurrentMatchVotes is keyed by the displayed name, so
                                ' the text block must hold exactly that key.
                                If CurrentMatchVotes(TextBlockVotePlayerName.Text) <> 0 Then
                                    If Leaderboard.ContainsKey(TextBlockVotePlayerName.Text) Then
                                        Leaderboard(TextBlockVotePlayerName.Text) += CurrentMatchVotes(TextBlockVotePlayerName.Text)
                                    Else
                                        Leaderboard.Add(TextBlockVotePlayerName.Text, CurrentMatchVotes(TextBlockVotePlayerName.Text))
                                    End If
                                End If
                                ' After a reveal the leaderboard is refreshed with True, while the
                                ' match handlers pass False. The revealed player is then
                                ' highlighted.
                                UpdateLeaderboard(True)
                                HighlightLeaderboardItem(TextBlockVotePlayerName.Text)
                            ' This case does the same reveal for the last vote getter. Instead of
                            ' "(Next Vote)", the button text previews what the next click will do.
                            Case CurrentVoteGetters - 1
                                TextBlockVotePlayerName.Visibility = Windows.Visibility.Visible
                                TextBlockVoteTotal.Visibility = Windows.Visibility.Visible
                                If ImageVotePlayerPicture.Source IsNot Nothing Then
                                    ImageVotePlayerPicture.Visibility = Windows.Visibility.Visible
                                End If
                                If Me.Controller.Preferences.VotesBeforeReveal = "Hide" Then
                                    TextBlockVoteTitle.Visibility = Windows.Visibility.Visible
                                    AnimateControl(TextBlockVoteTitle, TextBlock.OpacityProperty, 200, 0, 1)
                                ElseIf Me.Controller.Preferences.VotesBeforeReveal = "Obscure" Then
                                    TextBlockVoteTitleObscure.Visibility = Windows.Visibility.Hidden
                                    TextBlockVoteTitle.Visibility = Windows.Visibility.Visible
                                End If
                                AnimateControl(TextBlockVotePlayerName, TextBlock.OpacityProperty, 200, 0, 1)
                                AnimateControl(TextBlockVoteTotal, TextBlock.OpacityProperty, 200, 0, 1)
                                AnimateControl(ImageVotePlayerPicture, Image.OpacityProperty, 200, 0, 1)
                                ' The preview follows the same order as the advance path: next
                                ' match, then next round, otherwise final results.
                                If CurrentMatch < MatchesInAllRounds(CurrentRound) - 1 Then
                                    TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Match)"
                                Else
                                    If CurrentRound < Votes.GetTotalRounds Then
                                        TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Round)"
                                    Else
                                        TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(End of Votes." & Environment.NewLine & "Show Final Results)"
                                    End If
                                End If
                                If RevealFromTop = True Then
                                    CurrentRevealIndex += 1
                                Else
                                    CurrentRevealIndex -= 1
                                End If
                                CurrentVoteVisible += 1
                                If CurrentMatchVotes(TextBlockVotePlayerName.Text) <> 0 Then
                                    If Leaderboard.ContainsKey(TextBlockVotePlayerName.Text) Then
                                        Leaderboard(TextBlockVotePlayerName.Text) += CurrentMatchVotes(TextBlockVotePlayerName.Text)
                                    Else
                                        Leaderboard.Add(TextBlockVotePlayerName.Text, CurrentMatchVotes(TextBlockVotePlayerName.Text))
                                    End If
                                End If
                                UpdateLeaderboard(True)
                                HighlightLeaderboardItem(TextBlockVotePlayerName.Text)
                            ' All votes are shown at this point, so this click advances exactly as
                            ' the -1 case does.
                            Case CurrentVoteGetters
                                If CurrentMatch < (MatchesInAllRounds(CurrentRound) - 1) Then
                                    'load next match
                                    Me.TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    Me.ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                                ElseIf CurrentRound < Votes.GetTotalRounds Then
                                    'load next round
                                    Me.TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                                    Me.ButtonNextRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                                ElseIf Leaderboard.Count > 0 And Me.Controller.Preferences.FinalResultsPlayersToShow <> -1 Then
                                    Me.ButtonFullLeaderboard.IsEnabled = False
                                    LoadResultsScreen()
                                Else
                                    If Schedule.Count > ScheduleIndex + 1 Then
                                        MoveToNextScheduledPresentation()
                                    Else
                                        If AutoRunActive = True Then
                                            DisableAutoRun()
                                        End If
                                        Dim EndMessageBox As MessageBoxResult = MessageBox.Show("Close Presentation?", "Presentation Ended", MessageBoxButton.YesNo)
                                        If EndMessageBox = MessageBoxResult.Yes Then
                                            Me.Close()
                                        End If
                                    End If
                                End If
                        End Select
                        ' TextBoxRound is made non-focusable after any reveal step.
                        Me.TextBoxRound.Focusable = False
                        Me.ButtonContinuePresentation.IsEnabled = True
                    End If
                Else
                    ' When the round text is not a known round, the click logs it and raises the
                    ' next-round click. That handler checks RoundNames for the following number
                    ' itself.
                    Me.Controller.LogEvent("VoteCount - ButtonContinuePresentation", "Round " & CurrentRound & " not found")
                    Me.TextBlockContinuePresentationText.Text = "Continue" & Environment.NewLine & "(Next Vote)"
                    Me.ButtonNextRound.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - ButtonContinuePresentation", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
            ' A failed step leaves the button usable, so the presentation can still advance.
            Me.ButtonContinuePresentation.IsEnabled = True
        End Try
    End Sub

    Private Sub ButtonPreviousRound_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonPreviousRound.Click
        Try
            ' Rounds are stepped through the text box. For text "3", CDbl gives 3, minus 1 gives
            ' "2", which must be in RoundNames, and CurrentRound must also be above 1. The
            ' assignment below relies on implicit string-number conversion.
            If CurrentRound > 1 And RoundNames.Contains((CDbl(Me.TextBoxRound.Text) - 1).ToString) Then
                ClearVoteNames()
                Me.TextBoxRound.Text -= 1
                UpdateSponsorImages()
                UpdateBackgroundImage()
                ' Totals are hidden when CurrentRound equals the AutoHideTotalsRound preference.
                ' Any other round leaves their visibility unchanged.
                If Me.Controller.Preferences.AutoHideTotalsRound = CurrentRound Then
                    ToggleVoteTotalsVisibility("Hide")
                End If
            End If
        Catch ex As Exception
            Me.Controller.LogEvent("VoteCount - ButtonPreviousRound", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonNextRound_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonNextRound.Click
        Try
            ' This mirrors the previous-round check, bounded above by Votes.GetTotalRounds. For
            ' text "2", the name "3" must exist.
            If CurrentRound < Votes.GetTotalRounds And RoundNames.Contains((CDbl(Me.TextBoxRound.Text) + 1).ToString) Then
                ClearVoteNames()
                Me.TextBoxRound.Text += 1
                UpdateSponsorImages()
                UpdateBackgroundImage()
                If Me.Controller.Preferences.AutoHideTotalsRound = CurrentRound Then
                    ToggleVoteTotalsVisibility("Hide")
                End If
            End If
        Catch ex As Exception
            Me.Controller.LogEvent("VoteCount - ButtonNextRound", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonPreviousMatch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonPreviousMatch.Click
        Try
            ' Matches are zero-based, so Previous stops at match 0. Names are cleared and the
            ' leaderboard refreshed before the new match's votes are loaded.
            If CurrentMatch > 0 And RoundNames.Contains(Me.TextBoxRound.Text) Then
                ClearVoteNames()
                CurrentMatch -= 1
                UpdateLeaderboard(False)
                LoadCurrentMatchVotes()
                ' Button states are reset on each move. Reaching match 0 disables Previous, and
                ' Next is re-enabled because a later match exists.
                If CurrentMatch <= 0 Then
                    Me.ButtonPreviousMatch.IsEnabled = False
                End If
                Me.ButtonNextMatch.IsEnabled = True
            End If
        Catch ex As Exception
            Me.Controller.LogEvent("VoteCount - ButtonPreviousMatch", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonNextMatch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonNextMatch.Click
        Try
            ' The last match index is the round's match count minus 1. With 4 matches, Next works
            ' from 0 to 2 and is disabled on reaching 3.
            If CurrentMatch < (MatchesInAllRounds(CurrentRound) - 1) And RoundNames.Contains(Me.TextBoxRound.Text) Then
                ClearVoteNames()
                CurrentMatch += 1
                UpdateLeaderboard(False)
                LoadCurrentMatchVotes()
                If CurrentMatch >= (MatchesInAllRounds(CurrentRound) - 1) Then
                    Me.ButtonNextMatch.IsEnabled = False
                End If
                Me.ButtonPreviousMatch.IsEnabled = True
            End If
        Catch ex As Exception
            Me.Controller.LogEvent("VoteCount - ButtonNextMatch", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ImageMatchMarker_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The match number is the sender's Name with every non-digit removed, so a marker named
        ' "Marker12" selects match 12. The string is converted implicitly for CurrentMatch. This
        ' path does no range check and leaves the Previous and Next button states as they are.
        CurrentMatch = Regex.Replace(sender.Name, "[^\d]", "")
        ClearVoteNames()
        UpdateLeaderboard(False)
        LoadCurrentMatchVotes()
    End Sub

End Class 'vote count window
