Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging


Partial Public Class VoteCount
    Inherits System.Windows.Window

#Region "Functions"

    ''' <summary>
    ''' Toggles between the full leaderboard and the match view. The close link and the final
    ''' results button share this handler.
    ''' </summary>
    Private Sub ButtonFullLeaderboard_Click(sender As Object, e As EventArgs) Handles ButtonFullLeaderboard.Click, HyperlinkCloseFullLeaderboard.Click, ButtonFinalResultsFullLeaderboard.Click

        If FullLeaderboardActive Then
            ' ElementAtOrDefault gives Nothing instead of throwing when the round has no match at
            ' CurrentMatch.
            TextBlockMatchName.Text = RoundVotes.Keys.ElementAtOrDefault(CurrentMatch)
            TextBlockMatchHeading.Visibility = Windows.Visibility.Visible
            GridMatchMarkers.Visibility = Windows.Visibility.Visible
            DockPanelFullLeaderboard.Visibility = Windows.Visibility.Hidden
            TextBoxRound.IsReadOnly = False
            FullLeaderboardActive = False

            ' Discards the board that was shown. A new one is built from the current leaderboard
            ' each time it opens.
            FullLeaderboardContent = New FullLeaderboard2

            ' Buttons are only swapped when not hidden, so a hidden state set with B is kept.
            If ButtonsHidden = False Then
                Me.ButtonNextMatch.Visibility = Windows.Visibility.Visible
                Me.ButtonPreviousMatch.Visibility = Windows.Visibility.Visible
                Me.ButtonNextRound.Visibility = Windows.Visibility.Visible
                Me.ButtonPreviousRound.Visibility = Windows.Visibility.Visible
                Me.ButtonContinuePresentation.Visibility = Windows.Visibility.Visible
                Me.ButtonFullLeaderboard.Visibility = Windows.Visibility.Visible
                Me.ViewboxCloseFullLeaderboard.Visibility = Windows.Visibility.Hidden
            End If
        Else
            If ButtonsHidden = False Then
                Me.ButtonNextMatch.Visibility = Windows.Visibility.Hidden
                Me.ButtonPreviousMatch.Visibility = Windows.Visibility.Hidden
                Me.ButtonNextRound.Visibility = Windows.Visibility.Hidden
                Me.ButtonPreviousRound.Visibility = Windows.Visibility.Hidden
                Me.ButtonContinuePresentation.Visibility = Windows.Visibility.Hidden
                Me.ButtonFullLeaderboard.Visibility = Windows.Visibility.Hidden
                Me.ViewboxCloseFullLeaderboard.Visibility = Windows.Visibility.Visible
            End If

            TextBlockMatchName.Text = "Full Leaderboard"
            TextBlockMatchHeading.Visibility = Windows.Visibility.Hidden
            GridMatchMarkers.Visibility = Windows.Visibility.Hidden
            ' The round cannot be changed while the leaderboard is shown.
            TextBoxRound.IsReadOnly = True
            DockPanelFullLeaderboard.Visibility = Windows.Visibility.Visible

            ' With totals hidden the board gets an empty dictionary, so no vote counts reach it.
            If VoteTotalsHidden Then
                FullLeaderboardContent = New FullLeaderboard2(New Dictionary(Of String, Integer), True)
            Else
                FullLeaderboardContent = New FullLeaderboard2(Leaderboard, True)
            End If

            ContentControlFullLeaderboard.Content = FullLeaderboardContent

            FullLeaderboardActive = True

        End If
    End Sub

    ''' <summary>
    ''' Returns a new list in random order, drawing each item once, so the caller can change it
    ''' without touching Items. NumberToReturn only trims when it is from 1 to Count-1. Otherwise
    ''' all items come back. E.g. 5 items and 3 give 3 distinct items, while 5 or -1 give all 5
    ''' shuffled.
    ''' </summary>
    Private Function RandomiseArray(ByVal Items As List(Of String), Optional ByVal NumberToReturn As Integer = -1) As List(Of String)
        Dim Ubound As Integer = Items.Count - 1
        Dim i As Integer
        Dim ItemsRand As New List(Of String)
        ItemsRand.AddRange(Items)
        Dim Randomiser As New Random
        Dim RandArr As New List(Of String)
        Dim FinalArr As New List(Of String)

        If Items.Count > 1 Then
            Dim RandomIndex As Integer
            For i = 0 To Ubound
                RandomIndex = Randomiser.Next(0, ItemsRand.Count)
                RandArr.Add(ItemsRand(RandomIndex))
                ItemsRand.RemoveAt(RandomIndex)
            Next

            If NumberToReturn > 0 And NumberToReturn < Ubound + 1 Then
                For i = 0 To NumberToReturn - 1
                    FinalArr.Add(RandArr(i))
                Next
                RandArr = FinalArr
            End If
        Else
            ' Zero or one item comes back as a copy in its original order.
            RandArr = Items
        End If

        Dim ReturnArray As New List(Of String)
        ReturnArray.AddRange(RandArr)

        Return ReturnArray
    End Function

    Private Sub UpdateSponsorImages()
        'This assumes that the sponsor images array is already initialised on vote count
        Try
            ' A round not in RoundNames, or beyond the built lists, leaves the current images as
            ' they are.
            If RoundNames.Contains(CurrentRound.ToString) AndAlso SponsorImageArray.Count >= CurrentRound Then
                Dim SponsorCounter As Integer = 0
                ' Slots are read in the order they were filled: bottom images first, then the
                ' header. SponsorCounter moves on even when a slot is missing or blank, so later
                ' slots keep their position.
                If Controller.Preferences.BottomImage.Contains("Sponsor") And Not Controller.Preferences.BottomImage.Contains("Logo") Then
                    If SponsorImageArray(CurrentRound).Count > 0 Then
                        If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(SponsorCounter)) Then
                            ImageSponsor1.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(SponsorCounter), 300)
                        End If
                    End If

                    SponsorCounter += 1
                    If SponsorImageArray(CurrentRound).Count > 1 Then
                        If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(SponsorCounter)) Then
                            ImageSponsor2.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(SponsorCounter), 300)
                        End If
                    End If
                    SponsorCounter += 1
                ElseIf Controller.Preferences.BottomImage.Contains("Sponsor") And Controller.Preferences.BottomImage.Contains("Logo") Then
                    If SponsorImageArray(CurrentRound).Count > 0 Then
                        If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(SponsorCounter)) Then
                            ImageSponsor2.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(SponsorCounter), 300)
                        End If
                    End If
                    SponsorCounter += 1

                End If

                If Controller.Preferences.HeaderImage = "Sponsor" Then
                    ' With one or two source images a round holds fewer entries than slots, so the
                    ' header is only set when an entry exists for it. A blank entry leaves the
                    ' previous image showing.
                    If SponsorImageArray(CurrentRound).Count >= SponsorCounter + 1 Then
                        If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(SponsorCounter)) Then
                            ImageHeader.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(SponsorCounter), 300)
                        End If
                    End If
                    SponsorCounter += 1
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged here. No message box is shown.
            Controller.LogEvent("VoteCount - UpdateSponsorImages", ex)
        End Try


    End Sub

    Private Sub InitialiseSponsorImages()
        Try

            If SponsorImageLocationList(ScheduleIndex).Count >= 1 Then
                BorderSponsorImageWrapper.Visibility = Windows.Visibility.Visible
                ' An empty list at index 0 lets round numbers, which start at 1, index
                ' SponsorImageArray directly. Rounds then sit at indexes 1 to GetTotalRounds.
                SponsorImageArray.Add(New List(Of String))
                Dim SponsorImages = RandomiseArray(SponsorImageLocationList(ScheduleIndex))
                Dim SponsorImagesCopy = New List(Of String)
                SponsorImagesCopy.AddRange(SponsorImages)

                If Controller.Preferences.BottomImage.Contains("Sponsor") Then
                    If Controller.Preferences.UseGradient Then
                        BorderSponsorImageWrapper.Background = New Windows.Media.LinearGradientBrush(Controller.GetThemeColourEnd, Controller.GetThemeColourStart, New Windows.Point(0.5, 0), New Windows.Point(0.5, 1))
                        BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 1, 0, 0)
                        BorderSponsorImageWrapper.Background.Opacity = 0.85
                    Else
                        ' Without a gradient both stops use the start colour, and a thicker top
                        ' border in the end colour marks the edge.
                        BorderSponsorImageWrapper.Background = New Windows.Media.LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Windows.Point(0.5, 0), New Windows.Point(0.5, 1))
                        BorderSponsorImageWrapper.BorderBrush = New Windows.Media.SolidColorBrush(Controller.GetThemeColourEnd)
                        BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 5, 0, 0)
                        BorderSponsorImageWrapper.Background.Opacity = 0.97
                    End If

                End If

                Dim HeaderImageExcluded As Boolean = False
                If Controller.Preferences.HeaderImage = "Sponsor" And Not Controller.IsTrialLicence() Then
                    HeaderImageExcluded = True
                End If

                Select Case SponsorImageLocationList(ScheduleIndex).Count
                    Case 1
                        'Only one image
                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim SponsorImagePaths = New List(Of String)
                            SponsorImagePaths.Add(SponsorImages(0))
                            SponsorImageArray.Add(SponsorImagePaths)
                        Next

                    Case 2
                        'Two images
                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim SponsorImagePaths = New List(Of String)
                            SponsorImagePaths.Add(SponsorImages(0))
                            SponsorImagePaths.Add(SponsorImages(1))
                            SponsorImageArray.Add(SponsorImagePaths)
                        Next

                    ' Case 2 is matched first, so this branch only sees three or more images.
                    Case Is >= 2
                        'Three or more images
                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim SponsorImagePaths = New List(Of String)

                            'Work out the number of static images to display
                            Dim NumberStaticImages As Integer = 0
                            ' One slot for a sponsor header, one for a bottom bar shared with the
                            ' logo, two for a sponsor-only bottom bar. E.g. a sponsor header with
                            ' a sponsor-only bottom bar gives 3 per round. This order must match
                            ' how UpdateSponsorImages reads the slots.
                            If Controller.Preferences.HeaderImage.Contains("Sponsor") Then NumberStaticImages += 1
                            If Controller.Preferences.BottomImage.Contains("Sponsor") Then
                                If Controller.Preferences.BottomImage.Contains("Logo") Then
                                    NumberStaticImages += 1
                                Else
                                    NumberStaticImages += 2
                                End If

                            End If

                            ' Takes from the front of the shuffled list and refills from the copy
                            ' when it runs out. Each round carries on where the last stopped, in
                            ' the same order. E.g. four images A B C D with three slots give round
                            ' 1 A B C, round 2 D A B, round 3 C D A.
                            For x = 0 To NumberStaticImages - 1
                                If SponsorImages.Count > 0 Then
                                    SponsorImagePaths.Add(SponsorImages(0))
                                    SponsorImages.RemoveAt(0)
                                Else
                                    SponsorImages.AddRange(SponsorImagesCopy)
                                    SponsorImagePaths.Add(SponsorImages(0))
                                    SponsorImages.RemoveAt(0)
                                End If
                            Next

                            SponsorImageArray.Add(SponsorImagePaths)
                        Next

                End Select

                UpdateSponsorImages()
            Else
                BorderSponsorImageWrapper.Visibility = Windows.Visibility.Hidden
            End If


        Catch ex As Exception
            Controller.LogEvent("VoteCount - InitialiseSponsorImages", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error Loading Sponsor Images")
        End Try
    End Sub

    Public Sub InitialisePlayerImages()

        For Each ImageLocation In PlayerImageLocationList(ScheduleIndex)
            ' Keyed by file name without extension, so a player image is found by that name.
            PlayerImageList.Add(Path.GetFileNameWithoutExtension(ImageLocation), ImageLocation)
        Next

    End Sub

    Public Sub UpdateBackgroundImage()
        Try
            If BackgroundImageLocationList(ScheduleIndex).Count = 1 Then
                GridWrapper.Background = ConvertImageURLToImageBrush(BackgroundImageLocationList(ScheduleIndex)(0), 1500)
                GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
            ElseIf BackgroundImageLocationList(ScheduleIndex).Count > 1 Then
                GridWrapper.Background = ConvertImageURLToImageBrush(BackgroundImageLocationList(ScheduleIndex)(CurrentBackgroundIndex), 1500)
                GridWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
            End If

            ' The index moves on after use and wraps after the last image, so each call shows the
            ' next background. E.g. three images go 0, 1, 2, 0.
            If BackgroundImageLocationList(ScheduleIndex).Count - 1 = CurrentBackgroundIndex Then
                CurrentBackgroundIndex = 0
            Else
                CurrentBackgroundIndex += 1
            End If

        Catch ex As Exception
            Controller.LogEvent("VoteCount - UpdateBackgroundImages", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error Loading Background Images")
        End Try
    End Sub

    Public Sub InitialiseLogoImages()
        Try
            ' Only the first logo is used. A missing file leaves the header and bottom bar
            ' unchanged.
            If LogoImageLocationList(ScheduleIndex).Count > 0 Then
                If Controller.Preferences.HeaderImage = "Logo" And Not Controller.IsDemoMode() Then
                    If IO.File.Exists(LogoImageLocationList(ScheduleIndex)(0)) Then
                        ImageHeader.Visibility = Windows.Visibility.Visible
                        ImageHeader.Source = ConvertImageURLToImage(LogoImageLocationList(ScheduleIndex)(0), 300)
                    End If
                End If

                If Controller.Preferences.BottomImage.Contains("Logo") Then
                    If IO.File.Exists(LogoImageLocationList(ScheduleIndex)(0)) Then
                        If Controller.Preferences.UseGradient Then
                            BorderSponsorImageWrapper.Background = New Windows.Media.LinearGradientBrush(Controller.GetThemeColourEnd, Controller.GetThemeColourStart, New Windows.Point(0.5, 0), New Windows.Point(0.5, 1))
                            BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 1, 0, 0)
                        Else
                            BorderSponsorImageWrapper.Background = New Windows.Media.LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Windows.Point(0.5, 0), New Windows.Point(0.5, 1))
                            BorderSponsorImageWrapper.BorderBrush = New Windows.Media.SolidColorBrush(Controller.GetThemeColourEnd)
                            BorderSponsorImageWrapper.BorderThickness = New Thickness(0, 5, 0, 0)
                        End If
                        BorderSponsorImageWrapper.Background.Opacity = 0.8

                        ' The logo takes ImageSponsor1. When the bottom bar has both logo and
                        ' sponsor, UpdateSponsorImages puts the sponsor in ImageSponsor2.
                        ImageSponsor1.Source = ConvertImageURLToImage(LogoImageLocationList(ScheduleIndex)(0), 300)
                    End If
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteCount - InitialiseLogoImages", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error Loading Logo Images")
        End Try

    End Sub

    Private Sub ClearImages()
        PlayerImageList.Clear()
        ' This also removes the placeholder at index 0. InitialiseSponsorImages must run again
        ' before UpdateSponsorImages can find any round.
        SponsorImageArray.Clear()
        ImageHeader.Source = Nothing
        ImageSponsor1.Source = Nothing
        ImageSponsor2.Source = Nothing
    End Sub


    Private Function ConvertImageURLToImageBrush(ByVal ImageURL As String, Optional ByVal Height As Integer = 0) As ImageBrush
        Dim ImageSource As BitmapImage = Controller.LoadImageIntoCache(ImageURL, Height)
        Dim NewImageBrush As New ImageBrush
        NewImageBrush.Stretch = Stretch.UniformToFill
        NewImageBrush.ImageSource = ImageSource

        Return NewImageBrush
    End Function

    Private Function ConvertImageURLToImage(ByVal ImageURL As String, Optional ByVal Height As Integer = 0)
        Return Controller.LoadImageIntoCache(ImageURL, Height)
    End Function

    ''' <summary>
    ''' Focusable is turned off when Enter or Space leaves the box, so a click has to turn it back
    ''' on.
    ''' </summary>
    Private Sub TextBoxRound_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles TextBoxRound.MouseLeftButtonUp
        'Allows the textbox to be focused when clicked
        TextBoxRound.Focusable = True
        TextBoxRound.Focus()
    End Sub

    Private Sub TextBoxRound_TextChanged(sender As Object, e As EventArgs) Handles TextBoxRound.TextChanged
        Try
            If IsNumeric(sender.Text) Then
                ' A known round with at least one match opens at its first match. Previous match
                ' is therefore disabled, and the round buttons are disabled at either end of the
                ' rounds.
                If RoundNames.Contains(sender.Text) AndAlso AllVotesByRound(sender.Text).Count > 0 Then
                    Dim NewNumber As Integer = sender.Text
                    CurrentRound = NewNumber
                    CurrentMatch = 0

                    RoundVotes = AllVotesByRound(CurrentRound)
                    ClearVoteNames()

                    UpdateLeaderboard(False)

                    LoadCurrentMatchVotes()

                    ButtonContinuePresentation.IsEnabled = True
                    ButtonNextRound.IsEnabled = True
                    ButtonPreviousRound.IsEnabled = True

                    If CurrentRound >= Votes.GetTotalRounds Then
                        ButtonNextRound.IsEnabled = False
                    End If
                    If CurrentRound <= 1 Then
                        ButtonPreviousRound.IsEnabled = False
                    End If
                    ButtonNextMatch.IsEnabled = True
                    ButtonPreviousMatch.IsEnabled = False
                Else
                    ClearVoteNames()
                    RoundVotes = New Dictionary(Of String, Dictionary(Of String, Integer))
                    CurrentRound = sender.Text
                    LoadCurrentMatchVotes()

                    TextBlockMatchName.Text = "No Matches In Selected Round"
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    ButtonContinuePresentation.IsEnabled = False

                    ' A round from 1 to GetTotalRounds with no matches still allows stepping to
                    ' another round or continuing.
                    If (sender.Text > 0 And sender.Text <= Votes.GetTotalRounds) Then
                        ButtonPreviousRound.IsEnabled = True
                        ButtonNextRound.IsEnabled = True
                        ButtonContinuePresentation.IsEnabled = True
                    End If
                End If
            Else
                ' An empty box is treated as still being typed. The buttons are disabled, but the
                ' current votes stay on screen.
                If String.IsNullOrWhiteSpace(TextBoxRound.Text) Then
                    'Clear votes etc. - not valid yet
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    ButtonContinuePresentation.IsEnabled = False
                Else
                    ClearVoteNames()
                    TextBlockMatchName.Text = "Not Valid Round"
                    ButtonNextMatch.IsEnabled = False
                    ButtonPreviousMatch.IsEnabled = False
                    ButtonNextRound.IsEnabled = False
                    ButtonPreviousRound.IsEnabled = False
                    ButtonContinuePresentation.IsEnabled = False
                End If

            End If

        Catch ex As Exception
            Controller.LogEvent("VoteCount - RoundTextBoxChanged", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub DisableKeyPress()
        TimerDisableKeyPress.Stop()
    End Sub

    Private Sub PauseOnFinalResults()
        TimerPauseOnFinalResults.Stop()
    End Sub

    Private Sub VoteCount_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Stops every timer so no tick runs after the window closes.
        Timer.Stop()
        DisableAutoRun()
        TimerDisableKeyPress.Stop()
        TimerHideCursor.Stop()
        TimerPauseOnFinalResults.Stop()
    End Sub

    ''' <summary>
    ''' Handles KeyUp, so every shortcut fires when the key is released. Escape, full screen, L and
    ''' B are handled before the key press throttle and are never held back by it.
    ''' </summary>
    Private Sub VoteCount_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp

        If e.Key = Input.Key.Escape Then
            Me.Close()
        End If

        ' And binds tighter than Or, so this is Ctrl+F, or F12 on its own.
        If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.F Or e.Key = Input.Key.F12 Then
            If IsFull = True Then
                SetFullScreen(False)
            Else
                SetFullScreen(True)
            End If
        End If

        ' L is blocked during a custom slide and on a final results screen that shows no players.
        If e.Key = Input.Key.L And Not CustomSlideActive And Not (FinalResultsScreenActive And Controller.Preferences.FinalResultsPlayersToShow = 0) Then
            ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
        End If

        If e.Key = Input.Key.B Then
            ToggleButtonVisibility("")
        End If

        ' Once a key gets through, TimerDisableKeyPress starts and further keys in this block are
        ' ignored until DisableKeyPress stops it. The timer starts even if the key matched
        ' nothing.
        If Not TimerDisableKeyPress.IsEnabled Then

            If Not FullLeaderboardActive And Not FinalResultsScreenActive Then

                If e.Key = Input.Key.H Then
                    ToggleVoteTotalsVisibility("")
                End If

                ' Ignored while auto run is active.
                If (e.Key = Input.Key.Enter Or e.Key = Input.Key.Space) And Not AutoRunActive Then
                    If Not TextBoxRound.IsFocused Then
                        If ButtonContinuePresentation.IsEnabled = True Then ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                    Else
                        ' If the round box has focus, focus moves to the Continue button and the
                        ' box is made unfocusable so later keys are not typed into it.
                        TextBoxRound.Focusable = False
                        ButtonContinuePresentation.Focus()
                        If ButtonContinuePresentation.IsEnabled = True Then ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                    End If
                End If

                If e.Key = Input.Key.Left Then
                    ButtonPreviousMatch.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If

                If e.Key = Input.Key.Right Then
                    ButtonNextMatch.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If

                ' Up and Down without Ctrl change the round. With Ctrl they move between scheduled
                ' presentations instead.
                If Not My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.Down Then
                    ButtonPreviousRound.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If

                If Not My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.Up Then
                    ButtonNextRound.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If

                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.R Then
                    TextBoxRound.Focusable = True
                    TextBoxRound.Focus()
                    TextBoxRound.SelectAll()
                End If

                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.Up Then
                    MoveToNextScheduledPresentation()
                End If

                If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.Down Then
                    MoveToPreviousScheduledPresentation()
                End If

            End If

            ' Leaderboard and final results keys are ignored until PauseOnFinalResults stops
            ' TimerPauseOnFinalResults.
            If FullLeaderboardActive And Not TimerPauseOnFinalResults.IsEnabled Then

                If e.Key = Input.Key.Left Then
                    FullLeaderboardContent.PreviousPage()
                End If

                If e.Key = Input.Key.Right Then
                    FullLeaderboardContent.NextPage()
                End If

                If e.Key = Input.Key.V Then
                    FullLeaderboardContent.OrderByVotes()
                End If

                If e.Key = Input.Key.C Then
                    FullLeaderboardContent.OrderByClub()
                End If

                If e.Key = Input.Key.N Then
                    FullLeaderboardContent.OrderByName()
                End If

                If e.Key = Input.Key.Enter Or e.Key = Input.Key.Space Then
                    ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If

            ElseIf FinalResultsScreenActive And Not TimerPauseOnFinalResults.IsEnabled Then
                If e.Key = Input.Key.Enter Or e.Key = Input.Key.Space Then
                    ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                End If

            End If

            TimerDisableKeyPress.Start()
        End If

        ' A starts auto run and takes the first step at once. Any other key stops auto run, except
        ' releasing Ctrl on its own. This part is outside the throttle.
        If e.Key = Input.Key.A Then
            EnableAutoRun(True)
        ElseIf e.Key <> Input.Key.LeftCtrl And e.Key <> Input.Key.RightCtrl Then
            If AutoRunActive Then
                DisableAutoRun()
            End If
        End If

    End Sub

    Private Sub WindowVoteCount_PreviewMouseMove(sender As Object, e As Input.MouseEventArgs) Handles WindowVoteCount.PreviewMouseMove
        ' Each move restarts the idle timer. HideCursor stops it, so the cursor is hidden once per
        ' idle period.
        If TimerHideCursor.IsEnabled Then
            TimerHideCursor.Stop()
            WindowVoteCount.Cursor = Cursors.Arrow
            TimerHideCursor.Start()
        Else
            TimerHideCursor.Start()
        End If
    End Sub

    Private Sub HideCursor()
        WindowVoteCount.Cursor = Cursors.None
        TimerHideCursor.Stop()
    End Sub


    Private Function ConvertHexCodeToColor(ByVal ColorCode As String) As Color
        Dim newColor = System.Windows.Media.ColorConverter.ConvertFromString(ColorCode)
        If newColor IsNot Nothing Then
            Return CType(newColor, Color)
        End If
    End Function

    ''' <summary>
    ''' The interval is read from preferences on each start. The timer is stopped first so the new
    ''' interval counts from now.
    ''' </summary>
    Private Sub EnableAutoRun(ByVal SkipFirstInterval As Boolean)
        TimerAutoRun.Stop()
        TimerAutoRun.Interval = TimeSpan.FromSeconds(Controller.Preferences.AutoRunInterval)

        If SkipFirstInterval Then
            AutoRunActive = True
            DoAutoRun()
        Else
            AutoRunActive = True
            TimerAutoRun.Start()
        End If

    End Sub

    Private Sub DisableAutoRun()
        AutoRunActive = False
        TimerAutoRun.Stop()
    End Sub


#End Region

End Class
