' Runs the vote screen of a window that steps through vote results one match at a time.
' LoadCurrentMatchVotes reads the match at CurrentMatch in CurrentRound and fills the numbered
' vote slots, or shows a custom slide or a "No Votes" message instead, then sets the continue
' button text and rebuilds the row of match markers. UpdateLeaderboard fills five leaderboard
' slots from the shared Leaderboard dictionary, and the highlight helpers bold or reset those
' slots while starting or stopping Timer. ClearVoteNames empties every vote slot and resets the
' reveal counters before the next match is loaded. LoadResultsScreen ends the count with either a
' FinalResults view or the full leaderboard.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Presentation_Control_Interface.PresentationController

Partial Public Class VoteCount
    Inherits System.Windows.Window

#Region "Vote Screen"

    ''' <summary>
    ''' The match name and its votes come from RoundVotes.Keys and RoundVotes.Values read at the
    ''' same CurrentMatch index, so both must refer to the same position in the round. Any exception
    ''' is logged and the rest of the method is skipped, so the screen can be left partly updated.
    ''' </summary>
    Private Sub LoadCurrentMatchVotes()
        'Load the votes for the match of the round currently being called
        Try
            'Load the votes for the next match to call
            RoundVotes = AllVotesByRound.Item(CurrentRound)
            ' Both the old marker images and their columns are removed, so the loop at the end can
            ' add exactly one column per match without piling onto earlier ones.
            GridMatchMarkers.Children.Clear()
            GridMatchMarkers.ColumnDefinitions.Clear()

            ' CurrentMatchVotes maps each vote getter's name to the votes it got in this match.
            ' The check below treats it as that type.
            CurrentMatchVotes = RoundVotes.Values(CurrentMatch)

            'Clear all text
            TextBlockMatchName.Text = ""

            'Hide custom slide if needed
            DockPanelCustomSlide.Visibility = Windows.Visibility.Collapsed
            ' Reset here so a custom slide from the previous match does not carry over unless this
            ' match turns out to be one too.
            CustomSlideActive = False

            'Load custom slide if needed for this match. If it is full screen set the row span to 4 else set the row to 1 and the row span to 3.
            Dim HasVotesBoolean As Boolean = False
            ' A value that is not a Dictionary(Of String, Integer), for example Nothing, counts as
            ' having no votes, the same as an empty dictionary.
            If TypeOf CurrentMatchVotes Is Dictionary(Of String, Integer) Then
                If CurrentMatchVotes.Count > 0 Then
                    HasVotesBoolean = True
                End If
            End If
            If HasVotesBoolean = False Then
                'There arn't any votes for this match
                CurrentVoteGetters = 0
                ' -1 in both counters marks that there is nothing to reveal for this match.
                CurrentVoteVisible = -1
                CurrentRevealIndex = -1
                'Check to see if this match is a custom slide and apply it.
                If RoundVotes.Keys(CurrentMatch).Length >= 18 Then
                    If RoundVotes.Keys(CurrentMatch).Substring(0, 16) = "SVC Custom Slide" Then
                        Dim SplitText() As String = RoundVotes.Keys(CurrentMatch).Split("|"c)
                        ' Only a key with exactly one "|" is loaded as a slide. Any other key
                        ' falls through and is shown as a plain match name with "No Votes for
                        ' Match".
                        If SplitText.Length = 2 Then
                            'Get details from DB
                            Dim CustomSlideFromDB = Controller.DatabaseCustomSlides.GetCustomSlideBySlideID(CInt(SplitText(1)), True)
                            ' A full-screen slide covers rows 0 to 3. Otherwise it covers rows 1
                            ' to 3 and leaves row 0 visible.
                            If CBool(CustomSlideFromDB.Item("FullScreen")) = True Then
                                'Full Screen
                                Grid.SetRow(DockPanelCustomSlide, 0)
                                Grid.SetRowSpan(DockPanelCustomSlide, 4)
                            Else
                                'Only top 75%
                                Grid.SetRow(DockPanelCustomSlide, 1)
                                Grid.SetRowSpan(DockPanelCustomSlide, 3)
                            End If

                            ' The slide is built from the same id as the database row, and its
                            ' title replaces the match name.
                            CurrentCustomSlideObject = New CustomSlideTemplate(CInt(SplitText(1)), True)
                            ContentControlCustomSlide.Content = CurrentCustomSlideObject
                            TextBlockMatchName.Text = CurrentCustomSlideObject.GetSlideTitle()

                            'Show custom slide
                            DockPanelCustomSlide.Visibility = Windows.Visibility.Visible
                            CustomSlideActive = True
                        End If
                    End If
                End If
                ' The "No Votes" message is faded in on slot 0 only when no custom slide took over
                ' the screen.
                If CustomSlideActive = False Then
                    'TextBox match name
                    TextBlockMatchName.Text = RoundVotes.Keys(CurrentMatch)

                    'Set values for control and animate in
                    'Set control visibility to visible
                    TextBlock0VotePlayerName.Visibility = Windows.Visibility.Visible
                    TextBlock0VotePlayerName.Text = "No Votes for Match"
                    AnimateControl(TextBlock0VotePlayerName, OpacityProperty, 200, 0, 1)
                End If

                'Edit the continue presentation button if this is the last match/round
                If CurrentMatch < (MatchesInAllRounds(CurrentRound) - 1) Then
                    TextBlockContinuePresentationText.Text = ("Continue" & Environment.NewLine & "(Next Match)")
                ElseIf CurrentRound < Votes.GetTotalRounds() Then
                    TextBlockContinuePresentationText.Text = ("Continue" & Environment.NewLine & "(Next Round)")
                Else
                    TextBlockContinuePresentationText.Text = ("Continue" & Environment.NewLine & "(End of Votes." & Environment.NewLine & "Show Final Results)")
                End If

            Else
                'The current match has votes.
                CurrentVoteGetters = CurrentMatchVotes.Count
                ' When revealing from the bottom, the reveal starts at the last filled slot, so 3
                ' vote getters give index 2. When revealing from the top, the index keeps its
                ' earlier value; ClearVoteNames sets it to 0.
                If RevealFromTop = False Then
                    CurrentRevealIndex = CurrentVoteGetters - 1
                End If

                'Edit the continue presentation button
                TextBlockContinuePresentationText.Text = ("Continue" & Environment.NewLine & "(Next Vote)")

                'Iterate through the current match votes
                For VoteGetterPosition As Integer = 0 To CurrentMatchVotes.Count - 1
                    'Get the results text boxes
                    Dim voteTitleTextBox As TextBlock = GridVotes.FindName("TextBlock" & VoteGetterPosition & "VoteTitle")
                    'Set the text depending on the amount of votes
                    If CurrentMatchVotes.Values(VoteGetterPosition) = 0 Then
                        ' Slot n's controls are found by the composed names
                        ' "TextBlock{n}VoteTitle" and so on, so GridVotes needs such named
                        ' controls for every position up to Count - 1. A count of 0 shows "-", 1
                        ' shows "1 Vote ", and 3 shows "3 Votes".
                        voteTitleTextBox.Text = "-"
                    ElseIf CurrentMatchVotes.Values(VoteGetterPosition) = 1 Then
                        voteTitleTextBox.Text = CurrentMatchVotes.Values(VoteGetterPosition) & " Vote "
                    Else
                        voteTitleTextBox.Text = CurrentMatchVotes.Values(VoteGetterPosition) & " Votes"
                    End If
                    ' In Obscure mode the overlay block is shown over the real title while it is
                    ' filled in. ClearVoteNames collapses it again.
                    If Controller.Preferences.VotesBeforeReveal = "Obscure" Then
                        Dim voteTitleTextBoxObscure As TextBlock = GridVotes.FindName("TextBlock" & VoteGetterPosition & "VoteTitleObscure")
                        voteTitleTextBoxObscure.Visibility = Windows.Visibility.Visible
                    End If
                    Dim playerNameTextBox As TextBlock = GridVotes.FindName("TextBlock" & VoteGetterPosition & "VotePlayerName")
                    ' The vote getter's name is the dictionary key, and the same key is used to
                    ' look up leaderboard totals and images.
                    playerNameTextBox.Text = CurrentMatchVotes.Keys(VoteGetterPosition)
                    Dim playerTotalTextBox As TextBlock = GridVotes.FindName("TextBlock" & VoteGetterPosition & "VotePlayerTotal")
                    ' A vote getter with 0 votes in this match gets no total text here, so its
                    ' slot keeps whatever text it had before, which ClearVoteNames sets to
                    ' Nothing.
                    If CurrentMatchVotes.Values(VoteGetterPosition) <> 0 Then
                        'Show the player's running total
                        If VoteTotalsHidden = False Then
                            If Leaderboard.ContainsKey(CurrentMatchVotes.Keys(VoteGetterPosition)) Then
                                ' The running total adds this match's votes to the leaderboard
                                ' total, which UpdateLeaderboard computes before this match. A
                                ' leaderboard total of 7 plus 2 votes here shows 9, and a name not
                                ' yet on the leaderboard shows just its 2.
                                playerTotalTextBox.Text = Leaderboard(CurrentMatchVotes.Keys(VoteGetterPosition)) + CurrentMatchVotes.Values(VoteGetterPosition)
                            Else
                                playerTotalTextBox.Text = CurrentMatchVotes.Values(VoteGetterPosition)
                            End If
                        Else
                            ' With totals hidden, the total block is blanked even though the match
                            ' votes are still filled into the title.
                            playerTotalTextBox.Text = ""
                        End If
                    End If

                    'Get player image if there is one
                    If Controller.Preferences.PlayerImagesMatchVotes = True Then
                        ' RoundVotes.Values(CurrentMatch) is the same dictionary as
                        ' CurrentMatchVotes, so this key is the slot's vote getter. With no image
                        ' entry, the picture's Source is left as it was.
                        If PlayerImageList.ContainsKey(RoundVotes.Values(CurrentMatch).Keys(VoteGetterPosition)) = True Then
                            Dim playerImage As Image = GridVotes.FindName("Image" & VoteGetterPosition & "VotePlayerPicture")
                            playerImage.Source = ConvertImageURLToImage(PlayerImageList.Item(RoundVotes.Values(CurrentMatch).Keys(VoteGetterPosition)), 300)
                        End If
                    End If
                Next

                'TextBox match name
                TextBlockMatchName.Text = RoundVotes.Keys(CurrentMatch)

            End If

            'Add a marker for each match
            For MatchPosition As Integer = 0 To (MatchesInAllRounds(CurrentRound) - 1)
                'Add the column to the grid
                GridMatchMarkers.ColumnDefinitions.Add(New ColumnDefinition())
                'Create the new marker image
                Dim ImageMarker As New Image()
                'Give the image a name
                ImageMarker.Name = "ImageMatchMarker" & MatchPosition
                'Add mouse over
                ImageMarker.Cursor = Cursors.Hand
                'Edit the size
                ImageMarker.Width = 15
                'Set opacity
                ImageMarker.Opacity = 0.5
                'Add the image
                If MatchPosition = CurrentMatch Then
                    ' The current match's marker uses the dark circle and every other marker uses
                    ' the light one. All markers share the same width, half opacity and hand
                    ' cursor.
                    ImageMarker.Source = New BitmapImage(New Uri("img\circle_grey_dark.png", UriKind.Relative))
                Else
                    ImageMarker.Source = New BitmapImage(New Uri("img\circle_grey.png", UriKind.Relative))
                End If

                'Add the image to the grid
                Grid.SetRow(ImageMarker, 0)
                ' Column n holds marker n, so the markers run left to right in match order. Each
                ' marker's Name also carries its position.
                Grid.SetColumn(ImageMarker, MatchPosition)
                ' A new click handler is attached to each new image. The old images and their
                ' handlers leave the grid through Children.Clear at the top of this method.
                GridMatchMarkers.Children.Add(ImageMarker)
                'Add a click handler
                AddHandler ImageMarker.MouseDown, AddressOf ImageMatchMarker_Click
            Next


        Catch ex As Exception
            ' The exception is only logged and is not rethrown to the caller.
            Controller.LogEvent("VoteCount - LoadCurrentMatchVotes", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the text of all ten leaderboard blocks back to black. It also stops Timer, which
    ''' HighlightLeaderboardItem starts.
    ''' </summary>
    Private Sub UnHighlightLeaderboardNamesColor()
        'UnHighlight the colour of the leaderboard names that are currently highlighted
        Timer.Stop()
        TextBlockLeaderboardPlayerName1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerTotal1.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerName2.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerTotal2.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerName3.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerTotal3.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerName4.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerTotal4.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerName5.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
        TextBlockLeaderboardPlayerTotal5.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
    End Sub

    ''' <summary>
    ''' Resets the bold that HighlightLeaderboardItem applies and stops its Timer, so one highlight
    ''' cycle ends before another is started.
    ''' </summary>
    Private Sub UnHighlightLeaderboardNames()
        'UnHighlight the all leaderboard names
        Timer.Stop()
        TextBlockLeaderboardPlayerName1.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerTotal1.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerName2.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerTotal2.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerName3.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerTotal3.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerName4.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerTotal4.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerName5.FontWeight = FontWeights.Normal
        TextBlockLeaderboardPlayerTotal5.FontWeight = FontWeights.Normal
    End Sub

    ''' <summary>
    ''' Matches the name against the text currently shown in the five slots, so UpdateLeaderboard
    ''' must have filled them first. Only the first slot with that exact text is bolded, and a name
    ''' outside the top five bolds nothing.
    ''' </summary>
    Private Sub HighlightLeaderboardItem(NameToHighlight As String)
        If TextBlockLeaderboardPlayerName1.Text = NameToHighlight Then
            TextBlockLeaderboardPlayerName1.FontWeight = FontWeights.Bold
            TextBlockLeaderboardPlayerTotal1.FontWeight = FontWeights.Bold
        ElseIf TextBlockLeaderboardPlayerName2.Text = NameToHighlight Then
            TextBlockLeaderboardPlayerName2.FontWeight = FontWeights.Bold
            TextBlockLeaderboardPlayerTotal2.FontWeight = FontWeights.Bold
        ElseIf TextBlockLeaderboardPlayerName3.Text = NameToHighlight Then
            TextBlockLeaderboardPlayerName3.FontWeight = FontWeights.Bold
            TextBlockLeaderboardPlayerTotal3.FontWeight = FontWeights.Bold
        ElseIf TextBlockLeaderboardPlayerName4.Text = NameToHighlight Then
            TextBlockLeaderboardPlayerName4.FontWeight = FontWeights.Bold
            TextBlockLeaderboardPlayerTotal4.FontWeight = FontWeights.Bold
        ElseIf TextBlockLeaderboardPlayerName5.Text = NameToHighlight Then
            TextBlockLeaderboardPlayerName5.FontWeight = FontWeights.Bold
            TextBlockLeaderboardPlayerTotal5.FontWeight = FontWeights.Bold
        End If
        ' Timer is started whether or not any slot matched.
        Timer.Start()
    End Sub

    ''' <summary>
    ''' By default the totals are recalculated from Votes using the previous round and match
    ''' indexes. With UseCurrentMatchVotes the existing entries are only re-sorted by total, highest
    ''' first, so {A:3, B:5} is listed B then A. The ordering is stable, so tied totals keep their
    ''' earlier order.
    ''' </summary>
    Private Sub UpdateLeaderboard(Optional UseCurrentMatchVotes As Boolean = False)
        'Load the Leaderboard
        If UseCurrentMatchVotes = False Then
            Leaderboard = Votes.CalculateLeaderboard(CurrentRound - 1, CurrentMatch - 1)
        Else
            Leaderboard = (From entry In Leaderboard Order By entry.Value Descending).ToDictionary(Function(entry) entry.Key, Function(entry) entry.Value)
        End If

        'Load the Leaderboard Onscreen
        If VoteTotalsHidden = False Then
            ' Every slot is emptied first, so a leaderboard with fewer than five entries leaves
            ' the remaining slots blank.
            Dim Position As Integer = 1
            TextBlockLeaderboardPlayerName1.Text = Nothing
            TextBlockLeaderboardPlayerTotal1.Text = Nothing
            ImageLeaderboardPlayerPicture1.Source = Nothing
            TextBlockLeaderboardPlayerName2.Text = Nothing
            TextBlockLeaderboardPlayerTotal2.Text = Nothing
            ImageLeaderboardPlayerPicture2.Source = Nothing
            TextBlockLeaderboardPlayerName3.Text = Nothing
            TextBlockLeaderboardPlayerTotal3.Text = Nothing
            ImageLeaderboardPlayerPicture3.Source = Nothing
            TextBlockLeaderboardPlayerName4.Text = Nothing
            TextBlockLeaderboardPlayerTotal4.Text = Nothing
            ImageLeaderboardPlayerPicture4.Source = Nothing
            TextBlockLeaderboardPlayerName5.Text = Nothing
            TextBlockLeaderboardPlayerTotal5.Text = Nothing
            ImageLeaderboardPlayerPicture5.Source = Nothing

            For Each GetterTotalPair In Leaderboard
                Select Case Position
                    Case 1
                        TextBlockLeaderboardPlayerName1.Text = GetterTotalPair.Key
                        TextBlockLeaderboardPlayerTotal1.Text = GetterTotalPair.Value
                        ' And does not short-circuit, so both the ContainsKey test and the
                        ' preference are always evaluated. The image is set only when both are
                        ' true.
                        If PlayerImageList.ContainsKey(GetterTotalPair.Key) And Controller.Preferences.PlayerImagesLeaderboards Then
                            ImageLeaderboardPlayerPicture1.Source = ConvertImageURLToImage(PlayerImageList(GetterTotalPair.Key), 300)
                        End If
                    Case 2
                        TextBlockLeaderboardPlayerName2.Text = GetterTotalPair.Key
                        TextBlockLeaderboardPlayerTotal2.Text = GetterTotalPair.Value
                        If PlayerImageList.ContainsKey(GetterTotalPair.Key) And Controller.Preferences.PlayerImagesLeaderboards Then
                            ImageLeaderboardPlayerPicture2.Source = ConvertImageURLToImage(PlayerImageList(GetterTotalPair.Key), 300)
                        End If
                    Case 3
                        TextBlockLeaderboardPlayerName3.Text = GetterTotalPair.Key
                        TextBlockLeaderboardPlayerTotal3.Text = GetterTotalPair.Value
                        If PlayerImageList.ContainsKey(GetterTotalPair.Key) And Controller.Preferences.PlayerImagesLeaderboards Then
                            ImageLeaderboardPlayerPicture3.Source = ConvertImageURLToImage(PlayerImageList(GetterTotalPair.Key), 300)
                        End If
                    Case 4
                        TextBlockLeaderboardPlayerName4.Text = GetterTotalPair.Key
                        TextBlockLeaderboardPlayerTotal4.Text = GetterTotalPair.Value
                        If PlayerImageList.ContainsKey(GetterTotalPair.Key) And Controller.Preferences.PlayerImagesLeaderboards Then
                            ImageLeaderboardPlayerPicture4.Source = ConvertImageURLToImage(PlayerImageList(GetterTotalPair.Key), 300)
                        End If
                    Case 5
                        TextBlockLeaderboardPlayerName5.Text = GetterTotalPair.Key
                        TextBlockLeaderboardPlayerTotal5.Text = GetterTotalPair.Value
                        If PlayerImageList.ContainsKey(GetterTotalPair.Key) And Controller.Preferences.PlayerImagesLeaderboards Then
                            ImageLeaderboardPlayerPicture5.Source = ConvertImageURLToImage(PlayerImageList(GetterTotalPair.Key), 300)
                        End If
                End Select
                ' Position grows for every entry, so the sixth and later entries match no case and
                ' are skipped.
                Position = Position + 1
            Next
        Else
            'Hide the leaderboard as votes are hidden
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
        End If
    End Sub

    ''' <summary>
    ''' Walks all MaxVoteGetters slots, not only the current match's count, so slots left over from
    ''' a larger earlier match are emptied too. Each slot's controls get a fade-out animation and
    ''' then have their content cleared.
    ''' </summary>
    Private Sub ClearVoteNames()
        For VoteGetterPosition As Integer = 0 To (MaxVoteGetters - 1) Step 1
            Dim playerVoteTitleTextBox As TextBlock = GridVotes.FindName("TextBlock" & VoteGetterPosition & "VoteTitle")
            Dim playerVoteTitleObscureTextBox As TextBlock = GridVotes.FindName("TextBlock" & VoteGetterPosition & "VoteTitleObscure")
            Dim playerNameTextBox As TextBlock = GridVotes.FindName("TextBlock" & VoteGetterPosition & "VotePlayerName")
            Dim playerTotalTextBox As TextBlock = GridVotes.FindName("TextBlock" & VoteGetterPosition & "VotePlayerTotal")
            Dim playerImage As Image = GridVotes.FindName("Image" & VoteGetterPosition & "VotePlayerPicture")

            'Animate out the vote name and image
            If Controller.Preferences.VotesBeforeReveal = "Hide" Then
                ' Titles fade out only in Hide mode. In Obscure mode the overlay covers them
                ' instead.
                AnimateControl(playerVoteTitleTextBox, OpacityProperty, 200, 1, 0)
            End If
            AnimateControl(playerNameTextBox, OpacityProperty, 200, 1, 0)
            AnimateControl(playerTotalTextBox, OpacityProperty, 200, 1, 0)
            AnimateControl(playerImage, OpacityProperty, 200, 1, 0)

            'Clear the vote names
            playerVoteTitleTextBox.Text = Nothing
            playerNameTextBox.Text = Nothing
            playerTotalTextBox.Text = Nothing
            playerImage.Source = Nothing

            'Make the vote name and image hidden
            If Controller.Preferences.VotesBeforeReveal = "Hide" Then
                ' In Hide mode the title becomes Hidden, so it keeps its layout space. In Obscure
                ' mode both the title and its overlay are Collapsed. Any other setting leaves the
                ' title's visibility unchanged.
                playerVoteTitleTextBox.Visibility = Windows.Visibility.Hidden
            ElseIf (Controller.Preferences.VotesBeforeReveal = "Obscure") Then
                playerVoteTitleTextBox.Visibility = Windows.Visibility.Collapsed
                playerVoteTitleObscureTextBox.Visibility = Windows.Visibility.Collapsed
            End If
            playerNameTextBox.Visibility = Windows.Visibility.Hidden
            playerTotalTextBox.Visibility = Windows.Visibility.Hidden
            playerImage.Visibility = Windows.Visibility.Collapsed

            ' Both counters end at 0, and LoadCurrentMatchVotes may then move CurrentRevealIndex
            ' to the last slot when revealing from the bottom.
            CurrentVoteVisible = 0
            CurrentRevealIndex = 0
        Next
    End Sub

    ''' <summary>
    ''' TimerPauseOnFinalResults is started before anything else. If totals are hidden and the
    ''' preference allows it, they are unhidden so the results can show numbers.
    ''' </summary>
    Private Sub LoadResultsScreen()
        TimerPauseOnFinalResults.Start()
        If VoteTotalsHidden = True And Controller.Preferences.FinalResultsWhenHidden = True Then
            VoteTotalsHidden = False
        End If
        'Load final results screen
        DockPanelCustomSlide.Visibility = Windows.Visibility.Collapsed
        CustomSlideActive = False

        If Controller.Preferences.FinalResultsPlayersToShow() <> 0 Then
            Dim BackgroundImageLocation = ""
            ' The background is the first image listed for this schedule entry, and only when the
            ' preference is on. Otherwise BackgroundImageLocation keeps its initial value.
            If BackgroundImageLocationList(ScheduleIndex).Count >= 1 And Controller.Preferences.FinalResultsShowBackgroundImage Then
                BackgroundImageLocation = BackgroundImageLocationList(ScheduleIndex).Item(0)
            End If
            DockPanelFinalResults.Visibility = Windows.Visibility.Visible
            ' Shrinks the header row to 0.4 star so the results panel gets more of the window.
            RowDefinitionHeader.Height = New GridLength(0.4, GridUnitType.Star)
            ' The next-presentation button is hidden for the last schedule entry. With 3 entries,
            ' index 2 gives 3 = 2 + 1.
            If Schedule.Count = ScheduleIndex + 1 Then
                ButtonFinalResultsNextPresentation.Visibility = Windows.Visibility.Collapsed
            End If
            If ButtonsHidden = False Then
                ViewboxFinalResultsButtons.Visibility = Windows.Visibility.Visible
            End If
            Dim FinalResultsScreenContent As Object
            If VoteTotalsHidden = True Then
                ' While totals stay hidden, empty dictionaries are passed so no names, totals or
                ' images reach the results view.
                FinalResultsScreenContent = New FinalResults(Schedule(ScheduleIndex)("PresentationTitle") & " Results", New Dictionary(Of String, Integer), New Dictionary(Of String, String), BackgroundImageLocation)
            Else
                FinalResultsScreenContent = New FinalResults(Schedule(ScheduleIndex)("PresentationTitle") & " Results", Leaderboard, PlayerImageList, BackgroundImageLocation)
            End If
            ContentControlFinalResults.Content = FinalResultsScreenContent
        Else
            ' Raising Click runs the same handler as pressing the full leaderboard button. Hiding
            ' its close button afterwards keeps that leaderboard on screen as the final view.
            ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
            ViewboxCloseFullLeaderboard.Visibility = Windows.Visibility.Collapsed
            WrapPanelRoundWrapper.Visibility = Windows.Visibility.Hidden
            TextBlockMatchName.Text = "Final Results"
            FullLeaderboardActive = True
        End If
        FinalResultsScreenActive = True
    End Sub

    ''' <summary>
    ''' Reuses the full leaderboard button's click handler, so both buttons open the same view.
    ''' </summary>
    Private Sub ButtonFullLeaderboardFinal_Click(sender As Object, e As RoutedEventArgs)
        ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Button.ClickEvent))
    End Sub

#End Region

End Class
