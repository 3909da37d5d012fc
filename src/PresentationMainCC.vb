' Runs the presentation launcher panel, where the user picks one of three sources: a vote file, a
' custom slide group or a saved schedule. The start button turns that choice into a VoteCount
' window with per-item image lists. Choosing a vote file validates it, sets the start button and
' feeds the images view. The slide group and schedule lists are filled by shared methods through
' shared ComboBox references that the constructor assigns, so those methods need an instance built
' first. Changed preferences are saved before a start, on a tab switch and on unload, and a second
' screen gets a timed notice offering to move the window back.
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Public Class PresentationMainCC
    ''' <summary>
    ''' Holds the votes of the currently selected vote file; selection, start and mode switches all
    ''' clear or reload this one object.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' Shared, so every instance of this panel and the shared list methods use the same controller
    ''' for preferences, databases and logging.
    ''' </summary>
    Private Shared Controller As New Controller
    ''' <summary>
    ''' Only "Votes", "Slide Group" and "Schedule" are assigned here, and the start button branches
    ''' on exactly those strings; any other value would make a start do nothing.
    ''' </summary>
    Dim CurrentPresentationTypeSelected As String = "Votes"
    Dim CurrentTutorialSecion As String = ""
    Dim PresentationImagesContent As New PresentationImages
    Public PreferencesDialogContent As New PreferencesDialog
    Dim CustomSlideSettingsContent As New CustomSlidesSettings2
    Dim ScheduleSettingsContent As New ScheduleSettings
    ''' <summary>
    ''' Starts as a VoteCount over an empty list so the field is never Nothing; each successful
    ''' start replaces it with a new window.
    ''' </summary>
    Dim Presentation As New VoteCount(New List(Of Dictionary(Of String, String)))
    Dim TimerSecondScreenMessage As New DispatcherTimer
    Dim TutorialContent As New Tutorial(Nothing, False)
    ''' <summary>
    ''' Set by the constructor so the shared update methods, which have no instance, can reach this
    ''' panel's combo boxes; with more than one instance the last one constructed wins.
    ''' </summary>
    Public Shared ComboBoxCustomSlideGroupListShared As ComboBox
    Public Shared ComboBoxScheduleListShared As ComboBox

    Public Sub New()
        ' This call is required by the designer.
        Try
            InitializeComponent()
        Catch ex As Exception
            ' A failure here is logged and shown, and the constructor then carries on with the
            ' lines below.
            Controller.LogEvent("PresentationMain - InitialiseComponent", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try

        ' Add any initialization after the InitializeComponent() call.
        ComboBoxCustomSlideGroupListShared = ComboBoxCustomSlideGroupList
        ' Both shared references must be assigned before the shared update calls further down,
        ' which read them.
        ComboBoxScheduleListShared = ComboBoxScheduleList
        ' Each settings view is created with the panel and hosted in its own content control.
        ContentControlPreferences.Content = PreferencesDialogContent
        ContentControlImages.Content = PresentationImagesContent
        ContentControlCustomSlides.Content = CustomSlideSettingsContent
        ContentControlSchedule.Content = ScheduleSettingsContent
        Votes.ClearVotes()
        ' A fresh panel starts in Votes mode, so the start round defaults to 1 and only the Votes
        ' link is bold.
        TextBoxStartRound.Text = 1
        TextBlockVoteFileInvalid.Visibility = Windows.Visibility.Hidden
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Hidden
        ComboBoxScheduleList.Visibility = Windows.Visibility.Hidden
        TextBlockSecondScreenMessage.Visibility = Windows.Visibility.Hidden
        HyperlinkSelectPresentationVotes.FontWeight = FontWeights.Bold
        ' Without an existing project folder no list is filled and the user is asked to pick the
        ' folder again.
        If IO.Directory.Exists(Controller.Preferences.ProjectFolder) Then
            Try
                UpdateCustomSlideGroupList()
                UpdateScheduleList()
                ' The vote file list is filled here and again every time the Loaded handler runs.
                UpdatePresentationList()
            Catch ex As Exception
                Controller.LogEvent("PresentationMain - Initialise. Loading Presentation Lists", ex)
                ' Clearing the vote list on failure leaves nothing selected, so a start then
                ' reports that no presentation is selected.
                ComboBoxVoteFileList.Items.Clear()
                MessageBox.Show(ex.Message, "Error Loading Votes Files")
            End Try
        Else
            Controller.LogEvent("PresentationMain - Initialise", "Invalid Project Folder")
            MessageBox.Show("Project Folder could not be found or is invalid. Please re-select Project Folder.", "Error")
        End If
    End Sub

    Public Sub UpdatePresentationList()
        'Loads all vote files in the project folder that are named "y2013.m08.csv"
        Try
            ' Votes are cleared first so a stale file's votes do not outlive a reload, even when
            ' the folder check below fails.
            Votes.ClearVotes()
            If IO.Directory.Exists(Controller.Preferences().ProjectFolder()) Then
                ComboBoxVoteFileList.Items.Clear()
                Dim VoteFileList As List(Of String) = Controller.VoteFileList
                If VoteFileList.Count > 0 Then
                    For Each j As String In VoteFileList
                        Dim Item As New ComboBoxItem()
                        Item.Content = j
                        ComboBoxVoteFileList.Items.Add(Item)
                    Next
                    ' Selecting the first entry raises SelectionChanged, which validates that
                    ' file, sets the title and enables or disables the start button; an empty list
                    ' leaves nothing selected.
                    ComboBoxVoteFileList.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - UpdatePresentationList", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so it can be called without an instance, but it works on the combo box the
    ''' constructor stored; calling it before any panel is built would find no combo box.
    ''' </summary>
    Shared Sub UpdateCustomSlideGroupList()
        Try
            If IO.Directory.Exists(Controller.Preferences().ProjectFolder()) Then
                ComboBoxCustomSlideGroupListShared.Items.Clear()
                ' Group names come from the custom slides database in the order it returns them;
                ' each becomes one ComboBoxItem whose Content is the name later read back as the
                ' selection.
                Dim GroupnameList As List(Of String) = Controller.DatabaseCustomSlides.GetCustomSlideGroups
                If GroupnameList.Count > 0 Then
                    For Each j As String In GroupnameList
                        Dim Item As New ComboBoxItem()
                        Item.Content = j
                        ComboBoxCustomSlideGroupListShared.Items.Add(Item)
                    Next
                    ' The first group is selected by default, which also raises that combo box's
                    ' SelectionChanged handler.
                    ComboBoxCustomSlideGroupListShared.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - UpdateCustomSlideGroupList", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the slide group method, filling the shared schedule combo box from the schedule
    ''' database.
    ''' </summary>
    Shared Sub UpdateScheduleList()
        Try
            If IO.Directory.Exists(Controller.Preferences().ProjectFolder()) Then
                ComboBoxScheduleListShared.Items.Clear()
                Dim ScheduleNameList As List(Of String) = Controller.DatabaseSchedule.GetScheduleNames
                If ScheduleNameList.Count > 0 Then
                    For Each j As String In ScheduleNameList
                        Dim Item As New ComboBoxItem()
                        Item.Content = j
                        ComboBoxScheduleListShared.Items.Add(Item)
                    Next
                    ComboBoxScheduleListShared.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - UpdateSCheduleList", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a VoteCount from the current mode's selection and shows it; every failure inside,
    ''' including a missing dictionary key or a bad round number, ends in the catch below with a log
    ''' entry and a message.
    ''' </summary>
    Private Sub ButtonStartPresentation_Click(sender As Object, e As System.EventArgs) Handles ButtonStartPresentation.Click
        Try
            ' Pending preference edits are saved first so the new presentation reads the latest
            ' values.
            CheckIfPreferencesChanged()
            Dim ShowPresentation As Boolean = False
            If CurrentPresentationTypeSelected = "Votes" Then
                If ComboBoxVoteFileList.SelectedIndex >= 0 Then
                    'Check if votes from the selected division have been entered
                    Dim VotesValidAndEntered As Boolean = False
                    ' In demo mode no vote file is checked at all and the start goes ahead.
                    If Controller.IsDemoMode = False Then
                        If String.IsNullOrWhiteSpace(Votes.VoteFile()) Then
                            Controller.LogEvent("PresentationMain - Begin Presentation", "No Votes Selected")
                            MessageBox.Show("Vote file not selected.")
                        Else
                            ' The file was already validated when it was selected, but it is read
                            ' and validated again here so the presentation uses the file as it is
                            ' at start time.
                            If Votes.ValidateAndGetVotes("") Then
                                VotesValidAndEntered = True
                            End If
                        End If
                    Else
                        VotesValidAndEntered = True
                    End If

                    If VotesValidAndEntered Then
                        'If no starting round number has been specified then set the round number to 1
                        Dim StartRound As Integer = 1
                        ' Non-numeric text keeps the default of 1. Numeric text is converted to
                        ' Integer with rounding, so "2.5" gives 2 and "3.5" gives 4, and a value
                        ' beyond the Integer range throws into the outer catch.
                        If IsNumeric(TextBoxStartRound.Text) Then
                            StartRound = TextBoxStartRound.Text
                        End If

                        ' Votes mode has one presentation item, so each image type becomes a list
                        ' holding one list, taken from the images view, matching that single item.
                        Dim TempBackgroundImagesList1 As New List(Of List(Of String))
                        Dim TempSponsorImagesList1 As New List(Of List(Of String))
                        Dim TempPlayerImagesList1 As New List(Of List(Of String))
                        Dim TempLogoImagesList1 As New List(Of List(Of String))

                        TempBackgroundImagesList1.Add(PresentationImagesContent.TempBackgroundImagesList)
                        TempSponsorImagesList1.Add(PresentationImagesContent.TempSponsorImagesList)
                        TempPlayerImagesList1.Add(PresentationImagesContent.TempPlayerImagesList)
                        TempLogoImagesList1.Add(PresentationImagesContent.TempLogoImagesList)

                        'Create new presentation object and set its images
                        Dim PresentationDictList As List(Of Dictionary(Of String, String)) = Controller.DatabaseSchedule.ManuallyCreateScheduleItemDict("VoteFile", TextBoxPresentationTitle.Text, TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content, Nothing, Nothing, Nothing, Nothing, StartRound, Nothing, 0, True)
                        Presentation = New VoteCount(PresentationDictList)
                        Presentation.BackgroundImageLocationListProperty = TempBackgroundImagesList1
                        Presentation.SponsorImageLocationListProperty = TempSponsorImagesList1
                        Presentation.PlayerImageLocationListProperty = TempPlayerImagesList1
                        Presentation.LogoImageLocationListProperty = TempLogoImagesList1
                        ' The image lists are set after construction and before the window is
                        ' shown below.
                        ShowPresentation = True
                    Else
                        Controller.LogEvent("PresentationMain - Begin Presentation", "Votes not valid")
                        ' The invalid notice stays visible until a later selection validates.
                        TextBlockVoteFileInvalid.Visibility = Windows.Visibility.Visible
                        ' Only a later vote file selection that validates, or a switch to a slide
                        ' group or schedule, sets the button enabled again.
                        ButtonStartPresentation.IsEnabled = False
                    End If
                Else
                    MessageBox.Show("No Presentation Selected.", "Message")
                End If
            ElseIf CurrentPresentationTypeSelected = "Slide Group" Then
                If ComboBoxCustomSlideGroupList.SelectedIndex >= 0 Then
                    'Create new presentation object and set its images
                    Votes.ClearVotes()
                    ' Slide groups always start at round 1 and get no image lists here, unlike the
                    ' other two modes.
                    Dim PresentationDictList As List(Of Dictionary(Of String, String)) = Controller.DatabaseSchedule.ManuallyCreateScheduleItemDict("CustomSlideGroup", TextBoxPresentationTitle.Text, Nothing, TryCast(ComboBoxCustomSlideGroupList.SelectedValue, ComboBoxItem).Content, Nothing, Nothing, Nothing, 1, Nothing, 0, True)
                    Presentation = New VoteCount(PresentationDictList)
                    ShowPresentation = True
                Else
                    MessageBox.Show("No Presentation Selected.", "Message")
                End If
            ElseIf CurrentPresentationTypeSelected = "Schedule" Then
                If ComboBoxScheduleList.SelectedIndex >= 0 Then
                    Dim tempBackgroundImageLocationList As New List(Of List(Of String))
                    Dim tempSponsorImageLocationList As New List(Of List(Of String))
                    Dim tempPlayerImageLocationList As New List(Of List(Of String))
                    Dim tempLogoImageLocationList As New List(Of List(Of String))
                    ' Votes are cleared because schedule items carry their own sources.
                    Votes.ClearVotes()

                    'Get PresentationDictList from schedule
                    Dim ScheduleItemDictList As List(Of Dictionary(Of String, String)) = Controller.DatabaseSchedule.GetScheduleItemsByScheduleName(TryCast(ComboBoxScheduleList.SelectedValue, ComboBoxItem).Content, True)

                    Dim ImageGroupName As String = ""
                    ' Each schedule item adds exactly one entry to each of the four image location
                    ' lists, keeping them index-aligned with ScheduleItemDictList, which VoteCount
                    ' receives alongside them.
                    If ScheduleItemDictList.Count > 0 Then
                        For Each ScheduleItemDict In ScheduleItemDictList
                            'Create Background, Sponsor & Player image Lists
                            Dim TempBackgroundImagesList As New List(Of String)
                            ' "*None" adds an empty list for this item. A blank name, "Default" or
                            ' a group with no existing folder falls back to the root background
                            ' folder. For example, a group name "Finals" whose folder exists reads
                            ' files from ProjectFolderImagesBackground joined to "Finals" by plain
                            ' string concatenation, with no separator added.
                            If Not ScheduleItemDict("ImageGroupBackground") = "*None" Then
                                If Not String.IsNullOrWhiteSpace(ScheduleItemDict("ImageGroupBackground")) And Not ScheduleItemDict("ImageGroupBackground") = "Default" And IO.Directory.Exists(Controller.Preferences.ProjectFolderImagesBackground & ScheduleItemDict("ImageGroupBackground")) Then
                                    ImageGroupName = ScheduleItemDict("ImageGroupBackground")
                                Else
                                    ImageGroupName = ""
                                End If
                                ' Files are gathered one extension at a time, so all .jpg files
                                ' come before .jpeg, then .gif, .png and .bmp, in the order
                                ' GetFiles returns each set.
                                TempBackgroundImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesBackground & ImageGroupName, "*.jpg").ToList)
                                TempBackgroundImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesBackground & ImageGroupName, "*.jpeg").ToList)
                                TempBackgroundImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesBackground & ImageGroupName, "*.gif").ToList)
                                TempBackgroundImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesBackground & ImageGroupName, "*.png").ToList)
                                TempBackgroundImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesBackground & ImageGroupName, "*.bmp").ToList)
                            End If
                            tempBackgroundImageLocationList.Add(TempBackgroundImagesList)

                            Dim TempPlayerImagesList As New List(Of String)
                            ' Same rule as for backgrounds, applied to the sponsor folder; the
                            ' files gathered here go into the sponsor location list.
                            If Not ScheduleItemDict("ImageGroupSponsor") = "*None" Then
                                If Not String.IsNullOrWhiteSpace(ScheduleItemDict("ImageGroupSponsor")) And Not ScheduleItemDict("ImageGroupSponsor") = "Default" And IO.Directory.Exists(Controller.Preferences.ProjectFolderImagesSponsor & ScheduleItemDict("ImageGroupSponsor")) Then
                                    ImageGroupName = ScheduleItemDict("ImageGroupSponsor")
                                Else
                                    ImageGroupName = ""
                                End If
                                TempPlayerImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesSponsor & ImageGroupName, "*.jpg").ToList)
                                TempPlayerImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesSponsor & ImageGroupName, "*.jpeg").ToList)
                                TempPlayerImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesSponsor & ImageGroupName, "*.gif").ToList)
                                TempPlayerImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesSponsor & ImageGroupName, "*.png").ToList)
                                TempPlayerImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesSponsor & ImageGroupName, "*.bmp").ToList)
                            End If
                            tempSponsorImageLocationList.Add(TempPlayerImagesList)

                            Dim TempSponsorImagesList As New List(Of String)
                            ' Same rule again for the player folder; these files go into the
                            ' player location list.
                            If Not ScheduleItemDict("ImageGroupPlayer") = "*None" Then
                                If Not String.IsNullOrWhiteSpace(ScheduleItemDict("ImageGroupPlayer")) And Not ScheduleItemDict("ImageGroupPlayer") = "Default" And IO.Directory.Exists(Controller.Preferences.ProjectFolderImagesPlayer & ScheduleItemDict("ImageGroupPlayer")) Then
                                    ImageGroupName = ScheduleItemDict("ImageGroupPlayer")
                                Else
                                    ImageGroupName = ""
                                End If
                                TempSponsorImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesPlayer & ImageGroupName, "*.jpg").ToList)
                                TempSponsorImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesPlayer & ImageGroupName, "*.jpeg").ToList)
                                TempSponsorImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesPlayer & ImageGroupName, "*.gif").ToList)
                                TempSponsorImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesPlayer & ImageGroupName, "*.png").ToList)
                                TempSponsorImagesList.AddRange(IO.Directory.GetFiles(Controller.Preferences.ProjectFolderImagesPlayer & ImageGroupName, "*.bmp").ToList)
                            End If
                            tempPlayerImageLocationList.Add(TempSponsorImagesList)

                            ' Schedule items have no logo group of their own, so every item gets
                            ' the logo list from the images view.
                            tempLogoImageLocationList.Add(PresentationImagesContent.TempLogoImagesList)
                        Next

                        'Create new presentation object and set its images
                        Presentation = New VoteCount(ScheduleItemDictList)
                        Presentation.BackgroundImageLocationListProperty = tempBackgroundImageLocationList
                        Presentation.SponsorImageLocationListProperty = tempSponsorImageLocationList
                        Presentation.PlayerImageLocationListProperty = tempPlayerImageLocationList
                        Presentation.LogoImageLocationListProperty = tempLogoImageLocationList
                        ShowPresentation = True
                    Else
                        ' A schedule with no items creates no window.
                        MessageBox.Show("No presentations in selected schedule.", "Message")
                    End If
                Else
                    MessageBox.Show("No Presentation Selected.", "Message")
                End If
            End If

            'Display presentation if created
            If ShowPresentation Then
                ' With more than one screen the window is given normal state and moved 1 pixel
                ' inside the left edge of the screen at index 1, before it is shown; with a single
                ' screen its position is left alone.
                If System.Windows.Forms.Screen.AllScreens.Count > 1 Then
                    Presentation.WindowState = System.Windows.WindowState.Normal
                    Presentation.Left = System.Windows.Forms.Screen.AllScreens(1).WorkingArea.Left + 1
                    ' The notice lets the user pull the window back if the presentation appears on
                    ' a screen they cannot see.
                    ShowSecondScreenMessage()
                End If
                ' Initialisation runs before Show, and full screen is applied only after the
                ' window is shown, taken from the saved preference.
                Presentation.InitialisePresentation()
                Presentation.Show()
                Presentation.SetFullScreen(Controller.Preferences.FullScreen)
            End If
        Catch ex As Exception
            Controller.LogEvent("PresentationMain - Begin Presentation", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ShowSecondScreenMessage()
        ' The tick handler hides the second screen notice 5000 ms after it appears, and stops the
        ' timer. The handler is attached once, however often a presentation starts.
        TimerSecondScreenMessage.Interval = TimeSpan.FromMilliseconds(5000)
        RemoveHandler TimerSecondScreenMessage.Tick, AddressOf HideSecondScreenMessage
        AddHandler TimerSecondScreenMessage.Tick, AddressOf HideSecondScreenMessage
        TextBlockSecondScreenMessage.Visibility = Windows.Visibility.Visible
        TimerSecondScreenMessage.Start()
    End Sub

    ''' <summary>
    ''' Optional parameters let this serve both as the timer's Tick handler and as a direct call
    ''' from the notice link.
    ''' </summary>
    Private Sub HideSecondScreenMessage(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
        TimerSecondScreenMessage.Stop()
        TextBlockSecondScreenMessage.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Moves the running presentation to the screen at index 0. Full screen is turned off before
    ''' the move and turned back on afterwards only when the preference asks for it.
    ''' </summary>
    Private Sub HyperlinkSecondScreenMessage_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles HyperlinkSecondScreenMessage.Click
        HideSecondScreenMessage()
        Presentation.SetFullScreen(False)
        Presentation.Left = System.Windows.Forms.Screen.AllScreens(0).WorkingArea.Left + 1
        Presentation.Activate()
        Presentation.Focus()
        If Controller.Preferences.FullScreen Then
            Presentation.SetFullScreen(True)
        End If
    End Sub

    ''' <summary>
    ''' The plain EventArgs parameter lets the Votes link call this directly to re-run validation
    ''' for the current selection.
    ''' </summary>
    Private Sub ComboBoxVoteFileList_SelectionChanged(sender As Object, e As System.EventArgs) Handles ComboBoxVoteFileList.SelectionChanged
        If IO.Directory.Exists(Controller.Preferences().ProjectFolder()) Then
            If ComboBoxVoteFileList.SelectedIndex >= 0 Then
                Dim VotesValidAndEntered As Boolean = False
                If Controller.IsDemoMode = False Then
                    ' Builds the path from the votes folder, the selected name and ".csv"; for
                    ' example, an item named "Division A" reads ProjectFolderVotes followed by
                    ' "Division A.csv".
                    Votes.VoteFile = Controller.Preferences().ProjectFolderVotes() & TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content & ".csv"
                    If Votes.ValidateAndGetVotes("") Then
                        VotesValidAndEntered = True
                    End If
                Else
                    ' Demo mode sets no vote file path and validates the sample text the
                    ' controller returns for the selected name.
                    If Votes.ValidateAndGetVotes(Controller.GetSampleVoteFileText(TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content)) Then
                        VotesValidAndEntered = True
                    End If
                End If
                ' The title follows the vote file only in Votes mode, so picking a file while
                ' another mode is shown leaves that mode's title alone.
                If CurrentPresentationTypeSelected = "Votes" Then
                    TextBoxPresentationTitle.Text = TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content
                End If
                If VotesValidAndEntered Then
                    TextBlockVoteFileInvalid.Visibility = Windows.Visibility.Hidden
                    ButtonStartPresentation.IsEnabled = True
                Else
                    TextBlockVoteFileInvalid.Visibility = Windows.Visibility.Visible
                    ' This also disables the shared start button for the other modes until one of
                    ' their links is clicked.
                    ButtonStartPresentation.IsEnabled = False
                End If

                ' The images view gets the player list and division name whether or not validation
                ' passed.
                PresentationImagesContent.SetFullPlayerList = Votes.GetAllPlayersWithVotes
                PresentationImagesContent.SetDivisionName = TryCast(ComboBoxVoteFileList.SelectedValue, ComboBoxItem).Content
            Else
                ' No selection, such as after the list is cleared, empties the title and the
                ' loaded votes.
                TextBoxPresentationTitle.Text = ""
                Votes.ClearVotes()
            End If
        Else
            Controller.LogEvent("PresentationMain - Select Division", "Invalid Project Folder")
            MessageBox.Show("Preferences could not be loaded as the Project Folder is invalid.", "Error")
        End If
    End Sub

    Private Sub ComboBoxCustomSlideGroupList_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxCustomSlideGroupList.SelectionChanged
        ' Only in Slide Group mode does choosing a group rename the presentation, so a list refill
        ' in another mode leaves the title alone.
        If ComboBoxCustomSlideGroupList.Items.Count > 0 And CurrentPresentationTypeSelected = "Slide Group" Then
            TextBoxPresentationTitle.Text = TryCast(ComboBoxCustomSlideGroupList.SelectedValue, ComboBoxItem).Content
        End If
    End Sub

    Private Sub ModifyVotes_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Check if licence if valid
        If Controller.ValidateLicence(Nothing) < 1 And Not Controller.IsDemoMode Then
            Controller.LogEvent("PresentationMain - Initialise", "Invalid Licence")
            MessageBox.Show("Invalid Licence")
        End If

        'Reload the vote files list
        UpdatePresentationList()
    End Sub

    Private Sub TabControlPresentationOptions_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles TabControlPresentationOptions.SelectionChanged
        ' SelectionChanged bubbles up from selectors inside the tabs, such as combo boxes, so only
        ' changes raised by the tab control itself are handled.
        If e.OriginalSource IsNot TabControlPresentationOptions Then Return
        ' Preference edits are saved whenever the user leaves or enters a tab.
        CheckIfPreferencesChanged()
        If TabItemPreferences.IsSelected Then
            If Controller.Preferences.ShowTutorialPresentationPreferences Then
                ' Each tab has its own preference flag, and a tutorial is shown only while that
                ' flag is set.
                Main2.ShowTutorial("PresentationPreferences", True)
            End If
        ElseIf TabItemImages.IsSelected Then
            If Controller.Preferences.ShowTutorialImages Then
                Main2.ShowTutorial("Images", True)
            End If
        ElseIf TabItemCustomSlides.IsSelected Then
            If Controller.Preferences.ShowTutorialCustomSlides Then
                Main2.ShowTutorial("CustomSlides", True)
            End If
        ElseIf TabItemScheduling.IsSelected Then
            If Controller.Preferences.ShowTutorialSchedule Then
                Main2.ShowTutorial("Schedule", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Despite its name this runs on Unloaded, saving pending preference edits when the panel
    ''' leaves the visual tree.
    ''' </summary>
    Private Sub PresentationMain_Closing(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        CheckIfPreferencesChanged()
    End Sub

    ''' <summary>
    ''' Saves only when the preferences view reports a change; it is called before a start, on a tab
    ''' switch and on unload.
    ''' </summary>
    Private Sub CheckIfPreferencesChanged()
        If PreferencesDialogContent.PreferencesChanged Then
            PreferencesDialogContent.SavePreferences()
        End If
    End Sub

    Private Sub HyperlinkSelectPresentationVotes_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles HyperlinkSelectPresentationVotes.Click
        CurrentPresentationTypeSelected = "Votes"
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Hidden
        ComboBoxScheduleList.Visibility = Windows.Visibility.Hidden
        ComboBoxVoteFileList.Visibility = Windows.Visibility.Visible
        ' Re-running the selection handler revalidates the current file and restores the title and
        ' start button for Votes mode.
        ComboBoxVoteFileList_SelectionChanged(ComboBoxVoteFileList, New EventArgs)
        HyperlinkSelectPresentationSlideGroup.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSchedule.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationVotes.FontWeight = FontWeights.Bold
        TextBoxPresentationTitle.IsEnabled = True
        ' Votes mode is the only one that uses a typed start round, so the box is reset to 1 and
        ' enabled again.
        TextBoxStartRound.Text = 1
        TextBoxStartRound.IsEnabled = True
    End Sub

    Private Sub HyperlinkSelectPresentationSlideGroup_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles HyperlinkSelectPresentationSlideGroup.Click
        CurrentPresentationTypeSelected = "Slide Group"
        ComboBoxVoteFileList.Visibility = Windows.Visibility.Hidden
        ComboBoxScheduleList.Visibility = Windows.Visibility.Hidden
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Visible
        HyperlinkSelectPresentationVotes.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSchedule.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSlideGroup.FontWeight = FontWeights.Bold
        ' The title is taken from the selected group when there is one, otherwise cleared.
        If ComboBoxCustomSlideGroupList.SelectedIndex > -1 Then
            TextBoxPresentationTitle.Text = TryCast(ComboBoxCustomSlideGroupList.SelectedValue, ComboBoxItem).Content
        Else
            TextBoxPresentationTitle.Text = ""
        End If
        TextBoxPresentationTitle.IsEnabled = True
        TextBoxStartRound.Text = ""
        ' Slide groups always start at round 1, so the round box is emptied and locked.
        TextBoxStartRound.IsEnabled = False
        ' An invalid vote file may have disabled the shared start button.
        ButtonStartPresentation.IsEnabled = True
    End Sub

    Private Sub HyperlinkSelectPresentationSchedule_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles HyperlinkSelectPresentationSchedule.Click
        CurrentPresentationTypeSelected = "Schedule"
        ComboBoxVoteFileList.Visibility = Windows.Visibility.Hidden
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Hidden
        ComboBoxScheduleList.Visibility = Windows.Visibility.Visible
        HyperlinkSelectPresentationVotes.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSlideGroup.FontWeight = FontWeights.Normal
        HyperlinkSelectPresentationSchedule.FontWeight = FontWeights.Bold
        ' Schedules take their titles and rounds from the stored items, so both boxes are cleared
        ' and locked.
        TextBoxPresentationTitle.Text = ""
        TextBoxPresentationTitle.IsEnabled = False
        TextBoxStartRound.Text = ""
        TextBoxStartRound.IsEnabled = False
        ' Re-enables the start button in case an invalid vote file had disabled it.
        ButtonStartPresentation.IsEnabled = True
    End Sub
End Class
