' Prepares the vote-count window for the schedule entry at ScheduleIndex and resets it so a
' presentation can start over. Colours, fonts and timer handlers are applied once, guarded by
' CurrentlyInitialised. Every call then stops the timers and auto-run, closes overlays, and
' rebuilds the round, match, leaderboard and vote collections. It then loads either a vote file,
' building one named grid row per vote count so storyboards can find the elements, or a custom
' slide group treated as a single round. Auto-run is resumed at the end only if it was running
' when the call began, and any exception is logged and shown rather than thrown.
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Resources
Imports System.Windows.Markup
Imports System.Windows
Imports System.IO.Packaging
Imports System.IO
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles
Partial Public Class VoteCount
    Inherits System.Windows.Window

    ''' <summary>
    ''' Built to run more than once: the styling block runs only until it first succeeds, while
    ''' everything after it runs on every call. A second call therefore puts the presentation back
    ''' at round 1, or at the schedule's StartRound, with freshly loaded votes.
    ''' </summary>
    Public Sub InitialisePresentation()

        ' Any exception, including a bad colour string or a failing vote load, is caught at the
        ' end, logged and shown. If it is thrown before CurrentlyInitialised is set, the styling
        ' block runs again on the next call.
        Try

            ' This one-time block runs only while CurrentlyInitialised is False. Each AddHandler
            ' in it is preceded by RemoveHandler, so running it again after a failed call does
            ' not make a timer tick call its handler twice.
            If Not CurrentlyInitialised Then

                ' The schedule row's PresentationTitle gets " Presentation" appended, so a title
                ' of "Finals" gives a window caption of "Finals Presentation".
                Title = Schedule(ScheduleIndex).Item("PresentationTitle") & " Presentation"

                ' The trial message is hidden only when the licence is not a trial and demo mode
                ' is off. If either holds, the message is shown and the header image is hidden to
                ' make room for it.
                If Not Controller.IsTrialLicence() And Not Controller.IsDemoMode() Then
                    TextBlockTrialMessage.Visibility = Visibility.Hidden
                Else
                    TextBlockTrialMessage.Visibility = Visibility.Visible
                    ImageHeader.Visibility = Visibility.Hidden
                End If
                ' The window starts with no mouse cursor.
                WindowVoteCount.Cursor = Cursors.None

                ' ButtonsHidden is only ever set to True here, never cleared. Its value is applied
                ' on every call further down through ToggleButtonVisibility.
                If Controller.Preferences().HideButtons Then
                    ButtonsHidden = True
                End If

                ' Only the value "Small" changes these rows, shrinking the leaderboard extension
                ' to 0.7 star and the sponsor bar to 0.6 star. Any other value keeps the heights
                ' from markup.
                If Controller.Preferences().ImageBarSize = "Small" Then
                    RowDefinitionLeaderboardExtension.Height = New System.Windows.GridLength(0.7, System.Windows.GridUnitType.Star)
                    RowDefinitionSponsorBar.Height = New System.Windows.GridLength(0.6, System.Windows.GridUnitType.Star)
                End If

                ' The main, hide-cursor and pause-on-final-results timers tick once a second, and
                ' the key-press timer ticks every 200 ms. TimerAutoRun gets its handler here but
                ' no interval in this method.
                Timer.Interval = TimeSpan.FromMilliseconds(1000)
                RemoveHandler Timer.Tick, AddressOf OnTimedEvent
                AddHandler Timer.Tick, AddressOf OnTimedEvent
                TimerHideCursor.Interval = TimeSpan.FromMilliseconds(1000)
                RemoveHandler TimerHideCursor.Tick, AddressOf OnTimedEventHideCursor
                AddHandler TimerHideCursor.Tick, AddressOf OnTimedEventHideCursor
                TimerDisableKeyPress.Interval = TimeSpan.FromMilliseconds(200)
                RemoveHandler TimerDisableKeyPress.Tick, AddressOf OnTimedEventDisableKeyPress
                AddHandler TimerDisableKeyPress.Tick, AddressOf OnTimedEventDisableKeyPress
                TimerPauseOnFinalResults.Interval = TimeSpan.FromMilliseconds(1000)
                RemoveHandler TimerPauseOnFinalResults.Tick, AddressOf OnTimedEventPauseOnFinalResults
                AddHandler TimerPauseOnFinalResults.Tick, AddressOf OnTimedEventPauseOnFinalResults
                RemoveHandler TimerAutoRun.Tick, AddressOf OnTimedEventAutoRun
                AddHandler TimerAutoRun.Tick, AddressOf OnTimedEventAutoRun

                ' In gradient mode the header and match-vote panels run from the start colour to
                ' the end colour, while the leaderboard runs the other way. The window background
                ' is a vertical gradient with the start colour at the top.
                If Controller.Preferences().UseGradient Then
                    BorderHeaderGradient0.Color = Controller.GetThemeColourStart()
                    BorderHeaderGradient1.Color = Controller.GetThemeColourEnd()

                    BorderMatchVotesGradient0.Color = Controller.GetThemeColourStart()
                    BorderMatchVotesGradient1.Color = Controller.GetThemeColourEnd()

                    BorderLeaderboardGradient0.Color = Controller.GetThemeColourEnd()
                    BorderLeaderboardGradient1.Color = Controller.GetThemeColourStart()

                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    ' Brush opacity fades only the background fill, not the child elements drawn
                    ' over it.
                    GridWrapper.Background.Opacity = Controller.Preferences().BackgroundOpacity
                Else

                    ' In flat mode each panel is filled with the start colour alone and outlined
                    ' in the end colour. The header gets only a 5-unit bottom edge, the match-vote
                    ' panel a 5-unit edge on all sides, and the leaderboard 5 units on its left
                    ' and top.
                    BorderHeaderGradient0.Color = Controller.GetThemeColourStart()
                    BorderHeaderGradient1.Color = Controller.GetThemeColourStart()
                    BorderHeader.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd)
                    BorderHeader.BorderThickness = New Thickness(0, 0, 0, 5)

                    BorderMatchVotesGradient0.Color = Controller.GetThemeColourStart()
                    BorderMatchVotesGradient1.Color = Controller.GetThemeColourStart()
                    BorderMatchVotes.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd)
                    BorderMatchVotes.BorderThickness = New Thickness(5)

                    BorderLeaderboardGradient0.Color = Controller.GetThemeColourStart()
                    BorderLeaderboardGradient1.Color = Controller.GetThemeColourStart()
                    BorderLeaderboard.BorderBrush = New SolidColorBrush(Controller.GetThemeColourEnd)
                    BorderLeaderboard.BorderThickness = New Thickness(5, 5, 0, 0)

                    ' Both gradient stops use the end colour, so the background is a solid end
                    ' colour while staying a LinearGradientBrush like the gradient case.
                    GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                    GridWrapper.Background.Opacity = Controller.Preferences().BackgroundOpacity
                End If


                ' TextColour is parsed by the WPF ColorConverter, which accepts forms such as
                ' "#FFFFFF" or a named colour. An unparsable value throws and falls to the catch
                ' block, before CurrentlyInitialised is set. Each control gets its own brush
                ' instance.
                TextBoxRound.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockRoundHeading.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockTotalRounds.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockPresentationTitle.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockMatchHeading.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockMatchName.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockTrialMessage.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlock0VoteTitleObscure.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlock0VoteTitle.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlock0VotePlayerName.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlock0VotePlayerTotal.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardHeading.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerName1.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerName2.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerName3.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerName4.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerName5.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerTotal1.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerTotal2.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerTotal3.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerTotal4.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                TextBlockLeaderboardPlayerTotal5.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                HyperlinkCloseFullLeaderboard.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))

                ' Two font preferences split the text: FontHeadings for titles and headings, and
                ' FontVotes for the round number, player names and totals.
                TextBlockRoundHeading.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBoxRound.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockTotalRounds.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBlockPresentationTitle.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                ComboBoxPresentationTitle.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBlockMatchHeading.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBlockMatchName.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBlockTrialMessage.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBlockLeaderboardHeading.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBlockLeaderboardPlayerName1.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerTotal1.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerName2.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerTotal2.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerName3.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerTotal3.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerName4.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerTotal4.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerName5.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlockLeaderboardPlayerTotal5.FontFamily = New FontFamily(Controller.Preferences().FontVotes)

                TextBlock0VoteTitle.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBlock0VoteTitleObscure.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                TextBlock0VotePlayerName.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                TextBlock0VotePlayerTotal.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
            End If

            ' AutoRunRestart records that auto-run was running before DisableAutoRun stops it, so
            ' the end of this method can start it again once the new presentation is set up.
            If AutoRunActive Then
                AutoRunRestart = True
            End If
            DisableAutoRun()

            ' Stopping every timer here keeps ticks from the previous run from firing while the
            ' grid and collections are being rebuilt.
            Timer.Stop()
            TimerDisableKeyPress.Stop()
            TimerHideCursor.Stop()
            TimerPauseOnFinalResults.Stop()

            ' A custom slide left showing from an earlier run is hidden and its flag cleared, so
            ' the auto-run resume check at the end sees no active slide.
            If CustomSlideActive Then
                DockPanelCustomSlide.Visibility = Visibility.Hidden
                CustomSlideActive = False
            End If

            ' Raising Click on ButtonFullLeaderboard runs that button's click handler as if the
            ' user had pressed it, reusing its close logic instead of repeating it here.
            If FullLeaderboardActive Then
                ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
            End If

            ' Button visibility is reapplied on every call, so it follows ButtonsHidden even when
            ' the styling block is skipped.
            If ButtonsHidden Then
                ToggleButtonVisibility("Hide")
            Else
                ToggleButtonVisibility("Show")
            End If

            ' The round controls are shown and the header row is reset to 0.6 star. The custom
            ' slide branch below collapses the round controls again.
            WrapPanelRoundWrapper.Visibility = Visibility.Visible
            RowDefinitionHeader.Height = New System.Windows.GridLength(0.6, System.Windows.GridUnitType.Star)
            ' Repeats the background choice from the styling block, so the gradient or flat
            ' background is restored on every call, not only the first.
            If Controller.Preferences().UseGradient Then
                GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                GridWrapper.Background.Opacity = Controller.Preferences().BackgroundOpacity
            Else
                GridWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourEnd(), Controller.GetThemeColourEnd(), New Point(0.5, 0), New Point(0.5, 1))
                GridWrapper.Background.Opacity = Controller.Preferences().BackgroundOpacity
            End If

            ' Only the "Always" setting hides the top-5 leaderboard here. Nothing in this method
            ' shows it again for other settings.
            If Controller.Preferences().HideLeaderboard = "Always" Then
                ToggleTop5LeaderboardVisibility("Hide")
            End If


            ' New collection instances replace the old ones, so no leaderboard totals, round names
            ' or votes from the previous presentation carry over.
            CurrentBackgroundIndex = 0
            CurrentRound = 1
            CurrentMatch = 0
            CurrentVoteVisible = 0
            Leaderboard = New Dictionary(Of String, Integer)
            MaxVoteGetters = 0
            RoundNames = New ArrayList
            MatchesInAllRounds = New Dictionary(Of String, Integer)
            AllVotesByRound = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Integer)))

            TextBoxRound.Text = ""

            ' Only these two PresentationType values are handled. Any other value leaves
            ' IsVotesPresentation as the previous call set it.
            If Schedule(ScheduleIndex).Item("PresentationType") = "VoteFile" Then
                IsVotesPresentation = True
            ElseIf Schedule(ScheduleIndex).Item("PresentationType") = "CustomSlideGroup" Then
                IsVotesPresentation = False
            End If

            ' Votes are cleared before either branch, so a custom slide group also starts from an
            ' empty vote store.
            Votes.ClearVotes()
            If IsVotesPresentation Then
                Dim fileToLoad As String = ""

                ' The file is resolved in order. Demo mode takes the name as given without
                ' checking the disk. Otherwise the name is tried as an existing path, and then as
                ' ProjectFolderVotes & name & ".csv". The folder is joined by plain concatenation,
                ' so it must end with a path separator. If nothing matches, fileToLoad stays
                ' empty.
                If Not String.IsNullOrWhiteSpace(Schedule(ScheduleIndex).Item("VoteFileName")) Then

                    If Controller.IsDemoMode() Then
                        fileToLoad = Schedule(ScheduleIndex).Item("VoteFileName")
                    ElseIf File.Exists(Schedule(ScheduleIndex).Item("VoteFileName")) Then
                        fileToLoad = Schedule(ScheduleIndex).Item("VoteFileName")
                    ElseIf File.Exists(Controller.Preferences().ProjectFolderVotes & Schedule(ScheduleIndex).Item("VoteFileName") & ".csv") Then
                        fileToLoad = Controller.Preferences().ProjectFolderVotes & Schedule(ScheduleIndex).Item("VoteFileName") & ".csv"
                    End If

                End If

                ' When the schedule row carries the vote data itself, that text is validated and
                ' VoteFile only records the resolved name. Otherwise VoteFile is set first and
                ' validation is called with an empty argument. In both cases an invalid file
                ' disables Continue and shows a message, but setup carries on with whatever votes
                ' were loaded.
                If Not String.IsNullOrWhiteSpace(Schedule(ScheduleIndex).Item("VoteFileData")) Then
                    If Votes.ValidateAndGetVotes(Schedule(ScheduleIndex).Item("VoteFileData")) Then
                        Votes.VoteFile = fileToLoad
                    Else
                        ButtonContinuePresentation.IsEnabled = False
                        MessageBox.Show("Vote File Invalid.", "Error")
                    End If
                Else
                    Votes.VoteFile = fileToLoad
                    If Not Votes.ValidateAndGetVotes("") Then
                        ButtonContinuePresentation.IsEnabled = False
                        MessageBox.Show("Vote File Invalid.", "Error")
                    End If
                End If

                ' Mismatched display and reveal orders set this to False, and matching orders set
                ' it back to True.
                If Controller.Preferences().DisplayOrder = "Asc" And Controller.Preferences().RevealOrder = "Desc" Then
                    ' For example, ascending display with descending reveal gives False. Asc/Asc,
                    ' Desc/Desc and any other value give True.
                    RevealFromTop = False
                ElseIf Controller.Preferences().DisplayOrder = "Desc" And Controller.Preferences().RevealOrder = "Asc" Then
                    RevealFromTop = False
                Else
                    RevealFromTop = True
                End If

                'pick highest vote count
                For Each row As Array In Votes.GetAllVotes()
                    ' Each row holds two leading fields followed by name-and-total pairs, so an
                    ' 8-item row has (8 − 2) / 2 = 3 vote getters. The division is floating point:
                    ' a 7-item row gives 2.5, which beats a maximum of 2, but CInt rounds 2.5 to
                    ' even and stores 2.
                    If (row.Length - 2) / 2 > MaxVoteGetters Then
                        MaxVoteGetters = CInt((row.Length - 2) / 2)
                    End If
                Next

                ' A MaxPlayers of 0 means no cap. With MaxPlayers 5 and 8 vote getters, the votes
                ' are converted for 5 per screen and only 5 rows are built.
                If Controller.Preferences().MaxPlayers > 0 And Controller.Preferences().MaxPlayers < MaxVoteGetters Then
                    Votes.ConvertVotesForMaxPlayersPerScreen(Controller.Preferences().MaxPlayers)
                    MaxVoteGetters = Controller.Preferences().MaxPlayers
                End If

                ' These lists are read after any per-screen conversion, so they reflect the capped
                ' layout.
                RoundNames = Votes.GetRoundNameList()
                MatchesInAllRounds = Votes.GetMatchesInAllRounds(True)
                AllVotesByRound = Votes.GetAllVotesByRound(True, True)

                ' StartRound is used only when it is numeric and between 1 and the total number of
                ' rounds. For example, with 10 rounds a StartRound of 12 is ignored and
                ' CurrentRound stays at 1.
                If IsNumeric(Schedule(ScheduleIndex).Item("StartRound")) Then
                    If Schedule(ScheduleIndex).Item("StartRound") > 0 And Schedule(ScheduleIndex).Item("StartRound") <= Votes.GetTotalRounds() Then
                        CurrentRound = CInt(Schedule(ScheduleIndex).Item("StartRound"))
                    End If
                End If

                If Votes.GetTotalRounds() > 0 Then

                    ' More vote rows means smaller text: 1 getter gives 45, 5 gives 26 and 8 gives
                    ' 18. A count of 0, or more than 8, keeps the default of 16.
                    Dim voteboxFontSize As Integer = 16
                    Select Case MaxVoteGetters
                        Case 1
                            voteboxFontSize = 45
                        Case 2
                            voteboxFontSize = 40
                        Case 3
                            voteboxFontSize = 32
                        Case 4
                            voteboxFontSize = 30
                        Case 5
                            voteboxFontSize = 26
                        Case 6
                            voteboxFontSize = 22
                        Case 7
                            voteboxFontSize = 20
                        Case 8
                            voteboxFontSize = 18
                    End Select

                    TextBlock0VoteTitle.FontSize = voteboxFontSize
                    TextBlock0VoteTitleObscure.FontSize = voteboxFontSize
                    TextBlock0VotePlayerName.FontSize = voteboxFontSize
                    TextBlock0VotePlayerTotal.FontSize = voteboxFontSize

                    ' The row count is captured before rows are removed, because the removal loop
                    ' below needs the original number.
                    Dim rowCountGridVotes As Integer = GridVotes.RowDefinitions.Count

                    ' Setup Presentation Animation

                    Dim rowPosition As Integer = MaxVoteGetters - 1

                    ' Row 0 is the "0 Votes" row defined in markup and is kept. Removing index 1
                    ' repeatedly leaves only row 0, whatever number of rows the last presentation
                    ' built; the children of those rows go with them.
                    For Each RowChild As UIElement In GridVotes.Children.Cast(Of UIElement).Where(Function(c) Grid.GetRow(c) > 0).ToList()
                        GridVotes.Children.Remove(RowChild)
                    Next
                    ' Removes index 1 once for each row beyond row 0. For example, 6 rows give 5
                    ' removals, because each removal shifts the next row down into index 1.
                    For k = 1 To rowCountGridVotes - 1
                        GridVotes.RowDefinitions.RemoveAt(1)
                    Next



                    ' Row 0 already covers zero votes, so rows 1 to MaxVoteGetters − 1 are added,
                    ' one per further vote count. MaxVoteGetters of 4 adds rows 1, 2 and 3. A
                    ' value of 1 or less adds none.
                    For k = 1 To MaxVoteGetters - 1

                        GridVotes.RowDefinitions.Add(New RowDefinition)

                        Dim Border = New System.Windows.Controls.Border
                        Dim TextBlockVoteTitle = New System.Windows.Controls.TextBlock
                        Dim TextBlockVoteTitleObscure = New System.Windows.Controls.TextBlock
                        Dim ImagePlayer = New System.Windows.Controls.Image
                        Dim TextBlockPlayerName = New System.Windows.Controls.TextBlock
                        Dim TextBlockPlayerTotal = New System.Windows.Controls.TextBlock
                        Dim ViewboxVoteTitle = New System.Windows.Controls.Viewbox
                        Dim ViewboxVoteTitleObscure = New System.Windows.Controls.Viewbox
                        Dim ViewboxPlayerName = New System.Windows.Controls.Viewbox
                        Dim ViewboxPlayerTotal = New System.Windows.Controls.Viewbox
                        Dim GridVoteTitleWrapper = New System.Windows.Controls.Grid
                        Dim GridWrapper = New System.Windows.Controls.Grid
                        Dim GridImagePlayerWrapper = New System.Windows.Controls.Grid


                        ' Row k is labelled, for example, "3 Votes". A hidden "# Votes" twin sits
                        ' in the same cell so the real count can be swapped out of view.
                        TextBlockVoteTitle.Text = k & " Votes"
                        TextBlockVoteTitleObscure.Text = "# Votes"
                        TextBlockVoteTitleObscure.Visibility = Visibility.Hidden
                        ' A 1-unit grey top border across all four columns separates this row from
                        ' the one above.
                        Border.BorderThickness = New Thickness(0, 1, 0, 0)
                        Border.BorderBrush = New SolidColorBrush(System.Windows.Media.Color.FromRgb(122, 122, 122))
                        Grid.SetRow(Border, k)
                        Grid.SetColumnSpan(Border, 4)
                        GridVotes.Children.Add(Border)

                        ViewboxPlayerName.VerticalAlignment = Windows.VerticalAlignment.Center
                        ViewboxPlayerName.HorizontalAlignment = Windows.HorizontalAlignment.Left

                        ' All three wrapper grids use a three-row layout, which keeps their
                        ' Viewbox in the middle band of 60% or 70% with margins above and below.
                        GridVoteTitleWrapper.RowDefinitions.Add(New RowDefinition)
                        GridVoteTitleWrapper.RowDefinitions.Add(New RowDefinition)
                        GridVoteTitleWrapper.RowDefinitions.Add(New RowDefinition)
                        GridVoteTitleWrapper.RowDefinitions(0).Height = New Windows.GridLength(0.2, Windows.GridUnitType.Star)
                        GridVoteTitleWrapper.RowDefinitions(1).Height = New Windows.GridLength(0.6, Windows.GridUnitType.Star)
                        GridVoteTitleWrapper.RowDefinitions(2).Height = New Windows.GridLength(0.2, Windows.GridUnitType.Star)

                        GridWrapper.RowDefinitions.Add(New RowDefinition)
                        GridWrapper.RowDefinitions.Add(New RowDefinition)
                        GridWrapper.RowDefinitions.Add(New RowDefinition)
                        GridWrapper.RowDefinitions(0).Height = New Windows.GridLength(0.15, Windows.GridUnitType.Star)
                        GridWrapper.RowDefinitions(1).Height = New Windows.GridLength(0.7, Windows.GridUnitType.Star)
                        GridWrapper.RowDefinitions(2).Height = New Windows.GridLength(0.15, Windows.GridUnitType.Star)

                        GridImagePlayerWrapper.RowDefinitions.Add(New RowDefinition)
                        GridImagePlayerWrapper.RowDefinitions.Add(New RowDefinition)
                        GridImagePlayerWrapper.RowDefinitions.Add(New RowDefinition)
                        GridImagePlayerWrapper.RowDefinitions(0).Height = New Windows.GridLength(0.2, Windows.GridUnitType.Star)
                        GridImagePlayerWrapper.RowDefinitions(1).Height = New Windows.GridLength(0.6, Windows.GridUnitType.Star)
                        GridImagePlayerWrapper.RowDefinitions(2).Height = New Windows.GridLength(0.2, Windows.GridUnitType.Star)


                        ' register wpfelement as a name in order to use a storyboard
                        TextBlockVoteTitle.Name = "TextBlock" & k & "VoteTitle"
                        TextBlockVoteTitleObscure.Name = "TextBlock" & k & "VoteTitleObscure"
                        ImagePlayer.Name = "Image" & k & "VotePlayerPicture"
                        TextBlockPlayerName.Name = "TextBlock" & k & "VotePlayerName"
                        TextBlockPlayerTotal.Name = "TextBlock" & k & "VotePlayerTotal"

                        TextBlockVoteTitle.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                        TextBlockVoteTitleObscure.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                        TextBlockPlayerName.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                        TextBlockPlayerTotal.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(Controller.Preferences().TextColour))
                        TextBlockPlayerName.Opacity = 90
                        TextBlockPlayerTotal.Opacity = 90
                        TextBlockVoteTitle.FontSize = voteboxFontSize
                        TextBlockVoteTitleObscure.FontSize = voteboxFontSize
                        TextBlockPlayerName.FontSize = voteboxFontSize
                        TextBlockPlayerTotal.FontSize = voteboxFontSize
                        TextBlockVoteTitle.VerticalAlignment = Windows.VerticalAlignment.Center
                        TextBlockVoteTitleObscure.VerticalAlignment = Windows.VerticalAlignment.Center
                        TextBlockPlayerName.VerticalAlignment = Windows.VerticalAlignment.Center
                        TextBlockPlayerTotal.VerticalAlignment = Windows.VerticalAlignment.Center
                        TextBlockPlayerTotal.HorizontalAlignment = Windows.HorizontalAlignment.Center
                        TextBlockVoteTitle.FontWeight = FontWeights.Medium
                        TextBlockVoteTitleObscure.FontWeight = FontWeights.Medium
                        TextBlockPlayerName.FontWeight = FontWeights.Medium
                        TextBlockPlayerTotal.FontWeight = FontWeights.Medium
                        TextBlockVoteTitle.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                        TextBlockVoteTitleObscure.FontFamily = New FontFamily(Controller.Preferences().FontHeadings)
                        TextBlockPlayerName.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                        TextBlockPlayerTotal.FontFamily = New FontFamily(Controller.Preferences().FontVotes)
                        TextBlockPlayerName.TextTrimming = TextTrimming.CharacterEllipsis
                        TextBlockVoteTitle.Padding = New Thickness(5, 0, 30, 0)
                        TextBlockVoteTitleObscure.Padding = New Thickness(5, 0, 30, 0)
                        ImagePlayer.Margin = New Thickness(2, 2, 5, 2)
                        ' The player picture has a fixed width of 120 plus small margins, whatever
                        ' the window size.
                        ImagePlayer.Width = 120

                        Grid.SetRow(GridVoteTitleWrapper, k)
                        Grid.SetRow(ImagePlayer, k)
                        Grid.SetRow(GridWrapper, k)
                        Grid.SetRow(GridImagePlayerWrapper, k)

                        ' Each vote row has four columns: 0 the vote title, 1 the player picture,
                        ' 2 the player name and 3 the total.
                        Grid.SetColumn(GridVoteTitleWrapper, 0)
                        Grid.SetColumn(ImagePlayer, 1)
                        Grid.SetColumn(GridWrapper, 2)
                        Grid.SetColumn(GridImagePlayerWrapper, 3)

                        ' Each Viewbox sits in the middle row of its wrapper and scales its
                        ' TextBlock to fit, so the fixed font size sets the proportions rather
                        ' than the final size.
                        Grid.SetRow(ViewboxVoteTitle, 1)
                        Grid.SetRow(ViewboxVoteTitleObscure, 1)
                        Grid.SetRow(ViewboxPlayerName, 1)
                        Grid.SetRow(ViewboxPlayerTotal, 1)

                        ViewboxVoteTitle.Child = TextBlockVoteTitle
                        ViewboxVoteTitleObscure.Child = TextBlockVoteTitleObscure
                        ViewboxPlayerName.Child = TextBlockPlayerName
                        ViewboxPlayerTotal.Child = TextBlockPlayerTotal

                        GridVoteTitleWrapper.Children.Add(ViewboxVoteTitle)
                        GridVoteTitleWrapper.Children.Add(ViewboxVoteTitleObscure)
                        GridWrapper.Children.Add(ViewboxPlayerName)
                        GridImagePlayerWrapper.Children.Add(ViewboxPlayerTotal)

                        'add to the form
                        GridVotes.Children.Add(GridVoteTitleWrapper)
                        GridVotes.Children.Add(ImagePlayer)

                        GridVotes.Children.Add(GridWrapper)
                        GridVotes.Children.Add(GridImagePlayerWrapper)


                        'then register name MUST be after added to form
                        If Me.FindName("TextBlock" & k & "VoteTitle") IsNot Nothing Then
                            Me.UnregisterName("TextBlock" & k & "VoteTitle")
                            Me.UnregisterName("TextBlock" & k & "VoteTitleObscure")
                            Me.UnregisterName("TextBlock" & k & "VotePlayerName")
                            Me.UnregisterName("ViewBox" & k & "VoteTitle")
                            Me.UnregisterName("ViewBox" & k & "VoteTitleObscure")
                            Me.UnregisterName("ViewBox" & k & "VotePlayerName")
                            Me.UnregisterName("ViewBox" & k & "VotePlayerTotal")
                            Me.UnregisterName("TextBlock" & k & "VotePlayerTotal")
                            Me.UnregisterName("Image" & k & "VotePlayerPicture")
                        End If

                        ' Nine names are registered per row: four TextBlocks, four Viewboxes and
                        ' the picture. Each has k in it, such as "TextBlock3VotePlayerName", so a
                        ' row can be found from its vote count.
                        Me.RegisterName("TextBlock" & k & "VoteTitle", TextBlockVoteTitle)
                        Me.RegisterName("TextBlock" & k & "VoteTitleObscure", TextBlockVoteTitleObscure)
                        Me.RegisterName("TextBlock" & k & "VotePlayerName", TextBlockPlayerName)
                        Me.RegisterName("ViewBox" & k & "VoteTitle", ViewboxVoteTitle)
                        Me.RegisterName("ViewBox" & k & "VoteTitleObscure", ViewboxVoteTitleObscure)
                        Me.RegisterName("ViewBox" & k & "VotePlayerName", ViewboxPlayerName)
                        Me.RegisterName("ViewBox" & k & "VotePlayerTotal", ViewboxPlayerTotal)
                        Me.RegisterName("TextBlock" & k & "VotePlayerTotal", TextBlockPlayerTotal)
                        Me.RegisterName("Image" & k & "VotePlayerPicture", ImagePlayer)

                        rowPosition -= 1

                    Next

                    ' Images are reloaded for each presentation: cleared first, then sponsor,
                    ' background, player and logo images. The player list filled here decides
                    ' whether leaderboard pictures are shown just below.
                    ClearImages()
                    InitialiseSponsorImages()
                    UpdateBackgroundImage()
                    InitialisePlayerImages()
                    InitialiseLogoImages()

                    ' Leaderboard pictures are hidden when there are no player images or the
                    ' preference is off, and shown otherwise.
                    If PlayerImageList.Count = 0 Or Not Controller.Preferences().PlayerImagesLeaderboards Then
                        ImageLeaderboardPlayerPicture1.Visibility = Visibility.Hidden
                        ImageLeaderboardPlayerPicture2.Visibility = Visibility.Hidden
                        ImageLeaderboardPlayerPicture3.Visibility = Visibility.Hidden
                        ImageLeaderboardPlayerPicture4.Visibility = Visibility.Hidden
                        ImageLeaderboardPlayerPicture5.Visibility = Visibility.Hidden
                    Else
                        ImageLeaderboardPlayerPicture1.Visibility = Visibility.Visible
                        ImageLeaderboardPlayerPicture2.Visibility = Visibility.Visible
                        ImageLeaderboardPlayerPicture3.Visibility = Visibility.Visible
                        ImageLeaderboardPlayerPicture4.Visibility = Visibility.Visible
                        ImageLeaderboardPlayerPicture5.Visibility = Visibility.Visible
                    End If

                    ' The round box shows CurrentRound, which is 1 or a valid StartRound at this
                    ' point.
                    TextBoxRound.Text = CurrentRound

                    ' With one round or none there is nowhere to move forward to, so the forward
                    ' controls and round entry are disabled. With more rounds they are enabled.
                    If Votes.GetTotalRounds() <= 1 Then
                        ButtonNextMatch.IsEnabled = False
                        ButtonNextRound.IsEnabled = False
                        TextBoxRound.IsEnabled = False
                    Else
                        ButtonNextMatch.IsEnabled = True
                        ButtonNextRound.IsEnabled = True
                        TextBoxRound.IsEnabled = True
                    End If

                    ' The backward controls are disabled when starting at round 1. They are not
                    ' re-enabled here for later start rounds.
                    If CurrentRound <= 1 Then
                        ButtonPreviousMatch.IsEnabled = False
                        ButtonPreviousRound.IsEnabled = False
                    End If
                Else

                    ' An empty vote file disables all navigation and shows the message in the
                    ' match name area instead of a match.
                    ButtonContinuePresentation.IsEnabled = False
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    TextBlockMatchName.Text = "No Votes In Selected Vote File"
                End If

                ' This shows as, for example, "/12" beside the current round box.
                TextBlockTotalRounds.Text = "/" & Votes.GetTotalRounds()
                ' A setting of 0 turns off auto-hiding. With a setting of 5, starting at round 6
                ' hides the totals, while starting at round 3 shows them again if an earlier run
                ' hid them.
                If Controller.Preferences().AutoHideTotalsRound <= CurrentRound And Controller.Preferences().AutoHideTotalsRound > 0 Then
                    ToggleVoteTotalsVisibility("Hide")
                Else
                    If VoteTotalsHidden Then
                        ToggleVoteTotalsVisibility("Show")
                    End If
                End If

                ' The match-vote area spans all 3 rows, covering the bottom bar, when BottomImage
                ' is "None" or when neither the sponsor nor the logo option it names has images
                ' for this schedule entry. For example, "Sponsor" with no sponsor images gives a
                ' span of 3.
                If Controller.Preferences().BottomImage = "None" Or ((Not Controller.Preferences().BottomImage.Contains("Sponsor") Or SponsorImageLocationList(ScheduleIndex).Count = 0) And (Not Controller.Preferences().BottomImage.Contains("Logo") Or LogoImageLocationList(ScheduleIndex).Count = 0)) Then
                    Grid.SetRowSpan(GridMatchVotesWrapper, 3)
                Else
                    Grid.SetRowSpan(GridMatchVotesWrapper, 2)
                End If

                ' When resuming after round 1, the full leaderboard can be opened first by
                ' simulating its button click.
                If Controller.Preferences().StartOnLeaderboardMidPresentation And CurrentRound > 1 And Not CustomSlideActive Then
                    ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
                End If
            Else

                ' A custom slide group is shown as a single round named "1". Its slides fill
                ' AllVotesByRound, and its slide count becomes the number of matches in that
                ' round.
                Dim customSlideGroupName As String = Controller.DatabaseCustomSlides().GetCustomSlideGroupNameByGroupID(CInt(Schedule(ScheduleIndex).Item("CustomSlideGroupID")))
                AllVotesByRound = Votes.GetSlidesFromCustomSlideGroup(customSlideGroupName)
                MatchesInAllRounds.Add("1", Controller.DatabaseCustomSlides().GetCustomSlidesBySlideGroup(customSlideGroupName, True).Count)
                RoundNames.Add("1")

                TextBoxRound.Text = CurrentRound
                ' The round controls are collapsed for slide groups, which have no rounds to step
                ' through.
                WrapPanelRoundWrapper.Visibility = Visibility.Collapsed
            End If
            ' Set only after every step above has succeeded, so a failed call repeats the one-time
            ' styling next time.
            CurrentlyInitialised = True

            ' Auto-run resumes only if it was running at the start of this call and is not already
            ' running. It must also be that no custom slide is active, or that the preference to
            ' pause on custom slides is off.
            If AutoRunRestart And Not AutoRunActive And (Not CustomSlideActive Or Not Controller.Preferences().AutoRunPauseOnCustomSlide) Then
                EnableAutoRun(False)
                AutoRunRestart = False
            End If
        Catch ex As Exception
            ' The message is written to the event log under this method's name and then shown to
            ' the user. The window stays open in whatever state the failed call left it.
            Controller.LogEvent("VoteCount - InitialisePresentation", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

End Class
