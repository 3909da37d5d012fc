Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

''' <summary>
''' Setup window that collects the matches and vote card count for each round and a list of
''' divisions, then writes one comma-separated votes file per division.
''' </summary>
Public Class CreateVotesFile
    ''' <summary>
    ''' Maintains a list of opposing clubs for each round that is entered to date
    ''' </summary>
    ''' <remarks></remarks>
    Dim Fixture As New List(Of String)
    ''' <summary>
    ''' Represents the round that the user is currently editing
    ''' </summary>
    ''' <remarks></remarks>
    Dim CurrentRound As Integer = 1
    ''' <summary>
    ''' Represents the total number of rounds that are being entered
    ''' </summary>
    ''' <remarks></remarks>
    Dim TotalRounds As Integer = -1
    ''' <summary>
    ''' Represents the unique vote card ID for each grade entered.
    ''' </summary>
    ''' <remarks>
    ''' Collection is sequenced on grade and each grade is assigned a unique ID for use by the application
    ''' Those grades marked as e-rounds will be added to the collection but set to ZERO to flag that they are not used in the vote tally
    ''' </remarks>
    Dim RoundVoteCardValues As New List(Of Integer)

    Private Controller As New Controller

    Sub New()

        InitializeComponent()

        ' Only the round count entry is usable at first. The match, division and create controls
        ' stay disabled until a valid count is entered.
        StackPanelRoundSettings.Visibility = Visibility.Collapsed
        TextBoxMatchNames.IsEnabled = False
        TextBoxDivisions.IsEnabled = False
        ButtonCreateVotesFile.IsEnabled = False
        TextBoxNumberOfRounds.Focus()
        ' Index 0 is a placeholder so this list can be indexed by round number directly, with
        ' round 1 at index 1, while Fixture stays zero-based. Removing it shifts every vote card
        ' count by one round.
        RoundVoteCardValues.Add(0)
    End Sub

    ''' <summary>
    ''' Safely adds a new round number to the total list
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonEnterRounds_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonEnterRounds.Click
        ' A fractional count fails Mod 1 = 0, and zero or less fails the range check. TotalRounds
        ' then keeps its earlier value, -1 at first, which the next test rejects.
        If IsNumeric(TextBoxNumberOfRounds.Text) AndAlso TextBoxNumberOfRounds.Text > 0 And TextBoxNumberOfRounds.Text Mod 1 = 0 Then
            TotalRounds = TextBoxNumberOfRounds.Text
        End If

        If TotalRounds > 0 Then
            StackPanelEnterRounds.Visibility = Visibility.Collapsed
            StackPanelRoundSettings.Visibility = Visibility.Visible

            'Set rounds
            ComboBoxRound.Items.Clear()
            TextBoxMatchNames.IsEnabled = True
            TextBoxDivisions.IsEnabled = True
            ButtonCreateVotesFile.IsEnabled = True
            ' Each round gets one Fixture entry, still Nothing, and a default of one vote card.
            For i = 1 To TotalRounds
                Dim temp As New ComboBoxItem
                temp.Content = i
                ComboBoxRound.Items.Add(temp)

                'Create the first default values
                RoundVoteCardValues.Add(1)
                Fixture.Add(Nothing)
            Next
            ' Selecting the first item raises SelectionChanged, which saves the still-empty text
            ' box into round 1 and loads it. Fixture must therefore already hold one entry per
            ' round here.
            ComboBoxRound.SelectedIndex = 0
        Else
            MessageBox.Show("Number of rounds entered not valid")
        End If
    End Sub

    'This has been disabled in favour of the QWERTY screen. 
    Private Sub EnterNumberOfRounds()
        Dim RoundCount As String = InputBox("Please enter the total number of rounds.")

        If IsNumeric(RoundCount) AndAlso RoundCount > 0 And RoundCount Mod 1 = 0 Then
            TotalRounds = RoundCount
        End If

        If TotalRounds > 0 Then
            ButtonEnterRounds.Visibility = Visibility.Collapsed
            ComboBoxRound.Visibility = Visibility.Visible
            TextBlockRound.Visibility = Visibility.Visible
            StackPanelVoteCards.Visibility = Visibility.Visible
            CheckBoxByeRound.Visibility = Visibility.Visible

            'Set rounds
            ComboBoxRound.Items.Clear()
            TextBoxMatchNames.IsEnabled = True
            TextBoxDivisions.IsEnabled = True
            ButtonCreateVotesFile.IsEnabled = True
            For i = 1 To TotalRounds
                Dim temp As New ComboBoxItem
                temp.Content = i
                ComboBoxRound.Items.Add(temp)

                'Create the first default values
                RoundVoteCardValues.Add(1)
                Fixture.Add(Nothing)
            Next
            ComboBoxRound.SelectedIndex = 0
        Else
            MessageBox.Show("Number of rounds entered not valid")
        End If
    End Sub

    ''' <summary>
    ''' Ensure that all match names being entered do not contain a comma - used as the deliiter in the VOTES files
    '''  BUT THEY MUST be unique
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateCurrentMatchNames() As Boolean
        ' Holds True while every check passes. Each failing check shows its own message and the
        ' remaining checks still run, so several messages can appear together.
        Dim FoundErrors As Boolean = True

        'Match names do not contain a comma
        If TextBoxMatchNames.Text.IndexOf(",") >= 0 Then
            TextBoxMatchNames.Focus()
            FoundErrors = False

            MessageBox.Show("Match names cannot contain a comma (,) character. Please remove the comma to continue.")
        End If

        'Match names are unique...
        Dim MatchArray() As String = TextBoxMatchNames.Text.Split(Environment.NewLine)

        'Trim each of these values
        For i = 0 To MatchArray.Count - 1
            ' Split is given a String where a Char is expected, so it splits only on the first
            ' character of the newline. Each piece after the first keeps a leading line feed,
            ' which Trim removes. Without the trim, identical names on different lines would
            ' compare as different.
            MatchArray(i) = MatchArray(i).Trim
        Next

        ' Blank lines are not removed first, so two empty lines count as a duplicate. The
        ' comparison is case-sensitive.
        If MatchArray.Distinct.Count < MatchArray.Count Then
            TextBoxMatchNames.Focus()
            FoundErrors = False

            MessageBox.Show("Match names within a round must be unique. Please edit match names to continue.")
        End If

        'Division names are unique
        Dim DivisionArray() As String = TextBoxDivisions.Text.Split(Environment.NewLine)

        'Trim each of these values
        For i = 0 To DivisionArray.Count - 1
            DivisionArray(i) = DivisionArray(i).Trim
        Next

        If DivisionArray.Distinct.Count < DivisionArray.Count Then
            TextBoxDivisions.Focus()
            FoundErrors = False

            MessageBox.Show("Division names must be unique. Please edit division names to continue.")
        End If

        Return FoundErrors
    End Function

    ''' <summary>
    ''' When special validation effects may cause inconsitencies, some checks must be done when the focus changes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TextBoxDivisions_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TextBoxDivisions.GotFocus
        ' The result is ignored here; only the warning messages are shown.
        ValidateCurrentMatchNames()
    End Sub

    ''' <summary>
    ''' When special validation effects may cause inconsitencies, some checks must be done when the focus changes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboBoxRound_GotKeyboardFocus(sender As Object, e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles ComboBoxRound.GotKeyboardFocus
        ValidateCurrentMatchNames()
    End Sub

    ''' <summary>
    ''' The text box is saved into the round being left before CurrentRound changes. Swapping these
    ''' steps would write the text into the newly selected round. Vote card values 1 to 4 sit at
    ''' combobox indexes 0 to 3, so a stored 3 selects index 2.
    ''' </summary>
    Private Sub ComboBoxRound_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxRound.SelectionChanged
        'Save current fixture
        Fixture.Item(CurrentRound - 1) = TextBoxMatchNames.Text

        'Change round
        CurrentRound = CType(ComboBoxRound.SelectedValue, ComboBoxItem).Content

        'Load fixture into text box
        TextBoxMatchNames.Text = Fixture.Item(CurrentRound - 1)

        'Update the vote card
        'NOTE: that Vote Card value - 1 maps directly to the Index of the combobox
        ComboBoxVoteCards.SelectedIndex = RoundVoteCardValues(CType(ComboBoxRound.SelectedValue, ComboBoxItem).Content) - 1

        'Update round byes
        If TextBoxMatchNames.Text = "Bye" Then
            ' A round counts as a bye only when its whole text is exactly "Bye", as set by the bye
            ' checkbox.
            CheckBoxByeRound.IsChecked = True
            TextBoxMatchNames.IsEnabled = False
            ComboBoxVoteCards.IsEnabled = False
        Else
            CheckBoxByeRound.IsChecked = False
            TextBoxMatchNames.IsEnabled = True
            ComboBoxVoteCards.IsEnabled = True
        End If
    End Sub

    Private Sub ButtonCreateVotesFile_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonCreateVotesFile.Click
        'Employ the following rules
        ' 1) All matches entered must be typed
        ' 2) Division must be entered for the selected round
        ' 3) Validate that either the round has been entered as a bye, or that matches have been entered
        ' 4) Once all rounds have beed validated, cycle through each round entered, then each division for that round and enter records as appropriate
        ' 5) Once all divisions entered for the matches in each round, write out one file per division
        ' 6) Check that the file name for each does not already exist. If it does, provide an error message listing the files that already exist, asking the
        '    user if the program should overwrite those divisions.

        'Initially, save the fixture for the currently selected round
        If ValidateCurrentMatchNames() = True Then

            'Now, work out which divisions are required to be created. At least one division MUST exist for this process to work
            If String.IsNullOrWhiteSpace(TextBoxDivisions.Text) = False Then

                'Defines each of the divisions required for this to work...
                Dim DivisionArray() As String = TextBoxDivisions.Text.Split(Environment.NewLine)

                'Now check that the files do not already exist...
                Dim ExceptionFiles As String = ""
                ' Cleared by an existing file or an invalid name. Answering Yes to overwrite sets
                ' it back to True only when every name is valid.
                Dim CreateFileOK As Boolean = True
                Dim HasInvalidName As Boolean = False

                'Validate each of these before creating the file & the information therein
                For Each Division In DivisionArray
                    ' Blank lines, including the empty piece after a final line break, are skipped
                    ' so they never become file names.
                    If String.IsNullOrWhiteSpace(Division) = False Then

                        If File.Exists(Controller.Preferences.ProjectFolderVotes & Division.Trim & ".csv") = True Then
                            ExceptionFiles &= Division.Trim & Environment.NewLine
                            CreateFileOK = False
                        End If

                        If Not Controller.IsValidFileName(Division.Trim) Then
                            CreateFileOK = False
                            HasInvalidName = True
                            Controller.LogEvent("CreateVotesFile - CreateFile", "Invalid Division Name '" & Division.Trim & "'")
                            MessageBox.Show(Division.Trim & " contains invalid characters and was not created." & Environment.NewLine)
                        End If

                    End If
                Next

                'Were there any exceptions when checking files?
                If ExceptionFiles <> "" Then
                    If MessageBox.Show("The following divisions already exist:" & Environment.NewLine & ExceptionFiles & Environment.NewLine & Environment.NewLine & "Would you like to overwrite these files?", "Overwrite Files?", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        CreateFileOK = Not HasInvalidName
                    Else
                        ' CreateFileOK stays False, so nothing is written.
                        MessageBox.Show("No files have been created or modified")
                    End If
                End If

                'CreateFileOK will equal true  if the files do not already exist
                If CreateFileOK = True Then
                    'Start checking whether files should be created or not
                    'Validate the currnt list of fixtures against the bye rounds
                    Fixture.Item(TryCast(ComboBoxRound.SelectedValue, ComboBoxItem).Content - 1) = TextBoxMatchNames.Text

                    ' Only the current round was validated above, so a comma left in any other
                    ' round stops the write before it can split a line of the file.
                    If Fixture.Exists(Function(RoundText) RoundText IsNot Nothing AndAlso RoundText.Contains(",")) Then
                        MessageBox.Show("Match names cannot contain a comma (,) character. Please remove the comma to continue.")
                        Exit Sub
                    End If

                    'Variables
                    Dim RoundCount As Integer = 0
                    ' Built once from every round and written unchanged to each division file, so
                    ' all divisions share the same rows. With no matches in any round, each file
                    ' is written empty.
                    Dim FileText As String = ""

                    'Generate the file here
                    For Each Match In Fixture
                        ' The count advances for every entry, including empty ones, so the first
                        ' column and the RoundVoteCardValues index always match the round number.
                        RoundCount += 1

                        ' Rounds never opened still hold Nothing and add no lines, but their round
                        ' number is still used up.
                        If String.IsNullOrWhiteSpace(Match) = False Then
                            For Each MatchTeam In Match.Split(Environment.NewLine)
                                If String.IsNullOrWhiteSpace(MatchTeam) = False Then

                                    ' With 2 cards, match "A v B" in round 3 gives the lines "3,A
                                    ' v B - 1" and "3,A v B - 2". With 1 card it gives "3,A v B".
                                    ' A bye round is written the same way, as "3,Bye".
                                    If RoundVoteCardValues(RoundCount) > 1 Then
                                        For j = 1 To RoundVoteCardValues(RoundCount)
                                            FileText &= RoundCount & "," & MatchTeam.Trim & " - " & j & Environment.NewLine
                                        Next
                                    Else
                                        FileText &= RoundCount & "," & MatchTeam.Trim & Environment.NewLine
                                    End If

                                End If
                            Next

                        End If
                    Next

                    'Pushing this out to multiple files
                    Dim PushFileOK As Boolean = True
                    For Each Division In DivisionArray
                        If String.IsNullOrWhiteSpace(Division) = False Then
                            'Set to write
                            Try
                                ' False replaces any existing file instead of appending to it.
                                Using Writer = New StreamWriter(Controller.Preferences.ProjectFolderVotes & Division.Trim & ".csv", False)
                                    ' Trim drops the trailing newline of the last row, so WriteLine
                                    ' leaves exactly one line ending.
                                    Writer.WriteLine(FileText.Trim)
                                End Using
                            Catch ex As Exception
                                Controller.LogEvent("CreateVotesFile - Saving", ex)
                                ' A failed division does not stop the loop. The other divisions
                                ' are still written, and only the success message is withheld.
                                PushFileOK = False
                                MessageBox.Show(ex.Message, "Error")
                            End Try
                        End If
                    Next

                    'Final outputs
                    If PushFileOK = True Then
                        'Display relevent info depending on version status
                        If Not Controller.IsDemoMode Then
                            MessageBox.Show("Votes files have been created successfully and can now be used within the program." & Environment.NewLine & "This window can now be closed.", "Success")
                        Else
                            MessageBox.Show("Votes files have been created successfully and however cannot be used in Demo mode. Once you import a valid licence you will be able to use these vote files." & Environment.NewLine & "This window can now be closed.", "Success")
                        End If
                    End If
                End If
            Else
                MessageBox.Show("No Division Names Entered")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Update the metadata for each of the vote cards added above
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboBoxVoteCards_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxVoteCards.SelectionChanged
        If ComboBoxRound.Items.Count > 0 Then
            ' The item text "1" to "4" is converted to the Integer card count for the selected
            ' round. The guard skips changes made before any rounds exist, when there is no
            ' selected round to index by.
            RoundVoteCardValues(TryCast(ComboBoxRound.SelectedValue, ComboBoxItem).Content) = TryCast(sender.SelectedValue, ComboBoxItem).Content
        End If
    End Sub

    ''' <summary>
    ''' Validate the selected rounds that have been entered as Byes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CheckBoxByeRound_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxByeRound.Click
        If CheckBoxByeRound.IsChecked Then
            'Ensure there are not already fixtures entered...
            Dim ResponseOK As Boolean = True

            ' Declining leaves the matches as they were and unchecks the box.
            If TextBoxMatchNames.Text <> "" Then
                ResponseOK = False

                If MessageBox.Show("This will remove any matches already added to this round. Would you like to continue?", "Overwrite", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    ResponseOK = True
                Else
                    CheckBoxByeRound.IsChecked = False
                End If
            End If

            'Apply changes to this page
            If ResponseOK = True Then
                ' This text is the marker that SelectionChanged checks when the round is reloaded,
                ' so both must stay identical. Selecting index 0 below stores one card for this
                ' round.
                TextBoxMatchNames.Text = "Bye"
                TextBoxMatchNames.IsEnabled = False

                'Remove this card
                ComboBoxVoteCards.SelectedIndex = 0
                ComboBoxVoteCards.IsEnabled = False
            End If
        Else
            'Remove the bye from this card
            TextBoxMatchNames.Text = ""
            ' Unchecking clears the "Bye" text without asking, since it holds no matches.
            TextBoxMatchNames.IsEnabled = True
            ComboBoxVoteCards.IsEnabled = True
        End If
    End Sub
End Class
