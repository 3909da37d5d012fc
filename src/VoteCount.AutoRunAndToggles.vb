Option Explicit On
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Partial Public Class VoteCount
    Inherits Window


    ''' <summary>
    ''' Automatically advances the interface. Run by the Autorun timer
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoAutoRun()

        ' Defaults to continuing; the checks below can only switch it off. They run after the
        ' simulated click, so they test the screen that click has just moved to. AutoRunActive is
        ' read last, so autorun stays off if it was switched off during the click.
        Dim ContinueAutoRun As Boolean = True
        'Simulate button press
        ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))

        'Check for PauseOnFinalResults
        If FinalResultsScreenActive = True And Controller.Preferences.AutoRunPauseOnFinalResults = True Then ContinueAutoRun = False
        'Check for PauseOnCustomSlide
        If CustomSlideActive = True And Controller.Preferences.AutoRunPauseOnCustomSlide = True Then ContinueAutoRun = False

        'Begin next timer waiting phase if should continue.
        'Otherwise stop autorun.
        If ContinueAutoRun = True And AutoRunActive = True Then TimerAutoRun.Start() Else DisableAutoRun()

    End Sub

#Region "Toggle interface"


    ''' <summary>
    ''' Shows or hides the Vote Totals label for each answer.
    ''' </summary>
    ''' <param name="OverwriteState">Accepts an optional string input. If set to "Show", will unconditionally show the totals.</param>
    ''' <remarks>Does not hide the leaderboard, if that is the current interface layout.</remarks>
    Private Sub ToggleVoteTotalsVisibility(Optional OverwriteState As String = "")


        'Add or remove the number of votes. An empty argument toggles, "Show" shows and any other value hides.
        If (VoteTotalsHidden = True And OverwriteState = "") Or OverwriteState = "Show" Then

            'Revealing the totals

            VoteTotalsHidden = False

            ' CurrentMatch is a position into RoundVotes.Values, not a key. Every index in this
            ' match's votes needs a control in GridVotes with a name such as
            ' TextBlock0VotePlayerTotal. If a name is missing, the lookup gives Nothing and
            ' setting Text throws.
            CurrentMatchVotes = RoundVotes.Values(CurrentMatch)

            'Show totals for match
            For CurrentMatchTextBlockIndex As Integer = 0 To CurrentMatchVotes.Count - 1

                'Locate the correct TextBlock control that needs changing
                Dim voteTotalDisplayControl As TextBlock = GridVotes.FindName("TextBlock" & CurrentMatchTextBlockIndex & "VotePlayerTotal")

                'Update the control text to the value from the vote holder
                'Hide the results of the current votes until they are animating
                'Add current votes to leaderboard values
                If CurrentMatchTextBlockIndex < CurrentVoteVisible Then
                    ' Entries before CurrentVoteVisible show the stored leaderboard total
                    ' unchanged.
                    If Leaderboard.ContainsKey(CurrentMatchVotes.Keys(CurrentMatchTextBlockIndex)) = True Then
                        voteTotalDisplayControl.Text = Leaderboard(CurrentMatchVotes.Keys(CurrentMatchTextBlockIndex))
                    Else
                        ' A player with no leaderboard entry shows only this match's votes.
                        voteTotalDisplayControl.Text = CurrentMatchVotes.Values(CurrentMatchTextBlockIndex)
                    End If
                Else
                    ' Later entries show the stored total plus this match's votes. For example, a
                    ' player with 10 stored and 3 here shows 13.
                    If Leaderboard.ContainsKey(CurrentMatchVotes.Keys(CurrentMatchTextBlockIndex)) = True Then
                        voteTotalDisplayControl.Text = Leaderboard(CurrentMatchVotes.Keys(CurrentMatchTextBlockIndex)) + CurrentMatchVotes.Values(CurrentMatchTextBlockIndex)
                    Else
                        voteTotalDisplayControl.Text = CurrentMatchVotes.Values(CurrentMatchTextBlockIndex)
                    End If
                End If

            Next

            'Update leaderboard, if applicable
            If Controller.Preferences.HideLeaderboard = "WhenTotalsHidden" Then ToggleTop5LeaderboardVisibility("Show")
            ' Runs whatever the HideLeaderboard preference is; only the panel's visibility depends
            ' on that preference.
            UpdateLeaderboard(True)

        Else

            'Hiding the totals

            VoteTotalsHidden = True

            CurrentMatchVotes = RoundVotes.Values(CurrentMatch)

            'Clear totals for match
            For CurrentMatchTextBlockIndex As Integer = 0 To CurrentMatchVotes.Count - 1

                'Locate the group's display text control & clear it
                Dim VoteTotalDisplayControl As TextBlock = GridVotes.FindName("TextBlock" & CurrentMatchTextBlockIndex & "VotePlayerTotal")
                VoteTotalDisplayControl.Text = ""

            Next

            'Update leaderboard, if applicable
            ImageLeaderboardPlayerPicture1.Source = Nothing
            ImageLeaderboardPlayerPicture2.Source = Nothing
            ImageLeaderboardPlayerPicture3.Source = Nothing
            ImageLeaderboardPlayerPicture4.Source = Nothing
            ImageLeaderboardPlayerPicture5.Source = Nothing

            TextBlockLeaderboardPlayerName1.Text = ""
            TextBlockLeaderboardPlayerName2.Text = ""
            TextBlockLeaderboardPlayerName3.Text = ""
            TextBlockLeaderboardPlayerName4.Text = ""
            TextBlockLeaderboardPlayerName5.Text = ""

            TextBlockLeaderboardPlayerTotal1.Text = ""
            TextBlockLeaderboardPlayerTotal2.Text = ""
            TextBlockLeaderboardPlayerTotal3.Text = ""
            TextBlockLeaderboardPlayerTotal4.Text = ""
            TextBlockLeaderboardPlayerTotal5.Text = ""

            ' The panel itself is hidden only under this preference. The entries above are blanked
            ' in every case, so a panel left visible shows no names, pictures or totals.
            If Controller.Preferences.HideLeaderboard = "WhenTotalsHidden" Then ToggleTop5LeaderboardVisibility("Hide")


        End If

    End Sub

    ''' <summary>
    ''' Toggles whether the buttons are visible or not. Also handles modifying interface to suit.
    ''' </summary>
    ''' <param name="OverwriteState">Accepts an optional string input. If set to "Show", will unconditionally show the buttons.</param>
    Private Sub ToggleButtonVisibility(Optional OverwriteState As String = "")


        ' An empty argument toggles, "Show" forces the buttons on, and any other value forces them
        ' off.
        If (ButtonsHidden = True And OverwriteState = "") Or OverwriteState = "Show" Then

            'The buttons are currently hidden, so we need to show them

            ButtonsHidden = False

            ' The match and round controls here belong only to the normal match view. The full
            ' leaderboard and final results screens keep their own controls.
            If FullLeaderboardActive = False And FinalResultsScreenActive = False Then

                'Round nav buttons
                ButtonNextRound.Visibility = Windows.Visibility.Visible
                ButtonPreviousRound.Visibility = Windows.Visibility.Visible

                ButtonNextMatch.Visibility = Windows.Visibility.Visible
                ButtonPreviousMatch.Visibility = Windows.Visibility.Visible

                ' The star heights sum to 1.0 (0.28 + 0.28 + 0.16 + 0.28). The hidden layout also
                ' sums to 1.0, but shrinks row 1 to 0.12 and gives the difference to rows 0 and 3.
                GridPresentationHeader.RowDefinitions(0).Height = New GridLength(0.28, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(1).Height = New GridLength(0.28, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(2).Height = New GridLength(0.16, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(3).Height = New GridLength(0.28, GridUnitType.Star)

                'Restore normal interface behaviour
                ViewboxMatchHeading.Visibility = Windows.Visibility.Visible
                ' Makes the round box look editable again after the hidden layout turned it into
                ' plain heading text.
                TextBoxRound.Background = Brushes.White
                TextBoxRound.BorderThickness = New Thickness(1)
                TextBoxRound.Foreground = New SolidColorBrush(Colors.Black)
                ButtonContinuePresentation.Visibility = Windows.Visibility.Visible

                'Restore full leaderboard button
                ButtonFullLeaderboard.Visibility = Windows.Visibility.Visible

            Else
                If FullLeaderboardActive = True Then

                    ' The final results screen has its own buttons, so the full leaderboard close
                    ' button stays off there.
                    If FinalResultsScreenActive = False Then
                        'Restore close button for full leaderboard
                        ViewboxCloseFullLeaderboard.Visibility = Windows.Visibility.Visible
                    End If

                    'Restore active round navigation layout
                    TextBoxRound.Foreground = New SolidColorBrush(Colors.Black)
                    TextBoxRound.Background = Brushes.White
                    TextBoxRound.BorderThickness = New Thickness(1)

                End If

                If FinalResultsScreenActive = True Then
                    ViewboxFinalResultsButtons.Visibility = Windows.Visibility.Visible
                End If

            End If

        Else

            'The buttons are currently shown, so we need to hide them

            ButtonsHidden = True

            If FullLeaderboardActive = False And FinalResultsScreenActive = False Then

                'Round nav buttons
                ButtonNextRound.Visibility = Windows.Visibility.Hidden
                ButtonPreviousRound.Visibility = Windows.Visibility.Hidden
                ' TextColour must be a colour string that ColorConverter accepts, such as a colour
                ' name or #RRGGBB, or this throws a FormatException. The same applies to the full
                ' leaderboard branch below.
                TextBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

                ButtonNextMatch.Visibility = Windows.Visibility.Hidden
                ButtonPreviousMatch.Visibility = Windows.Visibility.Hidden

                ' Row 1 drops from 0.28 to 0.12 and rows 0 and 3 grow from 0.28 to 0.36 each, so
                ' the total stays 1.0.
                GridPresentationHeader.RowDefinitions(0).Height = New GridLength(0.36, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(1).Height = New GridLength(0.12, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(2).Height = New GridLength(0.16, GridUnitType.Star)
                GridPresentationHeader.RowDefinitions(3).Height = New GridLength(0.36, GridUnitType.Star)

                'Make the existing layout occupy the available space for an improved display during presenation
                ViewboxMatchHeading.Visibility = Windows.Visibility.Collapsed
                TextBoxRound.Background = Brushes.Transparent
                TextBoxRound.BorderThickness = New Thickness(0)
                ButtonContinuePresentation.Visibility = Windows.Visibility.Hidden

                'Hide full leaderboard button
                ButtonFullLeaderboard.Visibility = Windows.Visibility.Hidden
            Else
                If FullLeaderboardActive = True Then


                    ViewboxCloseFullLeaderboard.Visibility = Windows.Visibility.Collapsed

                    'Commence setting layout for full leaderboard

                    'Turn active round navigation into a heading
                    TextBoxRound.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
                    TextBoxRound.Background = Brushes.Transparent
                    TextBoxRound.BorderThickness = New Thickness(0)

                End If

                If FinalResultsScreenActive = True Then
                    ViewboxFinalResultsButtons.Visibility = Windows.Visibility.Collapsed
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Toggles whether the top 5 portion of the leaderboard is visible or not.
    ''' </summary>
    ''' <param name="OverwriteState">Accepts an optional string input. If set to "Show", will unconditionally show the top5.</param>
    Public Sub ToggleTop5LeaderboardVisibility(Optional OverwriteState As String = "")

        ' An empty argument toggles, "Show" shows and any other value, such as "Hide", hides.
        If (Top5LeaderboardHidden = True And OverwriteState = "") Or OverwriteState = "Show" Then

            'Top5 is currently not visible, so we need to show it

            Grid.SetColumnSpan(BorderSponsorImageWrapper, 1)
            ' The sponsor wrapper gives up its second column while the top five is showing.
            BorderLeaderboard.Visibility = Windows.Visibility.Visible
            Top5LeaderboardHidden = False

        Else

            'The Top5 is showing, so we need to hide it

            BorderLeaderboard.Visibility = Windows.Visibility.Collapsed
            ' Spanning two columns lets the sponsor images widen across both columns while the
            ' leaderboard is collapsed.
            Grid.SetColumnSpan(BorderSponsorImageWrapper, 2)
            Top5LeaderboardHidden = True

        End If

    End Sub

#End Region

    ''' <summary>
    ''' The getter and setter hand over the list itself, not a copy, so changes the caller makes
    ''' show up in this window's list. The same holds for the three properties below.
    ''' </summary>
    Public Property BackgroundImageLocationListProperty As List(Of List(Of String))
        Get
            Return BackgroundImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            BackgroundImageLocationList = value
        End Set
    End Property

    Public Property SponsorImageLocationListProperty As List(Of List(Of String))
        Get
            Return SponsorImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            SponsorImageLocationList = value
        End Set
    End Property

    Public Property PlayerImageLocationListProperty As List(Of List(Of String))
        Get
            Return PlayerImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            PlayerImageLocationList = value
        End Set
    End Property

    Public Property LogoImageLocationListProperty As List(Of List(Of String))
        Get
            Return LogoImageLocationList
        End Get
        Set(value As List(Of List(Of String)))
            LogoImageLocationList = value
        End Set
    End Property

    Private Sub ButtonFinalResultsClosePresentation_Click(sender As Object, e As RoutedEventArgs) Handles ButtonFinalResultsClosePresentation.Click
        Close()
    End Sub
End Class
