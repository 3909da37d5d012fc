' Turns tab-separated vote rows pasted into a text box into a comma-separated votes file in the
' project's Votes folder. A single button handler does all the work: it first collects each
' distinct team name from field 6 and proposes a short code for it. If the checkbox is ticked, a
' modal dialog lets the user edit those codes. It then merges runs of consecutive rows that share
' a team code (field 2) and sport (field 3) into one output line. A second modal dialog asks for a
' file name, which the Controller must accept before the file is written, after an overwrite
' prompt if a file of that name already exists.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class ConvertVotesSportsTG

    ''' <summary>
    ''' Used for logging, file-name checks and the project folder path; each instance of this window
    ''' creates its own.
    ''' </summary>
    Dim Controller As New Controller

    Public Sub New()
        InitializeComponent()
        ' Focus goes to the paste box so rows can be pasted straight away.
        TextBoxConvert.Focus()
    End Sub

    ''' <summary>
    ''' The work runs in three stages that must stay in order: a first pass over the rows builds the
    ''' team-code table, the optional dialog edits it, and a second pass reads the table while
    ''' grouping rows. Results live only in locals, so each click converts from scratch.
    ''' </summary>
    Private Sub ButtonConvert_Click(sender As Object, e As RoutedEventArgs) Handles ButtonConvert.Click
        ' Holds one CSV line per group; if it is empty after conversion, the file-name dialog
        ' never appears.
        Dim resultVoteStrings As New ArrayList
        Dim defaultVoteName As String = ""
        Try
            ' Rows must be separated by CR LF pairs; text that uses bare line feeds stays in one
            ' piece and is read as a single row.
            Dim tempArray = Split(TextBoxConvert.Text, vbNewLine)

            ' Together with currentSport, these describe the group the previous row joined; a row
            ' matching both is appended to voteCount instead of starting a new line.
            Dim currentTeamCode As Integer = 0
            Dim currentSport As String = ""
            Dim voteCount As New ArrayList
            Dim teamNames As New Dictionary(Of String, String)

            For Each line As String In tempArray
                Dim lineArray = Split(line, vbTab)

                ' Only lines longer than six characters with a tab field 6 are read, such as
                ' non-blank data rows. The team name is that field, and each distinct name gets
                ' one entry.
                If line.Count > 6 AndAlso lineArray.Count > 6 AndAlso Not teamNames.ContainsKey(lineArray(6)) Then

                    ' A short code is the first three letters of the team name, or four if three
                    ' clash. For example, "Melbourne" gets "Mel" and a later "Melton" gets "Melt".
                    ' A name shorter than three characters is its own code.
                    If Not teamNames.ContainsValue(Strings.Left(lineArray(6), 3)) Then
                        teamNames.Add(lineArray(6), Strings.Left(lineArray(6), 3))

                    ElseIf lineArray(6).Count >= 4 AndAlso Not teamNames.ContainsValue(lineArray(6).Substring(0, 4)) Then
                        teamNames.Add(lineArray(6), lineArray(6).Substring(0, 4))

                    Else
                        ' An empty code adds no bracketed suffix when the vote text is built, and
                        ' the user can fill it in the dialog.
                        teamNames.Add(lineArray(6), "")

                    End If



                End If

            Next


            ' IsChecked is a nullable Boolean; an unset value counts as not ticked.
            If CheckBoxAddShortTeamNames.IsChecked Then

                Dim ShortTeamsWindow As New Window
                ShortTeamsWindow.MinWidth = 350
                ShortTeamsWindow.Width = 350
                ShortTeamsWindow.MinHeight = 250
                ShortTeamsWindow.Height = 420
                ShortTeamsWindow.WindowStyle = WindowStyle.ToolWindow
                ShortTeamsWindow.Title = "Confirm Short Names"

                Dim ShortTeamsMainGrid As New Grid
                ShortTeamsMainGrid.RowDefinitions.Add(New RowDefinition)
                ShortTeamsMainGrid.RowDefinitions.Add(New RowDefinition)
                ShortTeamsMainGrid.RowDefinitions.Add(New RowDefinition)
                ' Rows 0 and 2 have fixed heights for the label and button, so the star-sized
                ' middle row with the scroll viewer takes all remaining height.
                ShortTeamsMainGrid.RowDefinitions(0).Height = New GridLength(65)
                ShortTeamsMainGrid.RowDefinitions(2).Height = New GridLength(45)

                Dim TextBlockLabel As New TextBlock
                TextBlockLabel.TextWrapping = TextWrapping.Wrap
                TextBlockLabel.Text = "Short team names appear next to the players name throughout the presentation." & Environment.NewLine & "Enter any missing names or edit any others."
                TextBlockLabel.FontSize = 15
                TextBlockLabel.TextAlignment = TextAlignment.Center
                Grid.SetRow(TextBlockLabel, 0)
                ShortTeamsMainGrid.Children.Add(TextBlockLabel)

                Dim ShortTeamsGrid As New Grid
                ShortTeamsGrid.ColumnDefinitions.Add(New ColumnDefinition)
                ShortTeamsGrid.ColumnDefinitions.Add(New ColumnDefinition)
                ' The code column is fixed at 70; the name column takes the rest, and long names
                ' are trimmed with an ellipsis while the full name stays in the tooltip.
                ShortTeamsGrid.ColumnDefinitions(1).Width = New GridLength(70)
                Dim rowCount As Integer = 0
                For Each kvp As KeyValuePair(Of String, String) In teamNames
                    ShortTeamsGrid.RowDefinitions.Add(New RowDefinition)

                    Dim TeamText As New TextBlock
                    Dim ShortNameTextBox As New TextBox
                    TeamText.Height = 27
                    ShortNameTextBox.Height = 27
                    ShortNameTextBox.Width = 50
                    ShortNameTextBox.FontSize = 18
                    TeamText.FontSize = 18
                    TeamText.Margin = New Thickness(10)
                    ShortNameTextBox.Margin = New Thickness(10)
                    ' Proposed codes are at most four characters, but the user may type up to
                    ' five.
                    ShortNameTextBox.MaxLength = 5
                    ShortNameTextBox.VerticalAlignment = VerticalAlignment.Center
                    TeamText.VerticalAlignment = VerticalAlignment.Center
                    TeamText.Text = kvp.Key
                    ShortNameTextBox.Text = kvp.Value
                    TeamText.ToolTip = kvp.Key
                    TeamText.TextTrimming = TextTrimming.CharacterEllipsis

                    ' Each box is registered in this window's name scope under its row number so
                    ' it can be found again after the dialog closes. Any name from an earlier
                    ' conversion is removed first, because RegisterName throws on a name already
                    ' in use.
                    Dim existingObject = FindName("TextBoxShortTeamCode_" & rowCount)
                    If existingObject IsNot Nothing Then
                        UnregisterName("TextBoxShortTeamCode_" & rowCount)
                    End If
                    RegisterName("TextBoxShortTeamCode_" & rowCount, ShortNameTextBox)

                    Grid.SetColumn(TeamText, 0)
                    Grid.SetColumn(ShortNameTextBox, 1)
                    Grid.SetRow(TeamText, rowCount)
                    Grid.SetRow(ShortNameTextBox, rowCount)
                    ShortTeamsGrid.Children.Add(TeamText)
                    ShortTeamsGrid.Children.Add(ShortNameTextBox)
                    rowCount += 1
                Next

                Dim sv As New ScrollViewer
                sv.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

                Dim OKButton As New Button
                OKButton.Content = "Set Short Names"
                OKButton.HorizontalAlignment = Windows.HorizontalAlignment.Center
                OKButton.Margin = New Thickness(5)
                ' The button only closes the dialog; closing it from the title bar has the same
                ' effect, and either way the boxes are read afterwards.
                AddHandler OKButton.Click, Sub() ShortTeamsWindow.Close()
                Grid.SetRow(OKButton, 2)

                Grid.SetRow(sv, 1)

                sv.Content = ShortTeamsGrid

                ShortTeamsMainGrid.Children.Add(sv)

                ShortTeamsWindow.Content = ShortTeamsMainGrid

                ShortTeamsMainGrid.Children.Add(OKButton)
                ' ShowDialog blocks until the dialog closes, so the reading loop below sees the
                ' user's final edits.
                ShortTeamsWindow.ShowDialog()


                'get changes from textboxes
                Dim shortNamesUpdated As New Dictionary(Of String, String)
                ' The teams are read in the order their rows were built, so the count so far is
                ' the current team's row number.
                For Each kvp As KeyValuePair(Of String, String) In teamNames
                    ' FindName returns Object, so .Text is resolved late-bound on the registered
                    ' TextBox.
                    shortNamesUpdated.Add(kvp.Key, FindName("TextBoxShortTeamCode_" & shortNamesUpdated.Count).Text)
                Next

                ' The new table has the same keys, so every lookup by field 6 in the second pass
                ' still succeeds.
                teamNames = shortNamesUpdated

            End If


            'build arraylist for writing each vote

            For Each line As String In tempArray
                ' This is the first pass's filter without the duplicate check, so every row read
                ' here has its team name as a key in teamNames.
                If line.Count > 6 AndAlso Split(line, vbTab).Count > 6 Then

                    Dim lineArray = Split(line, vbTab)

                    'create string to sve to file
                    Dim wt As String = ""

                    ' Fields 4 and 5, joined by a space, form the display text for this vote.
                    wt = lineArray(4) + " " + lineArray(5)
                    ' And, unlike AndAlso, evaluates the lookup even when the box is unticked; it
                    ' cannot fail, because every name is a key. With code "Mel", the text "A B"
                    ' becomes "A B (Mel)".
                    If CheckBoxAddShortTeamNames.IsChecked And teamNames(lineArray(6)) <> "" Then
                        wt = wt + " (" + teamNames(lineArray(6)) + ")"
                    End If

                    'add this vote to the list for this sport and team code
                    If CDbl(lineArray(2)) = currentTeamCode And lineArray(3) = currentSport Then
                        'same sport & team code
                        voteCount.Add(wt)
                        ' Field 7 is stored as text exactly as pasted; it is not checked to be a
                        ' number.
                        voteCount.Add(lineArray(7))
                    Else
                        'different: write out existing array
                        If voteCount.Count > 0 Then resultVoteStrings.Add(String.Join(",", voteCount.ToArray))

                        'add new team code & sport
                        currentTeamCode = CInt(lineArray(2))
                        ' A non-numeric field 2 makes CDbl or CInt throw, which sends control to
                        ' the Catch and discards everything.
                        currentSport = lineArray(3)

                        'create new arraylist
                        voteCount = New ArrayList
                        ' Only adjacent rows are merged: rows with team codes 12, 12, 7, 12 in the
                        ' same sport give three lines, the first like "12,Netball,A B,3,C D,2".
                        voteCount.Add(lineArray(2)) 'team code
                        voteCount.Add(lineArray(3)) 'sport
                        voteCount.Add(wt)           'name or fullname + shortname
                        voteCount.Add(lineArray(7)) '#votes

                    End If

                End If
            Next

            'write the last team (otherwise it doesn't get written)
            If voteCount.Count > 0 Then resultVoteStrings.Add(String.Join(",", voteCount.ToArray))

        Catch ex As Exception
            ' A failed conversion saves nothing, not the groups built before the error.
            resultVoteStrings.Clear()
            ' The error message is shown, and because the list was cleared, the save stage below
            ' is skipped.
            Controller.LogEvent("ConvertVotes - Converting", ex)
            MessageBox.Show("Please ensure the votes are valid." & Environment.NewLine & "Error: " & ex.Message, "An error occurred")
        End Try

        ' This is reached after both success and failure; only a non-empty list moves on to naming
        ' and saving.
        If resultVoteStrings.Count > 0 Then

            'enter vote name 
            'setup window
            Dim newVotesWindow As New Window
            Dim newVotesGrid As New Grid
            newVotesWindow.Width = 420
            newVotesWindow.Height = 140
            newVotesWindow.ResizeMode = Windows.ResizeMode.NoResize
            newVotesWindow.WindowStyle = WindowStyle.ToolWindow
            newVotesWindow.Title = "Enter Vote File Name"
            newVotesGrid.RowDefinitions.Add(New RowDefinition)
            newVotesGrid.RowDefinitions.Add(New RowDefinition)
            newVotesGrid.RowDefinitions.Add(New RowDefinition)

            Dim newFileNameLabel As New TextBlock
            newFileNameLabel.Text = "Please enter a name for this Vote file (eg. Senior Football B&F)"
            newFileNameLabel.FontSize = 14
            newFileNameLabel.Margin = New Thickness(5)
            Dim newFileNameTextBox As New TextBox
            newFileNameTextBox.MaxLines = 1
            newFileNameTextBox.FontSize = 16
            newFileNameTextBox.Margin = New Thickness(5)
            newFileNameTextBox.Text = defaultVoteName

            Dim OKButton As New Button
            OKButton.Content = "Save Votes"
            OKButton.VerticalAlignment = Windows.VerticalAlignment.Center

            OKButton.HorizontalAlignment = Windows.HorizontalAlignment.Left
            OKButton.Margin = New Thickness(5)
            ' Closing by the title bar also continues, and whatever text is in the box is then
            ' validated.
            AddHandler OKButton.Click, Sub() newVotesWindow.Close()
            Grid.SetRow(newFileNameLabel, 0)
            Grid.SetRow(newFileNameTextBox, 1)
            Grid.SetRow(OKButton, 2)
            newVotesGrid.Children.Add(newFileNameLabel)
            newVotesGrid.Children.Add(newFileNameTextBox)
            newVotesGrid.Children.Add(OKButton)
            newVotesWindow.Content = newVotesGrid

            newFileNameTextBox.Focus()
            newVotesWindow.ShowDialog()

            'check vote file name is valid
            If Controller.IsValidFileName(newFileNameTextBox.Text) Then
                ' Set only when no file of that name exists or the user agrees to overwrite it.
                Dim CanWrite As Boolean = False


                ' The path is built by concatenating the project folder, "\Votes\", the name and
                ' ".csv"; the folder is not created here, so if it is missing, the writer throws
                ' into the Catch below.
                If IO.File.Exists(Controller.Preferences.ProjectFolder + "\Votes\" + newFileNameTextBox.Text + ".csv") Then
                    If MessageBox.Show("A Votes file with this name already exists." & Environment.NewLine & "Would you like to overwrite this file?", "File Exists", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        CanWrite = True
                    End If
                Else
                    CanWrite = True
                End If

                If CanWrite Then
                    'create file
                    Try
                        ' False means an existing file is truncated and replaced rather than
                        ' appended to.
                        Dim sw As New IO.StreamWriter(Controller.Preferences.ProjectFolder + "\Votes\" + newFileNameTextBox.Text + ".csv", False)

                        For Each s In resultVoteStrings
                            sw.WriteLine(s)
                        Next
                        sw.Close()
                        ' The pasted input is cleared only after a successful write, so a failed
                        ' save leaves it in place for another try.
                        TextBoxConvert.Text = Nothing
                        TextBlockConvertResult.Foreground = New SolidColorBrush(Color.FromRgb(22, 106, 3))
                        TextBlockConvertResult.Text = "Votes Converted Successfully" & Environment.NewLine & "This vote file has been copied to your votes folder and can now be used within the program"

                        Controller.LogEvent("ConvertVotesSportsTG - ButtonConvert_Click", "Imported from SportsTG")
                    Catch ex As Exception
                        Controller.LogEvent("ConvertVotes - Saving", ex)
                        MessageBox.Show("Votes file could not be written." & Environment.NewLine & ex.Message)

                    End Try


                Else
                    ' Reached when the user declines to overwrite an existing file; nothing is
                    ' written.
                    TextBlockConvertResult.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    TextBlockConvertResult.Text = "Votes file not saved." & Environment.NewLine & "Please convert again."
                    Controller.LogEvent("ConvertVotes", "Votes not saved. Vote string empty")
                End If

            Else
                ' With an invalid name nothing is saved, and because results are not kept, the
                ' user must convert again.
                TextBlockConvertResult.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                TextBlockConvertResult.Text = "Vote Name not entered or contains illegal characters." & Environment.NewLine & "Please convert again and select a different name."
                Controller.LogEvent("ConvertVotes - Convert", "Invalid Filename '" & newFileNameTextBox.Text & "'")
                Exit Sub
            End If
        End If

    End Sub

End Class
