Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Window for managing archive groups, which are the sub-folders of the vote archives folder, and
''' the vote files inside them. At most one group and one vote file are selected at a time.
''' </summary>
Public Class Archives

    Private Controller As New Controller
    Public Votes As New VoteClass
    Private SelectedArchive As String = "" 'Stores the file selected and under review
    Private SelectedArchiveVoteFiles As New List(Of String) 'holds the vote files selected within the archive

    Public Sub New()

        InitializeComponent()

        'set form to default empty state
        UpdateArchiveList()

        ' Actions stay hidden until a group's file list has been loaded, which happens only when
        ' that group's folder exists.
        StackPanelArchiveActions.Visibility = Windows.Visibility.Hidden

    End Sub

    Private Sub UpdateArchiveList()

        '===== Reset =====
        SelectedArchiveVoteFiles.Clear()
        StackPanelArchiveList.Children.Clear()
        StackPanelArchiveVoteFileList.Children.Clear()
        SelectedArchive = ""

        'check preferences to confirm project location (stored in settings file)
        If IO.Directory.Exists(Controller.Preferences().ProjectFolderVoteArchives) Then

            '===== Find Archive Folders =====
            Dim tempArchives As List(Of String) = IO.Directory.GetDirectories(Controller.Preferences().ProjectFolderVoteArchives).ToList()

            '===== Add archive names as radio buttons =====
            'check archives exist
            tempArchives.Sort()
            ' Names sort in descending order, so a group named "2014" is listed above "2013".
            tempArchives.Reverse()
            If tempArchives.Count > 0 Then

                'variables to store record in list
                Dim i As Integer = 0
                Dim lastMonth As String = ""

                'loop through archives
                For Each Archive As String In tempArchives

                    'create radio button
                    Dim directory As New IO.DirectoryInfo(Archive)
                    Dim temp_CurrentRadioButton As New RadioButton
                    temp_CurrentRadioButton.Content = directory.Name
                    temp_CurrentRadioButton.Margin = (New Thickness(4))
                    AddHandler temp_CurrentRadioButton.Checked, AddressOf SetCurrentArchive


                    StackPanelArchiveList.Children.Add(temp_CurrentRadioButton)

                Next

            End If

        Else
            'no project folder

        End If

    End Sub

    Private Sub SetCurrentArchive(sender As Object, e As RoutedEventArgs)

        '===== Set Current File Information =====
        SelectedArchiveVoteFiles.Clear() 'remove all vote files from current list as these will be archive versions
        ' Content is the folder name only, not a full path. Every path below is built as
        ' ProjectFolderVoteArchives & name, so that preference must end with a path separator.
        SelectedArchive = sender.Content 'set new archive selection
        UpdateArchiveVoteFileList() 'load archived vote files

    End Sub

    Private Sub UpdateArchiveVoteFileList()

        '===== Reset =====
        SelectedArchiveVoteFiles.Clear()
        StackPanelArchiveVoteFileList.Children.Clear()

        'check preferences to confirm project location (stored in settings file)
        If IO.Directory.Exists(Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive) Then
            'directory exists


            '===== Find Vote Files in Archive =====
            Dim tempVoteFiles As String() = IO.Directory.GetFiles(Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive)

            'confirm vote files exist
            If tempVoteFiles.Length > 0 Then

                'variables to store record in list
                Dim i As Integer = 0

                'loop through list of files
                For Each File As String In tempVoteFiles

                    'create radio button
                    Dim temp_CurrentRadioButton As New RadioButton
                    ' The name is stored without its extension. Restore, delete, leaderboard and
                    ' export all rebuild the path by appending ".csv".
                    temp_CurrentRadioButton.Content = IO.Path.GetFileNameWithoutExtension(File)
                    temp_CurrentRadioButton.Margin = (New Thickness(4))
                    ' PreviewVoteFile reads the file name from the ToolTip.
                    temp_CurrentRadioButton.ToolTip = temp_CurrentRadioButton.Content
                    AddHandler temp_CurrentRadioButton.MouseDoubleClick, AddressOf PreviewVoteFile
                    AddHandler temp_CurrentRadioButton.Checked, AddressOf ArchiveVoteFileSelected
                    AddHandler temp_CurrentRadioButton.Unchecked, AddressOf ArchiveVoteFileUnselected
                    ' All file buttons share this panel, so WPF groups them and checking one
                    ' unchecks the rest. The selection list therefore holds at most one name. The
                    ' group buttons sit in a different panel and form a separate group.
                    StackPanelArchiveVoteFileList.Children.Add(temp_CurrentRadioButton)

                Next

            End If

            ' The actions are shown even when the group holds no files; each action then reports
            ' that no vote file is selected.
            StackPanelArchiveActions.Visibility = Windows.Visibility.Visible

        End If

    End Sub

    Private Sub PreviewVoteFile(sender As Object, e As RoutedEventArgs)

        'set vote file
        Votes.VoteFile = Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive & "\" & sender.ToolTip & ".csv"

        'get data
        If Votes.ValidateAndGetVotes("") Then

            'run processing for report
            Dim tempAllPlayers As List(Of String) = Votes.GetAllPlayersWithVotes
            Dim tempResultsStats As String = Votes.GetTotalRounds & " Rounds" & Environment.NewLine
            tempResultsStats &= CStr(Votes.GetAllVotes.Length) & " Matches" & Environment.NewLine
            tempResultsStats &= CStr(tempAllPlayers.Count) & " Players Scoring Votes" & Environment.NewLine

            'display results file stats
            MessageBox.Show("Results File is Valid." & Environment.NewLine & tempResultsStats, "Vote File Details")

            'display results in text box in new window
            Dim tempWindow As New Window
            Dim tempTextBox As New TextBox
            For Each row As String() In Votes.GetAllVotes
                tempTextBox.Text &= String.Join(",", row) & Environment.NewLine 'join adds a comma between each field in the array (row)
            Next

            tempTextBox.TextWrapping = TextWrapping.NoWrap
            tempTextBox.AcceptsReturn = True
            tempTextBox.IsReadOnly = True
            tempTextBox.FontSize = 16
            tempTextBox.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
            tempTextBox.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
            tempWindow.Title = "Vote File Contents"
            tempWindow.Width = 700
            tempWindow.Height = 450
            tempWindow.Content = tempTextBox
            tempWindow.ShowDialog()

        End If
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As RoutedEventArgs) Handles ButtonClose.Click
        Me.Close()

    End Sub

    Private Sub ButtonRestore_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRestore.Click

        'restores selected archive by copying back to main folder

        'get current votes folder contents
        If SelectedArchiveVoteFiles.Count > 0 Then

            'get current file vote files
            Dim tempCurrentVoteFiles As List(Of String) = IO.Directory.GetFiles(Controller.Preferences().ProjectFolderVotes, "*.csv").ToList()

            'check if file already exists and report to user (cancel process if specified)
            Dim FileAlreadyExists As Boolean = False
            Dim CancelRestore As Boolean = False
            For Each VoteFileWithinArchive As String In SelectedArchiveVoteFiles
                If tempCurrentVoteFiles.Contains(Controller.Preferences().ProjectFolderVotes & SelectedArchive & " - " & VoteFileWithinArchive & ".csv") Then
                    FileAlreadyExists = True
                    CancelRestore = True
                End If
            Next

            'report and process user response
            If FileAlreadyExists Then
                ' One Yes answer permits overwriting every selected file that already exists, not
                ' only the one named in the message.
                If MessageBox.Show("A vote file with the name '" & SelectedArchive & " - " & SelectedArchiveVoteFiles(0) & "' already exists. Would you like to overwrite these files with the archived file?", "Overwrite?", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    CancelRestore = False
                End If

            End If

            If CancelRestore = False Then
                Dim AllRestored As Boolean = True
                For Each VoteFileWithinArchive As String In SelectedArchiveVoteFiles
                    ' Each file has its own Try, so one failed copy is logged and reported while
                    ' the remaining files are still attempted.
                    Try
                        Dim VoteFileArchivePath As String = Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive & "\" & VoteFileWithinArchive & ".csv"
                        Dim VoteFileProjectPath As String = Controller.Preferences().ProjectFolderVotes & SelectedArchive & " - " & VoteFileWithinArchive & ".csv"
                        ' Overwrite is required here. Without it, a Yes answer above would still
                        ' fail with an IOException for files that already exist.
                        IO.File.Copy(VoteFileArchivePath, VoteFileProjectPath, True) 'replace any exising files
                    Catch ex As Exception
                        Controller.LogEvent("RestoreArchive - Restoring", ex)
                        MessageBox.Show("Error: " & ex.Message, "Error")
                        AllRestored = False
                    End Try

                Next

                ' Rebuilding the list clears the file selection, so the restored file must be
                ' picked again before any further action.
                UpdateArchiveVoteFileList() 'update the list to reflect changes to vote archive files
                ' Success is reported only when every file was copied.
                If AllRestored Then MessageBox.Show("The archived file has been successfully restored and can now be accessed from within the program.", "Archive Restored")

            Else
                MessageBox.Show("No files have been affected", "Restore Cancelled")

            End If

        Else
            MessageBox.Show("No Archive Files Selected", "Message")

        End If

    End Sub

    Private Sub ArchiveVoteFileSelected(sender As Object, e As RoutedEventArgs)
        ' sender.Content is late bound and stays a file name without extension. Unchecked removes
        ' the same string, so the list stays in step with the checked button.
        SelectedArchiveVoteFiles.Add(sender.Content)

    End Sub

    Private Sub ArchiveVoteFileUnselected(sender As Object, e As RoutedEventArgs)
        SelectedArchiveVoteFiles.Remove(sender.Content)

    End Sub

    Private Sub ButtonNewArchiveGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonNewArchiveGroup.Click

        'confirms votes folder exists
        If IO.Directory.Exists(Controller.Preferences().ProjectFolderVotes) Then

            'Get user input, checks project folder to ensure there is no file with this nane then writes file
            Dim ArchiveName As String = InputBox("Please enter the name for this Archive Group (eg. " & CStr(Today.Year - 1) & ")", "Enter Archive Group Name").Trim()

            Try
                'WARNING: Archive Name can not only be a time stamp in the format 2013 or you will end up with a naming conflict for more specfic archive folder stored inside that directory.

                'check user inut does not leave anything after trimming whitespace
                Dim InputValid As Boolean = False
                ' InputBox returns an empty string on Cancel, so cancelling creates nothing and
                ' shows no message.
                If Not String.IsNullOrWhiteSpace(ArchiveName) Then
                    'sanity check

                    InputValid = True 'start with presumption that name is valid

                    'ensure the name provided is a valid Windows filename
                    If Not Controller.IsValidFileName(ArchiveName) Then
                        ' Both checks run, so a name that is invalid and already taken shows two
                        ' messages.
                        InputValid = False
                        Controller.LogEvent("CreateVotesFile - CreateFile", "Invalid Filename '" & ArchiveName & "'")
                        MessageBox.Show(ArchiveName & " contains invalid characters and was not created." & Environment.NewLine, "Invalid Name")
                    End If

                    'confirm there is not already a folder with this name
                    If IO.Directory.Exists(Controller.Preferences().ProjectFolderVoteArchives & ArchiveName & "\") Then

                        'generate error message
                        MessageBox.Show("An archive with this name already exists. Please choose a different name.", "Archive Group Already Exists")
                        InputValid = False

                    End If

                End If

                'provided this suitable filename check the user input in the previous code
                If InputValid Then
                    'write file and relaod list
                    IO.Directory.CreateDirectory(Controller.Preferences().ProjectFolderVoteArchives & ArchiveName & "\")
                    ' Rebuilding the group list clears both selections, so the user must pick the
                    ' group again.
                    UpdateArchiveList()
                End If

            Catch ex As Exception
                Controller.LogEvent("Archives - New Archive Group", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")

            End Try

        Else
            'stored votes folder does not exist
            MessageBox.Show("Project Folder doesn't exist.")

        End If

    End Sub

    Private Sub ButtonDeleteArchiveGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDeleteArchiveGroup.Click
        Try
            'confirm archive group selected
            If Not String.IsNullOrWhiteSpace(SelectedArchive) And IO.Directory.Exists(Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive & "\") Then

                'get confirmation from user
                If MessageBox.Show("Are you sure you would like to permenantly delete the '" & SelectedArchive & "' Archive? All vote files within the Archive will be permanently deleted as well.", "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                    'delete
                    IO.Directory.Delete(Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive & "\", True)
                    ' Rebuilding clears both lists and the selected group name, so later group
                    ' actions report that nothing is selected.
                    UpdateArchiveList()

                End If

            Else
                'no archive selected
                MessageBox.Show("Please select an Archive Group from the list on the above.", "No Archive Selected")

            End If

        Catch ex As Exception
            Controller.LogEvent("Archives - Delete", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")

        End Try

    End Sub

    Private Sub ButtonLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles ButtonLeaderboard.Click

        'confirm file is selected
        If SelectedArchiveVoteFiles.Count > 0 And Not String.IsNullOrWhiteSpace(SelectedArchive) Then

            'Results
            Votes.VoteFile = Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & ".csv"
            ' A file that fails validation opens no leaderboard window here.
            If Votes.ValidateAndGetVotes("") Then

                'build leaderboard
                Dim tempBaseView As New Dialog
                Dim BaseWindowContents As New ContentControl
                Dim tempLeaderBoard As New FullLeaderboard2(Votes.CalculateLeaderboard(-1, -1), False)
                tempBaseView.Width = 600
                tempBaseView.Height = 400
                ' The title uses the selected file's name without its extension.
                tempBaseView.DTitle = SelectedArchiveVoteFiles(0) & " Leaderboard"
                BaseWindowContents.Content = tempLeaderBoard
                tempBaseView.Content = BaseWindowContents
                tempBaseView.ShowDialog()

            End If
        Else
            MessageBox.Show("Please select a vote file first.", "Message")

        End If
    End Sub

    Private Sub ButtonDelete_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDelete.Click

        'confirm file is selected
        If SelectedArchiveVoteFiles.Count > 0 And Not String.IsNullOrWhiteSpace(SelectedArchive) Then

            ' If the file has vanished from disk, nothing happens and no message is shown.
            If IO.File.Exists(Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & ".csv") Then

                If MessageBox.Show("Are you sure you want to permanently delete this Archived vote file?", "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    IO.File.Delete(Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & ".csv")
                    ' The file list is rebuilt, which also clears the selection of the deleted
                    ' file.
                    UpdateArchiveVoteFileList()
                End If

            End If

        Else
            MessageBox.Show("Please select a vote file first.", "Message")

        End If

    End Sub

    ''' <summary>
    ''' One handler serves all three Export items. The item's Header ("Players with Votes", "Full
    ''' Leaderboard" or "All Votes", the report names VoteClass knows) is passed both as part of the
    ''' export name and as the export type, so renaming a menu header changes what ExportData is
    ''' asked for.
    ''' </summary>
    Private Sub MenuItemExportLeaderboard_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemExportPlayers.Click, MenuItemExportLeaderboard.Click, MenuItemExportAllVotes.Click

        'confirm file is selected
        If SelectedArchiveVoteFiles.Count > 0 And Not String.IsNullOrWhiteSpace(SelectedArchive) Then

            'Results
            Votes.VoteFile = Controller.Preferences().ProjectFolderVoteArchives & SelectedArchive & "\" & SelectedArchiveVoteFiles(0) & ".csv"
            If Votes.ValidateAndGetVotes("") Then

                'export data
                Votes.ExportData(SelectedArchive & " - " & SelectedArchiveVoteFiles(0) & " - " & sender.Header, sender.Header, "")

            End If

        Else
            MessageBox.Show("Please select a vote file first.", "Message")

        End If

    End Sub

End Class
