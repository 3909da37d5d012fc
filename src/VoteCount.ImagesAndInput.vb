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
    ''' TOGGLES BETWEEN THE FULL LEADERBOARD AND THE MATCH VIEW. THE CLOSE LINK AND THE FINAL
    ''' RESULTS BUTTON SHARE THIS HANDLER.
    ''' </summary>
    Private Sub ButtonFullLeaderboard_Click(sender As Object, e As EventArgs) Handles ButtonFullLeaderboard.Click, HyperlinkCloseFullLeaderboard.Click, ButtonFinalResultsFullLeaderboard.Click

        If FullLeaderboardActive Then
            ' ELEMENTATORDEFAULT GIVES NOTHING INSTEAD OF THROWING WHEN THE ROUND HAS NO MATCH AT
            ' CURRENTMATCH.
            TextBlockMatchName.Text = RoundVotes.Keys.ElementAtOrDefault(CurrentMatch)
            TextBlockMatchHeading.Visibility = Windows.Visibility.Visible
            GridMatchMarkers.Visibility = Windows.Visibility.Visible
            DockPanelFullLeaderboard.Visibility = Windows.Visibility.Hidden
            TextBoxRound.IsReadOnly = False
            FullLeaderboardActive = False

            ' DISCARDS THE BOARD THAT WAS SHOWN. A NEW ONE IS BUILT FROM THE CURRENT LEADERBOARD
            ' EACH TIME IT OPENS.
            FullLeaderboardContent = New FullLeaderboard2

            ' BUTTONS ARE ONLY SWAPPED WHEN NOT HIDDEN, SO A HIDDEN STATE SET WITH B IS KEPT.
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
            ' THE ROUND CANNOT BE CHANGED WHILE THE LEADERBOARD IS SHOWN.
            TextBoxRound.IsReadOnly = True
            DockPanelFullLeaderboard.Visibility = Windows.Visibility.Visible

            ' WITH TOTALS HIDDEN THE BOARD GETS AN EMPTY DICTIONARY, SO NO VOTE COUNTS REACH IT.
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
    ''' RETURNS A NEW LIST IN RANDOM ORDER, DRAWING EACH ITEM ONCE, SO THE CALLER CAN CHANGE IT
    ''' WITHOUT TOUCHING ITEMS. NUMBERTORETURN ONLY TRIMS WHEN IT IS FROM 1 TO COUNT-1. OTHERWISE
    ''' ALL ITEMS COME BACK. E.G. 5 ITEMS AND 3 GIVE 3 DISTINCT ITEMS, WHILE 5 OR -1 GIVE ALL 5
    ''' SHUFFLED.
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
            ' ZERO OR ONE ITEM COMES BACK AS A COPY IN ITS ORIGINAL ORDER.
            RandArr = Items
        End If

        Dim ReturnArray As New List(Of String)
        ReturnArray.AddRange(RandArr)

        Return ReturnArray
    End Function

    Private Sub UpdateSponsorImages()
        'THIS ASSUMES THAT THE SPONSOR IMAGES ARRAY IS ALREADY INITIALISED ON VOTE COUNT
        Try
            ' A ROUND NOT IN ROUNDNAMES, OR BEYOND THE BUILT LISTS, LEAVES THE CURRENT IMAGES AS
            ' THEY ARE.
            If RoundNames.Contains(CurrentRound.ToString) AndAlso SponsorImageArray.Count >= CurrentRound Then
                Dim SponsorCounter As Integer = 0
                ' SLOTS ARE READ IN THE ORDER THEY WERE FILLED: BOTTOM IMAGES FIRST, THEN THE
                ' HEADER. SPONSORCOUNTER MOVES ON EVEN WHEN A SLOT IS MISSING OR BLANK, SO LATER
                ' SLOTS KEEP THEIR POSITION.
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
                    ' WITH ONE OR TWO SOURCE IMAGES A ROUND HOLDS FEWER ENTRIES THAN SLOTS, SO THE
                    ' HEADER IS ONLY SET WHEN AN ENTRY EXISTS FOR IT. A BLANK ENTRY LEAVES THE
                    ' PREVIOUS IMAGE SHOWING.
                    If SponsorImageArray(CurrentRound).Count >= SponsorCounter + 1 Then
                        If Not String.IsNullOrWhiteSpace(SponsorImageArray(CurrentRound)(SponsorCounter)) Then
                            ImageHeader.Source = ConvertImageURLToImage(SponsorImageArray(CurrentRound)(SponsorCounter), 300)
                        End If
                    End If
                    SponsorCounter += 1
                End If
            End If
        Catch ex As Exception
            ' ERRORS ARE ONLY LOGGED HERE. NO MESSAGE BOX IS SHOWN.
            Controller.LogEvent("VoteCount - UpdateSponsorImages", ex)
        End Try


    End Sub

    Private Sub InitialiseSponsorImages()
        Try

            If SponsorImageLocationList(ScheduleIndex).Count >= 1 Then
                BorderSponsorImageWrapper.Visibility = Windows.Visibility.Visible
                ' AN EMPTY LIST AT INDEX 0 LETS ROUND NUMBERS, WHICH START AT 1, INDEX
                ' SPONSORIMAGEARRAY DIRECTLY. ROUNDS THEN SIT AT INDEXES 1 TO GETTOTALROUNDS.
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
                        ' WITHOUT A GRADIENT BOTH STOPS USE THE START COLOUR, AND A THICKER TOP
                        ' BORDER IN THE END COLOUR MARKS THE EDGE.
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
                        'ONLY ONE IMAGE
                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim SponsorImagePaths = New List(Of String)
                            SponsorImagePaths.Add(SponsorImages(0))
                            SponsorImageArray.Add(SponsorImagePaths)
                        Next

                    Case 2
                        'TWO IMAGES
                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim SponsorImagePaths = New List(Of String)
                            SponsorImagePaths.Add(SponsorImages(0))
                            SponsorImagePaths.Add(SponsorImages(1))
                            SponsorImageArray.Add(SponsorImagePaths)
                        Next

                    ' CASE 2 IS MATCHED FIRST, SO THIS BRANCH ONLY SEES THREE OR MORE IMAGES.
                    Case Is >= 2
                        'THREE OR MORE IMAGES
                        For i = 0 To Votes.GetTotalRounds - 1
                            Dim SponsorImagePaths = New List(Of String)

                            'WORK OUT THE NUMBER OF STATIC IMAGES TO DISPLAY
                            Dim NumberStaticImages As Integer = 0
                            ' ONE SLOT FOR A SPONSOR HEADER, ONE FOR A BOTTOM BAR SHARED WITH THE
                            ' LOGO, TWO FOR A SPONSOR-ONLY BOTTOM BAR. E.G. A SPONSOR HEADER WITH
                            ' A SPONSOR-ONLY BOTTOM BAR GIVES 3 PER ROUND. THIS ORDER MUST MATCH
                            ' HOW UPDATESPONSORIMAGES READS THE SLOTS.
                            If Controller.Preferences.HeaderImage.Contains("Sponsor") Then NumberStaticImages += 1
                            If Controller.Preferences.BottomImage.Contains("Sponsor") Then
                                If Controller.Preferences.BottomImage.Contains("Logo") Then
                                    NumberStaticImages += 1
                                Else
                                    NumberStaticImages += 2
                                End If

                            End If

                            ' TAKES FROM THE FRONT OF THE SHUFFLED LIST AND REFILLS FROM THE COPY
                            ' WHEN IT RUNS OUT. EACH ROUND CARRIES ON WHERE THE LAST STOPPED, IN
                            ' THE SAME ORDER. E.G. FOUR IMAGES A B C D WITH THREE SLOTS GIVE ROUND
                            ' 1 A B C, ROUND 2 D A B, ROUND 3 C D A.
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
            ' KEYED BY FILE NAME WITHOUT EXTENSION, SO A PLAYER IMAGE IS FOUND BY THAT NAME.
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

            ' THE INDEX MOVES ON AFTER USE AND WRAPS AFTER THE LAST IMAGE, SO EACH CALL SHOWS THE
            ' NEXT BACKGROUND. E.G. THREE IMAGES GO 0, 1, 2, 0.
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
            ' ONLY THE FIRST LOGO IS USED. A MISSING FILE LEAVES THE HEADER AND BOTTOM BAR
            ' UNCHANGED.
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

                        ' THE LOGO TAKES IMAGESPONSOR1. WHEN THE BOTTOM BAR HAS BOTH LOGO AND
                        ' SPONSOR, UPDATESPONSORIMAGES PUTS THE SPONSOR IN IMAGESPONSOR2.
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
        ' THIS ALSO REMOVES THE PLACEHOLDER AT INDEX 0. INITIALISESPONSORIMAGES MUST RUN AGAIN
        ' BEFORE UPDATESPONSORIMAGES CAN FIND ANY ROUND.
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
    ''' FOCUSABLE IS TURNED OFF WHEN ENTER OR SPACE LEAVES THE BOX, SO A CLICK HAS TO TURN IT BACK
    ''' ON.
    ''' </summary>
    Private Sub TextBoxRound_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles TextBoxRound.MouseLeftButtonUp
        'ALLOWS THE TEXTBOX TO BE FOCUSED WHEN CLICKED
        TextBoxRound.Focusable = True
        TextBoxRound.Focus()
    End Sub

    Private Sub TextBoxRound_TextChanged(sender As Object, e As EventArgs) Handles TextBoxRound.TextChanged
        Try
            If IsNumeric(sender.Text) Then
                ' A KNOWN ROUND WITH AT LEAST ONE MATCH OPENS AT ITS FIRST MATCH. PREVIOUS MATCH
                ' IS THEREFORE DISABLED, AND THE ROUND BUTTONS ARE DISABLED AT EITHER END OF THE
                ' ROUNDS.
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

                    ' A ROUND FROM 1 TO GETTOTALROUNDS WITH NO MATCHES STILL ALLOWS STEPPING TO
                    ' ANOTHER ROUND OR CONTINUING.
                    If (sender.Text > 0 And sender.Text <= Votes.GetTotalRounds) Then
                        ButtonPreviousRound.IsEnabled = True
                        ButtonNextRound.IsEnabled = True
                        ButtonContinuePresentation.IsEnabled = True
                    End If
                End If
            Else
                ' AN EMPTY BOX IS TREATED AS STILL BEING TYPED. THE BUTTONS ARE DISABLED, BUT THE
                ' CURRENT VOTES STAY ON SCREEN.
                If String.IsNullOrWhiteSpace(TextBoxRound.Text) Then
                    'CLEAR VOTES ETC. - NOT VALID YET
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
        ' STOPS EVERY TIMER SO NO TICK RUNS AFTER THE WINDOW CLOSES.
        Timer.Stop()
        DisableAutoRun()
        TimerDisableKeyPress.Stop()
        TimerHideCursor.Stop()
        TimerPauseOnFinalResults.Stop()
    End Sub

    ''' <summary>
    ''' HANDLES KEYUP, SO EVERY SHORTCUT FIRES WHEN THE KEY IS RELEASED. ESCAPE, FULL SCREEN, L AND
    ''' B ARE HANDLED BEFORE THE KEY PRESS THROTTLE AND ARE NEVER HELD BACK BY IT.
    ''' </summary>
    Private Sub VoteCount_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp

        If e.Key = Input.Key.Escape Then
            Me.Close()
        End If

        ' AND BINDS TIGHTER THAN OR, SO THIS IS CTRL+F, OR F12 ON ITS OWN.
        If My.Computer.Keyboard.CtrlKeyDown And e.Key = Input.Key.F Or e.Key = Input.Key.F12 Then
            If IsFull = True Then
                SetFullScreen(False)
            Else
                SetFullScreen(True)
            End If
        End If

        ' L IS BLOCKED DURING A CUSTOM SLIDE AND ON A FINAL RESULTS SCREEN THAT SHOWS NO PLAYERS.
        If e.Key = Input.Key.L And Not CustomSlideActive And Not (FinalResultsScreenActive And Controller.Preferences.FinalResultsPlayersToShow = 0) Then
            ButtonFullLeaderboard.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
        End If

        If e.Key = Input.Key.B Then
            ToggleButtonVisibility("")
        End If

        ' ONCE A KEY GETS THROUGH, TIMERDISABLEKEYPRESS STARTS AND FURTHER KEYS IN THIS BLOCK ARE
        ' IGNORED UNTIL DISABLEKEYPRESS STOPS IT. THE TIMER STARTS EVEN IF THE KEY MATCHED
        ' NOTHING.
        If Not TimerDisableKeyPress.IsEnabled Then

            If Not FullLeaderboardActive And Not FinalResultsScreenActive Then

                If e.Key = Input.Key.H Then
                    ToggleVoteTotalsVisibility("")
                End If

                ' IGNORED WHILE AUTO RUN IS ACTIVE.
                If (e.Key = Input.Key.Enter Or e.Key = Input.Key.Space) And Not AutoRunActive Then
                    If Not TextBoxRound.IsFocused Then
                        If ButtonContinuePresentation.IsEnabled = True Then ButtonContinuePresentation.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent))
                    Else
                        ' IF THE ROUND BOX HAS FOCUS, FOCUS MOVES TO THE CONTINUE BUTTON AND THE
                        ' BOX IS MADE UNFOCUSABLE SO LATER KEYS ARE NOT TYPED INTO IT.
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

                ' UP AND DOWN WITHOUT CTRL CHANGE THE ROUND. WITH CTRL THEY MOVE BETWEEN SCHEDULED
                ' PRESENTATIONS INSTEAD.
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

            ' LEADERBOARD AND FINAL RESULTS KEYS ARE IGNORED UNTIL PAUSEONFINALRESULTS STOPS
            ' TIMERPAUSEONFINALRESULTS.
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

        ' A STARTS AUTO RUN AND TAKES THE FIRST STEP AT ONCE. ANY OTHER KEY STOPS AUTO RUN, EXCEPT
        ' RELEASING CTRL ON ITS OWN. THIS PART IS OUTSIDE THE THROTTLE.
        If e.Key = Input.Key.A Then
            EnableAutoRun(True)
        ElseIf e.Key <> Input.Key.LeftCtrl And e.Key <> Input.Key.RightCtrl Then
            If AutoRunActive Then
                DisableAutoRun()
            End If
        End If

    End Sub

    Private Sub WindowVoteCount_PreviewMouseMove(sender As Object, e As Input.MouseEventArgs) Handles WindowVoteCount.PreviewMouseMove
        ' EACH MOVE RESTARTS THE IDLE TIMER. HIDECURSOR STOPS IT, SO THE CURSOR IS HIDDEN ONCE PER
        ' IDLE PERIOD.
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
        Dim converter = System.Windows.Media.ColorConverter.ConvertFromString(ColorCode)
        If converter IsNot Nothing Then
            Return CType(converter, Color)
        End If
    End Function

    ''' <summary>
    ''' THE INTERVAL IS READ FROM PREFERENCES ON EACH START. THE TIMER IS STOPPED FIRST SO THE NEW
    ''' INTERVAL COUNTS FROM NOW.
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
