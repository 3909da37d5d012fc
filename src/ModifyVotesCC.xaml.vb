' Lets the user pick a division's vote file and a round, lists each match of that round with a
' one-line summary of player votes, and edits the file in place. Choosing a division loads its
' votes into Votes, or loads an embedded sample in demo mode, and rebuilds the round list.
' Choosing a round sets CurrentRound and redraws the match rows. Each row's controls carry the row
' index as a name suffix and are registered on this form's name scope. The handlers cut that
' suffix back off, find the match by position in RoundVotes, and map it through
' GetFullVotesMatchID to a line of the full vote array. Every save (vote card, match name, player
' rename) rewrites the whole CSV from GetAllVotes with comma-joined fields, which is why commas
' are refused in input.
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ModifyVotesCC
    ''' <summary>
    ''' This form's own Controller instance, used for preferences, logging, demo-mode checks,
    ''' backups and the list of vote files.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Holds the votes of the selected division. Each load replaces its contents, and every save
    ''' reads the full line array back from it through GetAllVotes.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' Maps each match key of the current round to its player-to-votes entries. UpdateMatchVoteView
    ''' refreshes it, and ButtonInsertVotes_Click reads it by row position, so both depend on it not
    ''' changing between a redraw and a click.
    ''' </summary>
    Dim RoundVotes As New Dictionary(Of String, Dictionary(Of String, Integer))
    Dim UnsavedEdits As Boolean = False
    ''' <summary>
    ''' Allows only one match name to be open at a time. The edit image click sets it, and LostFocus
    ''' or KeyDown clears it after writing, so whichever of those two runs second exits at once.
    ''' </summary>
    Dim MatchNameBeingEdited As Boolean = False
    ''' <summary>
    ''' Player name to total, filled by UpdateLeaderboard; only its first five entries reach the
    ''' screen.
    ''' </summary>
    Public Leaderboard As New Dictionary(Of String, Integer)
    Dim TotalRounds As Integer
    ''' <summary>
    ''' Round number taken from the round list item's text, starting at 1; it stays 0 until a round
    ''' is chosen.
    ''' </summary>
    Dim CurrentRound As Integer = 0
    ''' <summary>
    ''' Index into the GetAllVotes array of the line shown on the open vote card, set when the card
    ''' opens and used by SaveVotes; -1 until a card has been opened.
    ''' </summary>
    Dim CurrentFullVotesMatchIDEditing As Integer = -1
    ''' <summary>
    ''' Player rows on the open vote card; SaveVotes reads back this many.
    ''' </summary>
    Dim NumberOfRows As Integer = 22
    ''' <summary>
    ''' Order matters here: the leaderboard state and link label are set from preferences first,
    ''' then the division list is filled, then an automatic backup runs and the tutorial may open. A
    ''' failure in InitializeComponent is logged and shown, but construction carries on.
    ''' </summary>
    Sub New()
        Try
            InitializeComponent()
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - InitialiseComponent", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try

        ' Starts with no votes loaded; nothing is read until a division is selected.
        Votes.ClearVotes()

        ' The link text names the action a click will take, so "(Hide)" shows while the board is
        ' visible.
        If Controller.Preferences.ModifyVotesShowLeaderboard = True Then
            HyperlinkLeaderboardShowHide.Inlines.Clear()
            HyperlinkLeaderboardShowHide.Inlines.Add("(Hide)")
        Else
            ShowLeaderboard(False)
            HyperlinkLeaderboardShowHide.Inlines.Clear()
            HyperlinkLeaderboardShowHide.Inlines.Add("(Show)")
        End If
        ' Without the votes folder, the division list stays empty and the user is asked to pick
        ' the project folder again; the form still opens.
        If IO.Directory.Exists(Controller.Preferences.ProjectFolderVotes) Then
            Try
                UpdateDivisionComboBox()
            Catch ex As Exception
                Controller.LogEvent("ModifyVotes - Initialise. Load Division List", ex)
                ' After a failed listing, the combo is left with no divisions so that no stale
                ' entry can be chosen.
                ComboBoxDivisionList.Items.Clear()
                MessageBox.Show(ex.Message, "Error Loading Divisions")
            End Try
        Else
            Controller.LogEvent("ModifyVotes - Initialse", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If

        ' BackupVotes reports failure with -1; the form opens anyway and only a message is shown.
        If Controller.BackupVotes(True) = -1 Then
            MessageBox.Show("Auto-Backup Failed", "Error")
        End If
        If Controller.Preferences.ShowTutorialEnteringVotes Then
            Main2.ShowTutorial("EnteringVotes", True)
        End If
    End Sub
    ''' <summary>
    ''' Adds one combo item per entry of Controller.VoteFileList; later, that text is joined with
    ''' the votes folder and ".csv" to form a file path. Votes are cleared first, so any loaded
    ''' division is dropped. When the list is empty, the combo is not cleared and keeps its current
    ''' items.
    ''' </summary>
    Private Sub UpdateDivisionComboBox()
        Votes.ClearVotes()
        Dim VoteFiles As List(Of String) = Controller.VoteFileList
        If VoteFiles.Count > 0 Then
            Dim i As Integer = 0
            Dim FirstItem As String = ""
            ComboBoxDivisionList.Items.Clear()
            For Each VoteFile In VoteFiles
                Dim ComboBoxItem As New ComboBoxItem
                ComboBoxItem.Content = VoteFile
                ComboBoxDivisionList.Items.Add(ComboBoxItem)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Loads the selected division into Votes; does nothing when no division is selected.
    ''' </summary>
    Private Sub UpdateVotes()
        If ComboBoxDivisionList.SelectedIndex > -1 Then
            If Not (Controller.IsDemoMode) Then
                ' The folder string is joined directly to the division name and ".csv", so the
                ' folder setting must end with a path separator. For example, division "Seniors"
                ' gives the folder followed by "Seniors.csv".
                Votes.VoteFile = Controller.Preferences.ProjectFolderVotes & CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & ".csv"
                Votes.ValidateAndGetVotes("")
            Else
                'Use Sample Data for Demo Mode
                Dim SampleMultipleCards As String = ""
                ' Demo mode picks one of three embedded samples by the exact division text.
                ' VoteFile is then set to the bare division name rather than a path; the saving
                ' handlers here all skip writing in demo mode.
                Select Case CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content
                    Case "Sample Club with Multiple Vote Cards"
                        SampleMultipleCards = My.Resources.VoteSampleClubMultipleVoteCards
                    Case "Sample Club"
                        SampleMultipleCards = My.Resources.VoteSampleClub
                    Case "Sample League"
                        SampleMultipleCards = My.Resources.VoteSampleLeague
                End Select
                Votes.ValidateAndGetVotes(SampleMultipleCards)
                Votes.VoteFile = CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens a modal vote card for one match of the current round, with a player drop-down and
    ''' score box per row, and Save and Cancel buttons.
    ''' </summary>
    Private Sub ButtonInsertVotes_Click(sender As Object, e As EventArgs)
        ' "ButtonInsertVotes" is 17 characters long, so "ButtonInsertVotes3" yields 3, the row
        ' number UpdateMatchVoteView gave the button. That number picks the match by position in
        ' RoundVotes.
        Dim MatchID As Integer = CInt(sender.Name.Substring(17))
        Dim MatchVotes As Dictionary(Of String, Integer) = RoundVotes.Values(MatchID)
        ' Stored in a field because SaveVotes receives only its button and must know which line of
        ' the full array to replace.
        CurrentFullVotesMatchIDEditing = Votes.GetFullVotesMatchID(CurrentRound, MatchID)

        'Add Round and Match Info 
        Dim GridHeadings As New Grid
        ' Four rows hold the division, the match, the player list and the buttons. Rows 0, 1 and 3
        ' are fixed at 25 pixels; row 2 keeps the default star height and takes the rest for the
        ' scrolling list.
        GridHeadings.RowDefinitions.Add(New RowDefinition())
        GridHeadings.RowDefinitions.Add(New RowDefinition())
        GridHeadings.RowDefinitions.Add(New RowDefinition())
        GridHeadings.RowDefinitions.Add(New RowDefinition())
        GridHeadings.RowDefinitions(0).Height = New GridLength(25)
        GridHeadings.RowDefinitions(1).Height = New GridLength(25)
        GridHeadings.RowDefinitions(3).Height = New GridLength(25)
        Dim TextBlockDivision As New TextBlock
        TextBlockDivision.Text = CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content
        TextBlockDivision.TextAlignment = TextAlignment.Center
        TextBlockDivision.FontSize = 17
        TextBlockDivision.FontWeight = FontWeights.Bold
        Dim TextBlockRound As New TextBlock
        ' This second heading shows the match key at the same position, not the round number.
        TextBlockRound.Text = RoundVotes.Keys(MatchID)
        TextBlockRound.TextAlignment = TextAlignment.Center
        TextBlockRound.FontSize = 17
        TextBlockRound.FontWeight = FontWeights.Bold

        GridHeadings.Children.Add(TextBlockRound)
        GridHeadings.Children.Add(TextBlockDivision)


        Grid.SetRow(TextBlockDivision, 0)
        Grid.SetRow(TextBlockRound, 1)

        Dim ButtonSave As New Button
        Dim ButtonCancel As New Button
        ' In demo mode Save is disabled, so the card can only be viewed and cancelled.
        If Controller.IsDemoMode Then
            ButtonSave.Content = "Save (Disabled in Demo Mode)"
            ButtonSave.IsEnabled = False
        Else
            ButtonSave.Content = "Save"
        End If

        ButtonCancel.Content = "Cancel"
        ButtonSave.VerticalAlignment = VerticalAlignment.Center
        ButtonCancel.VerticalAlignment = VerticalAlignment.Center
        Grid.SetRow(ButtonSave, 3)
        Grid.SetRow(ButtonCancel, 3)
        ' SaveVotes finds the card's controls by name on this form, not in the card window, which
        ' is why the rows below are registered on this form's name scope.
        AddHandler ButtonSave.Click, AddressOf SaveVotes
        GridHeadings.Children.Add(ButtonSave)
        ' Cancel closes the card without saving. The two buttons share row 3, one at each side.
        ButtonSave.HorizontalAlignment = HorizontalAlignment.Left
        ButtonCancel.HorizontalAlignment = HorizontalAlignment.Right
        ' Window.GetWindow resolves the card window from the clicked button, so the handler needs
        ' no reference to it.
        AddHandler ButtonCancel.Click, Sub(s, args) System.Windows.Window.GetWindow(s).Close()
        GridHeadings.Children.Add(ButtonCancel)


        'Add Entry for Each Player
        Dim Window As New Window
        Window.Height = 500
        Window.Width = 320
        Window.Title = "Vote Card"
        Dim GridPlayers As New Grid()
        GridPlayers.ColumnDefinitions.Add(New ColumnDefinition())
        GridPlayers.ColumnDefinitions.Add(New ColumnDefinition())
        GridPlayers.ColumnDefinitions(1).Width = New GridLength(35)
        ' Each row's drop-down lists all players with votes anywhere in the division, so names can
        ' be picked rather than retyped; the box stays editable for a new player.
        Dim AllPlayers As List(Of String) = Votes.GetAllPlayersWithVotes
        ' SaveVotes reads back the same number of rows, at least 22.
        NumberOfRows = 22

        'Max number of players (at least 22)
        If MatchVotes.Count > NumberOfRows Then
            ' For example, a match with 25 entries gets 25 rows, while one with 3 gets 22, of
            ' which the last 19 are empty.
            NumberOfRows = MatchVotes.Count
        End If

        For i = 0 To NumberOfRows - 1
            GridPlayers.RowDefinitions.Add(New RowDefinition())
            ' Each row is 35 pixels. Entries fill rows by position, so entry i of the match goes
            ' in row i.
            GridPlayers.RowDefinitions(i).Height = New GridLength(35)
            Dim ComboBox As New ComboBox
            Dim TextBoxScore As New TextBox

            ComboBox.FontSize = 20
            TextBoxScore.FontSize = 20
            TextBoxScore.TextAlignment = TextAlignment.Center
            ComboBox.IsTextSearchEnabled = True
            ComboBox.IsEditable = True
            'Populate Player Name
            If MatchVotes.Count > i Then
                ' Existing entries are copied by position: the i-th value of the match's
                ' dictionary becomes the score in row i, and the i-th key becomes the name.
                TextBoxScore.Text = MatchVotes.Values(i)
            End If

            ' Items are built separately for every row because a ComboBoxItem can belong to only
            ' one ComboBox.
            For Each Player In AllPlayers
                Dim Item As New ComboBoxItem
                Item.Content = Player
                ComboBox.Items.Add(Item)
                If MatchVotes.Count > i Then
                    ComboBox.Text = MatchVotes.Keys(i)
                End If
            Next

            ComboBox.Name = "ComboBoxPlayerName" & i
            TextBoxScore.Name = "TextBoxPlayerScore" & i
            ' Names from a previously opened card are still registered, and RegisterName throws on
            ' a name already in use, so old names are removed first. Only the name box is looked
            ' up, since this method always registers both names of a row together.
            Dim PlayerNameControlFound = FindName("ComboBoxPlayerName" & i)
            If PlayerNameControlFound IsNot Nothing Then
                UnregisterName("ComboBoxPlayerName" & i)
                UnregisterName("TextBoxPlayerScore" & i)
            End If
            ComboBox.Focus()
            RegisterName("ComboBoxPlayerName" & i, ComboBox)
            RegisterName("TextBoxPlayerScore" & i, TextBoxScore)
            GridPlayers.Children.Add(ComboBox)
            GridPlayers.Children.Add(TextBoxScore)
            Grid.SetRow(ComboBox, i)
            Grid.SetRow(TextBoxScore, i)
            Grid.SetColumn(ComboBox, 0)
            Grid.SetColumn(TextBoxScore, 1)
        Next

        Dim ScrollViewer1 As New ScrollViewer
        ScrollViewer1.Content = GridPlayers
        ScrollViewer1.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

        GridHeadings.Children.Add(ScrollViewer1)
        Grid.SetRow(ScrollViewer1, 2)


        Window.Content = GridHeadings

        ' ShowDialog blocks until the card closes, through Save, Cancel or the window's own close
        ' button.
        Window.ShowDialog()

    End Sub
    ''' <summary>
    ''' Writes the vote card back to the division file. It runs only outside demo mode and relies on
    ''' NumberOfRows and CurrentFullVotesMatchIDEditing as they were set when the card opened.
    ''' </summary>
    Private Sub SaveVotes(sender As Object, e As EventArgs)
        Try
            If Not (Controller.IsDemoMode) Then
                'Check for Invalid Characters
                Dim InvalidCharactersFound As Boolean = False
                ' A comma in any name or score blocks the whole save, because fields are joined
                ' with commas and a comma would add a field to the CSV line.
                For i = 0 To NumberOfRows - 1
                    If FindName("ComboBoxPlayerName" & i).Text.Contains(",") Or FindName("TextBoxPlayerScore" & i).Text.Contains(",") Then
                        InvalidCharactersFound = True
                    End If
                Next
                If Not InvalidCharactersFound Then

                    Dim StringArray As Array = Votes.GetAllVotes
                    Dim line As New List(Of String)

                    ' The first two fields of the edited line are kept as they were; field 1 is
                    ' the match name that the name editors write.
                    line.Add(StringArray(CurrentFullVotesMatchIDEditing)(0))
                    line.Add(StringArray(CurrentFullVotesMatchIDEditing)(1))
                    For i = 0 To NumberOfRows - 1
                        ' Rows with an empty name or a non-numeric score are dropped. For example,
                        ' rows ("Smith","3"), ("","2") and ("Jones","x") give only Smith,3 after
                        ' the two kept fields.
                        If Not (FindName("ComboBoxPlayerName" & i).Text = "") And IsNumeric(FindName("TextBoxPlayerScore" & i).Text) Then
                            line.Add(FindName("ComboBoxPlayerName" & i).Text)
                            line.Add(FindName("TextBoxPlayerScore" & i).Text)

                        End If
                    Next

                    ' The line is replaced whole, so clearing a row on the card removes that
                    ' player's entry from the match.
                    StringArray(CurrentFullVotesMatchIDEditing) = line.ToArray

                    Dim VoteFile As String = Controller.Preferences.ProjectFolderVotes & CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & ".csv"
                    ' The file is overwritten with every line of the array, not only the edited
                    ' one, because this StreamWriter constructor truncates an existing file.
                    Using file = New System.IO.StreamWriter(VoteFile)

                        For Each line_ As String() In StringArray
                            file.WriteLine(String.Join(",", line_))
                        Next

                    End Using

                    ' The card closes only after a successful write; on an error, the catch below
                    ' reports it and the card stays open.
                    Window.GetWindow(sender).Close()

                    ' Reloading from the file and redrawing makes the match summaries show what
                    ' was actually written.
                    UpdateVotes()
                    UpdateMatchVoteView()
                Else
                    MessageBox.Show("A player name or score contains an invalid character (comma). Please remove the invalid character to save.", "Invalid Character")
                End If

            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - Saving Votes", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' Opens one match name box for editing when its edit image is clicked. "ImageEditMatchName" is
    ''' 18 characters long, so "ImageEditMatchName2" opens "TextBlockMatchName2". While another name
    ''' is open, clicks are ignored. In demo mode nothing happens, so the name-saving handlers below
    ''' never write there.
    ''' </summary>
    Private Sub ButtonEditMatchName_Click(sender As Object, e As EventArgs)
        If Not (Controller.IsDemoMode) Then
            If Not MatchNameBeingEdited Then
                MatchNameBeingEdited = True
                Dim TextBlock As TextBox = FindName("TextBlockMatchName" & sender.Name.Substring(18))
                TextBlock.IsReadOnly = False
                TextBlock.BorderThickness = New Thickness(1)
                TextBlock.Background = Windows.Media.Brushes.White
                TextBlock.Focus()
                ' Selecting all the text lets typing replace the whole name.
                TextBlock.SelectAll()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fires on any loss of focus, and rewrites the file with the current text only while a name
    ''' is open for editing.
    ''' </summary>
    Private Sub TextBlockMatchName_LostFocus(sender As Object, e As EventArgs)
        ' A name with a comma would split its CSV line, so it is not stored and the box stays open.
        If Not MatchNameBeingEdited OrElse sender.Text.Contains(",") Then Exit Sub
        ' Collapses the selection before the box goes back to read-only.
        sender.Select(0, 0)

        Dim AllVotes As Array = Votes.GetAllVotes
        ' The sender's suffix gives its row; for example, "TextBlockMatchName1" gives 1. With
        ' CurrentRound, that row is mapped to a line of the full array, and field 1 of that line
        ' takes the new name.
        AllVotes(Votes.GetFullVotesMatchID(CurrentRound, CInt(sender.Name.Substring(18))))(1) = sender.Text

        ' As in SaveVotes, the whole array is rewritten to the division file.
        Dim VoteFile As String = Controller.Preferences.ProjectFolderVotes & CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & ".csv"
        Try
            Using file = New System.IO.StreamWriter(VoteFile)
                For Each line As String() In AllVotes
                    file.WriteLine(String.Join(",", line))
                Next
            End Using
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - TextBlockMatchName_LostFocus. Writing.", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

        ' The box returns to its read-only look even if the write failed, and clearing the flag
        ' lets another name be edited.
        sender.IsReadOnly = True
        sender.BorderThickness = New Thickness(0)
        sender.Background = Windows.Media.Brushes.Transparent
        MatchNameBeingEdited = False
    End Sub
    ''' <summary>
    ''' Commits the open name on Enter, Tab or Escape with the same steps as the LostFocus handler;
    ''' Escape saves rather than reverting. Key.Enter and Key.Return share one value. Because the
    ''' flag is cleared here, a LostFocus that follows exits at its first line, so the file is
    ''' written once.
    ''' </summary>
    Private Sub TextBlockMatchName_KeyDown(sender As Object, e As KeyEventArgs)
        ' A name containing a comma is not committed, and these keys then do nothing.
        If Not MatchNameBeingEdited OrElse sender.Text.Contains(",") Then Exit Sub
        If e.Key = Key.Enter Or e.Key = Key.Return Or e.Key = Key.Tab Or e.Key = Key.Escape Then
            sender.Select(0, 0)
            Dim AllVotes As Array = Votes.GetAllVotes
            AllVotes(Votes.GetFullVotesMatchID(CurrentRound, CInt(sender.Name.Substring(18))))(1) = sender.Text

            Dim VoteFile As String = Controller.Preferences.ProjectFolderVotes & CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & ".csv"
            Try
                Using file = New System.IO.StreamWriter(VoteFile)
                    For Each line As String() In AllVotes
                        file.WriteLine(String.Join(",", line))
                    Next
                End Using
            Catch ex As Exception
                Controller.LogEvent("ModifyVotes - TextBlockMatchName_KeyDown. Writing.", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")
            End Try

            sender.IsReadOnly = True
            sender.BorderThickness = New Thickness(0)
            sender.Background = Windows.Media.Brushes.Transparent
            MatchNameBeingEdited = False
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the match rows of the current round from Votes and refreshes RoundVotes, which the
    ''' vote card reads by the same positions. It is called after selection changes and saves, and
    ''' when the rename window closes. The grid is emptied first; with no division or no round
    ''' selected, it stays empty.
    ''' </summary>
    Private Sub UpdateMatchVoteView()
        'Update Leaderboard
        If Controller.Preferences.ModifyVotesShowLeaderboard = True Then UpdateLeaderboard()

        GridVoteEntry.Children.Clear()
        GridVoteEntry.RowDefinitions.Clear()

        ' Both selections are needed; when either is missing, RoundVotes keeps its previous
        ' contents.
        If ComboBoxRoundList.SelectedIndex >= 0 And ComboBoxDivisionList.SelectedIndex >= 0 Then
            Dim i As Integer = 0

            ' Row i is the i-th match RoundVotes enumerates. The click handlers look up the match
            ' by that same position until the next refresh.
            RoundVotes = Votes.GetVotesByRound(CurrentRound, True, False)
            For Each Match In RoundVotes
                GridVoteEntry.RowDefinitions.Add(New RowDefinition())
                ' Each match row is 60 pixels tall. Column 0 holds the edit image and name, column
                ' 1 the button, and column 2 the vote summary.
                GridVoteEntry.RowDefinitions(i).Height = New GridLength(60)
                Dim TextBlockMatchName As New TextBox
                Dim ImageEditMatchName As New Image
                Dim ButtonInsertVotes As New Button
                Dim TextBlockMatchVotes As New TextBlock
                ' Control names end in the row index, which the handlers recover by cutting off
                ' the fixed-length prefix.
                TextBlockMatchName.Name = "TextBlockMatchName" & i
                ImageEditMatchName.Name = "ImageEditMatchName" & i
                ButtonInsertVotes.Name = "ButtonInsertVotes" & i
                TextBlockMatchVotes.Name = "TextBlockMatchVotes" & i
                TextBlockMatchName.FontSize = 20
                TextBlockMatchVotes.FontSize = 16
                ButtonInsertVotes.FontSize = 12
                ButtonInsertVotes.HorizontalAlignment = HorizontalAlignment.Center
                ButtonInsertVotes.VerticalAlignment = VerticalAlignment.Center
                TextBlockMatchName.VerticalAlignment = VerticalAlignment.Center
                ImageEditMatchName.VerticalAlignment = VerticalAlignment.Center
                TextBlockMatchVotes.VerticalAlignment = VerticalAlignment.Center
                TextBlockMatchVotes.TextTrimming = TextTrimming.CharacterEllipsis
                AddHandler ButtonInsertVotes.Click, AddressOf ButtonInsertVotes_Click
                AddHandler ImageEditMatchName.MouseLeftButtonUp, AddressOf ButtonEditMatchName_Click
                AddHandler TextBlockMatchName.LostFocus, AddressOf TextBlockMatchName_LostFocus
                AddHandler TextBlockMatchName.KeyDown, AddressOf TextBlockMatchName_KeyDown

                TextBlockMatchName.Text = Match.Key
                TextBlockMatchName.ToolTip = Match.Key
                ButtonInsertVotes.Content = "Insert/Edit Votes"
                TextBlockMatchName.BorderThickness = New Thickness(0)
                TextBlockMatchName.Background = Windows.Media.Brushes.Transparent
                ' The name shows as plain text until the edit image opens it.
                TextBlockMatchName.IsReadOnly = True
                TextBlockMatchName.IsReadOnlyCaretVisible = False
                ImageEditMatchName.Margin = New Thickness(0.0, 0.0, 10.0, 0.0)
                ImageEditMatchName.Height = 16
                ImageEditMatchName.Width = 16
                ImageEditMatchName.Cursor = Cursors.Hand
                ImageEditMatchName.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("img\edit_light.png", UriKind.Relative))
                ImageEditMatchName.ToolTip = "Edit Match Name"
                AddHandler ImageEditMatchName.MouseEnter, AddressOf ImageEditMatchName_MouseEnter
                AddHandler ImageEditMatchName.MouseLeave, AddressOf ImageEditMatchName_MouseLeave

                'Populate Player Votes
                Dim PlayerVotes As String = ""
                ' Builds "name: votes" pairs joined by "; ", skipping null keys, then cuts off the
                ' leading separator. For example, {A:3, B:2} builds "; A: 3; B: 2", and
                ' Substring(2) leaves "A: 3; B: 2". A match with no entries gets no summary.
                If Match.Value.Count > 0 Then
                    For j = 0 To Match.Value.Count - 1
                        If Not (Match.Value.Keys(j) Is Nothing) Then
                            PlayerVotes = PlayerVotes & "; " & Match.Value.Keys(j) & ": " & Match.Value.Values(j)
                        End If
                    Next
                    PlayerVotes = PlayerVotes.Substring(2)
                    TextBlockMatchVotes.Text = PlayerVotes
                    TextBlockMatchVotes.ToolTip = PlayerVotes
                End If

                Dim WrapPanel As New WrapPanel
                WrapPanel.VerticalAlignment = VerticalAlignment.Center
                Grid.SetRow(WrapPanel, i)
                Grid.SetRow(ButtonInsertVotes, i)
                Grid.SetRow(TextBlockMatchVotes, i)
                Grid.SetColumn(WrapPanel, 0)
                Grid.SetColumn(ButtonInsertVotes, 1)
                Grid.SetColumn(TextBlockMatchVotes, 2)
                WrapPanel.Children.Add(ImageEditMatchName)
                WrapPanel.Children.Add(TextBlockMatchName)

                GridVoteEntry.Children.Add(WrapPanel)
                GridVoteEntry.Children.Add(ButtonInsertVotes)
                GridVoteEntry.Children.Add(TextBlockMatchVotes)

                ' Names from the previous draw of row i are still registered, and RegisterName
                ' rejects duplicates, so all four are dropped before the new controls take them.
                ' Names for rows beyond the new match count stay registered until a later draw
                ' reaches those rows.
                Dim TextBlockControlFound = GridVoteEntry.FindName("TextBlockMatchName" & i)
                If TextBlockControlFound IsNot Nothing Then
                    'Remove Existing Names
                    UnregisterName("TextBlockMatchName" & i)
                    UnregisterName("ImageEditMatchName" & i)
                    UnregisterName("ButtonInsertVotes" & i)
                    UnregisterName("TextBlockMatchVotes" & i)
                End If
                RegisterName("TextBlockMatchName" & i, TextBlockMatchName)
                RegisterName("ImageEditMatchName" & i, ImageEditMatchName)
                RegisterName("ButtonInsertVotes" & i, ButtonInsertVotes)
                RegisterName("TextBlockMatchVotes" & i, TextBlockMatchVotes)

                i += 1
            Next
        End If

    End Sub
    ''' <summary>
    ''' Hovering shows the full-strength edit icon, and leaving restores the light one.
    ''' </summary>
    Private Sub ImageEditMatchName_MouseEnter(sender As Object, e As EventArgs)
        sender.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("img\edit.png", UriKind.Relative))
    End Sub
    Private Sub ImageEditMatchName_MouseLeave(sender As Object, e As EventArgs)
        sender.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("img\edit_light.png", UriKind.Relative))
    End Sub
    Private Sub ComboBoxDivisionList_DropDownOpened(sender As Object, e As EventArgs) Handles ComboBoxDivisionList.DropDownOpened

    End Sub
    ''' <summary>
    ''' Loads the newly chosen division, then rebuilds the round list only when its count differs
    ''' from the division's round total. The previous round selection is kept when it still fits;
    ''' for example, with round 5 (index 4) selected and a new division of 3 rounds, 3 &gt;= 5 fails
    ''' and no round is selected. When the counts match, the list and CurrentRound are kept, so the
    ''' same round number shows for the new division.
    ''' </summary>
    Private Sub ComboBoxDivisionList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxDivisionList.SelectionChanged
        Try
            UpdateVotes()
            If ComboBoxDivisionList.SelectedIndex > -1 Then
                If Not (ComboBoxRoundList.Items.Count = Votes.GetTotalRounds) Then
                    Dim PreviousSelectedIndex As Integer = ComboBoxRoundList.SelectedIndex
                    ' Clearing raises the round SelectionChanged with no items, which that handler
                    ' skips.
                    ComboBoxRoundList.Items.Clear()
                    For i = 1 To Votes.GetTotalRounds
                        'Update ComboBox
                        Dim ComboBoxItem As New ComboBoxItem
                        ComboBoxItem.Content = i
                        ComboBoxRoundList.Items.Add(ComboBoxItem)
                    Next
                    If ComboBoxRoundList.Items.Count >= PreviousSelectedIndex + 1 Then
                        ' Setting the index raises the round handler, which sets CurrentRound and
                        ' redraws; the redraw below then repeats with the same state.
                        ComboBoxRoundList.SelectedIndex = PreviousSelectedIndex
                    End If
                End If
            Else
                ' With no division selected, the round list is emptied, and UpdateMatchVoteView
                ' below clears the rows.
                ComboBoxRoundList.Items.Clear()
            End If
            UpdateMatchVoteView()
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - DivisionListChanged", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
    Private Sub ComboBoxRoundList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxRoundList.SelectionChanged
        Try

            ' An empty list, as during a rebuild, leaves CurrentRound unchanged.
            If ComboBoxRoundList.Items.Count > 0 Then
                ' Uses the number shown on the item, not the list index; for example, the third
                ' item sets 3.
                CurrentRound = CInt(CType(ComboBoxRoundList.SelectedValue, ComboBoxItem).Content)
                UpdateMatchVoteView()
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - RoundListChanged", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' Recomputes and shows the top five players. By default the totals come from
    ''' Votes.CalculateLeaderboard(-1, -1); with UseCurrentMatchVotes, the existing Leaderboard is
    ''' only re-sorted by total, highest first. All ten labels are blanked first, so with fewer than
    ''' five players the remaining slots stay empty.
    ''' </summary>
    Private Sub UpdateLeaderboard(Optional ByVal UseCurrentMatchVotes As Boolean = False)

        'Calculate Leaderboard
        If UseCurrentMatchVotes = True Then
            Dim SortedVotes = From key In Leaderboard Order By key.Value Descending
            Leaderboard = SortedVotes.ToDictionary(Function(orderedVote) orderedVote.Key, Function(orderedVote) orderedVote.Value)
        Else
            Leaderboard = Votes.CalculateLeaderboard(-1, -1)
        End If

        Dim Counter As Integer = 1
        TextBlockLeaderBoardPlayerName1.Text = Nothing
        TextBlockLeaderBoardPlayerTotal1.Text = Nothing
        TextBlockLeaderBoardPlayerName2.Text = Nothing
        TextBlockLeaderBoardPlayerTotal2.Text = Nothing
        TextBlockLeaderBoardPlayerName3.Text = Nothing
        TextBlockLeaderBoardPlayerTotal3.Text = Nothing
        TextBlockLeaderBoardPlayerName4.Text = Nothing
        TextBlockLeaderBoardPlayerTotal4.Text = Nothing
        TextBlockLeaderBoardPlayerName5.Text = Nothing
        TextBlockLeaderBoardPlayerTotal5.Text = Nothing

        'Update TextBoxes in UI
        For Each Player In Leaderboard
            ' Counter maps the n-th entry enumerated to slot n; the sixth and later entries only
            ' advance the counter and are not shown.
            If Counter = 1 Then
                TextBlockLeaderBoardPlayerName1.Text = Player.Key
                TextBlockLeaderBoardPlayerTotal1.Text = Player.Value
            ElseIf Counter = 2 Then
                TextBlockLeaderBoardPlayerName2.Text = Player.Key
                TextBlockLeaderBoardPlayerTotal2.Text = Player.Value
            ElseIf Counter = 3 Then
                TextBlockLeaderBoardPlayerName3.Text = Player.Key
                TextBlockLeaderBoardPlayerTotal3.Text = Player.Value
            ElseIf Counter = 4 Then
                TextBlockLeaderBoardPlayerName4.Text = Player.Key
                TextBlockLeaderBoardPlayerTotal4.Text = Player.Value
            ElseIf Counter = 5 Then
                TextBlockLeaderBoardPlayerName5.Text = Player.Key
                TextBlockLeaderBoardPlayerTotal5.Text = Player.Value
            End If
            Counter += 1
        Next


    End Sub
    ''' <summary>
    ''' Show is untyped and compared with True. Showing recomputes totals before making the ten
    ''' labels visible. Hiding blanks the labels and sets them to Hidden, which still reserves their
    ''' space in the layout.
    ''' </summary>
    Private Sub ShowLeaderboard(Show)
        If Show = True Then
            UpdateLeaderboard()
            TextBlockLeaderBoardPlayerName1.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerTotal1.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerName2.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerTotal2.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerName3.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerTotal3.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerName4.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerTotal4.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerName5.Visibility = Windows.Visibility.Visible
            TextBlockLeaderBoardPlayerTotal5.Visibility = Windows.Visibility.Visible
        Else
            TextBlockLeaderBoardPlayerName1.Text = Nothing
            TextBlockLeaderBoardPlayerTotal1.Text = Nothing
            TextBlockLeaderBoardPlayerName2.Text = Nothing
            TextBlockLeaderBoardPlayerTotal2.Text = Nothing
            TextBlockLeaderBoardPlayerName3.Text = Nothing
            TextBlockLeaderBoardPlayerTotal3.Text = Nothing
            TextBlockLeaderBoardPlayerName4.Text = Nothing
            TextBlockLeaderBoardPlayerTotal4.Text = Nothing
            TextBlockLeaderBoardPlayerName5.Text = Nothing
            TextBlockLeaderBoardPlayerTotal5.Text = Nothing
            TextBlockLeaderBoardPlayerName1.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerTotal1.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerName2.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerTotal2.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerName3.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerTotal3.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerName4.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerTotal4.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerName5.Visibility = Windows.Visibility.Hidden
            TextBlockLeaderBoardPlayerTotal5.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    ''' <summary>
    ''' Flips the saved preference and shows or hides the board to match. The link is relabelled
    ''' with the action the next click will take, and preferences are saved at once so the choice
    ''' holds the next time the form opens.
    ''' </summary>
    Private Sub HyperlinkLeaderboardShowHide_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkLeaderboardShowHide.Click
        If Controller.Preferences.ModifyVotesShowLeaderboard = True Then
            ShowLeaderboard(False)
            Controller.Preferences.ModifyVotesShowLeaderboard = False
            HyperlinkLeaderboardShowHide.Inlines.Clear()
            HyperlinkLeaderboardShowHide.Inlines.Add("(Show)")
        Else
            ShowLeaderboard(True)
            Controller.Preferences.ModifyVotesShowLeaderboard = True
            HyperlinkLeaderboardShowHide.Inlines.Clear()
            HyperlinkLeaderboardShowHide.Inlines.Add("(Hide)")
        End If
        Controller.Preferences.SavePreferences()
    End Sub
    ''' <summary>
    ''' A failed licence check outside demo mode is logged and reported, but the form stays usable.
    ''' The division list is rebuilt here as well, which clears Votes again.
    ''' </summary>
    Private Sub ModifyVotes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Controller.ValidateLicence(Nothing) < 1 And Not (Controller.IsDemoMode) Then
            Controller.LogEvent("ModifyVotes - Initialise", "Invalid Licence")
            MessageBox.Show("Invalid Licence")
        End If
        UpdateDivisionComboBox()
    End Sub
    ''' <summary>
    ''' Each export handler requires a selected division and hands the work to Votes.ExportData. The
    ''' first argument joins the division name with the export kind, and the second names the kind.
    ''' </summary>
    Private Sub MenuItemToolsExportPlayers_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemToolsExportPlayers.Click
        Try
            If ComboBoxDivisionList.SelectedIndex >= 0 Then
                Votes.ExportData(CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & " - " & "Players with Votes", "Players with Votes", "")
            Else
                MessageBox.Show("Division not selected", "Export")
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - Export Players", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
    Private Sub MenuItemToolsExportLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemToolsExportLeaderboard.Click
        Try
            If ComboBoxDivisionList.SelectedIndex >= 0 Then
                Votes.ExportData(CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & " - " & "Full Leaderboard", "Full Leaderboard", "")
            Else
                MessageBox.Show("Division not selected", "Export")
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - Export Leaderboard", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
    Private Sub MenuItemToolsExportAllVotes_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemToolsExportAllVotes.Click
        Try
            If ComboBoxDivisionList.SelectedIndex >= 0 Then
                Votes.ExportData(CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & " - " & "All Votes", "All Votes", "")
            Else
                MessageBox.Show("Division not selected", "Export")
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - Export All Votes", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
    Private Sub MenuItemToolsExportRoundVotes_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemToolsExportRoundVotes.Click
        Try
            If ComboBoxDivisionList.SelectedIndex >= 0 And ComboBoxRoundList.SelectedIndex >= 0 Then
                ' Only the round export also requires a round, and it passes the round number
                ' shown in the round list as the third argument.
                Votes.ExportData(CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & " - " & "Votes In Round " & CType(ComboBoxRoundList.SelectedValue, ComboBoxItem).Content, "Votes In Round", CType(ComboBoxRoundList.SelectedValue, ComboBoxItem).Content)
            Else
                MessageBox.Show("Division or round not selected", "Export")
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - Export Round Votes", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' Lists every player with votes, one per line, for checking by eye. Outside demo mode the file
    ''' is read again first, and the list is shown only if ValidateAndGetVotes returns True; in demo
    ''' mode the loaded data counts as valid without rereading.
    ''' </summary>
    Private Sub MenuItemToolsCheckPlayerNames_Click(sender As Object, e As EventArgs) Handles MenuItemToolsCheckPlayerNames.Click
        Try
            If ComboBoxDivisionList.SelectedIndex >= 0 Then
                Dim VoteFileValid As Boolean = False
                If Controller.IsDemoMode Then
                    VoteFileValid = True
                Else
                    VoteFileValid = Votes.ValidateAndGetVotes("")
                End If
                If VoteFileValid Then
                    Dim AllPlayers As List(Of String) = Votes.GetAllPlayersWithVotes
                    Dim AllPlayersString As String = ""
                    For Each Player In AllPlayers
                        AllPlayersString = AllPlayersString & Player & Environment.NewLine
                    Next
                    Dim Dialog As New Dialog
                    Dialog.Heading = "Please ensure all names are correct and there are no misspellings/duplicates."
                    Dialog.DTitle = "Validate Players"
                    Dialog.Message = AllPlayersString
                    Dialog.ShowDialog()
                Else
                    MessageBox.Show("Vote File is Invalid", "Validation")
                End If

            Else
                MessageBox.Show("Division not selected", "Check Player Names")
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - Check Player Names", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' Opens a small modal window to rename a player across the whole division file. Its two inputs
    ''' are registered by name on this form so that UpdatePlayerName, which takes no arguments, can
    ''' find them. When the window closes, UpdateMatchVoteView redraws the rows so renamed entries
    ''' show.
    ''' </summary>
    Private Sub MenuItemToolsModifyPlayerName_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemToolsModifyPlayerName.Click
        If ComboBoxDivisionList.SelectedIndex >= 0 Then
            Dim Grid As New Grid()
            Grid.RowDefinitions.Add(New RowDefinition())
            Grid.RowDefinitions.Add(New RowDefinition())
            Grid.RowDefinitions.Add(New RowDefinition())
            ' Rows 0 and 1 split the free height evenly, and row 2 is a fixed 40-pixel button
            ' strip. Column 0 is a 150-pixel label column.
            Grid.RowDefinitions(0).Height = New GridLength(50, GridUnitType.Star)
            Grid.RowDefinitions(1).Height = New GridLength(50, GridUnitType.Star)
            Grid.RowDefinitions(2).Height = New GridLength(40)
            Grid.ColumnDefinitions.Add(New ColumnDefinition())
            Grid.ColumnDefinitions.Add(New ColumnDefinition())
            Grid.ColumnDefinitions(0).Width = New GridLength(150)

            Dim TextBlockOriginalName As New TextBlock
            TextBlockOriginalName.Text = "Original Name"
            TextBlockOriginalName.TextAlignment = TextAlignment.Center
            TextBlockOriginalName.VerticalAlignment = VerticalAlignment.Center
            TextBlockOriginalName.FontSize = 17
            Dim TextBlockNewName As New TextBlock
            TextBlockNewName.Text = "New Name"
            TextBlockNewName.TextAlignment = TextAlignment.Center
            TextBlockNewName.VerticalAlignment = VerticalAlignment.Center
            TextBlockNewName.FontSize = 17


            Grid.Children.Add(TextBlockOriginalName)
            Grid.Children.Add(TextBlockNewName)
            Grid.SetRow(TextBlockOriginalName, 0)
            Grid.SetRow(TextBlockNewName, 1)
            Grid.SetColumn(TextBlockOriginalName, 0)
            Grid.SetColumn(TextBlockNewName, 0)

            Dim ButtonUpdate As New Button
            If Controller.IsDemoMode Then
                ButtonUpdate.Content = "Update Names (Disabled in Demo Mode)"
                ButtonUpdate.IsEnabled = False
            Else
                ButtonUpdate.Content = "Update Names"
            End If
            ButtonUpdate.VerticalAlignment = VerticalAlignment.Center
            ButtonUpdate.HorizontalAlignment = HorizontalAlignment.Center
            Grid.SetRow(ButtonUpdate, 2)
            ' Clicking Update leaves the window open, so several names can be changed in one
            ' visit.
            AddHandler ButtonUpdate.Click, AddressOf UpdatePlayerName

            Dim TextBoxNewName As New TextBox
            TextBoxNewName.Name = "TextBoxNewPlayerName"
            TextBoxNewName.Margin = New Thickness(5)
            TextBoxNewName.Height = 30
            TextBoxNewName.VerticalAlignment = VerticalAlignment.Center
            TextBoxNewName.FontSize = 18
            Grid.SetRow(TextBoxNewName, 1)
            Grid.SetColumn(TextBoxNewName, 1)

            Dim AllPlayers As List(Of String) = Votes.GetAllPlayersWithVotes
            Dim ComboBox As New ComboBox
            ComboBox.Margin = New Thickness(5)
            ComboBox.Height = 30
            ComboBox.VerticalAlignment = VerticalAlignment.Center
            ComboBox.FontSize = 18
            ComboBox.IsTextSearchEnabled = True
            ComboBox.IsEditable = True
            For Each Player In AllPlayers
                Dim Item As New ComboBoxItem
                Item.Content = Player
                ComboBox.Items.Add(Item)
            Next
            ComboBox.Name = "ComboBoxOriginalPlayerName"
            Grid.SetRow(ComboBox, 0)
            Grid.SetColumn(ComboBox, 1)

            Dim TextBoxNewNameFound = FindName("TextBoxNewPlayerName")
            ' Any earlier pair from a previous rename window is unregistered first, because
            ' RegisterName rejects names already in use.
            If TextBoxNewNameFound IsNot Nothing Then
                UnregisterName("TextBoxNewPlayerName")
                UnregisterName("ComboBoxOriginalPlayerName")
            End If

            RegisterName("TextBoxNewPlayerName", TextBoxNewName)
            RegisterName("ComboBoxOriginalPlayerName", ComboBox)
            Grid.Children.Add(ComboBox)
            Grid.Children.Add(TextBoxNewName)
            Grid.Children.Add(ButtonUpdate)
            ComboBox.Focus()

            Dim Window As New Window
            Window.Height = 180
            Window.Width = 400
            Window.ResizeMode = ResizeMode.NoResize
            Window.Title = "Vote Card"
            AddHandler Window.Closed, AddressOf UpdateMatchVoteView

            Window.Content = Grid
            Window.ShowDialog()

        Else
            Controller.LogEvent("ModifyVotes - Update Player Name", "Division Not Selected")
            MessageBox.Show(Environment.NewLine & "Ensure you selected a division and there is valid data in the votes file.")
        End If

    End Sub
    ''' <summary>
    ''' Replaces every exact, case-sensitive occurrence of the original name in the division's vote
    ''' array with the new name and rewrites the file. It needs both names non-blank and the
    ''' original among the players with votes. It asks for confirmation, and asks again when the new
    ''' name already has votes, since that merges the two players' entries. Nothing is done in demo
    ''' mode.
    ''' </summary>
    Private Sub UpdatePlayerName()
        Try
            If Not (Controller.IsDemoMode) Then
                Dim OriginalPlayerName As String = FindName("ComboBoxOriginalPlayerName").Text
                Dim NewPlayerName As String = FindName("TextBoxNewPlayerName").Text

                If Not String.IsNullOrWhiteSpace(OriginalPlayerName) And Not String.IsNullOrWhiteSpace(NewPlayerName) Then
                    Dim [Continue] As Boolean = False
                    If Votes.GetAllPlayersWithVotes.Contains(OriginalPlayerName) Then
                        If MessageBox.Show("Find all entries for '" & OriginalPlayerName & "' and replace them with '" & NewPlayerName & "'?", "Confirm", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            [Continue] = True
                            If Votes.GetAllPlayersWithVotes.Contains(NewPlayerName) Then
                                If MessageBox.Show(NewPlayerName & " already has votes. Would you like to continue?", "Confirm", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                                    [Continue] = False
                                End If
                            End If
                        End If
                    Else
                        MessageBox.Show("No votes found for " & OriginalPlayerName, "Message")
                    End If
                    If [Continue] = True Then
                        Dim StringArray As Array = Votes.GetAllVotes
                        Dim NumberCount As Integer = 0
                        For i = 0 To StringArray.Length - 1
                            For j = 0 To StringArray(i).Length - 1
                                ' Fields from index 2 on are compared, names and scores alike; the
                                ' first two fields of each line are left alone.
                                If j > 1 Then
                                    If OriginalPlayerName = StringArray(i)(j) Then 'If Matches Name to Update
                                        StringArray(i)(j) = NewPlayerName
                                        ' Counts fields replaced; for example, a name on three
                                        ' match lines gives 3.
                                        NumberCount = NumberCount + 1
                                    End If
                                End If
                            Next
                        Next
                        ' With no replacement, the file is not touched and no message is shown.
                        If NumberCount > 0 Then
                            Dim VoteFile As String = Controller.Preferences.ProjectFolderVotes & CType(ComboBoxDivisionList.SelectedValue, ComboBoxItem).Content & ".csv"
                            Dim file = New System.IO.StreamWriter(VoteFile)
                            Try
                                For Each line As String() In StringArray
                                    file.WriteLine(String.Join(",", line))
                                Next
                                file.Close()
                            Catch ex As Exception
                                ' The writer is closed on failure too, and the method returns
                                ' before reloading, so Votes and the drop-down are not refreshed.
                                file.Close()
                                Controller.LogEvent("ModifyVotes - UpdatePlayerName. Writing.", ex)
                                MessageBox.Show("Error: " & ex.Message, "Error")
                                Exit Sub
                            End Try

                            ' Reloading from the file refreshes the player list below, so the old
                            ' name drops out of the drop-down.
                            Votes.ValidateAndGetVotes("")

                            'Update Player List
                            Dim AllPlayers As List(Of String) = Votes.GetAllPlayersWithVotes
                            Dim ComboBox As ComboBox = FindName("ComboBoxOriginalPlayerName")
                            ComboBox.Items.Clear()
                            For Each Player In AllPlayers
                                Dim Item As New ComboBoxItem
                                Item.Content = Player
                                ComboBox.Items.Add(Item)
                            Next

                            'Reset Forms
                            FindName("TextBoxNewPlayerName").Text = ""

                            ' Wording follows the count: 1 gives "1 entry has been updated", while
                            ' 3 gives "3 entries have been updated".
                            If NumberCount = 1 Then
                                MessageBox.Show(NumberCount & " entry has been updated")
                            Else
                                MessageBox.Show(NumberCount & " entries have been updated")
                            End If

                        End If
                    End If
                Else
                    MessageBox.Show("Names have not been entered", "Warning")
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("ModifyVotes - UpdatePlayerName", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try


    End Sub
End Class
