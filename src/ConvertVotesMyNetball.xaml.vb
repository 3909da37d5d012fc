' Converts a vote export chosen by the user into the program's own votes CSV and saves it in the
' votes folder. ButtonSelectFile_Click stores the chosen path in the shared ImportFile field, and
' ButtonConvert_Click reads it later. Conversion can first gather every bracketed team name and
' let the user edit a short code for each in a generated dialog. Each data row then becomes one
' output line: the round number, the row's third field, then alternating player name and points.
' The lines are written only after a valid file name is given and any overwrite is confirmed.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class ConvertVotesMyNetball
    ''' <summary>
    ''' Supplies event logging, file-name validation and the votes folder path used when saving.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' Empty until a file is picked. With no file, Convert reads no lines, so no output is produced
    ''' or saved.
    ''' </summary>
    Private ImportFile As String = ""

    ''' <summary>
    ''' Runs in stages: collect team names, let the user confirm the codes, convert each round row,
    ''' then ask for a file name and write to the votes folder. Any exception during conversion is
    ''' logged and shown, and then nothing is saved.
    ''' </summary>
    Private Sub ButtonConvert_Click(sender As Object, e As RoutedEventArgs) Handles ButtonConvert.Click
        Dim fileStrings As String()
        Dim voteString As New ArrayList
        Dim ProjectName As String = ""

        ' Starts empty so both passes below run zero times when there is no readable file.
        fileStrings = {}
        Try
            ' A missing or blank path leaves fileStrings empty rather than throwing.
            If File.Exists(importFile) And Not String.IsNullOrWhiteSpace(importFile) Then
                fileStrings = File.ReadAllLines(importFile)
            End If

            Dim pointsValue As Integer = 0
            Dim tmpString As String = ""
            Dim roundLine As New ArrayList
            Dim voteBreakdown As String()
            Dim teamNames As New Dictionary(Of String, String)
            If CheckBoxAddShortTeamNames.IsChecked Then
                ' First pass, run only when short codes are wanted. It collects each distinct team
                ' name found between square brackets in the vote field of every non-header row.
                For Each fLine As String In fileStrings
                    fLine = fLine.Replace(ControlChars.Quote, "")
                    If Not fLine.IndexOf("Grade Name,Round Number") > -1 Then
                        ' The limit of 4 keeps all remaining commas inside the fourth field, which
                        ' holds the votes.
                        Dim strValues() As String = Split(fLine, ",", 4)
                        If strValues.Count = 4 Then
                            ' Each pass cuts the text to start at the next "[", takes the text up
                            ' to the following "]", then drops everything through that "]". A "["
                            ' with no closing "]" makes Substring throw, and the outer Catch
                            ' handles it.
                            While strValues(3).IndexOf("[") > -1
                                strValues(3) = strValues(3).Substring(strValues(3).IndexOf("["))
                                Dim tmpTeamName As String = strValues(3).Substring(1, strValues(3).IndexOf("]") - 1)
                                If Not teamNames.Keys.Contains(tmpTeamName) Then
                                    ' Suggested code: first three letters, else first four, else
                                    ' blank for the user to fill in. For example, "Hawks" gets
                                    ' "Haw", then "Hawthorn" gets "Hawt", and a third team
                                    ' starting "Hawt" gets "".
                                    If Not teamNames.ContainsValue(Strings.Left(tmpTeamName, 3)) Then
                                        teamNames.Add(tmpTeamName, Strings.Left(tmpTeamName, 3))
                                    ElseIf tmpTeamName.Count >= 4 AndAlso Not teamNames.ContainsValue(tmpTeamName.Substring(0, 4)) Then
                                        teamNames.Add(tmpTeamName, tmpTeamName.Substring(0, 4))
                                    Else
                                        teamNames.Add(tmpTeamName, "")
                                    End If
                                End If
                                strValues(3) = strValues(3).Substring(strValues(3).IndexOf("]") + 1)
                            End While
                        End If
                    End If
                Next

                ' Dialog built in code: a description row, a scrolling list of name and code rows,
                ' and a button row.
                Dim dlgConfirmShortNames As New Window
                dlgConfirmShortNames.MinWidth = 350
                dlgConfirmShortNames.Width = 350
                dlgConfirmShortNames.MinHeight = 250
                dlgConfirmShortNames.Height = 420
                dlgConfirmShortNames.WindowStyle = WindowStyle.ToolWindow
                dlgConfirmShortNames.Title = "Confirm Short Names"

                Dim shortNamesGrid As New Grid
                shortNamesGrid.RowDefinitions.Add(New RowDefinition)
                shortNamesGrid.RowDefinitions.Add(New RowDefinition)
                shortNamesGrid.RowDefinitions.Add(New RowDefinition)
                ' Rows 0 and 2 have fixed heights, so the middle row with the team list takes the
                ' remaining space.
                shortNamesGrid.RowDefinitions(0).Height = New GridLength(65)
                shortNamesGrid.RowDefinitions(2).Height = New GridLength(45)

                Dim description As New TextBlock
                description.TextWrapping = TextWrapping.Wrap
                description.Text = "Short team names appear next to the players name throughout the presentation." & Environment.NewLine & "Enter any missing names or edit any others."
                description.FontSize = 15
                description.TextAlignment = TextAlignment.Center
                Grid.SetRow(description, 0)
                shortNamesGrid.Children.Add(description)

                Dim teamsGrid As New Grid()
                teamsGrid.ColumnDefinitions.Add(New ColumnDefinition)
                teamsGrid.ColumnDefinitions.Add(New ColumnDefinition)
                teamsGrid.ColumnDefinitions(1).Width = New GridLength(70)

                Dim cnt As Integer = 0
                For Each team In teamNames
                    teamsGrid.RowDefinitions.Add(New RowDefinition)

                    Dim teamLbl As New TextBlock
                    Dim teamTxtBox As New TextBox
                    teamLbl.Height = 27
                    teamTxtBox.Height = 27
                    teamTxtBox.Width = 50
                    teamTxtBox.FontSize = 18
                    teamLbl.FontSize = 18
                    teamLbl.Margin = New Thickness(10)
                    teamTxtBox.Margin = New Thickness(10)
                    ' Codes are limited to five characters because they are shown beside player
                    ' names.
                    teamTxtBox.MaxLength = 5

                    teamTxtBox.VerticalAlignment = VerticalAlignment.Center
                    teamLbl.VerticalAlignment = VerticalAlignment.Center

                    teamLbl.Text = team.Key
                    teamTxtBox.Text = team.Value
                    teamLbl.ToolTip = team.Key
                    teamLbl.TextTrimming = TextTrimming.CharacterEllipsis

                    ' Each text box is registered in this window's name scope under its row number
                    ' so it can be found again after the dialog closes. RegisterName throws if the
                    ' name is already registered, so a name left over from an earlier Convert click
                    ' is removed first.
                    Dim nameControl = FindName("TextBoxShortTeamCode_" & cnt)
                    If nameControl IsNot Nothing Then
                        UnregisterName("TextBoxShortTeamCode_" & cnt)
                    End If
                    RegisterName("TextBoxShortTeamCode_" & cnt, teamTxtBox)

                    Grid.SetColumn(teamLbl, 0)
                    Grid.SetColumn(teamTxtBox, 1)

                    Grid.SetRow(teamLbl, cnt)
                    Grid.SetRow(teamTxtBox, cnt)

                    teamsGrid.Children.Add(teamLbl)
                    teamsGrid.Children.Add(teamTxtBox)
                    cnt += 1
                Next

                Dim teamsScrollView As New ScrollViewer()
                teamsScrollView.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

                Dim dlgConfirmShortNamesButton As New Button
                dlgConfirmShortNamesButton.Content = "Set Short Names"
                dlgConfirmShortNamesButton.HorizontalAlignment = HorizontalAlignment.Center
                dlgConfirmShortNamesButton.Margin = New Thickness(5)

                ' The button only closes the window. Closing it any other way also returns from
                ' ShowDialog, and conversion continues with whatever codes the boxes hold.
                AddHandler dlgConfirmShortNamesButton.Click, New RoutedEventHandler(
                Sub(dummyObj As Object, e2 As RoutedEventArgs)
                    dlgConfirmShortNames.Close()
                End Sub)
                Grid.SetRow(dlgConfirmShortNamesButton, 2)
                Grid.SetRow(teamsScrollView, 1)

                teamsScrollView.Content = teamsGrid
                shortNamesGrid.Children.Add(teamsScrollView)
                dlgConfirmShortNames.Content = shortNamesGrid
                shortNamesGrid.Children.Add(dlgConfirmShortNamesButton)
                dlgConfirmShortNames.ShowDialog()

                Dim shortNamesUpdated As New Dictionary(Of String, String)
                For Each team As KeyValuePair(Of String, String) In teamNames
                    ' Rebuilds the map from the edited text boxes, read in the order their rows
                    ' were built. A code cleared by the user becomes an empty string, and those
                    ' players are written without a code.
                    shortNamesUpdated.Add(team.Key, FindName("TextBoxShortTeamCode_" & shortNamesUpdated.Count).Text)
                Next
                ' From here, teamNames maps each full team name to the code the user confirmed.
                teamNames = shortNamesUpdated

            End If

            ' And binds tighter than Or, so this reads (checked and teams found) or not checked.
            ' Conversion is refused only when codes were requested but no bracketed team was
            ' found.
            If CheckBoxAddShortTeamNames.IsChecked And teamNames.Count > 0 Or Not CheckBoxAddShortTeamNames.IsChecked Then
                Dim skippedRounds As String = ""
                ' Second pass: turns every non-header row with four fields into one output line.
                For Each tmpstring In fileStrings
                    tmpstring = tmpstring.Replace(ControlChars.Quote, "")
                    If Not tmpstring.IndexOf("Grade Name,Round Number") > -1 Then
                        Dim strValues() As String = Split(tmpstring, ",", 4)
                        If strValues.Count = 4 Then
                            ' Ends up holding the grade of the last data row, which becomes the
                            ' suggested file name.
                            ProjectName = strValues(0)
                            roundLine = New ArrayList

                            ' Rows whose round field is not numeric are collected and reported
                            ' instead of converted.
                            If IsNumeric(strValues(1).Trim) Then
                                roundLine.Add(strValues(1).Trim)
                                roundLine.Add(strValues(2).Trim)

                                ' Votes are separated by ";", and each is split at its first space
                                ' into points and the player text.
                                voteBreakdown = Split(strValues(3), ";")

                                For Each vote In voteBreakdown
                                    Dim PlayerPoints As Integer = 0
                                    Dim PlayerName As String = ""
                                    Dim PlayerBreakdown = Split(vote, " ", 2)
                                    If PlayerBreakdown.Count = 2 Then
                                        If IsNumeric(PlayerBreakdown(0)) Then
                                            ' A non-numeric points value leaves PlayerPoints at 0,
                                            ' so that player is still written with 0 points.
                                            PlayerPoints = PlayerBreakdown(0)
                                        End If
                                        If Not String.IsNullOrWhiteSpace(PlayerBreakdown(1)) Then
                                            ' A trailing comma is removed so it does not add an
                                            ' extra empty field after the split below.
                                            If PlayerBreakdown(1).Substring(PlayerBreakdown(1).Count - 1) = "," Then PlayerBreakdown(1) = PlayerBreakdown(1).Substring(0, PlayerBreakdown(1).Count - 1)
                                            PlayerBreakdown(1) = PlayerBreakdown(1).Replace("[", ",")
                                            PlayerBreakdown(1) = PlayerBreakdown(1).Replace("]", ",")
                                            ' Worked example: "Smith, Jane [Hawks]" becomes
                                            ' "Smith, Jane ,Hawks," and splits into Smith, Jane,
                                            ' Hawks and "". Part 1 is the given name, part 0 the
                                            ' surname and part 2 the team.
                                            Dim PlayerNameBreakdown = Split(PlayerBreakdown(1), ",")
                                            If PlayerNameBreakdown.Count >= 3 Then
                                                If CheckBoxAddShortTeamNames.IsChecked Then
                                                    If Not String.IsNullOrWhiteSpace(teamNames(PlayerNameBreakdown(2).Trim)) Then
                                                        ' Gives "Jane Smith (Haw)". When the confirmed code
                                                        ' is blank, the name is written without brackets.
                                                        PlayerName = PlayerNameBreakdown(1).Trim & " " & PlayerNameBreakdown(0).Trim & " (" & teamNames(PlayerNameBreakdown(2).Trim) & ")"
                                                    Else
                                                        PlayerName = PlayerNameBreakdown(1).Trim & " " & PlayerNameBreakdown(0).Trim
                                                    End If
                                                Else
                                                    PlayerName = PlayerNameBreakdown(1).Trim & " " & PlayerNameBreakdown(0).Trim
                                                End If

                                            End If
                                        End If
                                        ' A vote is added only when a player name was built, so
                                        ' vote text without a comma-separated name is dropped.
                                        If Not String.IsNullOrWhiteSpace(PlayerName) And Not String.IsNullOrWhiteSpace(PlayerPoints) And IsNumeric(PlayerPoints) Then
                                            roundLine.Add(PlayerName)
                                            roundLine.Add(PlayerPoints)
                                        End If
                                    End If
                                Next
                                ' A row with no usable votes still gives a line holding only its
                                ' round number and third field.
                                voteString.Add(String.Join(",", roundLine.ToArray))
                            Else
                                skippedRounds = skippedRounds & strValues(1).Trim & Environment.NewLine
                            End If
                        End If
                    End If
                Next

                If Not skippedRounds = "" Then
                    MessageBox.Show("The following rounds have been skipped:" & Environment.NewLine & skippedRounds)
                End If
            Else
                MessageBox.Show("Team names not selected", "Message")
            End If
        Catch ex As Exception
            ' Clearing the results makes the save stage below do nothing after an error.
            voteString.Clear()
            Controller.LogEvent("ConvertVotesMyNetball - Converting", ex)
            MessageBox.Show("Please ensure the votes are valid." & Environment.NewLine & "Error: " & ex.Message, "An error occurred")
        End Try


        ' Only reached with at least one converted row. A header-only file ends quietly here.
        If voteString.Count > 0 Then
            ' The last row's grade is offered as the default file name, and the user can change
            ' it.
            ProjectName = InputBox("Please enter a name for this Vote file (eg. Senior Football B&F)", "Enter Vote File Name", ProjectName)
            If Controller.IsValidFileName(ProjectName) Then
                Dim CanWrite As Boolean = False
                ' The folder string is joined straight onto the name, so it must end with a path
                ' separator.
                If IO.File.Exists(Controller.Preferences.ProjectFolderVotes & ProjectName & ".csv") Then
                    If MessageBox.Show("A Votes file with this name already exists." & Environment.NewLine & "Would you like to overwrite this file?", "File Exists", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        CanWrite = True
                    End If
                Else
                    CanWrite = True
                End If

                If CanWrite Then
                    Try
                        ' False opens the file for overwrite, not append, once overwriting has
                        ' been confirmed above.
                        Using streamWriter = New StreamWriter(Controller.Preferences.ProjectFolderVotes & ProjectName & ".csv", False)

                            For Each voteLine In voteString
                                streamWriter.WriteLine(voteLine)
                            Next
                        End Using

                        TextBlockConvertResult.Foreground = New SolidColorBrush(Color.FromRgb(22, 106, 3))
                        TextBlockConvertResult.Text = "Votes Converted Successfully" & Environment.NewLine & "This vote file has been copied to your votes folder and can now be used within the program"
                        Controller.LogEvent("ConvertVotesMyNetball - ButtonConvert_Click", "Imported from MyNetball")
                    Catch ex As Exception
                        Controller.LogEvent("ConvertVotes - Saving", ex)
                        MessageBox.Show("Votes file could not be written." & Environment.NewLine & ex.Message)
                    End Try
                Else
                    TextBlockConvertResult.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    TextBlockConvertResult.Text = "Votes file not saved." & Environment.NewLine & "Please convert again."
                    Controller.LogEvent("ConvertVotes", "Votes not saved. Vote string empty")
                End If
            Else
                TextBlockConvertResult.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                TextBlockConvertResult.Text = "Vote Name not entered or contains illegal characters." & Environment.NewLine & "Please convert again and select a different name."
                Controller.LogEvent("ConvertVotes - Convert", "Invalid Filename '" & ProjectName & "'")
            End If
        End If
    End Sub

    Private Sub ButtonSelectFile_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSelectFile.Click
        Dim fileDialog As New Microsoft.Win32.OpenFileDialog
        fileDialog.Filter = "CSV Files|*.csv"
        fileDialog.Multiselect = False
        ' ShowDialog returns a nullable Boolean, so only an explicit True is accepted. The file is
        ' checked again before its path is stored.
        If fileDialog.ShowDialog() = True AndAlso File.Exists(fileDialog.FileName) Then
            importFile = fileDialog.FileName
            TextBlockFileName.Text = Path.GetFileName(fileDialog.FileName)
        End If
    End Sub


End Class
