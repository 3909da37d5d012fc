' Manages the CSV vote files in the project's Votes folder: it lists them, imports them, creates,
' renames, duplicates, deletes and clears them, opens them for editing and moves them into archive
' subfolders. On construction it backs up the votes, fills a radio-button list with one entry per
' CSV file and builds the archive submenu. Checking a radio button stores that file's name in
' SelectedDivision, and every per-file action builds its path as Votes folder + name + ".csv".
' Actions that add, remove or rename files then call UpdateDivisionList, which rebuilds the list
' and clears the selection, so the user must pick a file again.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Public Class ManageVoteFilesCC
    ''' <summary>
    ''' Each instance of this control creates its own Controller, and every folder path here is read
    ''' through its Preferences. Paths are joined by plain string concatenation, so the folder
    ''' values must already end with a separator.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' Shared vote parser, used only by ButtonClear_Click to read a file and pull out its fixture
    ''' rows.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' Name of the checked vote file, without folder or extension. An empty value means nothing is
    ''' selected; UpdateDivisionList resets it on every reload.
    ''' </summary>
    Private SelectedDivision As String = ""

    ''' <summary>
    ''' The backup call runs before the list is built, so opening this control always triggers
    ''' BackupVotes(False) first. The division list and the archive menu are then filled from the
    ''' current folder contents.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Controller.BackupVotes(False)
        UpdateDivisionList()
        UpdateArchiveMenuItems()
    End Sub

#Region "Form Loading Methods"

#Region "Update Functions"
    ''' <summary>
    ''' Rebuilds the division list from the *.csv files in the Votes folder, one RadioButton per
    ''' file, captioned with the file name without its extension. The radio buttons share one parent
    ''' panel, so WPF groups them and only one can be checked at a time. If the folder is missing,
    ''' the list is left as it was and an error is shown.
    ''' </summary>
    Private Sub UpdateDivisionList()
        If Directory.Exists(Controller.Preferences.ProjectFolderVotes) Then

            ' Clear currently selected division and clear list
            SelectedDivision = vbNullString
            ' The selection is cleared together with the buttons, because the old name may no
            ' longer exist after a rename, delete or move.
            StackPanelDivisionList.Children.Clear()

            ' Load all files and check for division
            Dim Filelist As String() = System.IO.Directory.GetFiles(Controller.Preferences.ProjectFolderVotes, "*.csv")
            If Filelist.Length > 0 Then
                Dim index As Integer = 0
                Dim DivisionNames As String = ""
                For Each file As String In Filelist
                    Dim btn As New RadioButton
                    btn.Content = System.IO.Path.GetFileNameWithoutExtension(file)
                    btn.Margin = New Thickness(4)
                    ' Checking a button is the only way SelectedDivision gets set, so every
                    ' per-file button depends on this handler.
                    AddHandler btn.Checked, AddressOf SetCurrentVotesFile

                    StackPanelDivisionList.Children.Add(btn)
                Next

            End If
        Else
            MessageBox.Show("Your Project Folder is invalid. Please return to the Start Page and select it again", "Error")
        End If
    End Sub

    ''' <summary>
    ''' Copies the checked button's caption, which is the file name without extension, into
    ''' SelectedDivision. It relies on late binding to read Content from the untyped sender.
    ''' </summary>
    Private Sub SetCurrentVotesFile(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        SelectedDivision = sender.Content
    End Sub
#End Region

#Region "Get / Import Vote Files"

    ''' <summary>
    ''' Copies one or more user-chosen CSV files into the Votes folder, keeping their names. A file
    ''' whose name fails IsValidFileName, or that already exists in the folder, is skipped, and a
    ''' reason is added to one combined message. Files that copied successfully stay even when
    ''' others fail.
    ''' </summary>
    Private Sub MenuItemImportComputer_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemImportComputer.Click
        If Directory.Exists(Controller.Preferences.ProjectFolderVotes) Then

            ' Define openfile dialog
            Dim openfiledlg As OpenFileDialog = New OpenFileDialog()
            openfiledlg.Filter = "CSV Files|*.csv"
            openfiledlg.Multiselect = True

            ' Set filter on openfile dialog then show
            Dim result? As Boolean = openfiledlg.ShowDialog()

            ' Process open and copy into vote folder
            Dim ErrorText As String = Nothing
            ' ShowDialog returns a nullable Boolean; comparing it to True treats both Cancel and
            ' Nothing as "do nothing".
            If result = True Then
                For Each individualfile As String In openfiledlg.FileNames
                    If IO.File.Exists(individualfile) Then
                        'Verify is file name etc is valid
                        If Controller.IsValidFileName(IO.Path.GetFileName(individualfile)) Then
                            ' Existing vote files are never overwritten on import; the user has to
                            ' rename the source file instead.
                            If Not File.Exists(Controller.Preferences.ProjectFolderVotes & IO.Path.GetFileName(individualfile)) Then
                                'Copy file into directory
                                IO.File.Copy(individualfile, Controller.Preferences.ProjectFolderVotes & IO.Path.GetFileName(individualfile))
                            Else
                                ErrorText &= IO.Path.GetFileName(individualfile) & " already exists and cannot be overridden. Please rename this file first." & Environment.NewLine
                            End If

                        Else
                            Controller.LogEvent("ManageVoteFiles - ImportComputer", "Invalid Filename '" & IO.Path.GetFileName(individualfile) & "'")
                            ErrorText &= IO.Path.GetFileName(individualfile) & " has an invalid filename. Please rename this file first."
                        End If
                    End If

                Next
                ' ErrorText starts as Nothing and only becomes a string once a skip message is
                ' appended, so the summary box appears only when at least one file was skipped.
                If ErrorText IsNot Nothing Then MessageBox.Show(ErrorText, "Copy Results")
                UpdateDivisionList()
            End If

        Else
            Controller.LogEvent("Main - Import Votes File", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves two menu items, and the sender picks which modal window opens. The
    ''' division list is reloaded after that window closes so any new vote file shows up.
    ''' </summary>
    Private Sub MenuItemCreateBuilder_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemCreateBuilder.Click, MenuItemCreateDownloadFixture.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            ' Both windows write a vote file into the Votes folder.
            Dim NewVotes As Window
            ' Both windows are handled through the base Window type, so only ShowDialog is used
            ' here.
            If sender Is MenuItemCreateDownloadFixture Then NewVotes = New DownloadFixture Else NewVotes = New CreateVotesFile
            NewVotes.ShowDialog()
            UpdateDivisionList()
        Else
            Controller.LogEvent("ManageVoteFiles - Create Fixture", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub


    ''' <summary>
    ''' Creates an empty vote file from a typed name. If the name is taken, the user must confirm
    ''' before the old file is deleted and replaced with an empty one. If the user cancels the
    ''' InputBox, it returns an empty string, which then goes through IsValidFileName like any other
    ''' name.
    ''' </summary>
    Private Sub MenuItemCreateBlank_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemCreateBlank.Click
        If Directory.Exists(Controller.Preferences.ProjectFolderVotes) Then
            Dim strInput As String = InputBox("Please enter the name for this Vote file (eg. Senior Football B&F)", "Enter Vote File Name").Trim
            Try
                If Controller.IsValidFileName(strInput) Then
                    Dim CanCreateFile As Boolean = False

                    ' For example, the input "Senior Football B&F" checks for "Senior Football
                    ' B&F.csv" in the Votes folder.
                    If File.Exists(Controller.Preferences.ProjectFolderVotes & strInput & ".csv") Then
                        If MessageBox.Show("A Votes file with this name already exists." & Environment.NewLine & "Would you like to overwrite this file?", "File Exists", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            File.Delete(Controller.Preferences.ProjectFolderVotes & strInput & ".csv")
                            CanCreateFile = True
                        End If
                    Else
                        CanCreateFile = True
                    End If

                    ' Declining the overwrite leaves CanCreateFile False, so the existing file is
                    ' kept and nothing is written.
                    If CanCreateFile Then
                        ' The writer is closed at once, so the result is a zero-length CSV with no
                        ' fixture rows.
                        Dim sw As StreamWriter = File.CreateText(Controller.Preferences.ProjectFolderVotes & strInput & ".csv")
                        sw.Close()
                        UpdateDivisionList()
                    End If
                Else
                    Controller.LogEvent("ManageVoteFiles - CreateBlank", "Invalid Filename '" & strInput & "'")
                    MessageBox.Show("Vote File name is empty or contains invalid characters. Vote file was not created.")
                End If

            Catch ex As Exception
                Controller.LogEvent("ManageVoteFiles - Create Blank", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")
            End Try
        Else
            MessageBox.Show("Please select a division from the list on the left.", "No Division Selected")
        End If

    End Sub

    ''' <summary>
    ''' Renames the selected vote file and then updates stored references to the old name in the
    ''' custom slides and schedule databases. The file is moved first, so the database edits happen
    ''' only after the move succeeds. If the move throws, the catch block runs and both databases
    ''' keep the old name.
    ''' </summary>
    Private Sub ButtonRename_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRename.Click
        If Not String.IsNullOrWhiteSpace(SelectedDivision) And File.Exists(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv") Then
            ' The current name is pre-filled, so pressing OK unchanged renames the file to itself.
            Dim strInput As String = InputBox("Please enter the name for this Vote file (eg. Senior Football B&F)", "Enter Vote File Name", SelectedDivision).Trim
            Try
                If Controller.IsValidFileName(strInput) Then
                    Dim CanCreateFile As Boolean = False

                    ' The selected file's own name, in any letter case, is not another file to
                    ' overwrite.
                    If Not String.Equals(strInput, SelectedDivision, StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(Controller.Preferences.ProjectFolderVotes & strInput & ".csv") Then
                        If MessageBox.Show("A Votes file with this name already exists." & Environment.NewLine & "Would you like to overwrite this file?", "File Exists", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            ' Any other file already holding the target name is deleted only after
                            ' the user confirms.
                            File.Delete(Controller.Preferences.ProjectFolderVotes & strInput & ".csv")
                            CanCreateFile = True
                        End If
                    Else
                        CanCreateFile = True
                    End If

                    If CanCreateFile Then
                        File.Move(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv", Controller.Preferences.ProjectFolderVotes & strInput & ".csv")
                        ' Both database updates take the old and new names, so slides and schedule
                        ' entries that point at this vote file follow the rename.
                        Controller.DatabaseCustomSlides.EditVoteFileName(SelectedDivision, strInput)
                        Controller.DatabaseSchedule.EditVoteFileName(SelectedDivision, strInput)
                        UpdateDivisionList()
                    End If
                Else
                    Controller.LogEvent("ManageVoteFiles - Rename", "Invalid Filename '" & strInput & "'")
                    MessageBox.Show("Name empty or contains invalid characters. The file was NOT renamed.", "Name Invalid")
                End If

            Catch ex As Exception
                Controller.LogEvent("ManageVoteFiles - Rename", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")
            End Try
        Else
            MessageBox.Show("Please select a division from the list on the left.", "No Division Selected")
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected vote file after confirmation. When custom slides reference the file, a
    ''' second Yes/No/Cancel prompt follows: Yes deletes the slides and then the file, No keeps the
    ''' slides and deletes only the file, and Cancel aborts everything.
    ''' </summary>
    Private Sub ButtonDelete_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDelete.Click
        Try
            Dim CanDelete As Boolean = False
            If Not String.IsNullOrWhiteSpace(SelectedDivision) And File.Exists(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv") Then
                If MessageBox.Show("Are you sure you would like to permenantly delete the '" & SelectedDivision & "' Vote file?", "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    CanDelete = True
                    ' Slides are deleted in this block, before the file itself, so if the later
                    ' file deletion throws, the slides are already gone.
                    If Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFile(SelectedDivision, False).Count > 0 Then
                        Dim SlideDeleteResult As MessageBoxResult = MessageBox.Show("This Vote File has Custom Slides attached to it. Would you like to delete these slides as well?", "Confirm Deletion", MessageBoxButton.YesNoCancel)
                        If SlideDeleteResult = MessageBoxResult.Yes Then
                            Controller.DatabaseCustomSlides.DeleteSlidesByVoteFile(SelectedDivision)
                        ElseIf SlideDeleteResult = MessageBoxResult.No Then
                            'Do nothing
                        ElseIf SlideDeleteResult = MessageBoxResult.Cancel Then
                            ' Cancel reverses the first confirmation, so the file stays even
                            ' though the user answered Yes above.
                            CanDelete = False
                        End If
                    End If
                End If
                If CanDelete Then
                    File.Delete(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv")
                    UpdateDivisionList()
                End If
            Else
                MessageBox.Show("Please select a division from the list on the left.", "No Division Selected")
            End If
        Catch ex As Exception
            Controller.LogEvent("ManageVoteFiles - Delete", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected vote file under several new names, entered one per line in a small
    ''' dialog built here in code. Every name is checked first, for an existing file and for invalid
    ''' characters, and copying starts only after all checks pass.
    ''' </summary>
    Private Sub ButtonDuplicate_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDuplicate.Click
        If Not String.IsNullOrWhiteSpace(SelectedDivision) And File.Exists(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv") Then
            ' Define popup window and controls
            Dim InputBoxWindow As New Window
            Dim GridContent As New Grid
            Dim MsgTextBox As TextBlock
            Dim InputTextBox As TextBox
            Dim InputBoxButton As Button

            'Set rows heights of grid
            InputBoxWindow.Width = 420
            InputBoxWindow.Height = 250
            InputBoxWindow.ResizeMode = ResizeMode.NoResize
            InputBoxWindow.WindowStyle = WindowStyle.ToolWindow
            InputBoxWindow.Title = "Enter Vote File Name"

            ' Create rows
            GridContent.RowDefinitions.Add(New RowDefinition)
            GridContent.RowDefinitions.Add(New RowDefinition)
            GridContent.RowDefinitions.Add(New RowDefinition)

            ' Define heights and minimum heights
            GridContent.RowDefinitions(0).Height = New GridLength(50)
            GridContent.RowDefinitions(2).Height = New GridLength(50)

            ' Create message
            MsgTextBox = New TextBlock
            MsgTextBox.Text = "Please enter the names of the new divisions (one per line)"
            MsgTextBox.FontSize = 14
            MsgTextBox.Margin = New Thickness(5)

            ' Create input box
            InputTextBox = New TextBox
            InputTextBox.FontSize = 16
            InputTextBox.Margin = New Thickness(5)
            InputTextBox.Height = 100
            InputTextBox.AcceptsReturn = True

            ' Create Button
            InputBoxButton = New Button
            InputBoxButton.Content = "Duplicate"
            InputBoxButton.VerticalAlignment = Windows.VerticalAlignment.Center
            InputBoxButton.HorizontalAlignment = Windows.HorizontalAlignment.Left
            InputBoxButton.Margin = New Thickness(5)
            ' The button only closes the dialog; the text is read after ShowDialog returns,
            ' whichever way the window was closed.
            AddHandler InputBoxButton.Click, DirectCast(Sub() InputBoxWindow.Close(), RoutedEventHandler)

            ' Add controls to grid
            Grid.SetRow(MsgTextBox, 0)
            Grid.SetRow(InputTextBox, 1)
            Grid.SetRow(InputBoxButton, 2)

            GridContent.Children.Add(MsgTextBox)
            GridContent.Children.Add(InputTextBox)
            GridContent.Children.Add(InputBoxButton)

            ' Add grid to new window
            InputBoxWindow.Content = GridContent

            ' Focus on text box
            InputTextBox.Focus()

            ' Show dialog
            InputBoxWindow.ShowDialog()
            Try
                If Not String.IsNullOrWhiteSpace(InputTextBox.Text) Then
                    ' Each piece is trimmed before use, so spaces or stray line-break characters
                    ' around a name do not reach the file path.
                    Dim DivisionArray As String() = InputTextBox.Text.Split(Environment.NewLine)
                    Dim AlreadyExistsText As String = ""
                    Dim CanCreate As Boolean = True
                    Dim HasInvalidName As Boolean = False
                    For Each Division As String In DivisionArray
                        ' Blank lines are ignored in both this checking pass and the copy pass
                        ' below, so an empty line between names is harmless.
                        If Not String.IsNullOrWhiteSpace(Division) Then
                            If File.Exists(Controller.Preferences.ProjectFolderVotes & Division.Trim & ".csv") Then
                                AlreadyExistsText &= Division.Trim & Environment.NewLine
                                CanCreate = False
                            End If
                            If Not Controller.IsValidFileName(Division.Trim) Then
                                CanCreate = False
                                HasInvalidName = True
                                Controller.LogEvent("ManageVoteFiles - Duplicate", "Invalid Filename '" & Division.Trim & "'")
                                MessageBox.Show(Division.Trim & " contains invalid characters and was not created." & Environment.NewLine)
                            End If
                        End If
                    Next
                    ' All or nothing: if any target already exists and the user declines, or any
                    ' name is invalid, no file is copied, including the names that were free.
                    If AlreadyExistsText <> "" Then
                        If MessageBox.Show("The following divisions already exist:" & Environment.NewLine & AlreadyExistsText & Environment.NewLine & Environment.NewLine & "Would you like to overwrite these files?", "Overwrite Files?", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            ' Agreeing to overwrite re-enables copying only if no name was
                            ' invalid. For example, with "U12" existing and "U14" new, both valid,
                            ' the loop leaves CanCreate False, and Yes sets it back to True. If
                            ' "U15:" were also entered, HasInvalidName would keep it False.
                            CanCreate = Not HasInvalidName
                        Else
                            MessageBox.Show("No files have been created or modified")
                        End If
                    End If
                    If CanCreate Then
                        For Each Division As String In DivisionArray
                            If Not String.IsNullOrWhiteSpace(Division) Then
                                ' The final True argument lets File.Copy replace the existing
                                ' targets that the user just agreed to overwrite.
                                File.Copy(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv", Controller.Preferences.ProjectFolderVotes & Division.Trim & ".csv", True)
                            End If
                        Next
                        UpdateDivisionList()
                    End If
                Else
                    MessageBox.Show("No Division Names Were Entered")
                End If
            Catch ex As Exception
                Controller.LogEvent("ManageVoteFiles - Duplicate", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")
            End Try
        Else
            MessageBox.Show("Please select a division from the list on the left.", "No Division Selected")
        End If
    End Sub

    ''' <summary>
    ''' Writes the bundled league sample as a new vote file. The plain name is used if it is free;
    ''' otherwise it picks the lowest free numbered name.
    ''' </summary>
    Private Sub MenuItemImportSampleLeagueVotes_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemImportSampleLeagueVotes.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            If Not IO.File.Exists(Controller.Preferences.ProjectFolderVotes & "Sample League.csv") Then
                IO.File.WriteAllText(Controller.Preferences.ProjectFolderVotes & "Sample League.csv", My.Resources.VoteSampleLeague.ToString)
            Else
                ' Find available sample file name
                Dim SampleNumber As Integer = 1
                ' For example, if "Sample League.csv" and "Sample League 1.csv" exist, the loop
                ' stops at 2 and writes "Sample League 2.csv".
                While IO.File.Exists(Controller.Preferences.ProjectFolderVotes & "Sample League " & SampleNumber & ".csv")
                    SampleNumber += 1
                End While

                'Create Sample vote file
                IO.File.WriteAllText(Controller.Preferences.ProjectFolderVotes & "Sample League " & SampleNumber & ".csv", My.Resources.VoteSampleLeague.ToString)
            End If

            UpdateDivisionList()
        Else
            Controller.LogEvent("ManageVoteFiles - Import Sample Votes League", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    ''' <summary>
    ''' Same as the league sample, using the club sample resource and the "Sample Club" base name.
    ''' </summary>
    Private Sub MenuItemImportSampleClubVotes_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemImportSampleClubVotes.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            If Not IO.File.Exists(Controller.Preferences.ProjectFolderVotes & "Sample Club.csv") Then
                IO.File.WriteAllText(Controller.Preferences.ProjectFolderVotes & "Sample Club.csv", My.Resources.VoteSampleClub.ToString)
            Else
                ' Find available sample file name
                Dim SampleNumber As Integer = 1
                ' The search for a free number starts at 1, so the first extra copy is "Sample
                ' Club 1.csv".
                While IO.File.Exists(Controller.Preferences.ProjectFolderVotes & "Sample Club " & SampleNumber & ".csv")
                    SampleNumber += 1
                End While

                'Create Sample vote file
                IO.File.WriteAllText(Controller.Preferences.ProjectFolderVotes & "Sample Club " & SampleNumber & ".csv", My.Resources.VoteSampleClub.ToString)
            End If

            UpdateDivisionList()
        Else
            Controller.LogEvent("ManageVoteFiles - Import Sample Votes Club", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    ''' <summary>
    ''' Same pattern again, for the sample club file with multiple vote cards.
    ''' </summary>
    Private Sub MenuItemImportSampleClubMultipleVotes_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemImportSampleClubMultipleVotes.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            If Not IO.File.Exists(Controller.Preferences.ProjectFolderVotes & "Sample Club with Multiple Vote Cards.csv") Then
                IO.File.WriteAllText(Controller.Preferences.ProjectFolderVotes & "\Sample Club with Multiple Vote Cards.csv", My.Resources.VoteSampleClubMultipleVoteCards.ToString)
            Else
                ' Find available sample file name
                Dim SampleNumber As Integer = 1
                ' Numbering works exactly as in the other two sample imports.
                While IO.File.Exists(Controller.Preferences.ProjectFolderVotes & "Sample Club with Multiple Vote Cards " & SampleNumber & ".csv")
                    SampleNumber += 1
                End While

                ' Create Sample vote file
                IO.File.WriteAllText(Controller.Preferences.ProjectFolderVotes & "Sample Club with Multiple Vote Cards " & SampleNumber & ".csv", My.Resources.VoteSampleClubMultipleVoteCards.ToString)
            End If

            UpdateDivisionList()
        Else
            Controller.LogEvent("ManageVoteFiles - Import Sample Votes Club with Multiple Vote Cards", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    ''' <summary>
    ''' Opens the converter window modally, then reloads the list so any vote file it produced is
    ''' shown.
    ''' </summary>
    Private Sub MenuItemImportSportsTG_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemImportSportsTG.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            Dim SportsTG As New ConvertVotesSportsTG
            SportsTG.ShowDialog()
            UpdateDivisionList()
        Else
            Controller.LogEvent("ManageVoteFiles - Import From SportsTG", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    ''' <summary>
    ''' Opens the second converter window modally and reloads the list after it closes, as the
    ''' handler above does.
    ''' </summary>
    Private Sub MenuItemImportMyNetball_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemImportMyNetball.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            Dim MyNetball As New ConvertVotesMyNetball
            MyNetball.ShowDialog()
            UpdateDivisionList()
        Else
            Controller.LogEvent("ManageVoteFiles - Import From MyNetball", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If

    End Sub

#End Region

#Region "Edit MEthods"
    ''' <summary>
    ''' Opens the fixture editor for the selected vote file, passing only its name. The list is not
    ''' reloaded afterwards, because editing does not add, remove or rename files.
    ''' </summary>
    Private Sub ButtonEdit_Click(sender As Object, e As RoutedEventArgs) Handles ButtonEdit.Click
        Try
            If Not String.IsNullOrWhiteSpace(SelectedDivision) And File.Exists(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv") Then
                Dim EditFixtureWindow As New EditFixture(SelectedDivision)
                EditFixtureWindow.ShowDialog()
            Else
                MessageBox.Show("Please select a division from the list on the left.", "No Division Selected")
            End If
        Catch ex As Exception
            Controller.LogEvent("ManageVoteFiles - Edit", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the restore window modally, then reloads the list so it matches the Votes folder's
    ''' contents after the window closes.
    ''' </summary>
    Private Sub ButtonBackups_Click(sender As Object, e As RoutedEventArgs) Handles ButtonBackups.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            Dim RestoreBackupWindow As New RestoreBackup
            RestoreBackupWindow.ShowDialog()
            UpdateDivisionList()
        Else
            Controller.LogEvent("ManageVoteFiles - Import From Backup", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    ''' <summary>
    ''' Archive management can change both the vote files and the set of archive folders, so both
    ''' the list and the archive submenu are rebuilt afterwards.
    ''' </summary>
    Private Sub ButtonArchives_Click(sender As Object, e As RoutedEventArgs) Handles ButtonArchives.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            Dim ManageArch As New Archives
            ManageArch.ShowDialog()
            UpdateDivisionList()
            UpdateArchiveMenuItems()
        Else
            Controller.LogEvent("ManageVoteFiles - Manage Archives", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the "Move to Archive" submenu with one item per subfolder of the archives folder,
    ''' each captioned with the folder's name, and always ends with a "Create New ..." item. A
    ''' missing archives folder gives an empty array, so only "Create New ..." appears.
    ''' </summary>
    Private Sub UpdateArchiveMenuItems()
        MenuItemMovetoArchive.Items.Clear()

        ' Get archive folders
        Dim ArchiveFolderArray As String() = {}
        If Directory.Exists(Controller.Preferences.ProjectFolderVoteArchives) Then ArchiveFolderArray = System.IO.Directory.GetDirectories(Controller.Preferences.ProjectFolderVoteArchives)

        ' Cycle through each archive and add subitme
        If ArchiveFolderArray.Length > 0 Then
            Dim index As Integer = 0
            Dim itm As New MenuItem
            For Each Folder As String In ArchiveFolderArray
                Dim di As DirectoryInfo = New DirectoryInfo(Folder)
                itm = New MenuItem
                ' MoveToArchive rebuilds the target path from this header, so the header has to
                ' stay exactly the folder name.
                itm.Header = di.Name
                AddHandler itm.Click, AddressOf MoveToArchive
                MenuItemMovetoArchive.Items.Add(itm)
            Next
        End If
        Dim SubMenuItem_CreateNewArchiveGroup As New MenuItem
        SubMenuItem_CreateNewArchiveGroup.Header = "Create New ..."
        AddHandler SubMenuItem_CreateNewArchiveGroup.Click, AddressOf NewArchiveGroup
        MenuItemMovetoArchive.Items.Add(SubMenuItem_CreateNewArchiveGroup)

    End Sub

    ''' <summary>
    ''' Moves the selected vote file into the archive group named by the clicked menu item. The
    ''' target path is the archives folder + header + "\" + division + ".csv". If the same name
    ''' already exists there, the user must confirm before the archived copy is deleted.
    ''' </summary>
    Private Sub MoveToArchive(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            If Directory.Exists(Controller.Preferences.ProjectFolderVoteArchives & sender.Header) Then
                ' This check also guards against no selection: with an empty SelectedDivision it
                ' looks for ".csv", and the "select a division" message is shown.
                If File.Exists(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv") Then
                    Dim strFrom As String = Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv"
                    Dim strTo As String = Controller.Preferences.ProjectFolderVoteArchives & sender.Header & "\" & SelectedDivision & ".csv"
                    Dim result As Boolean = True

                    ' Confrim overwrite if file already exists
                    If File.Exists(strTo) Then
                        result = False
                        If MessageBox.Show("A file called '" & SelectedDivision & "' already exists in this Archive Group. Would you like to overwrite the archvied file?", "Confirm Overwrite?", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            ' The old archived copy is deleted first because File.Move throws when
                            ' the destination already exists.
                            File.Delete(strTo)
                            result = True
                        End If
                    End If

                    ' Move file
                    If result = True Then
                        File.Move(strFrom, strTo)
                        ' Only the division list is refreshed; the archive submenu is unchanged,
                        ' since no folder was created or removed.
                        UpdateDivisionList()
                    End If

                Else
                    MessageBox.Show("Please select a division from the list on the left.", "No Division Selected")
                End If
            Else
                ' Error
                Controller.LogEvent("ManageVoteFiles - MoveToArchive", "Archive Group '" & sender.Header & "' not found")
                MessageBox.Show("Archive Group not found", "Error")
            End If
        Catch ex As Exception
            MessageBox.Show("Eror: " & ex.Message, "Error")
            Controller.LogEvent("ManageVoteFiles - MoveToArchive", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new archive subfolder from a typed name, then rebuilds the submenu so the new
    ''' group can be picked at once. The suggested example name in the prompt is the previous
    ''' calendar year.
    ''' </summary>
    Private Sub NewArchiveGroup(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If Directory.Exists(Controller.Preferences.ProjectFolderVotes) Then
            Dim strInput As String = InputBox("Please enter the name for this Archive Group (eg. " & Date.Today.Year - 1 & ")", "Enter Archive Group Name").Trim
            Try
                Dim CanCreateFolder As Boolean = False
                ' A blank or cancelled input leaves CanCreateFolder False, so nothing is created
                ' and no message is shown.
                If Not String.IsNullOrWhiteSpace(strInput) Then
                    CanCreateFolder = True
                    If Not Controller.IsValidFileName(strInput) Then
                        CanCreateFolder = False
                        Controller.LogEvent("ManageVoteFiles - NewArchiveGroup", "Invalid Filename '" & strInput & "'")
                        MessageBox.Show(strInput & " contains invalid characters and was not created." & Environment.NewLine, "Name Invalid")
                    End If
                    ' Both checks run even after the first fails, so an invalid name that also
                    ' matches an existing folder shows two messages.
                    If Directory.Exists(Controller.Preferences.ProjectFolderVoteArchives & strInput & "\") Then
                        MessageBox.Show("An archive with this name already exists. Please choose a different name.", "Archive Group Already Exists")
                        CanCreateFolder = False
                    End If
                End If
                If CanCreateFolder = True Then
                    Directory.CreateDirectory(Controller.Preferences.ProjectFolderVoteArchives & strInput & "\")
                    UpdateArchiveMenuItems()
                    MessageBox.Show("New Archive Group has been created. You can now move vote files into it.", "Archive Group Created")
                End If

            Catch ex As Exception
                Controller.LogEvent("ManageVoteFiles - New Archive Group", ex)
                MessageBox.Show("Error: " & ex.Message, "Error")
            End Try

        Else
            MessageBox.Show("Project Folder doesn't exist.")
        End If

    End Sub

    ''' <summary>
    ''' Empties the selected vote file down to its fixture rows. It parses the file with Votes,
    ''' writes back only the first two fields of each row, then clears the parser's state.
    ''' </summary>
    Private Sub ButtonClear_Click(sender As Object, e As RoutedEventArgs) Handles ButtonClear.Click
        Try

            If Not String.IsNullOrWhiteSpace(SelectedDivision) And File.Exists(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv") Then
                If MessageBox.Show("This will remove all players and votes from this vote file leaving only the fixture." & Environment.NewLine & "Would you like to continue?", "Confirm", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                    ' Get File Contents, remove votes and players then write to file
                    Dim FileContents As String = File.ReadAllText(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv")
                    ' The contents are parsed first; GetAllVotes then yields one array per row.
                    ' Only elements 0 and 1 of each row are written back, one comma-separated line
                    ' per row.
                    Votes.ValidateAndGetVotes(FileContents)
                    Dim VoteArray As Array = Votes.GetAllVotes
                    Dim VoteText As String = ""
                    For Each Fixture As Array In VoteArray
                        VoteText &= Fixture(0) & "," & Fixture(1) & Environment.NewLine
                    Next
                    ' WriteAllText replaces the whole file, so anything outside the first two
                    ' fields of each row is dropped.
                    File.WriteAllText(Controller.Preferences.ProjectFolderVotes & SelectedDivision & ".csv", VoteText)

                    ' Remove all votes and players from class and save
                    Votes.ClearVotes()
                    UpdateDivisionList()
                    MessageBox.Show("Votes have been cleared.")
                End If
            Else
                MessageBox.Show("Please select a division from the list on the left.", "No Division Selected")
            End If

        Catch ex As IO.IOException
            ' IOException is caught before the general handler, so a file locked by another
            ' program gets its own message rather than the generic one.
            Controller.LogEvent("ManageVoteFiles - Clear Votes", ex)
            MessageBox.Show("An error occured opening the file." & Environment.NewLine & "Ensure the file is not open in another window and try again.", "File Open Error")
        Catch ex As Exception
            Controller.LogEvent("ManageVoteFiles - Clear Votes", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

#End Region

#End Region


End Class
