' Main window code that decides which features may be used from a licence status and a project
' folder, and that also shows news and update notices. On load it checks the licence, validates or
' creates the project folder and lists the vote files. It then starts two BackgroundWorkers that
' leave their results in fields, which their completion handlers read back on the UI thread. The
' four side buttons swap content controls, each built on first use, into one ContentControl; those
' cached controls are dropped when the folder changes or a licence is imported, so the next visit
' rebuilds them. The tutorial overlay is reached through Shared copies of this window's overlay
' controls, set in the constructor, so other code can open it without a window reference.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Security.AccessControl
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Xml
Partial Public Class Main2

    ''' <summary>
    ''' One Controller per window; every preference, logging, database, licence, news and backup
    ''' call in this class goes through this instance.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Kept as a field rather than created per click, so the same dialog object, with its last
    ''' SelectedPath, is reused each time the folder button is pressed.
    ''' </summary>
    Dim FolderBrowserDialogProjectFolder As New Forms.FolderBrowserDialog
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach DoWork and RunWorkerCompleted; DoWork runs
    ''' off the UI thread and the completion handler runs back on it.
    ''' </summary>
    Private WithEvents bgwNews As New BackgroundWorker
    Private WithEvents bgwCheckForUpdates As New BackgroundWorker
    ''' <summary>
    ''' Written by bgwNews_DoWork on the worker thread and read by bgwNews_Finished after it; it
    ''' starts as an empty list, so the news panel shows "No messages found." if the worker leaves
    ''' it untouched.
    ''' </summary>
    Dim NewsList As New List(Of Dictionary(Of String, String))
    ''' <summary>
    ''' The four CheckForUpdates text fields are filled by CheckForUpdatesRequest on the worker
    ''' thread and handed to DialogCheckForUpdates by the completion handler.
    ''' </summary>
    Dim CheckForUpdatesLatestVersion As String
    Dim CheckForUpdatesReleaseNotes As String
    Dim CheckForUpdatesImportantInfo As String
    Dim CheckForUpdatesCustomDownloadLink As String
    ''' <summary>
    ''' Outcome of the last update check: 1 means an update should be offered, 0 means an update
    ''' exists but matches the skipped version on an automatic run, and -1 means no update or a
    ''' failed check.
    ''' </summary>
    Dim CheckForUpdatesResult As Integer = -1
    ''' <summary>
    ''' True for checks started from the menu or banner; Main_Loaded sets it False before the
    ''' startup check, which switches off the message boxes and honours the skipped version.
    ''' </summary>
    Dim CheckForUpdatesManuallyRun As Boolean = True
    ''' <summary>
    ''' Cached view for each side button, paired with its Initialised flag; both are reset together
    ''' wherever a cache is dropped, so the next click builds a fresh control.
    ''' </summary>
    Dim PresentationMainContent As Object = Nothing
    Dim ModifyVotesContent As Object = Nothing
    Dim ManageVoteFilesContent As Object = Nothing
    Dim PresentationMainInitialised As Boolean = False
    Dim VotesInitialised As Boolean = False
    Dim ManageVoteFilesInitialised As Boolean = False



#Region "Main Menu"
    '***********************************************************************************
    '*************************     RIGHT PANE METHODS    *******************************
    '***********************************************************************************
    Private Sub ButtonPresentations_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPresentations.Click
        ' All three view buttons follow the same pattern: confirm the project folder still exists,
        ' bold only the chosen button, hide the start page, build the view once, then show it. A
        ' missing folder only logs and warns and leaves the current view in place.
        Try
            If Directory.Exists(Controller.Preferences.ProjectFolder) Then
                ButtonHome.FontWeight = FontWeights.Normal
                ButtonPresentations.FontWeight = FontWeights.Bold
                ButtonModifyVotes.FontWeight = FontWeights.Normal
                ButtonManageVoteFiles.FontWeight = FontWeights.Normal
                StackPanelStartPage.Visibility = Windows.Visibility.Collapsed
                ' Only the first visit constructs the control; later visits reuse the same
                ' instance, so anything entered in it survives switching between views until the
                ' cache is dropped.
                If PresentationMainInitialised = False Then
                    PresentationMainContent = New PresentationMainCC
                    PresentationMainInitialised = True
                End If
                ' The view is shown through the shared ContentControlMainwindow, so only one
                ' cached view is attached at a time; the others stay alive in their fields.
                ContentControlMainwindow.Content = PresentationMainContent
                ContentControlMainwindow.Visibility = Windows.Visibility.Visible
            Else
                Controller.LogEvent("Main - Open Presentations window", "Invalid Project Folder")
                MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
            End If
        Catch ex As Exception
            Controller.LogEvent("Main - ButtonPresentations_Click", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the Presentations button, using the ModifyVotesContent cache and the
    ''' VotesInitialised flag.
    ''' </summary>
    Private Sub ButtonModifyVotes_Click(sender As Object, e As RoutedEventArgs) Handles ButtonModifyVotes.Click
        Try
            If Directory.Exists(Controller.Preferences.ProjectFolder) Then
                ButtonHome.FontWeight = FontWeights.Normal
                ButtonPresentations.FontWeight = FontWeights.Normal
                ButtonModifyVotes.FontWeight = FontWeights.Bold
                ButtonManageVoteFiles.FontWeight = FontWeights.Normal
                StackPanelStartPage.Visibility = Windows.Visibility.Collapsed
                ' The instance built here stays in use until a folder change or a licence import
                ' resets VotesInitialised.
                If VotesInitialised = False Then
                    ModifyVotesContent = New ModifyVotesCC()
                    VotesInitialised = True
                End If
                ContentControlMainwindow.Content = ModifyVotesContent
                ContentControlMainwindow.Visibility = Windows.Visibility.Visible
            Else
                Controller.LogEvent("Main - Modify Votes", "Invalid Project Folder")
                MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
            End If
        Catch ex As Exception
            Controller.LogEvent("Main - ButtonModifyVotes_Click", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow again, for the ManageVoteFilesContent cache.
    ''' </summary>
    Private Sub ButtonManageVoteFiles_Click(sender As Object, e As RoutedEventArgs) Handles ButtonManageVoteFiles.Click
        Try
            If Directory.Exists(Controller.Preferences.ProjectFolder) Then
                ButtonHome.FontWeight = FontWeights.Normal
                ButtonPresentations.FontWeight = FontWeights.Normal
                ButtonModifyVotes.FontWeight = FontWeights.Normal
                ButtonManageVoteFiles.FontWeight = FontWeights.Bold
                StackPanelStartPage.Visibility = Windows.Visibility.Collapsed
                If ManageVoteFilesInitialised = False Then
                    ManageVoteFilesContent = New ManageVoteFilesCC()
                    ManageVoteFilesInitialised = True
                End If
                ContentControlMainwindow.Content = ManageVoteFilesContent
                ContentControlMainwindow.Visibility = Windows.Visibility.Visible
            Else
                Controller.LogEvent("Main - Manage Vote Files", "Invalid Project Folder")
                MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
            End If
        Catch ex As Exception
            Controller.LogEvent("Main - ButtonManageVoteFiles_Click", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Detaches whatever view is shown by clearing Content, while the cached controls stay in their
    ''' fields. Other handlers call this before opening dialogs or external processes, so no feature
    ''' view is attached while they run.
    ''' </summary>
    Private Sub ButtonHome_Click(sender As Object, e As RoutedEventArgs) Handles ButtonHome.Click
        ButtonHome.FontWeight = FontWeights.Bold
        ButtonPresentations.FontWeight = FontWeights.Normal
        ButtonModifyVotes.FontWeight = FontWeights.Normal
        ButtonManageVoteFiles.FontWeight = FontWeights.Normal
        ' Clearing Content without resetting the Initialised flags means the next view click
        ' reattaches the same instance.
        ContentControlMainwindow.Content = Nothing
        ContentControlMainwindow.Visibility = Windows.Visibility.Collapsed
        StackPanelStartPage.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub MenuItemHelpAbout_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemHelpAbout.Click
        ' ShowDialog blocks this window until the About dialog closes.
        Dim AboutScreen As New DialogAboutScreen
        AboutScreen.ShowDialog()
    End Sub

    Private Sub MenuItemFileCopyData_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemFileCopyData.Click
        ' Modal as well; nothing is refreshed here after the copy dialog closes.
        Dim ImportScreen As New CopyData
        ImportScreen.ShowDialog()
    End Sub


    Private Sub MenuItemFileExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemFileExit.Click
        ' Close raises Closing, which Main_Closing turns into a full application shutdown.
        Close()
    End Sub

    Private Sub ButtonSelectProjectFolder_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSelectProjectFolder.Click
        Try
            ' Any result other than OK, such as Cancel, ends the handler without changing
            ' anything.
            Dim FolderDialogResult As Forms.DialogResult = FolderBrowserDialogProjectFolder.ShowDialog()
            If FolderDialogResult = Forms.DialogResult.OK Then
                ' The folder is rechecked because it could disappear between picking it and
                ' pressing OK; that case gets its own log entry and message.
                If Directory.Exists(FolderBrowserDialogProjectFolder.SelectedPath) Then
                    Dim CreateProjectFolder As String = FolderBrowserDialogProjectFolder.SelectedPath

                    'Check if config folder exists                    
                    If Not Directory.Exists(CreateProjectFolder & "\Config") Then
                        Directory.CreateDirectory(CreateProjectFolder & "\Config")
                    End If

                    'Set ProjectFolder variable and reload preferences to instantiate config properties
                    Controller.Preferences.ProjectFolder = CreateProjectFolder
                    Controller.Preferences.ReloadPreferences()
                    ' The cached views were built against the previous folder, so each is
                    ' discarded and rebuilt on its next visit. A view on screen at this moment
                    ' stays attached to ContentControlMainwindow until another button is pressed.
                    If PresentationMainInitialised = True Then
                        PresentationMainContent = Nothing
                        PresentationMainInitialised = False
                    End If
                    If VotesInitialised = True Then
                        ModifyVotesContent = Nothing
                        VotesInitialised = False
                    End If
                    If ManageVoteFilesInitialised = True Then
                        ManageVoteFilesContent = Nothing
                        ManageVoteFilesInitialised = False
                    End If

                    'Check if needed folders exist and create them if not
                    If Not Directory.Exists(CreateProjectFolder & "\Votes") Then
                        Directory.CreateDirectory(CreateProjectFolder & "\Votes")
                    End If
                    If Not Directory.Exists(CreateProjectFolder & "\Images\Background") Then
                        Directory.CreateDirectory(CreateProjectFolder & "\Images\Background")
                    End If
                    If Not Directory.Exists(CreateProjectFolder & "\Images\Sponsor") Then
                        Directory.CreateDirectory(CreateProjectFolder & "\Images\Sponsor")
                    End If
                    If Not Directory.Exists(CreateProjectFolder & "\Images\Player") Then
                        Directory.CreateDirectory(CreateProjectFolder & "\Images\Player")
                    End If
                    If Not Directory.Exists(CreateProjectFolder & "\Images\Logo") Then
                        Directory.CreateDirectory(CreateProjectFolder & "\Images\Logo")
                    End If

                    'Check if database exists and create it if it does not
                    Controller.DatabaseCustomSlides.ValidateAndSetupDB()
                    Controller.DatabaseSchedule.ValidateAndSetupDB()

                    'Update UI
                    TextBoxCurrentProjectFolder.Text = Controller.Preferences.ProjectFolder
                    TextBoxCurrentProjectFolder.ToolTip = Controller.Preferences.ProjectFolder
                    WrapPanelVotes.Visibility = Windows.Visibility.Visible
                    ' The four feature buttons are enabled only for a licence status of 1 or more;
                    ' otherwise they keep whatever state ValidateLicence or ValidateProjectFolder
                    ' last gave them, so demo mode keeps its partial set.
                    If Controller.ValidateLicence(Nothing) >= 1 Then
                        ButtonCreateFixture.IsEnabled = True
                        ButtonManageVoteFiles.IsEnabled = True
                        ButtonModifyVotes.IsEnabled = True
                        ButtonPresentations.IsEnabled = True
                    End If
                    'Update Votes File List
                    UpdateVotesFoundList()

                    Controller.LogEvent("Main2 - ButtonSelectProjectFolder_Click", "Project Folder changed")
                Else
                    Controller.LogEvent("Main - Select Project Folder", "Selected folder '" & FolderBrowserDialogProjectFolder.SelectedPath & "' could not be found")
                    MessageBox.Show("Selected folder '" & FolderBrowserDialogProjectFolder.SelectedPath & "' could not be found", "Error Setting Project Folder")
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("Main - Select Project Folder", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
#End Region

#Region "Startup Methods"
    '***********************************************************************************
    '*************************     STARTUP METHODS      *******************************
    '***********************************************************************************
    Public Sub New()
        ' A failure in InitializeComponent is logged and shown, and construction then carries on
        ' with the lines below.
        Try
            InitializeComponent()
        Catch ex As Exception
            Controller.LogEvent("Main - InitialiseComponent", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
        ' These notices start hidden; ValidateLicence and the update check make them visible later
        ' when needed.
        TextBlockDateTampering.Visibility = Windows.Visibility.Collapsed
        TextBlockExportLicenceFile.Visibility = Windows.Visibility.Collapsed
        BorderUpdateAvailable.Visibility = Windows.Visibility.Collapsed
        'Set overlay shared variables
        ContentControlOverlayContentShared = ContentControlOverlayContent
        BorderOverlayWrapperShared = BorderOverlayWrapper
        BorderOverlayShared = BorderOverlay
    End Sub

    ''' <summary>
    ''' Checks the saved project folder and falls back to Documents\PelveTec when none is saved.
    ''' Votes, Background, Sponsor and Player must already exist for the folder to count as valid.
    ''' Logo and Config are created when missing, and their absence never makes a folder invalid.
    ''' </summary>
    Private Sub ValidateProjectFolder()
        Try
            ' A saved folder is judged as it stands; the Documents fallback below is used only
            ' when no folder has been saved.
            If Not String.IsNullOrEmpty(Controller.Preferences.ProjectFolder) Then
                'Project folder has been selected. Check if it is valid
                If Directory.Exists(Controller.Preferences.ProjectFolder) Then
                    'Main Project Folder Exists
                    Dim ProjectFolderExists As Boolean = True

                    'Check if the required folders for the project folder exist
                    If Not Directory.Exists(Controller.Preferences.ProjectFolderVotes) Then
                        ProjectFolderExists = False
                    End If
                    If Not Directory.Exists(Controller.Preferences.ProjectFolderImagesBackground) Then
                        ProjectFolderExists = False
                    End If
                    If Not Directory.Exists(Controller.Preferences.ProjectFolderImagesSponsor) Then
                        ProjectFolderExists = False
                    End If
                    If Not Directory.Exists(Controller.Preferences.ProjectFolderImagesPlayer) Then
                        ProjectFolderExists = False
                    End If
                    If Not Directory.Exists(Controller.Preferences.ProjectFolderImagesLogo) Then
                        Directory.CreateDirectory(Controller.Preferences.ProjectFolderImagesLogo)
                    End If

                    ' The databases are set up here only when Config had to be created; with an
                    ' existing Config folder this method does not call ValidateAndSetupDB in this
                    ' branch.
                    If Not Directory.Exists(Controller.Preferences.ProjectFolderConfig) Then
                        Directory.CreateDirectory(Controller.Preferences.ProjectFolderConfig)
                        Controller.DatabaseCustomSlides.ValidateAndSetupDB()
                        Controller.DatabaseSchedule.ValidateAndSetupDB()
                    End If

                    ' A valid folder only fills in the text box; button states are left as
                    ' ValidateLicence set them, since Main_Loaded runs that first.
                    If ProjectFolderExists = True Then
                        TextBoxCurrentProjectFolder.Text = Controller.Preferences.ProjectFolder
                        TextBoxCurrentProjectFolder.ToolTip = Controller.Preferences.ProjectFolder
                    Else
                        'Select and create new folder
                        Controller.LogEvent("Main - Initialise", "Project Folder exists but invalid")
                        TextBoxCurrentProjectFolder.Text = "Project Folder not valid. Please select folder again."
                        TextBoxCurrentProjectFolder.ToolTip = "Project Folder not valid. Please select folder again."
                        WrapPanelVotes.Visibility = Windows.Visibility.Hidden
                        ButtonCreateFixture.IsEnabled = False
                        ButtonManageVoteFiles.IsEnabled = False
                        ButtonModifyVotes.IsEnabled = False
                        ButtonPresentations.IsEnabled = False
                    End If
                Else
                    'Main Project folder does not exist
                    Controller.LogEvent("Main - Initialise", "Previous Project Folder not found")
                    TextBoxCurrentProjectFolder.Text = "Previous Project Folder not found. Please select folder again."
                    TextBoxCurrentProjectFolder.ToolTip = "Previous Project Folder not found. Please select folder again."
                    WrapPanelVotes.Visibility = Windows.Visibility.Hidden
                    ButtonCreateFixture.IsEnabled = False
                    ButtonManageVoteFiles.IsEnabled = False
                    ButtonModifyVotes.IsEnabled = False
                    ButtonPresentations.IsEnabled = False
                End If
            Else
                'Check if Documents\PelveTec
                Dim DocumentsFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\PelveTec"
                ' The Documents fallback is adopted only if its required subfolders already exist;
                ' otherwise the user is asked to pick a folder.
                If Directory.Exists(DocumentsFolder) Then
                    'Documents folder exists. Check if required folders for it exist
                    Dim DocumentsFoldersExist As Boolean = True
                    If Not Directory.Exists(DocumentsFolder & "\Votes") Then
                        DocumentsFoldersExist = False
                    End If
                    If Not Directory.Exists(DocumentsFolder & "\Images\Background") Then
                        DocumentsFoldersExist = False
                    End If
                    If Not Directory.Exists(DocumentsFolder & "\Images\Sponsor") Then
                        DocumentsFoldersExist = False
                    End If
                    If Not Directory.Exists(DocumentsFolder & "\Images\Player") Then
                        DocumentsFoldersExist = False
                    End If

                    If Not Directory.Exists(DocumentsFolder & "\Images\Logo") Then
                        Directory.CreateDirectory(DocumentsFolder & "\Images\Logo")
                    End If

                    If Not Directory.Exists(DocumentsFolder & "\Config") Then
                        Directory.CreateDirectory(DocumentsFolder & "\Config")
                    End If


                    ' On success the fallback becomes the saved project folder, so later starts
                    ' take the saved-folder branch above.
                    If DocumentsFoldersExist = True Then
                        'Save preferences first as SetupDB method checks for valid main project folder
                        TextBoxCurrentProjectFolder.Text = DocumentsFolder
                        TextBoxCurrentProjectFolder.ToolTip = DocumentsFolder
                        Controller.Preferences.ProjectFolder = DocumentsFolder
                        Controller.Preferences.SavePreferences()
                        WrapPanelVotes.Visibility = Windows.Visibility.Visible
                    Else
                        'Select and create new folder
                        Controller.LogEvent("Main - Initialise", "No Project Folder selected. Documents folders exists but invalid")
                        TextBoxCurrentProjectFolder.Text = "Project Folder not selected. Please select/create folder."
                        TextBoxCurrentProjectFolder.ToolTip = "Project Folder not selected. Please select/create folder."
                        WrapPanelVotes.Visibility = Windows.Visibility.Hidden
                        ButtonCreateFixture.IsEnabled = False
                        ButtonManageVoteFiles.IsEnabled = False
                        ButtonModifyVotes.IsEnabled = False
                        ButtonPresentations.IsEnabled = False

                    End If
                    ' The databases are set up in this branch whether or not the Documents folder
                    ' was adopted.
                    Controller.DatabaseCustomSlides.ValidateAndSetupDB()
                    Controller.DatabaseSchedule.ValidateAndSetupDB()
                Else
                    'Documents folder does not exist, create folders and save new preferences
                    If Not Directory.Exists(DocumentsFolder & "\Votes") Then
                        Directory.CreateDirectory(DocumentsFolder & "\Votes")
                    End If
                    If Not Directory.Exists(DocumentsFolder & "\Images\Background") Then
                        Directory.CreateDirectory(DocumentsFolder & "\Images\Background")
                    End If
                    If Not Directory.Exists(DocumentsFolder & "\Images\Sponsor") Then
                        Directory.CreateDirectory(DocumentsFolder & "\Images\Sponsor")
                    End If
                    If Not Directory.Exists(DocumentsFolder & "\Images\Player") Then
                        Directory.CreateDirectory(DocumentsFolder & "\Images\Player")
                    End If

                    If Not Directory.Exists(DocumentsFolder & "\Images\Logo") Then
                        Directory.CreateDirectory(DocumentsFolder & "\Images\Logo")
                    End If

                    If Not Directory.Exists(DocumentsFolder & "\Config") Then
                        Directory.CreateDirectory(DocumentsFolder & "\Config")
                    End If

                    TextBoxCurrentProjectFolder.Text = DocumentsFolder
                    TextBoxCurrentProjectFolder.ToolTip = DocumentsFolder
                    ' The preferences are saved before the databases are set up, matching the
                    ' order used in the branch above.
                    Controller.Preferences.ProjectFolder = DocumentsFolder
                    Controller.Preferences.SavePreferences()
                    Controller.DatabaseCustomSlides.ValidateAndSetupDB()
                    Controller.DatabaseSchedule.ValidateAndSetupDB()
                    WrapPanelVotes.Visibility = Windows.Visibility.Visible
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("Main - ValidateProjectFolder", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub



    Private Sub bgwNews_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwNews.DoWork
        ' Runs on the worker thread, waiting 100 ms before asking the Controller for news with the
        ' arguments False and 7.
        Thread.Sleep(100)
        ' Any exception thrown here goes to RunWorkerCompleted's e.Error, which the handler below
        ' does not read, so the list shown is whatever NewsList last held.
        NewsList = Controller.GetNewsMessages(False, 7)
    End Sub

    Private Sub bgwNews_Finished(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwNews.RunWorkerCompleted
        ' Runs on the UI thread, which is why it can build controls from the list the worker left
        ' behind.
        UpdateNewsMessages(NewsList)
    End Sub

    Private Sub UpdateNewsMessages(Messages As List(Of Dictionary(Of String, String)))
        ' Clearing first removes the "Loading..." placeholder that Main_Loaded added before
        ' starting the worker.
        StackPanelNewsBlock.Children.Clear()

        ' Each message dictionary is read by the keys MessageDate, MessageText, LinkAddress,
        ' LinkText and MessageID; a missing key makes Item throw.
        If Messages.Count > 0 Then
            For Each Message In Messages
                Dim xStackPanel As New StackPanel
                Dim xInnerWrapPanel As New WrapPanel
                ' A borderless, transparent TextBox with wrapping, so the message text looks like
                ' a text block.
                Dim xTextBlockMessage As New TextBox
                Dim xTextBlockDate As New TextBlock
                ' A hyperlink is built for every message, but it is only placed in the panel
                ' further down when LinkAddress is not blank.
                Dim xHyperlink As New Documents.Hyperlink
                Dim xTextBlockLink As New TextBlock

                xTextBlockDate.Text = Message.Item("MessageDate")
                xTextBlockMessage.Text = Message.Item("MessageText")
                xInnerWrapPanel.Children.Add(xTextBlockDate)
                ' Only messages with a non-blank LinkAddress get a link line, and only an absolute
                ' address becomes its target. LinkText falls back to "Read More".
                If String.IsNullOrWhiteSpace(Message.Item("LinkAddress")) = False Then
                    Dim LinkUri As Uri = Nothing
                    If Uri.TryCreate(Message.Item("LinkAddress"), UriKind.Absolute, LinkUri) Then xHyperlink.NavigateUri = LinkUri
                    ' The handler is attached whether or not NavigateUri was set, and
                    ' Hyperlink_RequestNavigate ignores links without a usable address.
                    AddHandler xHyperlink.Click, AddressOf Hyperlink_RequestNavigate
                    If String.IsNullOrWhiteSpace(Message.Item("LinkText")) = False Then
                        xHyperlink.Inlines.Add(Message.Item("LinkText"))
                    Else
                        xHyperlink.Inlines.Add("Read More")
                    End If
                End If
                ' A message is marked new when its ID is above the stored ID and the stored ID is
                ' not -1. With a stored 12 and messages 14, 13 and 12, only 14 and 13 are marked;
                ' with a stored -1, none are. Any marked message also recolours the news header.
                If CInt(Message.Item("MessageID")) > Controller.Preferences.PreviousNewsMessageID And Controller.Preferences.PreviousNewsMessageID > -1 Then
                    Dim xTextBlockNewMessage As New TextBlock
                    xTextBlockNewMessage.Text = "*NEW*"
                    xTextBlockNewMessage.Foreground = Brushes.Red
                    xTextBlockNewMessage.Margin = New Thickness(5, 0, 0, 0)
                    xInnerWrapPanel.Children.Add(xTextBlockNewMessage)
                    BorderNewsHeader.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#dd7766"))
                End If
                xStackPanel.Margin = New Thickness(5)
                xTextBlockMessage.Margin = New Thickness(10, 0, 0, 0)
                xTextBlockLink.TextDecorations = TextDecorations.Underline
                xTextBlockDate.FontSize = 16
                xTextBlockMessage.FontSize = 16
                xTextBlockMessage.TextWrapping = TextWrapping.Wrap
                xTextBlockMessage.BorderThickness = New Thickness(0)
                xTextBlockMessage.Background = Brushes.Transparent
                xHyperlink.FontSize = 15

                ' Indented slightly more than the message text; the link line is only added when
                ' the message has a link address.
                xTextBlockLink.Margin = New Thickness(12, 2, 0, 0)
                xStackPanel.Children.Add(xInnerWrapPanel)
                xStackPanel.Children.Add(xTextBlockMessage)
                If String.IsNullOrWhiteSpace(Message.Item("LinkAddress")) = False Then
                    xTextBlockLink.Inlines.Add(xHyperlink)
                    xStackPanel.Children.Add(xTextBlockLink)
                End If
                StackPanelNewsBlock.Children.Add(xStackPanel)
            Next
            ' Stores the first message's ID as the new reference point, so the list is taken as
            ' newest first. After showing 14, 13 and 12, the stored value becomes 14 and the next
            ' run marks only IDs above it. An empty list leaves the stored value alone.
            Controller.Preferences.PreviousNewsMessageID = CInt(Messages.Item(0).Item("MessageID"))
        Else
            Dim xTextBlock As New TextBlock
            xTextBlock.Text = "No messages found."
            xTextBlock.FontSize = 16
            xTextBlock.Margin = New Thickness(5)
            StackPanelNewsBlock.Children.Add(xTextBlock)
        End If
    End Sub

    ''' <summary>
    ''' Attached to each hyperlink's Click event. It opens only absolute http or https addresses
    ''' through Process.Start; other schemes and errors are silently ignored, and the cursor is
    ''' always restored in Finally.
    ''' </summary>
    Private Sub Hyperlink_RequestNavigate(sender As Object, e As RoutedEventArgs)
        Try
            Mouse.OverrideCursor = Cursors.AppStarting
            Dim xLink As Documents.Hyperlink = TryCast(sender, Documents.Hyperlink)
            If xLink IsNot Nothing AndAlso xLink.NavigateUri IsNot Nothing AndAlso xLink.NavigateUri.IsAbsoluteUri AndAlso
               (xLink.NavigateUri.Scheme = Uri.UriSchemeHttp OrElse xLink.NavigateUri.Scheme = Uri.UriSchemeHttps) Then
                Process.Start(xLink.NavigateUri.AbsoluteUri)
            End If
        Catch
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub bgwCheckForUpdates_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwCheckForUpdates.DoWork
        ' Clears the previous run's results before each check, so a failed check cannot reuse an
        ' old version or result.
        CheckForUpdatesLatestVersion = Nothing
        CheckForUpdatesReleaseNotes = Nothing
        CheckForUpdatesImportantInfo = Nothing
        CheckForUpdatesCustomDownloadLink = Nothing
        CheckForUpdatesResult = -1
        ' Automatic checks wait a second before the request; manual checks start at once.
        If Not CheckForUpdatesManuallyRun Then Thread.Sleep(1000)

        ' The outcome reaches the completion handler through CheckForUpdatesResult, which
        ' CheckForUpdatesRequest sets, not through this return value.
        Dim xResult As Integer = CheckForUpdatesRequest()

    End Sub

    Private Sub bgwCheckForUpdates_Finished(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwCheckForUpdates.RunWorkerCompleted
        ' The banner shows for results 0 and 1, so an automatic run that finds the skipped version
        ' still shows it. Only 1 opens the dialog; clicking the banner reruns the check as manual,
        ' which turns a 0 into a 1.
        If CheckForUpdatesResult > -1 Then
            BorderUpdateAvailable.Visibility = Windows.Visibility.Visible
        Else
            BorderUpdateAvailable.Visibility = Windows.Visibility.Collapsed
        End If

        If CheckForUpdatesResult = 1 Then
            ' Non-modal, so the main window stays usable while the update dialog is open.
            Dim UpdateWindow As New DialogCheckForUpdates(CheckForUpdatesLatestVersion, CheckForUpdatesReleaseNotes, CheckForUpdatesImportantInfo, CheckForUpdatesCustomDownloadLink)
            UpdateWindow.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It fetches a small XML document with 5-second connect and read
    ''' timeouts and stores its fields in the shared CheckForUpdates variables.
    ''' </summary>
    Public Function CheckForUpdatesRequest() As Integer
        Try
            Dim req As HttpWebRequest = CType(HttpWebRequest.Create("https://www.appmaker.example/currentVersion.xml"), HttpWebRequest)
            req.Timeout = 5000
            req.ReadWriteTimeout = 5000
            Dim resp As HttpWebResponse = CType(req.GetResponse(), HttpWebResponse)
            Dim readStream As New StreamReader(resp.GetResponseStream())
            Dim xmlDoc As New XmlDocument
            ' With no resolver, loading the response does not fetch any external resources it
            ' refers to.
            xmlDoc.XmlResolver = Nothing
            Using readStream
                xmlDoc.LoadXml(readStream.ReadToEnd)
            End Using
            Dim currentVersion As String = My.Application.Info.Version.ToString
            ' Each node must exist; a missing one returns Nothing, and InnerText then throws,
            ' which ends in the general Catch with a result of -1.
            CheckForUpdatesLatestVersion = xmlDoc.SelectSingleNode("/Versions/CurrentVersion/VersionNumber").InnerText
            CheckForUpdatesReleaseNotes = xmlDoc.SelectSingleNode("/Versions/CurrentVersion/ReleaseNotes").InnerText
            CheckForUpdatesImportantInfo = xmlDoc.SelectSingleNode("/Versions/CurrentVersion/ImportantInfo").InnerText
            CheckForUpdatesCustomDownloadLink = xmlDoc.SelectSingleNode("/Versions/CurrentVersion/CustomDownloadLink").InnerText
            If currentVersion <> CheckForUpdatesLatestVersion And Not String.IsNullOrWhiteSpace(CheckForUpdatesLatestVersion) Then
                'Updates found
                If CheckForUpdatesManuallyRun Or (CheckForUpdatesLatestVersion <> Controller.Preferences.AutoUpdateSkipVersion) Then
                    CheckForUpdatesResult = 1
                Else
                    CheckForUpdatesResult = 0
                End If
            Else
                'No updates found
                If CheckForUpdatesManuallyRun Then
                    MessageBox.Show("No updates found.", "Check For Updates")
                    CheckForUpdatesResult = -1
                End If
            End If
        Catch wex As WebException
            Controller.LogEvent("Check For Updates - Manually Run (WebException)", wex.Message)
            If CheckForUpdatesManuallyRun Then
                MessageBox.Show("Could not check for updates. Please ensure you are connected to the internet.", "Check For Updates")
            End If
            CheckForUpdatesResult = -1
        Catch ex As Exception
            Controller.LogEvent("Check For Updates", ex.Message)
            If CheckForUpdatesManuallyRun Then
                MessageBox.Show("Could not check for updates. Please ensure you are connected to the internet.", "Check For Updates")
            End If
            CheckForUpdatesResult = -1
        End Try
    End Function

    Private Sub Main_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' The licence check runs first and sets button states; the folder check may then
            ' disable them again, so this order decides the final enablement.
            ValidateLicence()
            ValidateProjectFolder()
            UpdateVotesFoundList()
            'Check For Updates
            CheckForUpdatesManuallyRun = False
            bgwCheckForUpdates.RunWorkerAsync()
            'Get News
            Dim xLoadingText As New TextBlock
            xLoadingText.Text = "Loading..."
            StackPanelNewsBlock.Children.Add(xLoadingText)
            bgwNews.RunWorkerAsync()
            'Show Getting Started Tutorial
            If Controller.Preferences.ShowTutorialGettingStarted = True Then
                ShowTutorial("GettingStarted", True)
            End If

            ' Compares the Controller's total backup size against a fixed threshold and only
            ' warns; nothing is deleted.
            If Controller.GetFullBackupSize > 52428800 Then
                MessageBox.Show("Your vote backups folder is unusually large." & Environment.NewLine &
                                "You should open the backup folder (from the File menu) and delete any backup dates you no longer require.", "Warning")
            End If
        Catch ex As Exception
            Controller.LogEvent("Main - MainLoaded", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub ValidateLicence()
        ' The status picks one of three branches below: above 0 is a valid licence, 0 is expired,
        ' and below 0 is demo mode.
        Dim LicenceStatus As Integer = Controller.ValidateLicence(Nothing)
        Dim NewDateCheck As Integer
        Dim PreviousDateCheck As Integer
        Dim PreviousImportDate As String

        Try

            ' Negative when today is earlier than the last recorded opening date, for example last
            ' opened on the 10th and today the 8th.
            NewDateCheck = Date.Compare(Date.Today, CDate(Controller.Preferences.LastOpenedDate))
            PreviousImportDate = CStr(Date.Today)
            ' The ImportDate value is read from the machine-wide SOFTWARE registry key only when
            ' that subkey is present.
            If My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE", Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") Then
                With My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\PelveTec", Microsoft.Win32.RegistryKeyPermissionCheck.ReadSubTree)
                    PreviousImportDate = .GetValue("ImportDate")
                    .Close()
                End With

            End If
            PreviousDateCheck = -1
            If IsDate(PreviousImportDate) Then
                ' Negative when today is earlier than the recorded import date.
                PreviousDateCheck = Date.Compare(Date.Today, CDate(PreviousImportDate))
            End If
            ' A PelveTec key whose ImportDate is missing or not a date leaves PreviousDateCheck at
            ' -1, which shows the tampering notice. When the key itself is absent,
            ' PreviousImportDate stays as today's date, the comparison gives 0, and nothing is
            ' flagged.
            If NewDateCheck < 0 Or PreviousDateCheck < 0 Then
                'Date Tampering detected
                TextBlockDateTampering.Visibility = Windows.Visibility.Visible
            End If
        Catch ex As Exception
            Controller.LogEvent("Main - ValidateLicence - Check Date Tampering", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
            ' Any failure here, such as an unreadable LastOpenedDate, forces the expired-licence
            ' branch below.
            LicenceStatus = 0
        End Try


        If LicenceStatus > 0 Then
            'Licence is valid
            Controller.SetDemoMode(False)
            TextBlockDemoModeDesc.Visibility = Windows.Visibility.Collapsed
            If Me.Title.IndexOf(" - Demonstration Mode") <> 0 Then
                Me.Title = Me.Title.Replace(" - Demonstration Mode", "")
            End If
            TextBlockLicenceExpiry.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
            TextBlockLicenceName.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
            TextBlockLicenceHeader.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
            TextBlockLicencedToHeader.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
            TextBlockLicenceExpiryHeader.Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
            TextBlockLicenceName.FontWeight = FontWeights.Normal
            TextBlockLicenceExpiry.FontWeight = FontWeights.Normal
            TextBlockLicencedToHeader.FontWeight = FontWeights.Normal
            TextBlockLicenceExpiryHeader.FontWeight = FontWeights.Normal
            ' The tampering notice shown above is hidden again for a valid licence, so it stays
            ' visible only when the licence is expired or absent.
            TextBlockDateTampering.Visibility = Windows.Visibility.Collapsed
            TextBlockExportLicenceFile.Visibility = Windows.Visibility.Visible
            HyperlinkRunRenewLicence.Text = "Renew Licence"
            Dim LicenceDetails As Dictionary(Of String, String) = Controller.GetLicenceDetails(Nothing)
            'Trying to get long licence name to fit into top tray area. If licence name contains a | character. Split string into each line and add each line to a new TextBlock Control
            TextBlockLicenceName.Text = ""
            TextBlockLicenceName.ToolTip = ""
            ' A name such as "Club A|Division 2" splits into two parts, shown as "Club A" and
            ' "Division 2" on separate lines, in both the text and the tooltip.
            Dim xLicenceName() As String = LicenceDetails.Item("Name").Split("|"c)
            If xLicenceName.Count > 1 Then
                For inLicence As Integer = 0 To xLicenceName.Count - 1
                    If inLicence > 0 Then
                        TextBlockLicenceName.Text = TextBlockLicenceName.Text & Environment.NewLine
                        TextBlockLicenceName.ToolTip = TextBlockLicenceName.ToolTip & Environment.NewLine
                    End If
                    TextBlockLicenceName.Text = TextBlockLicenceName.Text & xLicenceName(inLicence)
                    TextBlockLicenceName.ToolTip = TextBlockLicenceName.ToolTip & xLicenceName(inLicence)
                Next
            Else
                TextBlockLicenceName.Text = LicenceDetails.Item("Name")
                TextBlockLicenceName.ToolTip = LicenceDetails.Item("Name")
            End If
            TextBlockLicenceExpiry.Text = LicenceDetails.Item("Expiry")
            ' Days left is DateDiff in days from now to the expiry date, plus 1. A result of 5
            ' takes the first branch, 20 the second, and 45 neither; results of zero or below also
            ' take the first branch.
            If DateDiff(DateInterval.Day, Now, Date.Parse(LicenceDetails.Item("Expiry"))) + 1 <= 7 Then
                'Less than 7 days remaining
                TextBlockLicenceExpiry.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                TextBlockLicenceExpiry.FontWeight = FontWeights.Bold
                MessageBox.Show("Your licence will expire in " & DateDiff(DateInterval.Day, Now, Date.Parse(LicenceDetails.Item("Expiry"))) + 1 &
                 " day/s. Once expired you will not be able to use the program until you renew your licence." & Environment.NewLine &
                 "You can renew your licence by pressing the 'Renew Licence' button in the bottom left.", "Licence Expiring Soon")
            ElseIf DateDiff(DateInterval.Day, Now, Date.Parse(LicenceDetails.Item("Expiry"))) + 1 <= 30 Then
                'Less than 30 days remaining
                TextBlockLicenceExpiry.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
            End If
            ButtonCreateFixture.IsEnabled = True
            ButtonManageVoteFiles.IsEnabled = True
            ButtonModifyVotes.IsEnabled = True
            ButtonPresentations.IsEnabled = True
            ' Only a valid licence records the opening details, so the tampering check compares
            ' against the last start with a valid licence.
            Controller.Preferences.UpdateLastOpenedDetails()
        ElseIf LicenceStatus = 0 Then
            'Expired licence
            TextBlockDemoModeDesc.Visibility = Windows.Visibility.Collapsed
            HyperlinkRunRenewLicence.Text = "Renew Licence"
            Controller.LogEvent("Main - Validate Licence", "Saved Licence Expired")
            Dim LicenceDetails As Dictionary(Of String, String) = Controller.GetLicenceDetails(Nothing)
            TextBlockLicenceName.Text = LicenceDetails.Item("Name")
            TextBlockLicenceName.ToolTip = LicenceDetails.Item("Name")
            TextBlockLicenceExpiry.Text = LicenceDetails.Item("Expiry")
            TextBlockLicenceExpiry.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
            TextBlockLicenceName.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
            TextBlockLicenceHeader.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
            TextBlockLicencedToHeader.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
            TextBlockLicenceExpiryHeader.Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
            TextBlockLicenceName.FontWeight = FontWeights.Bold
            TextBlockLicenceExpiry.FontWeight = FontWeights.Bold
            TextBlockLicencedToHeader.FontWeight = FontWeights.Bold
            TextBlockLicenceExpiryHeader.FontWeight = FontWeights.Bold
            ButtonCreateFixture.IsEnabled = False
            ButtonManageVoteFiles.IsEnabled = False
            ButtonModifyVotes.IsEnabled = False
            ButtonPresentations.IsEnabled = False
            MessageBox.Show("Your licence has expired and is now disabled. You can renew your licence by pressing the 'Renew Licence' button in the bottom left.", "Licence Expired", MessageBoxButton.OK)
        ElseIf LicenceStatus < 0 Then
            'Invalid licence/no licence. Show Demo Mode
            Controller.LogEvent("Main - Validate Licence", "Saved Licence Invalid Or Not Imported. Entering Demo Mode")
            ' Demo mode enables Modify Votes and Presentations but not Create Fixture or Manage
            ' Vote Files.
            Controller.SetDemoMode(True)
            TextBlockDemoModeDesc.Visibility = Windows.Visibility.Visible
            TextBlockLicenceName.Text = "Unlicenced - Demo Mode"
            TextBlockLicenceExpiry.Text = ""
            Me.Title = Me.Title & " - Demonstration Mode"
            ' HyperlinkRenewLicence_Click compares against this exact text to pick the purchase
            ' address over the renewal one.
            HyperlinkRunRenewLicence.Text = "Get Licence"
            ButtonCreateFixture.IsEnabled = False
            ButtonManageVoteFiles.IsEnabled = False
            ButtonModifyVotes.IsEnabled = True
            ButtonPresentations.IsEnabled = True
        End If
    End Sub

    Private Sub UpdateVotesFoundList()
        Try
            TextBlockVotesFound.Text = ""
            Dim VoteFilesFound As String = ""
            Dim xListFiles As List(Of String) = Controller.VoteFileList
            ' Builds a comma-separated list and then trims the trailing ", ". For example "A" and
            ' "B" become "A, B, " and then "A, B". An empty list shows "None".
            If xListFiles.Count > 0 Then
                For Each xFile In xListFiles
                    VoteFilesFound = VoteFilesFound & xFile & ", "
                Next
                VoteFilesFound = VoteFilesFound.Substring(0, VoteFilesFound.Count - 2)
            Else
                VoteFilesFound = "None"
            End If
            TextBlockVotesFound.Text = VoteFilesFound
            TextBlockVotesFound.ToolTip = VoteFilesFound
        Catch ex As Exception
            Controller.LogEvent("Main - UpdateVotesFoundList", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
#End Region

#Region "Sidebar Items"
    '***********************************************************************************
    '*************************     SIDEBAR ITEM METHODS      *******************************
    '***********************************************************************************
    Private Sub HyperlinkImportLicenceFile_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemFileImportLicence.Click, HyperlinkImportLicenceFile.Click
        Dim ImportLicencePath As String = ""
        ' The relative path is resolved against the current working directory and is tried before
        ' the two Program Files locations.
        If File.Exists("ImportLicence.exe") Then
            ImportLicencePath = "ImportLicence.exe"
        ElseIf File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\PelveTec\ImportLicence.exe") Then
            'Windows x86 (32 bit) default location
            ImportLicencePath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\PelveTec\ImportLicence.exe"
        ElseIf File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\PelveTec\ImportLicence.exe") Then
            'Windows x64 (64 bit) default location
            ImportLicencePath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\PelveTec\ImportLicence.exe"
        End If
        If String.IsNullOrEmpty(ImportLicencePath) = False Then
            Try
                ButtonHome_Click(New Object, New RoutedEventArgs) 'Back Home to prevent EndActivity crash
                Dim licenceDetails As New ProcessStartInfo
                licenceDetails.FileName = ImportLicencePath
                Dim licenceProc As New Process
                licenceProc.StartInfo = licenceDetails
                licenceProc.Start()
                ' Blocks the UI thread until the importer closes, so the licence state is reread
                ' only after any import has finished.
                licenceProc.WaitForExit()
                ' The opening details are reloaded before ValidateLicence, so its date check uses
                ' the values the importer may have changed.
                Controller.Preferences.ReloadLastOpenedDetails()
                ValidateLicence()
                UpdateVotesFoundList()
                ' A new licence can change what the views allow, so all cached views are dropped
                ' and rebuilt on their next visit.
                ModifyVotesContent = Nothing
                PresentationMainContent = Nothing
                ManageVoteFilesContent = Nothing
                VotesInitialised = False
                PresentationMainInitialised = False
                ManageVoteFilesInitialised = False
            Catch ex As Exception
                Controller.LogEvent("Main - Import Licence", "Licence Importer could not be opened")
                MessageBox.Show("Licence Importer could not be opened. If prompted, allow the application to open")
            End Try
        Else
            Controller.LogEvent("Main - Import Licence", "Licence Importer not found")
            MessageBox.Show("Licence Importer could not be found. Re-installing the application may fix this error.")
        End If


    End Sub

    Private Sub HyperlinkRenewLicence_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkRenewLicence.Click
        Try
            Mouse.OverrideCursor = Cursors.AppStarting
            Dim renewLicenceLink As String = ""
            ' The link text set by ValidateLicence decides the address: demo mode goes to the
            ' purchase page, and any other state goes to the renewal page with the licence name
            ' escaped as a query value.
            If HyperlinkRunRenewLicence.Text = "Get Licence" Then
                renewLicenceLink = "http://www.appmaker.example/purchase/?utm_source=application&utm_medium=renewbutton&utm_campaign=purchase"
            Else
                ' If() replaces a Nothing name with an empty string before escaping.
                renewLicenceLink = "http://www.appmaker.example/renew/?c=" & Uri.EscapeDataString(If(Controller.GetLicenceDetails(Nothing).Item("Name"), "")) & "&utm_source=application&utm_medium=renewbutton&utm_campaign=renew"
            End If
            ' Process.Start with an address opens it through the shell; any failure is swallowed,
            ' and Finally restores the cursor.
            Process.Start(renewLicenceLink) 'Url to open
        Catch
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

#End Region

#Region "File Menu"
    Private Sub Main_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        ' Other windows, such as the presentation window that PresentationMainCC keeps, would keep the
        ' program running.
        Application.Current.Shutdown()
    End Sub

    Private Sub MenuItemFileOpenProjectFolder_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemFileOpenProjectFolder.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            ' Passing a folder path to Process.Start opens it through the shell.
            Process.Start(Controller.Preferences.ProjectFolder)
        Else
            Controller.LogEvent("Main - Open Project Folder", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If

    End Sub

    Private Sub MenuItemFileOpenBackupsFolder_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemFileOpenBackupsFolder.Click
        ' The backups folder lives under the user's application data folder; its absence is
        ' reported as having no backups.
        If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups") Then
            Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups")
        Else
            Controller.LogEvent("Main - Open Backups Folder", "Backups Folder does not exist")
            MessageBox.Show("You do not have any backups", "Warning")
        End If
    End Sub

#End Region

#Region "Help Menu"
    Private Sub MenuItemHelpDebugLog_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemHelpDebugLog.Click
        ' The check is for the log file, but the folder holding it is what gets opened.
        If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\debug.log") Then
            Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\")
        Else
            Controller.LogEvent("Main - Debug Log", "Debug Log does not exist")
            MessageBox.Show("Debug Log does not exist", "Warning")
        End If
    End Sub

    Private Sub HyperlinkDateTampering_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkDateTampering.Click
        MessageBox.Show("PelveTec has detected possible date tampering to its licence. Please import your licence again." & Environment.NewLine &
                        "If you believe this occured in error please contact us at support@appmaker.example", "Date Tampering Detected")
    End Sub

    Private Sub ButtonCreateFixture_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCreateFixture.Click
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            ' Same reason as in the licence import: return home before opening the modal window.
            ButtonHome_Click(New Object, New RoutedEventArgs) 'Back Home to prevent EndActivity crash
            Dim FixtureFormWindow As New CreateVotesFile
            FixtureFormWindow.ShowDialog()
            ' Runs after the modal window closes, so a newly created votes file appears in the
            ' start page list.
            UpdateVotesFoundList()
        Else
            Controller.LogEvent("Main - Create Fixture", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    ''' <summary>
    ''' Handles both the menu item and a click on the update banner.
    ''' </summary>
    Private Sub MenuItemHelpCheckForUpdates_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemHelpCheckForUpdates.Click, BorderUpdateAvailable.MouseLeftButtonUp
        ' RunWorkerAsync throws while the worker is busy, so a click during a running check is
        ' ignored and that check keeps its automatic settings.
        If bgwCheckForUpdates.IsBusy Then Return
        ' A manual run shows its outcome in message boxes and offers the skipped version too.
        CheckForUpdatesManuallyRun = True
        bgwCheckForUpdates.RunWorkerAsync()
    End Sub

    Private Sub MenuItemHelpVisitWebsite_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemHelpVisitWebsite.Click
        Try
            Mouse.OverrideCursor = Cursors.AppStarting
            Process.Start("http://www.appmaker.example?utm_source=application&utm_medium=helpmenu&utm_campaign=visitwebsite")
        Catch
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub MenuItemFileBackupVotes_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemFileBackupVotes.Click
        ' BackupVotes(False) is read as 1 for success, 0 for an incomplete backup and -1 for
        ' failure; any other value shows nothing.
        Dim BackupResult As Integer = Controller.BackupVotes(False)
        If BackupResult = 1 Then
            MessageBox.Show("Backup Successful")
        ElseIf BackupResult = 0 Then
            Controller.LogEvent("ModifyVotes - Manual Backup", "Backup ran successfully but was not complete")
            MessageBox.Show("Backup ran successfully but was not complete")
        ElseIf BackupResult = -1 Then
            Controller.LogEvent("ModifyVotes - Manual Backup", "Backup Failed")
            MessageBox.Show("Backup Failed", "Error")
        End If
    End Sub

    Private Sub HyperlinkExportLicenceFile_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkExportLicenceFile.Click
        Try
            Dim LicenceExporter As New Microsoft.Win32.SaveFileDialog
            ' Offers both licence extensions, with .svclicence added when the user types no
            ' extension.
            LicenceExporter.Filter = "Licence Files|*.licence;*.svclicence"
            LicenceExporter.AddExtension = True
            LicenceExporter.DefaultExt = ".svclicence"
            ' Suggests the licence name as the file name and writes the licence Serial as the
            ' file's only text.
            LicenceExporter.FileName = Controller.GetLicenceDetails(Nothing).Item("Name")
            Dim ExporterResult As Boolean? = LicenceExporter.ShowDialog
            If ExporterResult = True Then
                ' The file is written only if the chosen directory still exists; otherwise the
                ' export ends silently.
                If Directory.Exists(Path.GetDirectoryName(LicenceExporter.FileName)) Then
                    File.WriteAllText(LicenceExporter.FileName, Controller.GetLicenceDetails(Nothing).Item("Serial"))
                End If

            End If
        Catch ex As Exception
            Controller.LogEvent("Main - ExportLicence", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub
#End Region


#Region "Overlay"
    ''' <summary>
    ''' The Shared overlay fields start as placeholder objects; the constructor replaces the last
    ''' three with this window's real controls.
    ''' </summary>
    Private Shared TutorialContent As New Tutorial(Nothing, False)
    Private Shared ContentControlOverlayContentShared As New ContentControl
    Private Shared BorderOverlayWrapperShared As New Border
    Private Shared BorderOverlayShared As New Border
    ''' <summary>
    ''' Shared so other classes can open the tutorial without a reference to this window. It starts
    ''' a 500 ms fade of the overlay from opacity 0 to 1, replaces the tutorial content and shows
    ''' both overlay borders.
    ''' </summary>
    Public Shared Sub ShowTutorial(TutorialSectionName As String, ShowAlwaysShowButton As Boolean)
        AnimateControl(BorderOverlayShared, UIElement.OpacityProperty, 500, 0, 1)
        ' TutorialContent keeps the latest tutorial even after the overlay closes, which lets the
        ' pop-out handler read its current section.
        TutorialContent = New Tutorial(TutorialSectionName, ShowAlwaysShowButton)
        ContentControlOverlayContentShared.Content = TutorialContent
        BorderOverlayWrapperShared.Visibility = Windows.Visibility.Visible
        BorderOverlayShared.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Uses the instance controls, which are the same objects the Shared fields point at after the
    ''' constructor ran.
    ''' </summary>
    Private Sub CloseTutorial()
        BorderOverlayWrapper.Visibility = Windows.Visibility.Collapsed
        BorderOverlay.Visibility = Windows.Visibility.Collapsed
        ContentControlOverlayContent.Content = Nothing
    End Sub

    ''' <summary>
    ''' A mouse press on the wrapper border behind the tutorial closes it, as does a click on the
    ''' close image.
    ''' </summary>
    Private Sub ButtonCloseOverlay_Click(sender As Object, e As RoutedEventArgs) Handles BorderOverlayWrapper.MouseDown, ImageCloseOverlay.MouseLeftButtonUp
        CloseTutorial()
    End Sub

    Private Sub MenuItemHelpTutorial_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemHelpTutorial.Click
        ShowTutorial(Nothing, False)
    End Sub

    Private Sub ButtonPopOutOverlay_Click(sender As Object, e As RoutedEventArgs) Handles ImagePopOutOverlay.MouseLeftButtonUp
        ' The section name is read before CloseTutorial runs, so the window opens at the page the
        ' overlay was showing.
        Dim popoutOverlay As New TutorialWindow(TutorialContent.GetCurrentTutorialSectionName)
        popoutOverlay.Show()
        CloseTutorial()
    End Sub

    ''' <summary>
    ''' Animates any double dependency property from FromValue to ToValue over the given
    ''' milliseconds. ControltoAnimate is typed Object, so BeginAnimation is bound at run time and
    ''' the object must provide it, as a UIElement does.
    ''' </summary>
    Public Shared Sub AnimateControl(ControltoAnimate As Object, ControlProperty As DependencyProperty, Milliseconds As Integer, FromValue As Integer, ToValue As Integer)
        Dim AnimationIn As New System.Windows.Media.Animation.DoubleAnimation()
        AnimationIn.From = FromValue
        AnimationIn.To = ToValue
        AnimationIn.Duration = New Duration(TimeSpan.FromMilliseconds(Milliseconds))

        ControltoAnimate.BeginAnimation(ControlProperty, AnimationIn)
    End Sub

#End Region

    Private Sub ImageSidebarLogo_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles ImageSidebarLogo.MouseDown
    End Sub

    Private Sub MenuItemHelpSendDataToSupport_Click(sender As Object, e As RoutedEventArgs) Handles MenuItemHelpSendDataToSupport.Click
        ' Modal, so the main window waits until the support window closes.
        Dim sendDataWindow As New SendDataToSupport
        sendDataWindow.ShowDialog()
    End Sub

End Class
