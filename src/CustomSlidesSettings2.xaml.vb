' Manages custom slides in a WPF window with two modes, chosen by a pair of radio buttons: slides
' tied to a vote file (Mid Presentation) and slides kept in named custom slide groups. In either
' mode the left panel is filled with radio buttons, one per vote file or group. Checking one runs
' SetCurrentVoteFile, which records the selection and calls UpdateCustomSlideList to rebuild the
' right panel from the database. Each slide row has named edit, delete and move controls; their
' handlers read the slide ID from the sender's name, change the database and then rebuild the list
' for the current selection. CurrentSlideGroupType decides whether CurrentVoteFile or
' CurrentSlideGroup is the active key.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class CustomSlidesSettings2
    Private Controller As New Controller
    Public Votes As New VoteClass

    ''' <summary>
    ''' Selected vote file name in Mid Presentation mode; in custom group mode it is set to empty,
    ''' and it is passed to CustomSlideCreator2 together with CurrentSlideGroup.
    ''' </summary>
    Dim CurrentVoteFile As String = "Global"
    ''' <summary>
    ''' Selected group name in custom group mode and empty otherwise; it stays empty when no groups
    ''' exist, which makes the remove-group button do nothing.
    ''' </summary>
    Dim CurrentSlideGroup As String = ""
    ''' <summary>
    ''' Slide IDs in the order their rows are displayed, rebuilt on every list refresh; MoveUp and
    ''' MoveDown use it to find a slide's neighbour.
    ''' </summary>
    Dim SlideIDList As New List(Of Integer)
    ''' <summary>
    ''' Base names of vote files that still have slides but are not in the controller's vote file
    ''' list, collected for the bulk delete link.
    ''' </summary>
    Dim UnmatchedGroups As New List(Of String)
    ''' <summary>
    ''' Holds either "Mid Presentation" or "Custom Slide Group"; every branch in the class compares
    ''' against these exact strings.
    ''' </summary>
    Dim CurrentSlideGroupType As String = "Mid Presentation"

    Public Sub New()
        InitializeComponent()
        ' Starts in Mid Presentation mode; building the vote file list checks Global, which loads
        ' its slides straight away.
        RadioButtonSlideTypeMidPresentation.FontWeight = FontWeights.Bold
        UpdateVoteFileList()
    End Sub

    ''' <summary>
    ''' Both branches hide the slide group add/remove buttons, so those appear only after
    ''' UpdateCustomSlideGroupList runs. Show decides whether the unmatched-delete text is visible
    ''' and whether its row takes 25 pixels or collapses to 0.
    ''' </summary>
    Private Sub ShowRemoveUnmatchedGroupsButton(Optional ByVal Show As Boolean = True)
        If (Show = True) Then
            TextBlockRemoveUnmatchedGroups.Visibility = Visibility.Visible
            WrapPanelSlideGroupButtons.Visibility = Visibility.Hidden
            RowDefinitionRemoveUnmatchedGroups.Height = New GridLength(25)
        Else
            TextBlockRemoveUnmatchedGroups.Visibility = Visibility.Hidden
            WrapPanelSlideGroupButtons.Visibility = Visibility.Hidden
            RowDefinitionRemoveUnmatchedGroups.Height = New GridLength(0)
        End If
    End Sub

    ''' <summary>
    ''' VoteFile is the vote file name in Mid Presentation mode but the slide group name otherwise;
    ''' the same method builds both kinds of list.
    ''' </summary>
    Private Sub UpdateCustomSlideList(ByVal VoteFile As String)
        Try
            ' The rows and the ID list are cleared together so that SlideIDList positions match
            ' the rows added below.
            StackPanelCustomSlideList.Children.Clear()
            SlideIDList.Clear()
            Dim Slides As New List(Of Dictionary(Of String, String))
            If (CurrentSlideGroupType = "Mid Presentation") Then
                Slides = Controller.DatabaseCustomSlides().GetCustomSlidesByVoteFile(VoteFile, False)
            Else
                Slides = Controller.DatabaseCustomSlides().GetCustomSlidesBySlideGroup(VoteFile, False)
            End If

            ' In demo mode only the first two slides are kept; with three slides, indices 0 and 1
            ' remain and the third is neither shown nor added to SlideIDList.
            If (Controller.IsDemoMode() = True) And (Slides.Count > 2) Then
                Dim NewSlides As New List(Of Dictionary(Of String, String))
                NewSlides.Add(Slides.Item(0))
                NewSlides.Add(Slides.Item(1))
                Slides = NewSlides
            End If

            Dim NumSlides As Integer = 0
            For Each Slide In Slides
                Dim TextBlockSlideRound As New TextBlock
                Dim TextBlockSlideTitle As New TextBlock
                Dim ImageMoveDown As New Image
                Dim ImageMoveUp As New Image
                Dim ButtonEditSlide As New Button
                Dim ButtonDeleteSlide As New Button
                Dim WrapPanelButtons As New WrapPanel
                Dim StackPanelUpDown As New StackPanel
                Dim ContainerBorder As New Border
                Dim Grid1 As New Grid

                'Give objects names
                TextBlockSlideRound.Name = "TextBlockSlideRound_" + Slide.Item("ID")
                TextBlockSlideTitle.Name = "TextBlockSlideTitle_" + Slide.Item("ID")
                ButtonEditSlide.Name = "ButtonEditSlide_" + Slide.Item("ID")
                ButtonDeleteSlide.Name = "ButtonDeleteSlide_" + Slide.Item("ID")
                ImageMoveUp.Name = "ImageMoveUp_" + Slide.Item("ID")
                ImageMoveDown.Name = "ImageMoveDown_" + Slide.Item("ID")
                ' The ID string is converted to Integer here, matching the Integer IDs the
                ' handlers look up with IndexOf.
                SlideIDList.Add(Slide.Item("ID"))

                'Additional object settings
                TextBlockSlideRound.FontSize = 18
                TextBlockSlideTitle.FontSize = 18
                ButtonEditSlide.FontSize = 15
                ButtonDeleteSlide.FontSize = 15
                TextBlockSlideRound.Margin = New Thickness(5)
                TextBlockSlideTitle.Margin = New Thickness(5)
                ButtonEditSlide.Margin = New Thickness(5)
                ButtonDeleteSlide.Margin = New Thickness(5)
                ContainerBorder.Margin = New Thickness(5)
                ContainerBorder.BorderThickness = New Thickness(2)
                ContainerBorder.BorderBrush = System.Windows.Media.Brushes.Black
                ContainerBorder.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#EDECEE"))
                ImageMoveUp.Source = New BitmapImage(New Uri("img\arrow_up.png", UriKind.Relative))
                ImageMoveDown.Source = New BitmapImage(New Uri("img\arrow_down.png", UriKind.Relative))
                ImageMoveUp.Height = 20
                ImageMoveDown.Height = 20
                ImageMoveUp.Width = 20
                ImageMoveDown.Width = 20
                ImageMoveUp.Cursor = Cursors.Hand
                ImageMoveDown.Cursor = Cursors.Hand
                ImageMoveUp.ToolTip = "Move Up"
                ImageMoveDown.ToolTip = "Move Down"

                ' Column 0 (30 px) holds the arrows, column 1 (160 px) the round label, column 2
                ' takes the remaining width for the title, and column 3 (120 px) the buttons.
                Grid1.ColumnDefinitions.Add(New ColumnDefinition)
                Grid1.ColumnDefinitions(0).Width = New GridLength(30)
                Grid1.ColumnDefinitions.Add(New ColumnDefinition)
                Grid1.ColumnDefinitions(1).Width = New GridLength(160)
                Grid1.ColumnDefinitions.Add(New ColumnDefinition)
                Grid1.ColumnDefinitions.Add(New ColumnDefinition)
                Grid1.ColumnDefinitions(3).Width = New GridLength(120)

                TextBlockSlideTitle.Text = Slide.Item("SlideTitle")
                TextBlockSlideTitle.ToolTip = Slide.Item("SlideTitle")
                TextBlockSlideRound.FontWeight = FontWeights.SemiBold
                If (CurrentSlideGroupType = "Mid Presentation") Then
                    ' RoundPosition 1 means the slide shows at the end of its round and any other
                    ' value means the start; Round 3 with RoundPosition 0 reads Start of Round 3.
                    ' VB converts the dictionary strings for this comparison.
                    If (Slide.Item("RoundPosition") = 1) Then
                        TextBlockSlideRound.Text = "End of Round " & Slide.Item("Round")
                    Else
                        TextBlockSlideRound.Text = "Start of Round " & Slide.Item("Round")
                    End If
                End If

                ButtonEditSlide.Content = "Edit"
                ButtonDeleteSlide.Content = "Delete"
                TextBlockSlideTitle.TextTrimming = TextTrimming.CharacterEllipsis

                ButtonEditSlide.HorizontalAlignment = Windows.HorizontalAlignment.Center
                ButtonDeleteSlide.HorizontalAlignment = Windows.HorizontalAlignment.Center
                ImageMoveUp.HorizontalAlignment = Windows.HorizontalAlignment.Center
                ImageMoveDown.HorizontalAlignment = Windows.HorizontalAlignment.Center
                WrapPanelButtons.VerticalAlignment = Windows.VerticalAlignment.Center
                StackPanelUpDown.VerticalAlignment = Windows.VerticalAlignment.Center
                TextBlockSlideRound.VerticalAlignment = Windows.VerticalAlignment.Center
                TextBlockSlideTitle.VerticalAlignment = Windows.VerticalAlignment.Center
                ' Custom group slides have no round, so their title spans columns 1 and 2 and the
                ' round text block is left without text.
                If (CurrentSlideGroupType = "Mid Presentation") Then
                    Grid.SetColumn(TextBlockSlideRound, 1)
                    Grid.SetColumn(TextBlockSlideTitle, 2)
                Else
                    Grid.SetColumn(TextBlockSlideTitle, 1)
                    Grid.SetColumnSpan(TextBlockSlideTitle, 2)
                End If
                Grid.SetColumn(WrapPanelButtons, 3)
                Grid.SetColumn(StackPanelUpDown, 0)
                Grid.SetRow(TextBlockSlideRound, NumSlides)
                Grid.SetRow(TextBlockSlideTitle, NumSlides)
                Grid.SetRow(WrapPanelButtons, NumSlides)
                Grid.SetRow(StackPanelUpDown, NumSlides)

                'Event handler
                AddHandler ButtonDeleteSlide.Click, AddressOf DeleteSlide
                AddHandler ButtonEditSlide.Click, AddressOf EditSlide
                AddHandler ImageMoveUp.MouseUp, AddressOf MoveUp
                AddHandler ImageMoveDown.MouseUp, AddressOf MoveDown

                StackPanelUpDown.Children.Add(ImageMoveUp)
                StackPanelUpDown.Children.Add(ImageMoveDown)

                WrapPanelButtons.Children.Add(ButtonEditSlide)
                WrapPanelButtons.Children.Add(ButtonDeleteSlide)

                Grid1.Children.Add(TextBlockSlideRound)
                Grid1.Children.Add(TextBlockSlideTitle)
                Grid1.Children.Add(WrapPanelButtons)
                Grid1.Children.Add(StackPanelUpDown)

                ContainerBorder.Child = Grid1

                StackPanelCustomSlideList.Children.Add(ContainerBorder)

                ' RegisterName throws if a name is already registered in the window's name scope,
                ' and names from an earlier rebuild remain after Children.Clear. This slide's six
                ' names are therefore removed first. Checking only the round block works because
                ' all six are always registered together.
                If (Me.FindName("TextBlockSlideRound_" & Slide.Item("ID")) IsNot Nothing) Then
                    Me.UnregisterName("TextBlockSlideRound_" & Slide.Item("ID"))
                    Me.UnregisterName("TextBlockSlideTitle_" & Slide.Item("ID"))
                    Me.UnregisterName("ButtonEditSlide_" & Slide.Item("ID"))
                    Me.UnregisterName("ButtonDeleteSlide_" & Slide.Item("ID"))
                    Me.UnregisterName("ImageMoveUp_" & Slide.Item("ID"))
                    Me.UnregisterName("ImageMoveDown_" & Slide.Item("ID"))
                End If

                Me.RegisterName("TextBlockSlideRound_" & Slide.Item("ID"), TextBlockSlideRound)
                Me.RegisterName("TextBlockSlideTitle_" & Slide.Item("ID"), TextBlockSlideTitle)
                Me.RegisterName("ButtonEditSlide_" & Slide.Item("ID"), ButtonEditSlide)
                Me.RegisterName("ButtonDeleteSlide_" & Slide.Item("ID"), ButtonDeleteSlide)
                Me.RegisterName("ImageMoveUp_" & Slide.Item("ID"), ImageMoveUp)
                Me.RegisterName("ImageMoveDown_" & Slide.Item("ID"), ImageMoveDown)

                NumSlides += 1
            Next

            ' Because of the truncation above, NumSlides can reach 2 here only in demo mode. That
            ' is when creation is disabled and a notice is added below the rows.
            If (Controller.IsDemoMode() = True) And (NumSlides >= 2) Then
                ButtonCreateCustomSlide.IsEnabled = False
                Dim TextBlockDemoMode As New TextBlock
                TextBlockDemoMode.Text = "Max of 2 in Demo Mode"
                TextBlockDemoMode.FontStyle = FontStyles.Italic
                TextBlockDemoMode.HorizontalAlignment = HorizontalAlignment.Center
                TextBlockDemoMode.FontSize = 16
                StackPanelCustomSlideList.Children.Add(TextBlockDemoMode)
            Else
                ButtonCreateCustomSlide.IsEnabled = True
            End If
        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - UpdateCustomSlideList", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    'This is used in custom slide groups mode
    Private Sub UpdateCustomSlideGroupList()
        Try
            UnmatchedGroups.Clear()
            StackPanelCustomSlideList.Children.Clear()
            StackPanelVoteFileList.Children.Clear()
            ' Reset so that no earlier group stays selected when there are no groups; checking the
            ' first button below sets it again through SetCurrentVoteFile.
            CurrentSlideGroup = ""

            Dim SlideGroups As List(Of String) = Controller.DatabaseCustomSlides().GetCustomSlideGroups()

            ' Demo mode keeps only the first two groups, in the order the database returns them.
            If (Controller.IsDemoMode() = True) And (SlideGroups.Count > 2) Then
                Dim NewSlideGroups As New List(Of String)
                NewSlideGroups.Add(SlideGroups.Item(0))
                NewSlideGroups.Add(SlideGroups.Item(1))
                SlideGroups = NewSlideGroups
            End If

            Dim NumVoteFiles As Integer = 0
            For Each SlideGroup In SlideGroups
                Dim rb As New RadioButton
                rb.Content = SlideGroup
                rb.ToolTip = SlideGroup
                rb.Margin = New Thickness(4)

                ' Checked fires SetCurrentVoteFile, which in this mode treats the button content
                ' as a slide group name.
                AddHandler rb.Checked, AddressOf SetCurrentVoteFile
                StackPanelVoteFileList.Children.Add(rb)

                ' The button is checked after it is already in the panel, so the handler runs at
                ' once and loads the first group's slides.
                If (NumVoteFiles = 0) Then
                    rb.IsChecked = True 'Set first button as selected
                End If

                NumVoteFiles += 1
            Next

            ' With no groups there is nothing to attach a slide to, so creation is disabled. It is
            ' enabled again only when UpdateCustomSlideList runs for a selected group.
            If (NumVoteFiles = 0) Then
                ButtonCreateCustomSlide.IsEnabled = False
            End If

            ' As with slides, two groups means demo mode has already cut the list, so adding
            ' further groups is blocked and a notice is shown.
            If (Controller.IsDemoMode() = True) And (NumVoteFiles >= 2) Then
                ButtonAddSlideGroup.IsEnabled = False
                Dim TextBlockDemoMode As New TextBlock
                TextBlockDemoMode.Text = "Max of 2 in Demo Mode"
                TextBlockDemoMode.FontStyle = FontStyles.Italic
                TextBlockDemoMode.HorizontalAlignment = HorizontalAlignment.Center
                TextBlockDemoMode.Margin = New Thickness(0, 5, 0, 0)
                TextBlockDemoMode.FontSize = 14
                StackPanelVoteFileList.Children.Add(TextBlockDemoMode)
            Else
                ButtonAddSlideGroup.IsEnabled = True
            End If

            ' Custom group mode never shows the unmatched link but does show the add/remove group
            ' buttons, in the same 25 px row.
            TextBlockRemoveUnmatchedGroups.Visibility = Windows.Visibility.Hidden
            WrapPanelSlideGroupButtons.Visibility = Windows.Visibility.Visible
            RowDefinitionRemoveUnmatchedGroups.Height = New GridLength(25)
        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - UpdateCustomSlideGroupList", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the Mid Presentation selector: a bold Global entry, then each vote file, then vote
    ''' files that no longer exist but still own slides.
    ''' </summary>
    Private Sub UpdateVoteFileList()
        Try
            UnmatchedGroups.Clear()
            StackPanelCustomSlideList.Children.Clear()
            StackPanelVoteFileList.Children.Clear()
            ' Cleared so that nothing points at the previous selection until the Global button's
            ' Checked handler sets it.
            CurrentVoteFile = ""

            Dim rbGlobal As New RadioButton
            rbGlobal.Content = "Global"
            rbGlobal.Margin = New Thickness(4)
            rbGlobal.FontWeight = FontWeights.Bold

            AddHandler rbGlobal.Checked, AddressOf SetCurrentVoteFile
            ' Checking the button before it is added to the panel still raises Checked, so
            ' Global's slides load as soon as this runs in Mid Presentation mode.
            rbGlobal.IsChecked = True 'Set first button as selected
            StackPanelVoteFileList.Children.Add(rbGlobal)

            Dim VoteFiles As List(Of String) = Controller.VoteFileList()
            Dim NumVoteFiles As Integer = 0

            ' In demo mode only Global is offered and the unmatched scan is skipped, so
            ' UnmatchedGroups stays empty and the link stays hidden.
            If (Not Controller.IsDemoMode()) Then
                For Each VoteFile In VoteFiles
                    ' The entry named Global is skipped because the dedicated Global button above
                    ' already covers it.
                    If (Path.GetFileName(VoteFile) <> "Global") Then
                        Dim rb As New RadioButton
                        rb.Content = Path.GetFileName(VoteFile)
                        rb.ToolTip = Path.GetFileName(VoteFile)
                        rb.Margin = New Thickness(4)

                        AddHandler rb.Checked, AddressOf SetCurrentVoteFile
                        StackPanelVoteFileList.Children.Add(rb)

                        NumVoteFiles += 1
                    End If
                Next

                'Unmatched vote files (vote file don't exist but it has slides)
                For Each VoteFile In Controller.DatabaseCustomSlides.GetVoteFileNamesWithCustomSlides()
                    ' A name that has slides in the database but is missing from the controller's
                    ' list is shown with an (Unmatched) suffix; SetCurrentVoteFile strips the
                    ' suffix again before querying.
                    If Not VoteFiles.Contains(VoteFile) Then
                        Dim rb As New RadioButton
                        rb.Content = System.IO.Path.GetFileName(VoteFile) & " (Unmatched)"
                        rb.ToolTip = System.IO.Path.GetFileName(VoteFile)
                        rb.Margin = New Thickness(4)


                        AddHandler rb.Checked, AddressOf SetCurrentVoteFile
                        StackPanelVoteFileList.Children.Add(rb)

                        ' Stored as the base file name, which is the form DeleteSlidesByVoteFile
                        ' receives later.
                        UnmatchedGroups.Add(System.IO.Path.GetFileName(VoteFile))
                    End If
                Next
            End If

            If (UnmatchedGroups.Count > 0) Then
                ShowRemoveUnmatchedGroupsButton(True)
            Else
                ShowRemoveUnmatchedGroupsButton(False)
            End If

        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - UpdateVoteFileList", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shared Checked handler for every selector button in both modes; sender is late-bound and
    ''' read for its Content string.
    ''' </summary>
    Private Sub SetCurrentVoteFile(sender As Object, e As RoutedEventArgs)
        If (CurrentSlideGroupType = "Mid Presentation") Then
            CurrentSlideGroup = ""
            CurrentVoteFile = sender.Content
            ' IndexOf is greater than 0 only when the suffix follows at least one character; "Quiz
            ' (Unmatched)" becomes "Quiz".
            If (CurrentVoteFile.IndexOf(" (Unmatched)") > 0) Then
                CurrentVoteFile = CurrentVoteFile.Substring(0, CurrentVoteFile.IndexOf(" (Unmatched)"))
            End If
            UpdateCustomSlideList(CurrentVoteFile)
        Else
            ' In group mode the content is the group name itself, and the vote file key is cleared
            ' so the creator dialog receives only the group.
            CurrentSlideGroup = sender.Content
            CurrentVoteFile = ""
            UpdateCustomSlideList(CurrentSlideGroup)
        End If
    End Sub

    Private Sub DeleteSlide(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            ' For sender ButtonDeleteSlide_42 the split gives {ButtonDeleteSlide, 42}, and 42 is
            ' converted to the Integer ID.
            Dim NameParts() As String = sender.Name.Split("_")
            Dim SlideID As Integer = NameParts(1)
            ' The slide is read only so that the confirmation message can name its round.
            Dim Slide As Dictionary(Of String, String) = Controller.DatabaseCustomSlides().GetCustomSlideBySlideID(SlideID, False)

            Dim ConfirmationMessage As String = ""
            If (CurrentSlideGroupType = "Mid Presentation") Then
                ConfirmationMessage = "Permanently delete Custom Slide from round " & Slide.Item("Round") & "?"
            Else
                ConfirmationMessage = "Permanently delete Custom Slide?"
            End If

            If (MessageBox.Show(ConfirmationMessage, "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes) Then
                ' After deletion the list is rebuilt for whichever key is active, which also
                ' refreshes SlideIDList.
                Controller.DatabaseCustomSlides().DeleteSlide(SlideID)
                If (CurrentSlideGroupType = "Mid Presentation") Then
                    UpdateCustomSlideList(CurrentVoteFile)
                Else
                    UpdateCustomSlideList(CurrentSlideGroup)
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - DeleteSlide", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub EditSlide(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim NameParts() As String = sender.Name.Split("_")
            Dim SlideID As Integer = NameParts(1)
            ' CustomSlideCreator2 gets both keys, one of them empty depending on the mode, plus
            ' the slide ID to edit. ShowDialog blocks until the dialog closes, so the rebuild
            ' below sees its changes.
            Dim ccs As New CustomSlideCreator2(CurrentVoteFile, CurrentSlideGroup, SlideID)
            ccs.ShowDialog()
            If (CurrentSlideGroupType = "Mid Presentation") Then
                UpdateCustomSlideList(CurrentVoteFile)
            Else
                UpdateCustomSlideList(CurrentSlideGroup)
            End If
        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - EditSlide", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub MoveUp(sender As Object, e As RoutedEventArgs)
        Try
            Dim NameParts() As String = sender.Name.Split("_")
            Dim SlideID As Integer = NameParts(1)
            Dim Slide As Dictionary(Of String, String) = Controller.DatabaseCustomSlides().GetCustomSlideBySlideID(SlideID, False)
            ' This is the position in the displayed order, not the stored OrderNumber; IndexOf
            ' gives -1 for an ID that is not in the list.
            Dim CurrentSlideListLocation As Integer = SlideIDList.IndexOf(SlideID)

            ' Only a slide with a row above it moves. The first row (index 0) gives -1 and is left
            ' alone, and so is an ID that was not found (-2).
            If (CurrentSlideListLocation - 1 >= 0) And (CurrentSlideListLocation - 1 <= SlideIDList.Count - 1) Then
                Dim SwapSlide As Dictionary(Of String, String) = Controller.DatabaseCustomSlides().GetCustomSlideBySlideID(SlideIDList(CurrentSlideListLocation - 1), False)
                If (CurrentSlideGroupType = "Mid Presentation") Then
                    ' In Mid Presentation mode a slide may only swap with a neighbour in the same
                    ' round and round position, so it cannot cross into another round's block.
                    ' Otherwise nothing changes and the list is not rebuilt.
                    If (Slide.Item("Round") = SwapSlide.Item("Round")) And (Slide.Item("RoundPosition") = SwapSlide.Item("RoundPosition")) Then
                        ' Swaps the two OrderNumber values. For list [7, 9] with orders 5 and 6,
                        ' moving 9 up gives slide 7 order 6 and slide 9 order 5. Both values were
                        ' read before either write, so the first write does not disturb the
                        ' second.
                        Controller.DatabaseCustomSlides().EditCustomSlideOrderNumber(SwapSlide.Item("ID"), Slide.Item("OrderNumber"))
                        Controller.DatabaseCustomSlides().EditCustomSlideOrderNumber(Slide.Item("ID"), SwapSlide.Item("OrderNumber"))
                        UpdateCustomSlideList(CurrentVoteFile)
                    End If
                Else
                    ' Group slides have no rounds, so any two neighbouring rows can swap.
                    Controller.DatabaseCustomSlides().EditCustomSlideOrderNumber(SwapSlide.Item("ID"), Slide.Item("OrderNumber"))
                    Controller.DatabaseCustomSlides().EditCustomSlideOrderNumber(Slide.Item("ID"), SwapSlide.Item("OrderNumber"))
                    UpdateCustomSlideList(CurrentSlideGroup)
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - MoveUp", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub MoveDown(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim NameParts() As String = sender.Name.Split("_")
            Dim SlideID As Integer = NameParts(1)
            Dim Slide As Dictionary(Of String, String) = Controller.DatabaseCustomSlides().GetCustomSlideBySlideID(SlideID, False)
            ' Position of the clicked slide in the displayed order, used to find the row below it.
            Dim CurrentSlideListLocation As Integer = SlideIDList.IndexOf(SlideID)

            ' Only a slide with a row below it moves. With three rows, index 2 gives 3, which is
            ' above Count - 1 = 2, so the last row stays where it is.
            If (CurrentSlideListLocation + 1 >= 0) And (CurrentSlideListLocation + 1 <= SlideIDList.Count - 1) Then
                Dim SwapSlide As Dictionary(Of String, String) = Controller.DatabaseCustomSlides().GetCustomSlideBySlideID(SlideIDList(CurrentSlideListLocation + 1), False)

                If (CurrentSlideGroupType = "Mid Presentation") Then
                    ' Same round and round-position rule as MoveUp, so a slide cannot move down
                    ' into the next round's block.
                    If (Slide.Item("Round") = SwapSlide.Item("Round")) And (Slide.Item("RoundPosition") = SwapSlide.Item("RoundPosition")) Then
                        Controller.DatabaseCustomSlides().EditCustomSlideOrderNumber(SwapSlide.Item("ID"), Slide.Item("OrderNumber"))
                        Controller.DatabaseCustomSlides().EditCustomSlideOrderNumber(Slide.Item("ID"), SwapSlide.Item("OrderNumber"))
                        UpdateCustomSlideList(CurrentVoteFile)
                    End If
                Else
                    Controller.DatabaseCustomSlides().EditCustomSlideOrderNumber(SwapSlide.Item("ID"), Slide.Item("OrderNumber"))
                    Controller.DatabaseCustomSlides().EditCustomSlideOrderNumber(Slide.Item("ID"), SwapSlide.Item("OrderNumber"))
                    UpdateCustomSlideList(CurrentSlideGroup)
                End If
            End If
        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - MoveDown", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub ButtonCreateCustomSlide_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCreateCustomSlide.Click
        Try
            ' A slide ID of -1 opens the creator for a new slide under the current vote file or
            ' group; the list is rebuilt once the dialog closes.
            Dim ccs As New CustomSlideCreator2(CurrentVoteFile, CurrentSlideGroup, -1)
            ccs.ShowDialog()
            If (CurrentSlideGroupType = "Mid Presentation") Then
                UpdateCustomSlideList(CurrentVoteFile)
            Else
                UpdateCustomSlideList(CurrentSlideGroup)
            End If
        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - ButtonCreateCustomSlide", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub HyperlinkRemoveUnmatchedGroups_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkRemoveUnmatchedGroups.Click
        Try
            Dim ConfirmationMessage As String = ""

            ' Builds one name per line, appended under the question in the message box.
            For Each s In UnmatchedGroups
                ConfirmationMessage = ConfirmationMessage & Environment.NewLine & s
            Next

            If (MessageBox.Show("Delete all slides inside the following?" & ConfirmationMessage, "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes) Then
                For Each s In UnmatchedGroups
                    ' Deletes by base file name, the form collected in UpdateVoteFileList.
                    Controller.DatabaseCustomSlides().DeleteSlidesByVoteFile(s)
                Next
            End If

            ' Runs whatever the answer, rebuilding the selector and selecting Global again.
            UpdateVoteFileList()
        Catch ex As Exception
            Controller.LogEvent("CustomSlideSettings - RemoveUnmatchedGroups", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Private Sub RadioButtonSlideTypeMidPresentation_Click(sender As Object, e As RoutedEventArgs) Handles RadioButtonSlideTypeMidPresentation.Click
        ' Switching mode rebuilds the left panel, which selects Global again and reloads the slide
        ' list.
        CurrentSlideGroupType = "Mid Presentation"
        RadioButtonSlideTypeCustomGroup.FontWeight = FontWeights.Normal
        RadioButtonSlideTypeMidPresentation.FontWeight = FontWeights.Bold
        UpdateVoteFileList()
    End Sub

    Private Sub RadioButtonSlideTypeCustomGroup_Click(sender As Object, e As RoutedEventArgs) Handles RadioButtonSlideTypeCustomGroup.Click
        ' Switching to group mode rebuilds the panel with group buttons and selects the first
        ' group, if any exists.
        CurrentSlideGroupType = "Custom Slide Group"
        RadioButtonSlideTypeMidPresentation.FontWeight = FontWeights.Normal
        RadioButtonSlideTypeCustomGroup.FontWeight = FontWeights.Bold
        UpdateCustomSlideGroupList()
    End Sub

    Private Sub ButtonAddSlideGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddSlideGroup.Click
        ' InputBox returns an empty string when cancelled, which the whitespace check treats as no
        ' input.
        Dim input As String = InputBox("Enter the name for your new Slide Group", "New Slide Group")

        If Not String.IsNullOrWhiteSpace(input) Then
            ' The duplicate check is an exact, case-sensitive match against the existing group
            ' names.
            If (Controller.DatabaseCustomSlides().GetCustomSlideGroups().Contains(input)) Then
                MessageBox.Show("A Custom Slide Group with this name already exists. Please choose a different name.", "Warning")
            Else
                Controller.DatabaseCustomSlides().AddCustomSlideGroup(input)
                UpdateCustomSlideGroupList()
                ' The presentation window keeps its own group list, which is refreshed here after
                ' this window's.
                PresentationMainCC.UpdateCustomSlideGroupList()
            End If
        End If
    End Sub

    Private Sub ButtonRemoveSlideGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRemoveSlideGroup.Click
        ' Empty when no group is selected, for example when none exist.
        If Not String.IsNullOrWhiteSpace(CurrentSlideGroup) Then
            ' Used as a go-ahead flag: true for an empty group, or when the user confirms deleting
            ' the group's slides.
            Dim SlideGroupEmpty As Boolean = True

            If (Controller.DatabaseCustomSlides().GetCustomSlidesBySlideGroup(CurrentSlideGroup, False).Count > 0) Then
                SlideGroupEmpty = False

                If (MessageBox.Show("This will delete all slides inside this Slide Group." & Environment.NewLine & "Would you like to continue?", "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes) Then
                    SlideGroupEmpty = True
                End If
            End If

            If (SlideGroupEmpty = True) Then
                ' Slides are deleted before the group itself, then both group lists are rebuilt.
                Controller.DatabaseCustomSlides().DeleteSlidesBySlideGroup(CurrentSlideGroup)
                Controller.DatabaseCustomSlides().DeleteSlideGroup(CurrentSlideGroup)
                UpdateCustomSlideGroupList()
                PresentationMainCC.UpdateCustomSlideGroupList()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the selector on each load in Mid Presentation mode and selects Global again; in
    ''' group mode the list is left as it is.
    ''' </summary>
    Private Sub CustomSlidesSettings2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If (CurrentSlideGroupType = "Mid Presentation") Then
            UpdateVoteFileList()
        End If
    End Sub

End Class
