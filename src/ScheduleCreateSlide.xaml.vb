' Window for adding an item to a named schedule or editing an existing one, where an item is
' either a vote file presentation or a custom slide group. The constructor fills the selection
' lists from project folders and the custom slide database. When given an item ID, it loads that
' record and replays the matching radio button handler so the right fields show. The radio
' handlers set which inputs are visible, and the selection handlers copy the chosen entry into the
' title box. Saving reads only the inputs for the checked type, either appends a new item or
' updates the loaded one, and then closes the window.
Option Explicit On
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Public Class ScheduleItemCreator

    ''' <summary>
    ''' Each window creates its own Controller, and every database and folder lookup below goes
    ''' through it.
    ''' </summary>
    Private Controller As New Controller
    Public Votes As New VoteClass
    Private CurrentScheduleName As String = ""
    ''' <summary>
    ''' A value of -1 means a new item is being created; any value above -1 is the ID of the stored
    ''' item being edited.
    ''' </summary>
    Private CurrentScheduleItemID As Integer = -1
    ''' <summary>
    ''' Set only in the constructor, and it decides whether saving calls AddScheduleItem or
    ''' EditScheduleItem.
    ''' </summary>
    Private IsEditingSlide As Boolean = False

    Public Sub New(ByVal ScheduleName As String, Optional ByVal ScheduleItemID As Integer = -1)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ComboBoxVoteFileList.Visibility = Windows.Visibility.Collapsed
        ' Both type lists and all type-specific fields start hidden, so the form shows no type
        ' options until a radio button is checked or a stored item is loaded.
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Collapsed


        TextBlockPresentationTitle.Visibility = Windows.Visibility.Collapsed
        TextBoxPresentationTitle.Visibility = Windows.Visibility.Collapsed
        TextBlockStartRound.Visibility = Windows.Visibility.Collapsed
        TextBoxStartRound.Visibility = Windows.Visibility.Collapsed
        TextBlockImageGroupBackground.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupBackground.Visibility = Windows.Visibility.Collapsed
        TextBlockImageGroupSponsor.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupSponsor.Visibility = Windows.Visibility.Collapsed
        TextBlockImageGroupPlayer.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupPlayer.Visibility = Windows.Visibility.Collapsed

        UpdateVoteFileList()
        UpdateCustomSlideGroupList()
        UpdateImageGroupLists()

        ' Start round defaults to 1 for new items and for stored items whose start round is not
        ' numeric.
        TextBoxStartRound.Text = 1
        CurrentScheduleName = ScheduleName
        CurrentScheduleItemID = ScheduleItemID
        If ScheduleItemID > -1 Then
            IsEditingSlide = True
            ' The returned dictionary is read by key, and the keys used below depend on the stored
            ' presentation type.
            Dim D As Dictionary(Of String, String) = Controller.DatabaseSchedule.GetScheduleItemByScheduleItemID(CurrentScheduleItemID, False)
            If D("PresentationType") = "VoteFile" Then
                RadioButtonItemTypeVoteFile.IsChecked = True
                ' Calling the click handler directly applies the same visibility as a user click,
                ' because setting IsChecked from code does not run it.
                RadioButtonItemTypeVoteFile_Click(New Object(), New RoutedEventArgs())
                ComboBoxVoteFileList.Text = D("VoteFileName")
                ' The title is assigned after the list selection, so the stored title replaces any
                ' title the handler or a selection change copied from the list.
                TextBoxPresentationTitle.Text = D("PresentationTitle")
                If IsNumeric(D("StartRound")) Then
                    TextBoxStartRound.Text = D("StartRound")
                Else
                    TextBoxStartRound.Text = 1
                End If
                ComboBoxImageGroupBackground.Text = D("ImageGroupBackground")
                ComboBoxImageGroupSponsor.Text = D("ImageGroupSponsor")
                ComboBoxImageGroupPlayer.Text = D("ImageGroupPlayer")
            ElseIf D("PresentationType") = "CustomSlideGroup" Then
                RadioButtonItemTypeCustomSlideGroup.IsChecked = True
                RadioButtonItemTypeCustomSlideGroup_Click(New Object(), New RoutedEventArgs())
                ' The record holds the group's ID rather than its name, so the ID is converted
                ' with CInt and looked up to get the name the list displays.
                ComboBoxCustomSlideGroupList.Text = Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(CInt(D("CustomSlideGroupID")))
                TextBoxPresentationTitle.Text = D("PresentationTitle")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each of the three image lists gets "Default" first, then one entry per subfolder of its
    ''' project folder, then "*None" last, with "Default" selected. For example, a background folder
    ''' with subfolders A and B gives Default, A, B, *None.
    ''' </summary>
    Public Sub UpdateImageGroupLists()
        'Update Combobox "Background"
        ComboBoxImageGroupBackground.SelectedIndex = 0
        ComboBoxImageGroupBackground.Items.Clear()
        Dim Item As New ComboBoxItem
        Item.Content = "Default"
        ComboBoxImageGroupBackground.Items.Add(Item)
        ' A folder that does not exist yet adds no groups.
        For Each path As String In If(Directory.Exists(Controller.Preferences.ProjectFolderImagesBackground), Directory.GetDirectories(Controller.Preferences.ProjectFolderImagesBackground), New String() {})
            Item = New ComboBoxItem
            ' GetFileName on a directory path returns its last segment, so only the subfolder's
            ' own name is shown.
            Item.Content = System.IO.Path.GetFileName(path)
            ComboBoxImageGroupBackground.Items.Add(Item)
        Next
        Item = New ComboBoxItem
        Item.Content = "*None"
        ComboBoxImageGroupBackground.Items.Add(Item)
        ComboBoxImageGroupBackground.SelectedIndex = 0

        'Update Combobox "Sponsor"
        ComboBoxImageGroupSponsor.SelectedIndex = 0
        ComboBoxImageGroupSponsor.Items.Clear()
        Item = New ComboBoxItem
        Item.Content = "Default"
        ComboBoxImageGroupSponsor.Items.Add(Item)
        For Each path As String In If(Directory.Exists(Controller.Preferences.ProjectFolderImagesSponsor), Directory.GetDirectories(Controller.Preferences.ProjectFolderImagesSponsor), New String() {})
            Item = New ComboBoxItem
            Item.Content = System.IO.Path.GetFileName(path)
            ComboBoxImageGroupSponsor.Items.Add(Item)
        Next

        Item = New ComboBoxItem
        Item.Content = "*None"
        ComboBoxImageGroupSponsor.Items.Add(Item)
        ComboBoxImageGroupSponsor.SelectedIndex = 0

        'Update Combobox "Player"
        ComboBoxImageGroupPlayer.SelectedIndex = 0
        ComboBoxImageGroupPlayer.Items.Clear()
        Item = New ComboBoxItem
        Item.Content = "Default"
        ComboBoxImageGroupPlayer.Items.Add(Item)
        For Each path As String In If(Directory.Exists(Controller.Preferences.ProjectFolderImagesPlayer), Directory.GetDirectories(Controller.Preferences.ProjectFolderImagesPlayer), New String() {})
            Item = New ComboBoxItem
            Item.Content = System.IO.Path.GetFileName(path)
            ComboBoxImageGroupPlayer.Items.Add(Item)
        Next

        Item = New ComboBoxItem
        Item.Content = "*None"
        ComboBoxImageGroupPlayer.Items.Add(Item)
        ComboBoxImageGroupSponsor.SelectedIndex = 0
        ComboBoxImageGroupPlayer.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The list is rebuilt only when the project folder exists; otherwise the entries already in it
    ''' are left unchanged. Each entry's content is the file name that saving later stores.
    ''' </summary>
    Public Sub UpdateVoteFileList()
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            ComboBoxVoteFileList.Items.Clear()
            ComboBoxVoteFileList.SelectedIndex = 0
            Dim FileList As List(Of String)
            ' Controller.VoteFileList supplies the names, so this method does not read the folder
            ' contents itself.
            FileList = Controller.VoteFileList()
            If FileList.Count > 0 Then
                Dim Counter As Integer = 0
                Dim ID As String = ""
                ComboBoxVoteFileList.Items.Clear()
                For Each FileName As String In FileList
                    Dim Item As New Controls.ComboBoxItem
                    Item.Content = FileName
                    ComboBoxVoteFileList.Items.Add(Item)
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the group list from the custom slide database when the project folder exists. The
    ''' first group is selected when any exist, and an empty result leaves the list cleared with no
    ''' selection.
    ''' </summary>
    Public Sub UpdateCustomSlideGroupList()
        If Directory.Exists(Controller.Preferences.ProjectFolder) Then
            ComboBoxCustomSlideGroupList.Items.Clear()
            Dim GroupList As List(Of String)
            GroupList = Controller.DatabaseCustomSlides.GetCustomSlideGroups
            If GroupList.Count > 0 Then
                Dim Counter As Integer = 0
                Dim ID As String = ""
                For Each GroupName As String In GroupList
                    Dim Item As New Controls.ComboBoxItem
                    Item.Content = GroupName
                    ComboBoxCustomSlideGroupList.Items.Add(Item)
                Next
                ComboBoxCustomSlideGroupList.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' A custom slide group needs only a title and a group, so the start round and all three image
    ''' group inputs are hidden.
    ''' </summary>
    Private Sub RadioButtonItemTypeCustomSlideGroup_Click(sender As Object, e As RoutedEventArgs) Handles RadioButtonItemTypeCustomSlideGroup.Click
        TextBlockPresentationTitle.Visibility = Windows.Visibility.Visible
        TextBoxPresentationTitle.Visibility = Windows.Visibility.Visible
        TextBlockStartRound.Visibility = Windows.Visibility.Collapsed
        TextBoxStartRound.Visibility = Windows.Visibility.Collapsed
        TextBlockImageGroupBackground.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupBackground.Visibility = Windows.Visibility.Collapsed
        TextBlockImageGroupSponsor.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupSponsor.Visibility = Windows.Visibility.Collapsed
        TextBlockImageGroupPlayer.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupPlayer.Visibility = Windows.Visibility.Collapsed

        ComboBoxVoteFileList.Visibility = Windows.Visibility.Collapsed
        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Visible
        If ComboBoxCustomSlideGroupList.SelectedIndex >= 0 Then
            ' Prefills the title with the currently selected group's name, which the user can
            ' still overwrite before saving.
            TextBoxPresentationTitle.Text = TryCast(ComboBoxCustomSlideGroupList.SelectedValue, Controls.ComboBoxItem).Content
        End If
    End Sub

    ''' <summary>
    ''' A vote file item uses every input: title, start round, the three image groups and the vote
    ''' file list.
    ''' </summary>
    Private Sub RadioButtonItemTypeVoteFile_Click(sender As Object, e As RoutedEventArgs) Handles RadioButtonItemTypeVoteFile.Click
        TextBlockPresentationTitle.Visibility = Windows.Visibility.Visible
        TextBoxPresentationTitle.Visibility = Windows.Visibility.Visible
        TextBlockStartRound.Visibility = Windows.Visibility.Visible
        TextBoxStartRound.Visibility = Windows.Visibility.Visible
        TextBlockImageGroupBackground.Visibility = Windows.Visibility.Visible
        ComboBoxImageGroupBackground.Visibility = Windows.Visibility.Visible
        TextBlockImageGroupSponsor.Visibility = Windows.Visibility.Visible
        ComboBoxImageGroupSponsor.Visibility = Windows.Visibility.Visible
        TextBlockImageGroupPlayer.Visibility = Windows.Visibility.Visible
        ComboBoxImageGroupPlayer.Visibility = Windows.Visibility.Visible

        ComboBoxCustomSlideGroupList.Visibility = Windows.Visibility.Collapsed
        ComboBoxVoteFileList.Visibility = Windows.Visibility.Visible
        If ComboBoxVoteFileList.SelectedIndex >= 0 Then
            TextBoxPresentationTitle.Text = TryCast(ComboBoxVoteFileList.SelectedValue, Controls.ComboBoxItem).Content
        End If
    End Sub

    ''' <summary>
    ''' Values for the unchecked type stay as empty strings and are not passed on. If neither radio
    ''' button is checked, nothing is saved but the window still closes.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
        Dim CustomSlideGroupName As String = ""
        Dim VoteFileName As String = ""
        Dim ImageGroupBackground As String = ""
        Dim ImageGroupSponsor As String = ""
        Dim ImageGroupPlayer As String = ""
        If RadioButtonItemTypeVoteFile.IsChecked Then
            If ComboBoxVoteFileList.SelectedIndex >= 0 Then
                VoteFileName = TryCast(ComboBoxVoteFileList.SelectedValue, Controls.ComboBoxItem).Content
            End If
            ' Each image group is stored by its displayed text, so "Default" and "*None" are saved
            ' as those literal words.
            If ComboBoxImageGroupBackground.SelectedIndex >= 0 Then
                ImageGroupBackground = TryCast(ComboBoxImageGroupBackground.SelectedValue, Controls.ComboBoxItem).Content
            End If
            If ComboBoxImageGroupSponsor.SelectedIndex >= 0 Then
                ImageGroupSponsor = TryCast(ComboBoxImageGroupSponsor.SelectedValue, Controls.ComboBoxItem).Content
            End If
            If ComboBoxImageGroupPlayer.SelectedIndex >= 0 Then
                ImageGroupPlayer = TryCast(ComboBoxImageGroupPlayer.SelectedValue, Controls.ComboBoxItem).Content
            End If
        ElseIf RadioButtonItemTypeCustomSlideGroup.IsChecked Then
            If ComboBoxCustomSlideGroupList.SelectedIndex >= 0 Then
                CustomSlideGroupName = TryCast(ComboBoxCustomSlideGroupList.SelectedValue, Controls.ComboBoxItem).Content
            End If
        End If
        Dim StartRound As Integer = 1
        ' A non-numeric start round such as "abc" falls back to 1. CInt rounds half to even, so
        ' "2.5" is stored as 2 and "3.5" as 4.
        If IsNumeric(TextBoxStartRound.Text) Then
            StartRound = CInt(TextBoxStartRound.Text)
        End If
        If IsEditingSlide = False Then
            ' New items go after the schedule's current last item. If the highest order number is
            ' 4, the new item gets 5.
            Dim OrderNumber As Integer = Controller.DatabaseSchedule.GetLastOrderNumberScheduleItem(CurrentScheduleName) + 1
            If RadioButtonItemTypeVoteFile.IsChecked Then
                Controller.DatabaseSchedule.AddScheduleItem("VoteFile", TextBoxPresentationTitle.Text, VoteFileName, Nothing, ImageGroupBackground, ImageGroupSponsor, ImageGroupPlayer, StartRound, CurrentScheduleName, OrderNumber)
            ElseIf RadioButtonItemTypeCustomSlideGroup.IsChecked Then
                ' Custom slide groups are stored by group name with Nothing for the vote file and
                ' image groups, and the start round is always 1.
                Controller.DatabaseSchedule.AddScheduleItem("CustomSlideGroup", TextBoxPresentationTitle.Text, Nothing, CustomSlideGroupName, Nothing, Nothing, Nothing, 1, CurrentScheduleName, OrderNumber)
            End If
        Else
            If RadioButtonItemTypeVoteFile.IsChecked Then
                ' Editing passes no order number, so the item keeps its place in the schedule.
                Controller.DatabaseSchedule.EditScheduleItem(CurrentScheduleItemID, "VoteFile", TextBoxPresentationTitle.Text, VoteFileName, Nothing, ImageGroupBackground, ImageGroupSponsor, ImageGroupPlayer, StartRound, CurrentScheduleName)
            ElseIf RadioButtonItemTypeCustomSlideGroup.IsChecked Then
                Controller.DatabaseSchedule.EditScheduleItem(CurrentScheduleItemID, "CustomSlideGroup", TextBoxPresentationTitle.Text, Nothing, CustomSlideGroupName, Nothing, Nothing, Nothing, 1, CurrentScheduleName)
            End If
        End If

        ' The window closes only after the database call returns, so an exception from the add or
        ' edit call leaves it open.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Every new vote file selection replaces the title box, including any title the user typed
    ''' earlier.
    ''' </summary>
    Private Sub ComboBoxVoteFileList_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ComboBoxVoteFileList.SelectionChanged
        If ComboBoxVoteFileList.SelectedIndex >= 0 Then
            TextBoxPresentationTitle.Text = TryCast(ComboBoxVoteFileList.SelectedValue, Controls.ComboBoxItem).Content
        End If
    End Sub

    ''' <summary>
    ''' Same behaviour as the vote file list: choosing a group overwrites the title with that
    ''' group's name.
    ''' </summary>
    Private Sub ComboBoxCustomSlideGroupList_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ComboBoxCustomSlideGroupList.SelectionChanged
        If ComboBoxCustomSlideGroupList.SelectedIndex >= 0 Then
            TextBoxPresentationTitle.Text = TryCast(ComboBoxCustomSlideGroupList.SelectedValue, Controls.ComboBoxItem).Content
        End If
    End Sub
End Class
