Imports System.IO
Imports System.IO.Compression
Imports System.ComponentModel
Imports System.Windows
Imports Microsoft.Win32

''' <summary>
''' Interaction logic for SendDataToSupport.xaml
''' </summary>
Partial Public Class SendDataToSupport

    Private Controller As New Controller
    Private WithEvents bgworker As New BackgroundWorker
    Private EmailResult As Boolean = False
    ''' <summary>
    ''' These are set only once the zip exists, and DeleteTempFiles removes whatever they point at.
    ''' </summary>
    Private TempZipLocation As String = ""
    Private TempFolderLocation As String = ""

    Private FromName As String = ""
    Private ContactName As String = ""
    Private ContactEmail As String = ""
    Private IssueDescription As String = ""

    ''' <summary>
    ''' Constructor - loads company name
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Load Company Name
        Dim LicenceDetails As Dictionary(Of String, String) = Controller.GetLicenceDetails(Nothing)
        ' If the licence details have no "Name", the fallback text becomes FromName in the folder
        ' name and the mail subject.
        If LicenceDetails.ContainsKey("Name") Then
            TextBlockFromName.Text = LicenceDetails("Name")
        Else
            TextBlockFromName.Text = "Unlicenced"
        End If

    End Sub


    ''' <summary>
    ''' Creates zipfile for support contact - AppData, preferences, votes, project structure
    ''' </summary>
    ''' <returns>Zip file location; an empty string if an error occured</returns>
    ''' <remarks></remarks>
    Function CreateZip() As String

        Try
            Dim TempPath As String = Path.GetTempPath

            ' Create PelveTec Folder
            If Not Directory.Exists(TempPath & "PelveTec") Then
                Directory.CreateDirectory(TempPath & "PelveTec")
            End If

            ' Create Support-specific folder
            TempPath = TempPath & "PelveTec\" & "Support Data - " & FromName & " - " & Now.ToString("yyyy-MM-dd HHmmss")
            ' The folder name carries FromName and a 24-hour time to the second, so separate
            ' submissions get separate folders. Characters not allowed in paths make this throw.
            Directory.CreateDirectory(TempPath)
            ' Recorded at once, so DeleteTempFiles removes the folder even if a later step fails.
            TempFolderLocation = TempPath

            ' Copy data in folder
            Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(Controller.Preferences.ProjectFolderVotes, TempPath & "\Votes")
            ' Each copy throws if its source folder is missing, which ends CreateZip through the
            ' catch with no zip made.
            Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(Controller.Preferences.ProjectFolderConfig, TempPath & "\Config")
            Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec", TempPath & "\AppData User")

            ' Create project folder file structure file
            Dim Files As String() = Directory.GetFiles(Controller.Preferences.ProjectFolder, "*", SearchOption.AllDirectories)
            ' Only the full path of every file under ProjectFolder is recorded, one per line, not
            ' the file contents.
            Dim FilesString As String = ""
            For Each f As String In Files
                FilesString = FilesString & f & Environment.NewLine
            Next
            File.WriteAllText(TempPath & "\Project Folder Structure.txt", FilesString)

            ' Create Zip of support folder
            ZipFile.CreateFromDirectory(TempPath, TempPath & ".zip")
            ' The zip is written beside the folder rather than inside it, so it does not include
            ' itself.
            TempZipLocation = TempPath & ".zip"

            Return TempZipLocation

        Catch ex As Exception
            Controller.LogEvent("SendDataToSupport - CreateZip", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Sends an email to PelveTec support with attachments
    ''' </summary>
    ''' <param name="ZipLocation">Location of file to attach to email</param>
    ''' <remarks></remarks>
    Private Function SendEmail(ZipLocation As String)

        ' Nothing is sent unless the zip file exists, and the result is then False.
        If File.Exists(ZipLocation) Then

            ' Write body text
            Dim Body As String = "Submission Data" & Environment.NewLine & Environment.NewLine
            Body &= "From: " & FromName & Environment.NewLine

            ' Blank or whitespace-only fields are left out of the body, so a submission with only
            ' an issue has From and Issue lines.
            If Not String.IsNullOrWhiteSpace(ContactName) Then
                Body &= "Name: " & ContactName & Environment.NewLine
            End If

            If Not String.IsNullOrWhiteSpace(ContactEmail) Then
                Body &= "Email: " & ContactEmail & Environment.NewLine
            End If

            If Not String.IsNullOrWhiteSpace(IssueDescription) Then
                Body &= "Issue: " & IssueDescription & Environment.NewLine
            End If

            ' The Boolean returned here is the only signal of success that DoWork and
            ' bgworker_Finished act on.
            Return Controller.SendEmail("application@helpdesk.example", "support@helpdesk.example", "New Support Data Submission - " & FromName, Body, ZipLocation, False)

        End If

        Return False

    End Function


    ''' <summary>
    ''' Deletes temporary zip file and support folder
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteTempFiles()

        Try

            If File.Exists(TempZipLocation) Then
                File.Delete(TempZipLocation)
            End If

            If Directory.Exists(TempFolderLocation) Then
                Directory.Delete(TempFolderLocation, True)
            End If

        Catch ex As Exception
            Controller.LogEvent("SendDataToSupport - DeleteTempZipFiles", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub


    ''' <summary>
    ''' Click event for submit button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonSubmit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ButtonSubmit.Click

        ' Disable button
        ButtonSubmit.Content = "Please Wait... This may take up to 30 seconds"
        ' Nothing re-enables these controls, so each window submits at most once and no second
        ' worker can start.
        ButtonSubmit.IsEnabled = False
        TextBoxContactName.IsEnabled = False
        TextBoxContactEmail.IsEnabled = False
        TextBoxIssueDescription.IsEnabled = False

        ' Save data
        FromName = TextBlockFromName.Text
        ' DoWork reads these fields rather than the controls, so they are copied here on the UI
        ' thread before the worker starts.
        ContactName = TextBoxContactName.Text
        ContactEmail = TextBoxContactEmail.Text
        IssueDescription = TextBoxIssueDescription.Text

        ' Send data as a background task
        bgworker = New BackgroundWorker
        ' Because bgworker is declared WithEvents, the new instance assigned above is wired to
        ' DoWork and RunWorkerCompleted through the Handles clauses.
        bgworker.RunWorkerAsync()

    End Sub


    ''' <summary>
    ''' Lists files that are sent to PelveTec
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub HyperlinkWhatIsSent_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HyperlinkWhatIsSent.Click

        ' This list is fixed text and is not built from what CreateZip copies, so the two must be
        ' kept in step by hand.
        Dim Message As String = "Vote Files" & Environment.NewLine
        Message &= "Vote File Backups" & Environment.NewLine
        Message &= "Preferences" & Environment.NewLine
        Message &= "Custom Slide Data" & Environment.NewLine
        Message &= "Schedule Data" & Environment.NewLine
        Message &= "Debug Log" & Environment.NewLine
        Message &= "Project Folder File Structure"
        MessageBox.Show(Message, "Files to be sent to support")

    End Sub


    ''' <summary>
    ''' Background work event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub bgworker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgworker.DoWork

        ' Creates zip
        Dim ZipLocation As String = CreateZip()

        ' Sends zip
        EmailResult = SendEmail(ZipLocation)

        ' Handles error sending
        If Not EmailResult Then
            ' EmailResult is also False when the zip was never created.
            Controller.LogEvent("SendDataToSupport - DoWork", "Support data failed to send")

            ' Prompt user to save support data for manual sending
            If MessageBox.Show("Support data failed to send. Ensure you are connected to the internet." & Environment.NewLine & Environment.NewLine & "Would you like to save the support file to your computer so you can email it manually?", "Send Failed", System.Windows.MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                ' Prompt user to save support file
                Dim SaveDialog As New Microsoft.Win32.SaveFileDialog
                SaveDialog.FileName = System.IO.Path.GetFileName(ZipLocation)
                SaveDialog.AddExtension = True
                SaveDialog.DefaultExt = ".zip"
                SaveDialog.Filter = "Zip File (Compressed)|*.zip"
                SaveDialog.Title = "Select where to save support data"
                ' ShowDialog returns Nothing or False on cancel, and neither passes the check
                ' below. The dialog needs the UI thread, so it is shown through the dispatcher.
                Dim Result? As Boolean = Dispatcher.Invoke(Function() SaveDialog.ShowDialog())

                ' Copy selected file to selected location
                If Result = True Then
                    If File.Exists(ZipLocation) Then
                        ' Overwriting is allowed because the save dialog has already asked before
                        ' an existing file is chosen. A failed copy is reported, and the temporary
                        ' files are still deleted below.
                        Try
                            File.Copy(ZipLocation, SaveDialog.FileName, True)
                            Controller.LogEvent("SendDataToSupport - DoWork", "Support data saved to computer for user")
                            MessageBox.Show("Support Data saved to '" & SaveDialog.FileName & "'" & Environment.NewLine & Environment.NewLine & "Please manually email this file to support@helpdesk.example", "Support data saved")
                        Catch ex As Exception
                            Controller.LogEvent("SendDataToSupport - DoWork", ex)
                            MessageBox.Show("Support data could not be saved." & Environment.NewLine & ex.Message, "Error")
                        End Try
                    Else
                        Controller.LogEvent("SendDataToSupport - bgworker_DoWork", "Support Data not found/created")
                        MessageBox.Show("Support data could not be found", "Error")
                    End If
                End If
            End If
        End If

        ' This runs after the optional save because the save copies from the temporary zip; both
        ' the sent and the failed paths end here.
        DeleteTempFiles()

    End Sub


    ''' <summary>
    ''' Background thread completes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub bgworker_Finished(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgworker.RunWorkerCompleted

        ' This runs on the UI thread after DoWork has finished, so it can read EmailResult and
        ' update the button.
        If EmailResult Then
            Controller.LogEvent("SendDataToSupport - bgworker_Finished", "Support data sent successfully")
            ButtonSubmit.Content = "Support Data Sent!"
            Controller.LogEvent("SendDataToSupport", "Support Data Sent")
            MessageBox.Show("Support Data Sent!")
        Else
            ButtonSubmit.Content = "Data not sent! Please contact us from our website"
        End If

    End Sub


End Class
