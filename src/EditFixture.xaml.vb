' Provides a window for editing one division's fixture: its rounds and the ordered matches in
' each, read from and written back to that division's votes CSV file. The constructor loads the
' file through VoteClass and copies the rows into FullVotes, a list of string arrays whose first
' element is the round number and second the match name; every add, rename, delete, reorder or new
' round changes that list. After each change UpdateMatchVoteView asks VoteClass for the selected
' round's matches, keyed by name, and rebuilds the grid rows. Each row's controls are named with
' the row index as a suffix, so the click handlers recover the row from the sender's Name.
' MatchNameBeingEdited blocks the row buttons while a name box is open, and UnsavedEdits decides
' whether closing asks to save.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class EditFixture
    Dim Controller As New Controller

    Public Votes As New VoteClass


    ''' <summary>
    ''' Holds the vote file name passed to the constructor, without its ".csv" extension; it also
    ''' serves as the window's title text.
    ''' </summary>
    Dim Division As String = ""
    ''' <summary>
    ''' Stays True from the moment a name box is opened until a valid name is committed. Until then
    ''' every row button handler exits at once.
    ''' </summary>
    Dim MatchNameBeingEdited As Boolean = False
    Dim CurrentRound As Integer = 0
    Dim CurrentFullVotesMatchIDEditing As Integer = -1
    ''' <summary>
    ''' Is reset only by a successful SaveVotes. The Closing handler reads it to decide whether to
    ''' offer a save.
    ''' </summary>
    Dim UnsavedEdits As Boolean = False
    ''' <summary>
    ''' Read from the round number of the last FullVotes entry, so entries are expected to be
    ''' ordered by round.
    ''' </summary>
    Dim TotalRounds As Integer = 0
    ''' <summary>
    ''' Each element is a String array of round, match name and, after those, the fields that
    ''' SaveVotes writes back. It stays Nothing when the constructor gets a blank file name.
    ''' </summary>
    Dim FullVotes As ArrayList
    ''' <summary>
    ''' Maps each match name in the current round to its votes. Delete looks a row up here by the
    ''' text in its name box, so this is rebuilt after every rename.
    ''' </summary>
    Dim RoundVotes As New Dictionary(Of String, Dictionary(Of String, Integer))

    Public Sub New(ByVal VoteFile As String)
        InitializeComponent()
        ' With a blank name, nothing is loaded and FullVotes stays Nothing. SaveVotes checks for
        ' that case.
        If String.IsNullOrWhiteSpace(VoteFile) Then Exit Sub
        Division = VoteFile
        TextBlockDivisionName.Text = Division

        Try
            ' Must run first, as it points Votes at the file and loads it before GetAllVotes reads
            ' the rows.
            UpdateVotes()
            ' The rows are copied into a new ArrayList. Reordering, inserting and removing then
            ' change only this list, and nothing reaches the file until SaveVotes.
            FullVotes = New ArrayList(Votes.GetAllVotes())
            UpdateRoundComboBox()
            UpdateMatchVoteView()
        Catch ex As Exception
            Controller.LogEvent("EditFixture - Initialise. Fill Rounds ComboBox", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub UpdateRoundComboBox()
        If FullVotes.Count > 0 Then
            ' Under late binding the round text converts to an Integer. For example, a last entry
            ' of {"3","Final"} gives 3 rounds.
            TotalRounds = FullVotes(FullVotes.Count - 1)(0)
        Else
            TotalRounds = 0
        End If

        ' Skips the rebuild when the item count already matches, which keeps the current
        ' selection. The list only changes when a round is added.
        If ComboBoxRoundList.Items.Count = TotalRounds Then Exit Sub

        Dim CurrentSelectedRound As Integer = 0

        ' The selected position is kept so that it can be restored after the items are recreated,
        ' provided that position still exists.
        If ComboBoxRoundList.SelectedIndex >= 0 Then CurrentSelectedRound = ComboBoxRoundList.SelectedIndex

        ComboBoxRoundList.Items.Clear()

        For i = 1 To TotalRounds
            Dim NewComboBoxItem As New Controls.ComboBoxItem
            NewComboBoxItem.Content = i
            ComboBoxRoundList.Items.Add(NewComboBoxItem)
        Next
        If ComboBoxRoundList.Items.Count >= CurrentSelectedRound + 1 Then ComboBoxRoundList.SelectedIndex = CurrentSelectedRound
        CurrentRound = 1


    End Sub
    ''' <summary>
    ''' Item content is the round number itself, so the selected item gives CurrentRound directly
    ''' before the grid is redrawn.
    ''' </summary>
    Private Sub ComboBoxRoundList_SelectionChanged(sender As Object, e As Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxRoundList.SelectionChanged
        Try
            ' Clearing the items raises this event with no item selected. This guard stops the
            ' cast below from getting Nothing.
            If ComboBoxRoundList.Items.Count <= 0 Then Exit Sub
            CurrentRound = TryCast(ComboBoxRoundList.SelectedValue, Controls.ComboBoxItem).Content
            UpdateMatchVoteView()
        Catch ex As Exception
            Controller.LogEvent("EditFixture - RoundListChanged", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonRename_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited Then Exit Sub

            UnsavedEdits = True
            MatchNameBeingEdited = True
            ' "ButtonRename" is 12 characters, so Substring(12) yields the row index. For example,
            ' "ButtonRename2" opens "TextBoxMatchName2".
            Dim NewTextBox As Controls.TextBox = FindName("TextBoxMatchName" & sender.Name().Substring(12))
            NewTextBox.IsReadOnly = False
            NewTextBox.BorderThickness = New Thickness(1)
            NewTextBox.Background = Brushes.White
            NewTextBox.Focus()
            NewTextBox.SelectAll()
        Catch ex As Exception
            Controller.LogEvent("EditFixture - Rename", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited Then Exit Sub

            UnsavedEdits = True
            Dim DeleteMatchChoice As Boolean = True
            ' "ButtonDelete" is also 12 characters long. The name box's text is the key used to
            ' check whether the match has votes in RoundVotes.
            Dim CurrentTextBox As Controls.TextBox = FindName("TextBoxMatchName" & sender.Name().Substring(12))
            If RoundVotes.Item(CurrentTextBox.Text).Count > 0 Then
                If MessageBox.Show("This match has votes entered for it. Deleting this match will permanently delete these votes as well." & Environment.NewLine & "Would you still like to delete this match?", "Confirm deletion", MessageBoxButton.YesNo) <> Windows.MessageBoxResult.Yes Then
                    DeleteMatchChoice = False
                End If
            End If
            If DeleteMatchChoice = True Then
                ' Turns the row index within CurrentRound into the position used in FullVotes.
                ' Removing that whole array drops the votes stored after the name too.
                Dim CurrentFullVotesMatchID As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, CInt(sender.Name().Substring(12)), FullVotes.ToArray)
                FullVotes.RemoveAt(CurrentFullVotesMatchID)

                UpdateMatchVoteView()
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - Delete Match", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub


    Private Sub ButtonMoveUp_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited Then Exit Sub

            UnsavedEdits = True
            ' The first row of a round has no earlier match in that round to swap with. The string
            ' suffix compares with 0 by late binding.
            If sender.Name.Substring(12) = 0 Then Exit Sub

            Dim CurrentFullVotesMatchID As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, CInt(sender.Name().Substring(12)), FullVotes.ToArray)
            ' Swaps this entry with the one just before it in FullVotes. For example, row 2 held
            ' at index 7 trades places with index 6, then the view is rebuilt in the new order.
            Dim TempDeclaration() As String = FullVotes(CurrentFullVotesMatchID - 1)
            FullVotes(CurrentFullVotesMatchID - 1) = FullVotes(CurrentFullVotesMatchID)
            FullVotes(CurrentFullVotesMatchID) = TempDeclaration
            UpdateMatchVoteView()
        Catch ex As Exception
            Controller.LogEvent("ButtonMoveUp_Click", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonMoveDown_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited Then Exit Sub

            UnsavedEdits = True
            ' "ButtonMoveDown" is 14 characters long. With 3 matches, row 2 is the last row and
            ' stays where it is.
            If sender.Name.Substring(14) = RoundVotes.Count - 1 Then Exit Sub

            Dim CurrentFullVotesMatchID As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, CInt(sender.Name().Substring(14)), FullVotes.ToArray)
            Dim TempDeclaration() As String = FullVotes(CurrentFullVotesMatchID + 1)
            FullVotes(CurrentFullVotesMatchID + 1) = FullVotes(CurrentFullVotesMatchID)
            FullVotes(CurrentFullVotesMatchID) = TempDeclaration
            UpdateMatchVoteView()
        Catch ex As Exception
            Controller.LogEvent("ButtonMoveDown_Click", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ButtonAddMatch_Click(sender As Object, e As EventArgs)
        Try
            If MatchNameBeingEdited Then Exit Sub

            UnsavedEdits = True
            ' Set before the blank row is created, so no other button can act until the new match
            ' gets a name.
            MatchNameBeingEdited = True
            If CurrentRound <= TotalRounds Then ' Insert, not Add
                ' The Add button's suffix is the row count. With 3 matches it is
                ' "ButtonAddMatch3", so 3 − 1 = 2 finds the last match, and the new {round, ""}
                ' entry goes right after it.
                Dim CurrentFullVotesMatchID As Integer = Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, CInt(sender.Name().Substring(14) - 1), FullVotes.ToArray)
                FullVotes.Insert(CurrentFullVotesMatchID + 1, {CurrentRound.ToString, ""})
            Else
                FullVotes.Add({CurrentRound.ToString, ""})
            End If
            UpdateMatchVoteView()

            ' After the rebuild, the new match is the row whose index equals the button's suffix.
            ' Its box is opened for typing the name.
            Dim NewTextBox As Controls.TextBox = FindName("TextBoxMatchName" & sender.Name().Substring(14))
            NewTextBox.IsReadOnly = False
            NewTextBox.BorderThickness = New Thickness(1)
            NewTextBox.Background = Brushes.White
            NewTextBox.Focus()
            NewTextBox.SelectAll()

        Catch ex As Exception
            Controller.LogEvent("EditFixture - Add Match", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub TextBoxMatchName_LostFocus(sender As Object, e As EventArgs)
        Try
            ' A blank name, or one with a comma that would split its CSV line, is not stored and
            ' the box stays open for editing. MatchNameBeingEdited stays set, so the other row
            ' buttons remain blocked.
            If String.IsNullOrWhiteSpace(sender.Text()) OrElse sender.Text().Contains(",") Then Exit Sub

            ' Clears the selection left by SelectAll when the box was opened.
            sender.Select(0, 0)
            ' "TextBoxMatchName" is 16 characters long, so the suffix is the row index that maps
            ' to the FullVotes entry whose name element is replaced.
            FullVotes(Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, sender.Name.Substring(16), FullVotes.ToArray))(1) = sender.Text()

            ' Rebuilt so that RoundVotes is keyed by the new name, which Delete relies on.
            RoundVotes = Votes.GetVotesByRoundCustomFullVotes(CurrentRound, FullVotes.ToArray, True)
            sender.IsReadOnly = True
            sender.BorderThickness = New Thickness(0)
            sender.Background = Brushes.Transparent
            MatchNameBeingEdited = False
            UnsavedEdits = True
        Catch ex As Exception
            Controller.LogEvent("EditFixture - TextBoxMatchName_LostFocus", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub TextBoxMatchName_KeyDown(sender As Object, e As Input.KeyEventArgs)
        Try
            ' Enter, Tab and Escape all commit the typed name in the same way that losing focus
            ' does; any other key is left to the box.
            If e.Key <> Key.Enter And e.Key <> Key.Tab And e.Key <> Key.Escape Then Exit Sub
            If String.IsNullOrWhiteSpace(sender.Text()) OrElse sender.Text().Contains(",") Then Exit Sub
            sender.Select(0, 0)
            FullVotes(Votes.GetFullVotesMatchIDCustomFullVotes(CurrentRound, sender.Name.Substring(16), FullVotes.ToArray))(1) = sender.Text()

            RoundVotes = Votes.GetVotesByRoundCustomFullVotes(CurrentRound, FullVotes.ToArray, True)
            sender.IsReadOnly = True
            sender.BorderThickness = New Thickness(0)
            sender.Background = Brushes.Transparent
            MatchNameBeingEdited = False
            UnsavedEdits = True
        Catch ex As Exception
            Controller.LogEvent("EditFixture - TextBoxMatchName_KeyDown", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the vote entry grid for CurrentRound with one row per match. Each row has its name
    ''' box, a Yes/No votes flag and its four buttons, and an Add Match button follows the last row.
    ''' </summary>
    Private Sub UpdateMatchVoteView()
        Try
            GridVoteEntry.Children.Clear()
            If ComboBoxRoundList.SelectedIndex >= 0 Then
                Dim CurrentRowID As Integer = -1
                ' Recomputed from FullVotes on each rebuild, so the rows always reflect the latest
                ' order and names.
                RoundVotes = Votes.GetVotesByRoundCustomFullVotes(CurrentRound, FullVotes.ToArray, True)

                If RoundVotes.Count > 0 Then
                    For Each RoundVote In RoundVotes
                        CurrentRowID += 1
                        GridVoteEntry.RowDefinitions.Add(New RowDefinition)
                        GridVoteEntry.RowDefinitions(CurrentRowID).Height = New GridLength(40)

                        Dim NewTextBoxMatchName As New TextBox
                        Dim NewButtonRename As New Button
                        Dim NewButtonDelete As New Button
                        Dim NewButtonMoveUp As New Button
                        Dim NewButtonMoveDown As New Button

                        Dim NewTextBlockHasMatchVotes As New TextBlock

                        ' The row index suffix on each name is what the handlers parse back out.
                        ' The dictionary's order sets the row order.
                        NewTextBoxMatchName.Name = "TextBoxMatchName" & CurrentRowID
                        NewButtonRename.Name = "ButtonRename" & CurrentRowID
                        NewButtonDelete.Name = "ButtonDelete" & CurrentRowID
                        NewButtonMoveUp.Name = "ButtonMoveUp" & CurrentRowID
                        NewButtonMoveDown.Name = "ButtonMoveDown" & CurrentRowID
                        NewTextBlockHasMatchVotes.Name = "TextBlockHasMatchVotes" & CurrentRowID

                        NewTextBoxMatchName.FontSize = 20
                        NewButtonRename.FontSize = 12
                        NewButtonDelete.FontSize = 12
                        NewButtonMoveUp.FontSize = 12
                        NewButtonMoveDown.FontSize = 12
                        NewTextBlockHasMatchVotes.FontSize = 16


                        NewButtonRename.Margin = New Thickness(5)
                        NewButtonDelete.Margin = New Thickness(5)
                        NewButtonMoveUp.Margin = New Thickness(5)
                        NewButtonMoveDown.Margin = New Thickness(5)

                        NewTextBoxMatchName.VerticalAlignment = VerticalAlignment.Center
                        NewTextBlockHasMatchVotes.VerticalAlignment = VerticalAlignment.Center

                        AddHandler NewButtonRename.Click, AddressOf Me.ButtonRename_Click
                        AddHandler NewButtonDelete.Click, AddressOf Me.ButtonDelete_Click
                        AddHandler NewButtonMoveUp.Click, AddressOf Me.ButtonMoveUp_Click
                        AddHandler NewButtonMoveDown.Click, AddressOf Me.ButtonMoveDown_Click

                        AddHandler NewTextBoxMatchName.LostFocus, AddressOf Me.TextBoxMatchName_LostFocus
                        AddHandler NewTextBoxMatchName.KeyDown, AddressOf Me.TextBoxMatchName_KeyDown

                        NewTextBoxMatchName.Text = RoundVote.Key
                        NewTextBoxMatchName.ToolTip = RoundVote.Key

                        NewButtonRename.Content = "Rename"
                        NewButtonDelete.Content = "Delete"
                        NewButtonMoveUp.Content = "Move Up"
                        NewButtonMoveDown.Content = "Move Down"

                        NewTextBoxMatchName.BorderThickness = New Thickness(0)
                        NewTextBoxMatchName.Background = Brushes.Transparent
                        NewTextBoxMatchName.IsReadOnly = True
                        NewTextBoxMatchName.IsReadOnlyCaretVisible = False

                        If RoundVote.Value.Count > 0 Then
                            NewTextBlockHasMatchVotes.Text = "Yes"
                        Else
                            NewTextBlockHasMatchVotes.Text = "No"
                        End If

                        Dim ButtonPanel As New WrapPanel()

                        Grid.SetRow(NewTextBoxMatchName, CurrentRowID)
                        Grid.SetRow(ButtonPanel, CurrentRowID)
                        Grid.SetRow(NewTextBlockHasMatchVotes, CurrentRowID)

                        Grid.SetColumn(NewTextBoxMatchName, 0)
                        Grid.SetColumn(ButtonPanel, 2)
                        Grid.SetColumn(NewTextBlockHasMatchVotes, 1)

                        ButtonPanel.Children.Add(NewButtonRename)
                        ButtonPanel.Children.Add(NewButtonDelete)
                        ButtonPanel.Children.Add(NewButtonMoveUp)
                        ButtonPanel.Children.Add(NewButtonMoveDown)
                        ButtonPanel.VerticalAlignment = VerticalAlignment.Center

                        GridVoteEntry.Children.Add(NewTextBoxMatchName)
                        GridVoteEntry.Children.Add(NewTextBlockHasMatchVotes)
                        GridVoteEntry.Children.Add(ButtonPanel)

                        ' WPF's RegisterName throws on a name already in the scope. A row index
                        ' from an earlier build has its six names dropped before they are
                        ' registered again.
                        Dim RemoveElementCheck As Object = GridVoteEntry.FindName("TextBoxMatchName" & CurrentRowID)
                        If RemoveElementCheck IsNot Nothing Then
                            UnregisterName("TextBoxMatchName" & CurrentRowID)
                            UnregisterName("ButtonRename" & CurrentRowID)
                            UnregisterName("ButtonDelete" & CurrentRowID)
                            UnregisterName("ButtonMoveUp" & CurrentRowID)
                            UnregisterName("ButtonMoveDown" & CurrentRowID)
                            UnregisterName("TextBlockHasMatchVotes" & CurrentRowID)
                        End If
                        ' Registration lets FindName locate these controls by name from the
                        ' handlers, because controls created in code are not in the window's name
                        ' scope otherwise.
                        RegisterName("TextBoxMatchName" & CurrentRowID, NewTextBoxMatchName)
                        RegisterName("ButtonRename" & CurrentRowID, NewButtonRename)
                        RegisterName("ButtonDelete" & CurrentRowID, NewButtonDelete)
                        RegisterName("ButtonMoveUp" & CurrentRowID, NewButtonMoveUp)
                        RegisterName("ButtonMoveDown" & CurrentRowID, NewButtonMoveDown)
                        RegisterName("TextBlockHasMatchVotes" & CurrentRowID, NewTextBlockHasMatchVotes)

                    Next
                End If

                ' The extra row after the last match holds the Add Match button. With no matches,
                ' CurrentRowID is still −1 and the button goes in row 0.
                GridVoteEntry.RowDefinitions.Add(New RowDefinition)
                GridVoteEntry.RowDefinitions(CurrentRowID + 1).Height = New GridLength(40)

                Dim NewButtonAddMatch As New Button
                ' The suffix is the number of match rows, which ButtonAddMatch_Click turns back
                ' into the index of the last match.
                NewButtonAddMatch.Name = "ButtonAddMatch" & (CurrentRowID + 1)
                NewButtonAddMatch.FontSize = 12
                NewButtonAddMatch.Margin = New Thickness(5)
                NewButtonAddMatch.VerticalAlignment = VerticalAlignment.Center
                NewButtonAddMatch.HorizontalAlignment = HorizontalAlignment.Left
                NewButtonAddMatch.Content = "Add Match"

                Grid.SetRow(NewButtonAddMatch, CurrentRowID + 1)
                Grid.SetColumn(NewButtonAddMatch, 0)

                AddHandler NewButtonAddMatch.Click, AddressOf Me.ButtonAddMatch_Click
                GridVoteEntry.Children.Add(NewButtonAddMatch)

            End If

        Catch ex As Exception
            Controller.LogEvent("EditFixture - UpdateMatchVoteView", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try


    End Sub

    Private Sub UpdateVotes()
        If String.IsNullOrWhiteSpace(Division) Then Exit Sub
        ' The folder preference and file name are joined with no separator added. SaveVotes builds
        ' the same path.
        Votes.VoteFile = Controller.Preferences.ProjectFolderVotes & Division & ".csv"
        Votes.ValidateAndGetVotes("")
    End Sub

    Private Sub SaveVotes()
        ' With no votes loaded there is nothing to write, and the file is left as it is.
        If FullVotes Is Nothing Then Exit Sub
        Dim CurrentFolderPath As String = Controller.Preferences.ProjectFolderVotes & Division & ".csv"
        ' Opening the writer overwrites the whole file. A failure to open is caught below.
        Dim NewStreamWriter As StreamWriter = Nothing
        'Try to write to file
        Try
            NewStreamWriter = New StreamWriter(CurrentFolderPath)
            For Each FullVote As String() In FullVotes
                ' Entries whose name is blank are dropped, so a match added but never named does
                ' not reach the file.
                If String.IsNullOrWhiteSpace(FullVote(1)) Then Continue For
                ' Fields are joined as they are, with no quoting. Match names with a comma are
                ' refused when typed, as a comma would add a field to that line.
                NewStreamWriter.WriteLine(String.Join(",", FullVote))
            Next
            ' Cleared only after every line is written, so a failed save leaves the flag set.
            UnsavedEdits = False
            NewStreamWriter.Close()
        Catch ex As Exception
            If NewStreamWriter IsNot Nothing Then NewStreamWriter.Close()
            Controller.LogEvent("EditFixture - SaveVotes", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Closing still raises the Closing handler. After a successful save the flag is False, so no
    ''' second prompt appears.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
        SaveVotes()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only offers to save. e.Cancel is never set, so the window closes whichever answer is chosen.
    ''' </summary>
    Private Sub EditFixture_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            If UnsavedEdits = True Then
                If MessageBox.Show("Would you like to save your changes?", "Exit", MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes Then
                    SaveVotes()
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("EditFixture - Closing", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' For example, with 4 rounds the prompt reads "Create Round 5?".
    ''' </summary>
    Private Sub ButtonAddRound_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddRound.Click
        If MessageBox.Show("Create Round " & TotalRounds + 1 & "?", "Confirm", MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes Then
            ' Appended at the end, so the last entry still holds the highest round number, which
            ' UpdateRoundComboBox reads to count the rounds.
            FullVotes.Add({(TotalRounds + 1).ToString, "Match Name"})
            UnsavedEdits = True
            UpdateRoundComboBox()
            ' Selecting the new last round raises SelectionChanged. That sets CurrentRound and
            ' draws the round's single placeholder match as row 0.
            ComboBoxRoundList.SelectedIndex = ComboBoxRoundList.Items.Count - 1
            ' The placeholder "Match Name" is row 0 of the new round and is opened for the user to
            ' type over.
            Dim NewTextBox As Controls.TextBox = FindName("TextBoxMatchName" & 0)
            NewTextBox.IsReadOnly = False
            NewTextBox.BorderThickness = New Thickness(1)
            NewTextBox.Background = Brushes.White
            NewTextBox.Focus()
            NewTextBox.SelectAll()
        End If
    End Sub
End Class
