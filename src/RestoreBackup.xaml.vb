' Lets the user pick a backup folder under the roaming AppData "PelveTec\Backups" directory, tick
' vote files inside it, preview one, and copy the ticked ones into the project's votes folder. The
' constructor lists the backup folders as radio buttons. Checking one sets SelectedBackup and
' rebuilds the list of file checkboxes. The checkbox handlers keep SelectedBackupVoteFiles in step
' with the ticks, and Restore and Preview rebuild full paths from SelectedBackup plus a name with
' ".csv" appended.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Public Class RestoreBackup


	Private Controller As New Controller
	Public Votes As New VoteClass
	''' <summary>
	''' Folder name only, not a full path, taken from the checked radio button's Content; empty
	''' until a backup is chosen.
	''' </summary>
	Private SelectedBackup As String = ""
	''' <summary>
	''' Names without extension of the currently ticked checkboxes; cleared whenever the backup list
	''' is rebuilt or another backup is chosen.
	''' </summary>
	Private SelectedBackupVoteFiles As New List(Of String)

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		UpdateBackupList()
		' The action panel stays hidden until SetCurrentBackup finds the chosen folder on disk.
		StackPanelBackupActions.Visibility = Windows.Visibility.Hidden

	End Sub

	Private Sub UpdateBackupList()

		SelectedBackupVoteFiles.Clear()

		If Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\") Then
			Dim BackupsList As List(Of String) = Directory.GetDirectories(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\").ToList
			BackupsList.Sort()
			' Sort followed by Reverse lists folders in descending order of full path, so a folder
			' named "B" appears above one named "A".
			BackupsList.Reverse()

			If BackupsList.Count > 0 Then
				Dim t As Integer = 0
				Dim LastProjectName As String = ""

				StackPanelBackupList.Children.Clear()

				For Each Backup In BackupsList
					Dim BackupFolder As New DirectoryInfo(Backup)
					Dim RadioButtonBackup As New RadioButton()
					RadioButtonBackup.Content = BackupFolder.Name
					RadioButtonBackup.Margin = New Thickness(4)
					' The radios share one parent panel, so WPF makes them mutually exclusive, and
					' checking any of them calls SetCurrentBackup.
					AddHandler RadioButtonBackup.Checked, AddressOf SetCurrentBackup
					StackPanelBackupList.Children.Add(RadioButtonBackup)
				Next

			End If
		End If

	End Sub

	Private Sub SetCurrentBackup(sender As Object, e As RoutedEventArgs)
		SelectedBackupVoteFiles.Clear()
		' Content is read late-bound and holds the folder name set when the radio was created.
		SelectedBackup = sender.Content
		StackPanelBackupVoteFileList.Children.Clear()

		If Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & SelectedBackup) Then
			Dim VoteFilesList() As String = Directory.GetFiles(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & SelectedBackup)

			If VoteFilesList.Length > 0 Then
				Dim t As Integer = 0

				For Each VoteFile In VoteFilesList
					Dim CheckboxVoteFile As New CheckBox()
					' Files of every extension are listed, and "round1.csv" shows as "round1";
					' this text is what BackupVoteFileSelected stores.
					CheckboxVoteFile.Content = Path.GetFileNameWithoutExtension(VoteFile)
					CheckboxVoteFile.Margin = New Thickness(4)
					AddHandler CheckboxVoteFile.Checked, AddressOf BackupVoteFileSelected
					AddHandler CheckboxVoteFile.Unchecked, AddressOf BackupVoteFileUnselected

					Dim hyperlinkPreview As New Documents.Hyperlink()
					Dim textBlockPreview As New TextBlock()

					textBlockPreview.VerticalAlignment = VerticalAlignment.Center
					' The tooltip carries the file name so PreviewVoteFile can rebuild the path
					' from the clicked hyperlink.
					hyperlinkPreview.ToolTip = Path.GetFileNameWithoutExtension(VoteFile)
					hyperlinkPreview.Inlines.Add("Preview")
					AddHandler hyperlinkPreview.Click, AddressOf PreviewVoteFile
					textBlockPreview.Inlines.Add(hyperlinkPreview)

					Dim wrapPanelVoteFileDetails As New WrapPanel()
					wrapPanelVoteFileDetails.Children.Add(CheckboxVoteFile)
					wrapPanelVoteFileDetails.Children.Add(textBlockPreview)
					StackPanelBackupVoteFileList.Children.Add(wrapPanelVoteFileDetails)

				Next
			End If

			' Shown even when the folder holds no files, in which case Restore reports that
			' nothing is selected.
			StackPanelBackupActions.Visibility = Windows.Visibility.Visible

		End If
	End Sub

	Private Sub PreviewVoteFile(sender As Object, e As RoutedEventArgs)

		' The path assumes a ".csv" extension, so a listed "notes.txt" would land in the not-found
		' branch.
		If File.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & SelectedBackup & "\" & sender.tooltip & ".csv") Then
			Votes.VoteFile = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & SelectedBackup & "\" & sender.tooltip & ".csv"

			' The counts and the preview window appear only when validation succeeds; otherwise
			' this handler shows nothing.
			If Votes.ValidateAndGetVotes("") Then
				Dim tempPlayersWithVotes As List(Of String) = Votes.GetAllPlayersWithVotes()
				Dim detailsString As String = Votes.GetTotalRounds() & " Rounds" & Environment.NewLine
				detailsString &= Votes.GetAllVotes().Length & " matches" & Environment.NewLine
				detailsString &= tempPlayersWithVotes.Count & " Players Scoring Votes" & Environment.NewLine
				MessageBox.Show("Results File is Valid." & Environment.NewLine & detailsString, "Vote File Details")

				Dim previewWindow As New Window
				Dim textboxPreview As New TextBox
				For Each vote As String() In Votes.GetAllVotes()
					' Each vote row becomes one comma-joined line of the preview text.
					textboxPreview.Text &= String.Join(",", vote) & Environment.NewLine
				Next
				textboxPreview.TextWrapping = TextWrapping.NoWrap
				textboxPreview.AcceptsReturn = True
				textboxPreview.IsReadOnly = True
				textboxPreview.FontSize = 16
				textboxPreview.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
				textboxPreview.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

				previewWindow.Title = "Vote File Contents"
				previewWindow.Width = 700
				previewWindow.Height = 450
				previewWindow.Content = textboxPreview
				' ShowDialog blocks until the preview window is closed.
				previewWindow.ShowDialog()
			End If

		Else
			Controller.LogEvent("RestoreBackup - PreviewVoteFile", "File not found")
			MessageBox.Show("Vote File not found. Please close the window and try again.", "Error")
		End If

	End Sub

	Private Sub ButtonClose_Click(sender As Object, e As RoutedEventArgs) Handles ButtonClose.Click
		Me.Close()
	End Sub


	Private Sub ButtonRestore_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRestore.Click

		If SelectedBackupVoteFiles.Count > 0 Then
			' Only ".csv" files are matched, and the Contains test below succeeds only if
			' ProjectFolderVotes ends with a separator, since the name is appended directly.
			Dim VoteFilesList As List(Of String) = Directory.GetFiles(Controller.Preferences.ProjectFolderVotes, "*.csv").ToList
			Dim confirmOverwrite As Boolean = False
			Dim confirmRestore As Boolean = True

			For Each votefile In SelectedBackupVoteFiles
				If VoteFilesList.Contains(Controller.Preferences.ProjectFolderVotes & votefile & ".csv") Then
					confirmOverwrite = True
					' A single name clash disables the restore until the user answers Yes;
					' answering No copies nothing, not even the files that don't clash.
					confirmRestore = False
				End If
			Next

			If confirmOverwrite Then
				If MessageBox.Show("A vote file with one or more of these names already exists. Would you like to overwrite these files with the backups?", "Overwrite?", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
					confirmRestore = True
				End If
			End If

			If confirmRestore Then

				'If all seems to be well copy the file
				Dim AllRestored As Boolean = True
				For Each votefile In SelectedBackupVoteFiles
					Try
						Dim originalVoteFilePath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & SelectedBackup & "\" & votefile & ".csv"
						Dim newVoteFilePath As String = Controller.Preferences.ProjectFolderVotes & votefile & ".csv"
						' Existing files are overwritten; a failure on one file is logged and
						' shown, and the loop goes on with the remaining files.
						File.Copy(originalVoteFilePath, newVoteFilePath, True)
					Catch ex As Exception
						Controller.LogEvent("RestoreBackup - Restoring", ex)
						MessageBox.Show("Error: " & ex.Message, "Error")
						AllRestored = False
					End Try
				Next

				' Success is reported only when every file was copied.
				If AllRestored Then MessageBox.Show("The backup has been successfully restored and can now be accessed from within the program.", "Backup Restored")
			Else
				MessageBox.Show("No files have been affected", "Restore Cancelled")
			End If
		Else
			MessageBox.Show("No Backup Files Selected", "Message")
		End If

	End Sub

	Private Sub BackupVoteFileSelected(ByVal sender As Object, ByVal e As RoutedEventArgs)
		' Checked and Unchecked alternate, so adding here and removing below keeps the list equal
		' to the ticked names.
		SelectedBackupVoteFiles.Add(sender.Content)
	End Sub

	Private Sub BackupVoteFileUnselected(ByVal sender As Object, ByVal e As RoutedEventArgs)
		' Remove deletes only the first matching name and does nothing if it is absent.
		SelectedBackupVoteFiles.Remove(sender.Content)
	End Sub

End Class
