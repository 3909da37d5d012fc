' Lets the user copy either chosen vote CSV files or the whole project folder to a location picked
' in a Windows Forms folder browser. The constructor checks for a Votes subfolder under the
' project folder, hides both option panels and builds one checkbox per CSV file. Checkbox events
' keep SelectedVoteFiles in step with what is ticked. The combo box selection reveals one panel,
' and each panel's button runs its own copy path. Both copy handlers catch any exception, log it
' through Controller.LogEvent and show its message instead of rethrowing.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem

Public Class CopyData
    Private Controller As New Controller
    ''' <summary>
    ''' Holds vote file names without the .csv extension, exactly as shown on the checkboxes; the
    ''' copy handler rebuilds full paths by appending ".csv".
    ''' </summary>
    Private SelectedVoteFiles As New List(Of String)
    ''' <summary>
    ''' One dialog instance is shared by both copy handlers.
    ''' </summary>
    Private FolderBrowserDialogCopy As New System.Windows.Forms.FolderBrowserDialog
#Region "Initialization"
    Public Sub New()
        InitializeComponent()
        ' The form still opens when the Votes folder is missing; only the copy type choice is
        ' disabled, so neither panel can be revealed.
        If Not System.IO.Directory.Exists(Controller.Preferences.ProjectFolder & "\Votes") Then
            MessageBox.Show("Project Folder is invalid. Please select it again.", "Error")
            ComboBoxCopyType.IsEnabled = False
        End If

        StackPanelProjectFolder.Visibility = Windows.Visibility.Hidden
        StackPanelVoteFile.Visibility = Windows.Visibility.Hidden
        ' UpdateVoteFileList repeats the folder check itself, so on an invalid project folder this
        ' just leaves the list empty.
        UpdateVoteFileList()
    End Sub
#End Region
    Private Sub UpdateVoteFileList()
        ' Clearing the list and the panel together keeps them matched; new checkboxes start
        ' unchecked, so the selection list is empty afterwards.
        SelectedVoteFiles.Clear()
        WrapPanelVoteFileList.Children.Clear()
        If Directory.Exists(Controller.Preferences.ProjectFolder & "\Votes") Then
            ' Only top-level .csv files in Votes are listed; for example "...\Votes\Ward1.csv"
            ' becomes a checkbox labeled "Ward1".
            Dim files As String() = Directory.GetFiles(Controller.Preferences.ProjectFolder & "\Votes\", "*.csv")
            If (files.Length > 0) Then
                Dim i As Integer = 0
                Dim temp As System.Windows.Controls.CheckBox
                For Each file In files
                    temp = New System.Windows.Controls.CheckBox
                    temp.Content = Path.GetFileNameWithoutExtension(file)
                    temp.ToolTip = Path.GetFileNameWithoutExtension(file)
                    temp.Margin = New Thickness(4)
                    temp.Width = 220
                    AddHandler temp.Checked, AddressOf VoteFileSelected
                    AddHandler temp.Unchecked, AddressOf VoteFileUnselected
                    WrapPanelVoteFileList.Children.Add(temp)
                Next
            End If
        End If
    End Sub
    Private Sub VoteFileSelected(sender As Object, e As RoutedEventArgs)
        ' sender is used late-bound here; Content is the file name string that UpdateVoteFileList
        ' placed on the checkbox.
        SelectedVoteFiles.Add(sender.Content)
    End Sub
    Private Sub VoteFileUnselected(sender As Object, e As RoutedEventArgs)
        SelectedVoteFiles.Remove(sender.Content)
    End Sub
    Private Sub ComboBoxCopyType_SelectionChanged(sender As System.Windows.Controls.ComboBox, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxCopyType.SelectionChanged
        TextBlockSelectTypeDesc.Visibility = Windows.Visibility.Hidden
        ' Index 0 shows the vote-file panel and index 1 the project-folder panel; any other index
        ' only hides the description text.
        If sender.SelectedIndex = 0 Then
            StackPanelProjectFolder.Visibility = Windows.Visibility.Hidden
            StackPanelVoteFile.Visibility = Windows.Visibility.Visible
        ElseIf sender.SelectedIndex = 1 Then
            StackPanelVoteFile.Visibility = Windows.Visibility.Hidden
            StackPanelProjectFolder.Visibility = Windows.Visibility.Visible
        End If
    End Sub
    Private Sub ButtonCopyVoteFile_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCopyVoteFile.Click
        Try
            If SelectedVoteFiles.Count > 0 Then
                ' The folder dialog opens only after at least one vote file is ticked.
                Dim dlgResult As Windows.Forms.DialogResult = FolderBrowserDialogCopy.ShowDialog()
                Dim selectedDirectory As String = ""
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    If Directory.Exists(FolderBrowserDialogCopy.SelectedPath) Then
                        ' Files go into a "SVC Vote Files" subfolder of the chosen folder, created
                        ' if needed; if the chosen folder already has that name it is used
                        ' directly, so picking "D:\SVC Vote Files" does not nest a second one
                        ' inside it.
                        If Not Path.GetFileName(FolderBrowserDialogCopy.SelectedPath) = "SVC Vote Files" Then
                            Directory.CreateDirectory(FolderBrowserDialogCopy.SelectedPath & "\SVC Vote Files")
                            selectedDirectory = FolderBrowserDialogCopy.SelectedPath & "\SVC Vote Files"
                        Else
                            selectedDirectory = FolderBrowserDialogCopy.SelectedPath
                        End If
                        If Directory.Exists(selectedDirectory) Then
                            ' Any name clash sets doCopy to False, so the whole batch waits on a
                            ' single Yes/No prompt: No copies nothing, Yes overwrites every
                            ' clashing file.
                            Dim fileExists As Boolean = False
                            Dim doCopy As Boolean = True
                            For Each voteFile In SelectedVoteFiles
                                If File.Exists(selectedDirectory & "\" & voteFile & ".csv") Then
                                    fileExists = True
                                    doCopy = False
                                End If
                            Next
                            If fileExists Then
                                If System.Windows.MessageBox.Show("A vote file with one or more of these names already exists in the destination selected. Would you like to overwrite these files?", "Overwrite?", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                    doCopy = True
                                End If
                            End If
                            If doCopy Then
                                For Each voteFile In SelectedVoteFiles
                                    ' A selected file removed from Votes since the list was built
                                    ' is skipped, and the success message still appears.
                                    If File.Exists(Controller.Preferences.ProjectFolder & "\Votes\" & voteFile & ".csv") Then
                                        File.Copy(Controller.Preferences.ProjectFolder & "\Votes\" & voteFile & ".csv", selectedDirectory & "\" & voteFile & ".csv", True)
                                    End If
                                Next
                                System.Windows.MessageBox.Show("The selected vote files have been copied.", "Copy Successful")
                            End If
                        End If
                    End If
                End If
            Else
                MessageBox.Show("Select a vote file to copy first.", "Error")
            End If
        Catch ex As Exception
            Controller.LogEvent("CopyData - Copy Vote File", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub
    Private Sub ButtonCopyProjectFolder_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCopyProjectFolder.Click
        Try
            Dim dlgResult As Windows.Forms.DialogResult = FolderBrowserDialogCopy.ShowDialog()
            Dim selectedDirectory As String = ""
            If dlgResult = Windows.Forms.DialogResult.OK Then
                If Directory.Exists(FolderBrowserDialogCopy.SelectedPath) Then
                    ' The copy is placed inside the chosen location in a folder named after the
                    ' last segment of the project folder path.
                    If Not Directory.Exists(FolderBrowserDialogCopy.SelectedPath & "\" & Path.GetFileName(Controller.Preferences.ProjectFolder)) Then
                        FileSystem.CopyDirectory(Controller.Preferences.ProjectFolder, FolderBrowserDialogCopy.SelectedPath & "\" & Path.GetFileName(Controller.Preferences.ProjectFolder))
                        selectedDirectory = FolderBrowserDialogCopy.SelectedPath & "\" & Path.GetFileName(Controller.Preferences.ProjectFolder)
                    Else
                        ' When that name is taken, a space and the lowest free number from 1 are
                        ' appended; with "Election" and "Election 1" already present, the copy
                        ' goes to "Election 2".
                        Dim dirNum As Integer = 1
                        Do While Directory.Exists(FolderBrowserDialogCopy.SelectedPath & "\" & Path.GetFileName(Controller.Preferences.ProjectFolder) & " " & dirNum)
                            dirNum += 1
                        Loop
                        FileSystem.CopyDirectory(Controller.Preferences.ProjectFolder, FolderBrowserDialogCopy.SelectedPath & "\" & Path.GetFileName(Controller.Preferences.ProjectFolder) & " " & dirNum)
                        selectedDirectory = FolderBrowserDialogCopy.SelectedPath & "\" & Path.GetFileName(Controller.Preferences.ProjectFolder) & " " & dirNum
                    End If
                    MessageBox.Show("The Project Folder has been copied to the following location: " & selectedDirectory, "Copy Successful")
                End If
            End If
        Catch ex As Exception
            ' The event tag names which copy operation failed; the user sees only the exception
            ' message.
            Controller.LogEvent("CopyData - Copy Project Folder", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub
End Class
