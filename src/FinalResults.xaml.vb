' Fills a final-results display with up to five ranked players taken from a name-to-score
' dictionary, with optional player pictures and a themed background. The constructor styles the
' controls through Colourise first, then stores the caller's dictionaries and calls
' UpdateLeaderboard. UpdateLeaderboard picks one, three or five slots from the player count and
' the FinalResultsPlayersToShow preference, collapses picture columns that no shown player uses,
' and writes names, scores and images into fixed named controls. Both methods read their settings
' from the Controller instance's Preferences. Only the leaderboard step is wrapped in error
' handling, so a failure while styling leaves the constructor as an exception.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class FinalResults
    ''' <summary>
    ''' Maps player name to score. Entries are read by position with ElementAt, so the order in
    ''' which the dictionary enumerates them is taken as the ranking, with the winner first. Nothing
    ''' here sorts it.
    ''' </summary>
    Dim Leaderboard As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' A separate Controller instance that supplies preferences, theme colours, image loading and
    ''' event logging to both methods.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Holds the slot count chosen by UpdateLeaderboard. The starting 3 stays in effect when the
    ''' preference matches none of the handled cases. Only 1, 3 and 5 lead to any output.
    ''' </summary>
    Dim NumToDisplay As Integer = 3
    ''' <summary>
    ''' Maps player name to image path. A player is shown with a picture only when their name is a
    ''' key here and the picture preference is on.
    ''' </summary>
    Dim PlayerImageList As New Dictionary(Of String, String)

    ' Input the number of results to show, and the dictionaries
    Public Sub New(Title As String, FinalLeaderboard As Dictionary(Of String, Integer), PlayerImages As Dictionary(Of String, String), BackgroundImage As String)
        InitializeComponent()
        TextBlockPresentionTitle.Text = Title
        ' Styling runs before the Try, so an unparsable colour string or another failure here
        ' reaches the caller instead of being logged.
        Colourise(BackgroundImage)
        Try
            ' The caller's dictionaries are kept by reference, not copied.
            Leaderboard = FinalLeaderboard
            PlayerImageList = PlayerImages
            UpdateLeaderboard()
        Catch ex As Exception
            ' A layout failure is logged and shown, and construction still completes with whatever
            ' slots were filled before the error.
            Controller.LogEvent("FinalResults - Update", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Decides how many slots to show, reshapes grid rows and columns to match, and then fills the
    ''' slots in rank order. The only tie handling is the few score comparisons between neighbouring
    ''' positions below.
    ''' </summary>
    Private Sub UpdateLeaderboard()

        ' All five name and score blocks start empty, so slots beyond the chosen count or beyond
        ' the player count show nothing.
        TextBlockFinalResults1PlayerName.Text = ""
        TextBlockFinalResults1PlayerScore.Text = ""
        TextBlockFinalResults2PlayerName.Text = ""
        TextBlockFinalResults2PlayerScore.Text = ""
        TextBlockFinalResults3PlayerName.Text = ""
        TextBlockFinalResults3PlayerScore.Text = ""
        TextBlockFinalResults4PlayerName.Text = ""
        TextBlockFinalResults4PlayerScore.Text = ""
        TextBlockFinalResults5PlayerName.Text = ""
        TextBlockFinalResults5PlayerScore.Text = ""


        ' An empty leaderboard leaves every slot blank and the layout unchanged.
        If Leaderboard.Count > 0 Then

            ' Figure out the number of players to display
            If Leaderboard.Count >= 4 Then
                ' There are more than 3 players, now we need the final results preference to tell us how many we should hoist up
                Select Case Controller.Preferences.FinalResultsPlayersToShow
                    ' With four or more players, the Winner preference works like this. Scores
                    ' 10,8,… give 1 slot. Scores 10,10,9,7 give 3, because first ties second but
                    ' not fourth. Scores 10,10,10,10 give 5. In a ranked list, equal first and
                    ' fourth scores imply that positions two and three are tied as well.
                    Case Constants.FinalResultsHoistPlayers.Winner
                        ' The winner is the only one who should be hoisted. So, is the winner's score the same as the second place player?
                        If Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value Then
                            NumToDisplay = 1
                        Else
                            ' This is a tie - the winner and second place both have the same number of votes. Is the fourth place player on the same score as they are?
                            ' If so, we'll display 5 players
                            If Leaderboard.ElementAt(0).Value = Leaderboard.ElementAt(3).Value Then
                                NumToDisplay = 5
                            Else
                                NumToDisplay = 3
                            End If
                        End If
                    ' Scores 9,7,5,5 give 5 slots, so a tie between third and fourth is not split
                    ' at the three-slot boundary. Scores 9,7,5,4 give 3.
                    Case Constants.FinalResultsHoistPlayers.TopThree
                        ' Between three and five - five only if 2 places had the same number of votes
                        If Leaderboard.ElementAt(2).Value = Leaderboard.ElementAt(3).Value Then
                            NumToDisplay = 5
                        Else
                            NumToDisplay = 3
                        End If
                    ' Fixed5 shows five slots whenever there are at least four players.
                    Case Constants.FinalResultsHoistPlayers.Fixed5
                        NumToDisplay = 5
                End Select

            ElseIf Leaderboard.Count = 1 Then
                ' just display the winner
                NumToDisplay = 1
            Else
                ' With two or three players, every preference ends on 1 or 3 slots. When there are
                ' fewer than three players, the unused slots stay blank.
                Select Case Controller.Preferences.FinalResultsPlayersToShow
                    Case Constants.FinalResultsHoistPlayers.Winner
                        ' The winner is the only one who should be hoisted. So, is the winner's score the same as the second place player?
                        If Leaderboard.ElementAt(0).Value <> Leaderboard.ElementAt(1).Value Then
                            NumToDisplay = 1
                        Else
                            ' If the second person is within the range, then they both need to be displayed in the final slide
                            NumToDisplay = 3
                        End If
                    Case Constants.FinalResultsHoistPlayers.TopThree
                        NumToDisplay = 3
                    Case Constants.FinalResultsHoistPlayers.Fixed5
                        NumToDisplay = 3
                End Select
            End If

            ' Now we can handle the images
            If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(0).Key) Then
            Else
                ' If pictures are off, or the winner has no picture, the winner's picture column
                ' is collapsed. The single-winner layout without a picture gives this column a
                ' width again further down.
                ColumnDefinitionFinalResults1PlayerImage.Width = New System.Windows.GridLength(0)
            End If
            ' Handle weird scenarios like if the winner has an image but nobody else does....
            If Controller.Preferences.PlayerImagesFinalResults Then
                ' Becomes True if any runner-up who will actually be shown has a picture.
                ' Positions 2 and 3 count only when three or more slots are shown, and positions 4
                ' and 5 only when five are shown.
                Dim CheckValue As Boolean = False
                If Leaderboard.Count >= 2 And NumToDisplay >= 3 Then
                    ' Check to see if they have an image
                    If PlayerImageList.ContainsKey(Leaderboard.ElementAt(1).Key) Then
                        ' They have an image, don't do a thing
                        CheckValue = True
                    End If
                End If
                If Leaderboard.Count >= 3 And NumToDisplay >= 3 Then
                    ' Check to see if they have an image
                    If PlayerImageList.ContainsKey(Leaderboard.ElementAt(2).Key) Then
                        ' They have an image, don't do a thing
                        CheckValue = True
                    End If
                End If
                If Leaderboard.Count >= 4 And NumToDisplay >= 5 Then
                    ' Check to see if they have an image
                    If PlayerImageList.ContainsKey(Leaderboard.ElementAt(3).Key) Then
                        ' They have an image, don't do a thing
                        CheckValue = True
                    End If
                End If
                If Leaderboard.Count >= 5 And NumToDisplay >= 5 Then
                    ' Check to see if they have an image
                    If PlayerImageList.ContainsKey(Leaderboard.ElementAt(4).Key) Then
                        ' They have an image, don't do a thing
                        CheckValue = True
                    End If
                End If
                ' When no visible runner-up has a picture, both picture columns of the runner-up
                ' area are collapsed so that names and scores take the width. With one slot none
                ' of the checks above apply, so this always happens.
                If CheckValue = False Then
                    ' Well they don't have an image. Lets go nuclear...
                    ColumnDefinitionPlayerImageRest1.Width = New System.Windows.GridLength(0)
                    ColumnDefinitionPlayerImageRest2.Width = New System.Windows.GridLength(0)
                End If
            End If


            ' Show the information
            Select Case NumToDisplay
                ' A single slot shows only the winner's name, with no score.
                Case 1
                    If Leaderboard.Count >= 1 Then
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(0).Key) Then
                            ' We'll show the image, so put the text in a stack panel to keep the textblocks obediant!
                            Grid.SetColumnSpan(ImageFinalResults1PlayerImage, 3)
                            ' With a picture, the picture spans three columns. The winner's name
                            ' is written into the second slot's name box, which is moved to column
                            ' 0 and stretched over six columns and two rows.
                            Grid.SetColumnSpan(ViewboxFinalResults2PlayerName, 6)
                            Grid.SetRowSpan(ViewboxFinalResults2PlayerName, 2)
                            Grid.SetColumn(ViewboxFinalResults2PlayerName, 0)
                            ImageFinalResults1PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(0).Key), 300)
                            TextBlockFinalResults2PlayerName.Text = Leaderboard.ElementAt(0).Key
                        Else
                            ' No player image
                            RowDefinitionsPlayerWinner.Height = New System.Windows.GridLength(0.8, Windows.GridUnitType.Star)
                            ' Without a picture, the winner row keeps 0.8 star and the runner-up
                            ' area drops to zero height.
                            RowDefinitionsPlayerRestWrapper.Height = New System.Windows.GridLength(0)
                            ' Widths of 0.2, 0.6 and 0.2 star give the name 60 percent of the row,
                            ' with equal empty margins on either side, since no picture or score
                            ' is written.
                            ColumnDefinitionFinalResults1PlayerImage.Width = New System.Windows.GridLength(0.2, Windows.GridUnitType.Star)
                            ColumnDefinitionFinalResults1PlayerName.Width = New System.Windows.GridLength(0.6, Windows.GridUnitType.Star)
                            ColumnDefinitionFinalResults1PlayerScore.Width = New System.Windows.GridLength(0.2, Windows.GridUnitType.Star)
                            TextBlockFinalResults1PlayerName.Text = Leaderboard.ElementAt(0).Key
                        End If
                    End If
                Case 3
                    ' In the three-slot layout, the winner gets 0.65 of 0.8 star, about 81
                    ' percent, of the shared height. The second row of the runner-up area is
                    ' collapsed to zero height.
                    RowDefinitionsPlayerWinner.Height = New System.Windows.GridLength(0.65, Windows.GridUnitType.Star)
                    RowDefinitionsPlayerRestWrapper.Height = New System.Windows.GridLength(0.15, Windows.GridUnitType.Star)
                    RowDefinitionPlayerRest2.Height = New System.Windows.GridLength(0)

                    ' Winner
                    If Leaderboard.Count >= 1 Then
                        ' Each slot is guarded by the player count. With two players, for example,
                        ' the third slot keeps the blank text from the clearing step.
                        TextBlockFinalResults1PlayerName.Text = Leaderboard.ElementAt(0).Key
                        ' The integer score is assigned straight to Text and relies on implicit
                        ' conversion to a string.
                        TextBlockFinalResults1PlayerScore.Text = Leaderboard.ElementAt(0).Value
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(0).Key) Then
                            ' A picture is loaded only when pictures are enabled and the player
                            ' has an entry. Otherwise this code leaves the image source untouched.
                            ImageFinalResults1PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(0).Key), 300)
                        End If
                    End If
                    ' Runner up 1
                    If Leaderboard.Count >= 2 Then
                        TextBlockFinalResults2PlayerName.Text = Leaderboard.ElementAt(1).Key
                        TextBlockFinalResults2PlayerScore.Text = Leaderboard.ElementAt(1).Value
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(1).Key) Then
                            ImageFinalResults2PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(1).Key), 300)
                        End If
                    End If
                    ' Runner up 2
                    If Leaderboard.Count >= 3 Then
                        TextBlockFinalResults3PlayerName.Text = Leaderboard.ElementAt(2).Key
                        TextBlockFinalResults3PlayerScore.Text = Leaderboard.ElementAt(2).Value
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(2).Key) Then
                            ImageFinalResults3PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(2).Key), 300)
                        End If
                    End If
                ' The five-slot layout keeps the row heights as they are and fills positions one
                ' to five the same way as the three-slot case. Slots beyond the player count stay
                ' blank.
                Case 5
                    ' Winner
                    If Leaderboard.Count >= 1 Then
                        TextBlockFinalResults1PlayerName.Text = Leaderboard.ElementAt(0).Key
                        TextBlockFinalResults1PlayerScore.Text = Leaderboard.ElementAt(0).Value
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(0).Key) Then
                            ImageFinalResults1PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(0).Key), 300)
                        End If
                    End If
                    ' Runner up 1
                    If Leaderboard.Count >= 2 Then
                        TextBlockFinalResults2PlayerName.Text = Leaderboard.ElementAt(1).Key
                        TextBlockFinalResults2PlayerScore.Text = Leaderboard.ElementAt(1).Value
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(1).Key) Then
                            ImageFinalResults2PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(1).Key), 300)
                        End If
                    End If
                    ' Runner up 2
                    If Leaderboard.Count >= 3 Then
                        TextBlockFinalResults3PlayerName.Text = Leaderboard.ElementAt(2).Key
                        TextBlockFinalResults3PlayerScore.Text = Leaderboard.ElementAt(2).Value
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(2).Key) Then
                            ImageFinalResults3PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(2).Key), 300)
                        End If
                    End If
                    ' Runner up 3
                    If Leaderboard.Count >= 4 Then
                        TextBlockFinalResults4PlayerName.Text = Leaderboard.ElementAt(3).Key
                        TextBlockFinalResults4PlayerScore.Text = Leaderboard.ElementAt(3).Value
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(3).Key) Then
                            ImageFinalResults4PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(3).Key), 300)
                        End If
                    End If
                    ' Runner up 4
                    If Leaderboard.Count >= 5 Then
                        TextBlockFinalResults5PlayerName.Text = Leaderboard.ElementAt(4).Key
                        TextBlockFinalResults5PlayerScore.Text = Leaderboard.ElementAt(4).Value
                        If Controller.Preferences.PlayerImagesFinalResults And PlayerImageList.ContainsKey(Leaderboard.ElementAt(4).Key) Then
                            ImageFinalResults5PlayerImage.Source = Controller.LoadImageIntoCache(PlayerImageList(Leaderboard.ElementAt(4).Key), 300)
                        End If
                    End If
            End Select

        End If

    End Sub


    ''' <summary>
    ''' Applies the preferred text colour and fonts to the title and all ten slot blocks, then picks
    ''' one of three background styles. Each colour string goes through
    ''' ColorConverter.ConvertFromString, which throws on a string it cannot parse.
    ''' </summary>
    Private Sub Colourise(ByVal BackgroundImage As String)
        ' Text
        TextBlockPresentionTitle.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

        ' A new brush is built for each block from the same preference string.
        TextBlockFinalResults1PlayerName.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults1PlayerScore.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults2PlayerName.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults2PlayerScore.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults3PlayerName.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults3PlayerScore.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults4PlayerName.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults4PlayerScore.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults5PlayerName.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
        TextBlockFinalResults5PlayerScore.Foreground = New System.Windows.Media.SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

        ' Headings
        TextBlockPresentionTitle.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontHeadings)

        ' Name and score blocks use the vote font, while only the title uses the heading font.
        TextBlockFinalResults1PlayerName.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults1PlayerScore.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults2PlayerName.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults2PlayerScore.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults3PlayerName.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults3PlayerScore.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults4PlayerName.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults4PlayerScore.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults5PlayerName.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)
        TextBlockFinalResults5PlayerScore.FontFamily = New System.Windows.Media.FontFamily(Controller.Preferences.FontVotes)


        ' Background
        If Not String.IsNullOrWhiteSpace(BackgroundImage) And IO.File.Exists(BackgroundImage) And Controller.Preferences.FinalResultsShowBackgroundImage Then
            ' The image style applies only when the path is non-blank, names an existing file, and
            ' the preference allows it. In every other case the gradient or border style is used.
            ' The image brush is set on the control itself, not on the wrapper grid.
            Dim ImageBitmap As System.Windows.Media.Imaging.BitmapImage = Controller.LoadImageIntoCache(BackgroundImage, 1500)
            Dim brushBack As New System.Windows.Media.ImageBrush()
            ' UniformToFill keeps the picture's proportions and crops whatever overflows, instead
            ' of stretching it.
            brushBack.Stretch = System.Windows.Media.Stretch.UniformToFill
            brushBack.ImageSource = ImageBitmap
            Me.Background = brushBack
            If Controller.Preferences.UseGradient Then
            End If
        ElseIf Controller.Preferences.UseGradient Then
            ' Use gradient, so use the main layer to apply the theme
            Me.GridFinalResultsWrapper.Background = New System.Windows.Media.LinearGradientBrush(Controller.GetThemeColourEnd, Controller.GetThemeColourStart, New System.Windows.Point(0.5, 0), New System.Windows.Point(0.5, 1))
            ' The gradient runs from the theme end colour at the top to the theme start colour at
            ' the bottom. Opacity changes only when the preference asks for it.
            If Controller.Preferences.OpacityOnSlideBackgrounds Then Me.GridFinalResultsWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
        Else
            ' Use border
            Me.GridFinalResultsWrapper.Background = New System.Windows.Media.LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New System.Windows.Point(0.5, 0), New System.Windows.Point(0.5, 1))
            ' Both gradient stops use the start colour, so the wrapper is painted a flat start
            ' colour. The end colour instead becomes a border five units thick on every side.
            Me.BorderBrush = New System.Windows.Media.SolidColorBrush(Controller.GetThemeColourEnd)
            Me.BorderThickness = New Thickness(5, 5, 5, 5)
            If Controller.Preferences.OpacityOnSlideBackgrounds Then Me.GridFinalResultsWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
        End If

    End Sub


End Class
