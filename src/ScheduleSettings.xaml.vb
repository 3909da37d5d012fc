' Manages named schedules and the ordered items inside each one. UpdateScheduleList builds one
' radio button per schedule and checks the first; that button's Checked handler sets
' CurrentSchedule and calls UpdateScheduleItemList, which rebuilds one row per item. Each row's
' buttons and arrow images carry the item's database ID in their Name, and every row handler
' splits that name on "_" to recover the ID. ScheduleItemIDList is rebuilt alongside the rows and
' mirrors their display order, so MoveUp and MoveDown can find a row's neighbour. Each change that
' edits the database then rebuilds the affected list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class ScheduleSettings
    ''' <summary>
    ''' Single Controller instance used throughout for schedule and custom slide database calls, the
    ''' known vote file names, and error logging.
    ''' </summary>
    Dim Controller As New Controller
    Public Votes As New VoteClass

    ''' <summary>
    ''' Name of the schedule whose radio button was last checked; stays empty until one is checked,
    ''' and ButtonRemoveSchedule_Click does nothing while it is blank.
    ''' </summary>
    Dim CurrentSchedule As String = ""
    ''' <summary>
    ''' Item IDs in the same order as the rows in StackPanelScheduleItemList, so index i is the i-th
    ''' row shown; MoveUp and MoveDown rely on this to pick the neighbouring item.
    ''' </summary>
    Dim ScheduleItemIDList As New List(Of Integer)

    ''' <summary>
    ''' Filling the schedule list here also loads the first schedule's items, because checking its
    ''' radio button raises SetCurrentSchedule.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        UpdateScheduleList()
    End Sub


    ''' <summary>
    ''' Rebuilds every row for CurrentSchedule from the database, in the order the database call
    ''' returns the items, and registers each row's controls by name in this element's namescope.
    ''' </summary>
    Private Sub UpdateScheduleItemList()
        Try

            StackPanelScheduleItemList.Children.Clear()
            ' Cleared together with the panel so the ID list and the rows stay index-aligned.
            ScheduleItemIDList.Clear()
            Dim ScheduleItems As List(Of Dictionary(Of String, String)) = Controller.DatabaseSchedule.GetScheduleItemsByScheduleName(CurrentSchedule, False)
            Dim n As Integer = 0
            Dim itemIsGood As Boolean = True
            ' Each item becomes a Border holding a four-column Grid: move arrows, item type, item
            ' name, and the Edit/Delete buttons.
            For Each o As Dictionary(Of String, String) In ScheduleItems
                itemIsGood = True
                Dim VoteFileText As New TextBlock

                Dim VoteFileName As New TextBlock

                Dim ImageMoveUp As New Image
                Dim ImageMoveDown As New Image
                Dim ButtonDeleteSlide As New Button
                Dim ButtonEditSlide As New Button


                Dim WrapPanelButtons As New WrapPanel

                Dim MoveArrows As New StackPanel
                Dim Border As New Border

                Dim MainGrid As New Grid

                ' The ID after the "_" is what DeleteScheduleItem, EditScheduleItem, MoveUp and
                ' MoveDown read back from sender.Name, so these names must keep a single "_"
                ' followed by the ID.
                VoteFileText.Name = "TextBlockPresentationType_" & o("ID")
                VoteFileName.Name = "TextBlockPresenationName_" & o("ID")
                ButtonDeleteSlide.Name = "ButtonDeleteSlide_" & o("ID")
                ButtonEditSlide.Name = "ButtonEditSlide_" & o("ID")

                ImageMoveUp.Name = "ImageMoveUp_" & o("ID")
                ImageMoveDown.Name = "ImageMoveDown_" & o("ID")

                ' The ID string from the dictionary is converted to Integer when added.
                ScheduleItemIDList.Add(o("ID"))

                VoteFileText.FontSize = 20
                VoteFileName.FontSize = 20
                ButtonDeleteSlide.FontSize = 15
                ButtonEditSlide.FontSize = 15


                VoteFileText.Margin = New Thickness(5)
                VoteFileName.Margin = New Thickness(5)
                ButtonDeleteSlide.Margin = New Thickness(5)
                ButtonEditSlide.Margin = New Thickness(5)
                Border.Margin = New Thickness(5)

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

                ' Column 2 gets no explicit width, so it keeps the default star sizing and takes
                ' whatever width the three fixed columns (30, 150, 120) leave.
                MainGrid.ColumnDefinitions.Add(New ColumnDefinition)
                MainGrid.ColumnDefinitions(0).Width = New GridLength(30)
                MainGrid.ColumnDefinitions.Add(New ColumnDefinition)
                MainGrid.ColumnDefinitions(1).Width = New GridLength(150)
                MainGrid.ColumnDefinitions.Add(New ColumnDefinition)
                MainGrid.ColumnDefinitions.Add(New ColumnDefinition)
                MainGrid.ColumnDefinitions(3).Width = New GridLength(120)


                ' Three cases: a vote file, a custom slide group, or anything else, which is shown
                ' as "{Not Set}". A failed lookup in either known case also marks the item as bad.
                If o("PresentationType") = "VoteFile" Then

                    VoteFileText.Text = "Votes"


                    ' A vote file counts as present only when its name appears in
                    ' Controller.VoteFileList; otherwise the name is shown with a "{Not Found}"
                    ' prefix.
                    If Controller.VoteFileList.Contains(o("VoteFileName")) Then

                        VoteFileName.Text = o("VoteFileName")
                        VoteFileName.ToolTip = o("VoteFileName")

                    Else
                        VoteFileName.Text = "{Not Found} " + o("VoteFileName")
                        Border.ToolTip = o("VoteFileName") + " - This Vote File could not be found. Please select it again or delete this schedule item."
                        itemIsGood = False
                    End If



                ElseIf o("PresentationType") = "CustomSlideGroup" Then

                    VoteFileText.Text = "Custom Slide"

                    ' An empty or whitespace group name from the lookup is treated as a missing
                    ' group.
                    Dim CustomSlideGroupName = Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(o("CustomSlideGroupID"))

                    If Not String.IsNullOrWhiteSpace(CustomSlideGroupName) Then
                        VoteFileName.Text = CustomSlideGroupName

                    Else
                        VoteFileName.Text = "{Not Found}"
                        Border.ToolTip = "This Custom Slide Group could not be found. Please select it again or delete this schedule item."
                        itemIsGood = False
                    End If


                Else
                    VoteFileText.Text = "{Not Set}"
                    Border.ToolTip = "This Schedule Item is invalid. Please edit or delete this schedule item."
                    itemIsGood = False
                End If

                VoteFileText.FontWeight = FontWeights.SemiBold

                ' Both branches draw the same border; only the background differs, so bad items
                ' stand out in red.
                If itemIsGood = True Then
                    Border.BorderThickness = New Thickness(2)
                    Border.BorderBrush = Brushes.Black
                    Border.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#EDECEE"))
                Else
                    Border.BorderThickness = New Thickness(2)
                    Border.BorderBrush = Brushes.Black
                    Border.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#f45050"))
                End If


                ButtonDeleteSlide.Content = "Delete"
                ButtonEditSlide.Content = "Edit"
                ButtonDeleteSlide.HorizontalAlignment = HorizontalAlignment.Center
                ButtonEditSlide.HorizontalAlignment = HorizontalAlignment.Center
                ImageMoveUp.HorizontalAlignment = HorizontalAlignment.Center
                ImageMoveDown.HorizontalAlignment = HorizontalAlignment.Center

                WrapPanelButtons.VerticalAlignment = Windows.VerticalAlignment.Center
                MoveArrows.VerticalAlignment = Windows.VerticalAlignment.Center
                VoteFileText.VerticalAlignment = Windows.VerticalAlignment.Center
                VoteFileName.VerticalAlignment = Windows.VerticalAlignment.Center
                Grid.SetRow(Border, n)
                Grid.SetColumn(VoteFileText, 1)
                Grid.SetColumn(VoteFileName, 2)
                Grid.SetColumn(MoveArrows, 0)
                Grid.SetColumn(WrapPanelButtons, 3)


                ' The same handlers serve every row; each tells rows apart only by the sender's
                ' Name.
                AddHandler ButtonDeleteSlide.Click, AddressOf DeleteScheduleItem
                AddHandler ButtonEditSlide.Click, AddressOf EditScheduleItem

                AddHandler ImageMoveUp.MouseUp, AddressOf MoveUp
                AddHandler ImageMoveDown.MouseUp, AddressOf MoveDown

                MoveArrows.Children.Add(ImageMoveUp)
                MoveArrows.Children.Add(ImageMoveDown)
                WrapPanelButtons.Children.Add(ButtonEditSlide)
                WrapPanelButtons.Children.Add(ButtonDeleteSlide)

                MainGrid.Children.Add(WrapPanelButtons)
                MainGrid.Children.Add(VoteFileText)
                MainGrid.Children.Add(VoteFileName)
                MainGrid.Children.Add(MoveArrows)


                Border.Child = MainGrid

                StackPanelScheduleItemList.Children.Add(Border)

                ' RegisterName throws if the name is already registered in this namescope, and an
                ' earlier rebuild will have registered the same ID. The type TextBlock's name is
                ' used as the sign that the whole set of six names exists, so all six are removed
                ' before registering again.
                If Me.FindName("TextBlockPresentationType_" & o("ID")) IsNot Nothing Then
                    Me.UnregisterName("TextBlockPresentationType_" & o("ID"))
                    Me.UnregisterName("TextBlockPresentationName_" & o("ID"))
                    Me.UnregisterName("ButtonDeleteSlide_" & o("ID"))
                    Me.UnregisterName("ButtonEditSlide_" & o("ID"))
                    Me.UnregisterName("ImageMoveUp_" & o("ID"))
                    Me.UnregisterName("ImageMoveDown_" & o("ID"))

                End If
                Me.RegisterName("TextBlockPresentationType_" & o("ID"), VoteFileText)
                Me.RegisterName("TextBlockPresentationName_" & o("ID"), VoteFileName)
                Me.RegisterName("ButtonDeleteSlide_" & o("ID"), ButtonDeleteSlide)
                Me.RegisterName("ButtonEditSlide_" & o("ID"), ButtonEditSlide)
                Me.RegisterName("ImageMoveUp_" & o("ID"), ImageMoveUp)
                Me.RegisterName("ImageMoveDown_" & o("ID"), ImageMoveDown)

                ' Row counter, advanced once per item.
                n = n + 1

            Next



        Catch ex As Exception
            ' Any exception stops the loop; rows built before the failure stay on screen, and the
            ' error is logged and shown.
            Controller.LogEvent("ScheduleItemSettings - UpdateScheduleItemList", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Clears both panels and adds one radio button per schedule name. Checking the first button
    ''' raises SetCurrentSchedule, which loads that schedule's items, so after any refresh the first
    ''' schedule is selected.
    ''' </summary>
    Private Sub UpdateScheduleList()
        Try
            StackPanelScheduleItemList.Children.Clear()
            StackPanelScheduleList.Children.Clear()

            Dim i As Integer = 0
            For Each ScheduleName In Controller.DatabaseSchedule.GetScheduleNames()

                Dim rb As New RadioButton
                rb.Content = ScheduleName
                rb.ToolTip = ScheduleName
                rb.Margin = New Thickness(4)

                ' Attached before IsChecked is set below, so checking the first button already
                ' runs this handler.
                AddHandler rb.Checked, AddressOf SetCurrentSchedule

                StackPanelScheduleList.Children.Add(rb)
                If i = 0 Then
                    rb.IsChecked = True

                End If

                i += 1
            Next

            ' With no schedules nothing is checked and the item list stays cleared, so adding an
            ' item is disabled.
            If i = 0 Then
                ButtonAddScheduleItem.IsEnabled = False

            Else
                ButtonAddScheduleItem.IsEnabled = True
            End If
        Catch ex As Exception
            Controller.LogEvent("ScheduleSettings - UpdateScheduleList", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when a button becomes checked, not unchecked; sender.Content is read late-bound
    ''' and holds the schedule name set in UpdateScheduleList.
    ''' </summary>
    Private Sub SetCurrentSchedule(sender As Object, e As RoutedEventArgs)
        CurrentSchedule = sender.Content

        UpdateScheduleItemList()

    End Sub

    ''' <summary>
    ''' Reads the item ID from the clicked button's name and looks the item up to build a
    ''' confirmation message for its type. The item is deleted and the rows rebuilt only on Yes.
    ''' </summary>
    Private Sub DeleteScheduleItem(sender As Object, e As RoutedEventArgs)
        Try
            ' For example, a sender named "ButtonDeleteSlide_42" splits into "ButtonDeleteSlide"
            ' and "42", and parts(1) converts to 42.
            Dim parts As String() = sender.Name.Split("_")
            Dim scheduleID As Integer = parts(1)

            Dim Item As Dictionary(Of String, String) = Controller.DatabaseSchedule.GetScheduleItemByScheduleItemID(scheduleID, False)
            Dim dialogText As String = ""

            If Item("PresentationType") = "VoteFile" Then
                dialogText = "Remove Vote File '" & Item("VoteFileName") & "' from Schedule?" & Environment.NewLine &
                    "Note: This will not delete the vote file from your computer, it will just be removed from this schedule."
            ElseIf Item("PresentationType") = "CustomSlideGroup" Then
                dialogText = "Remove Custom Slide Group '" & Controller.DatabaseCustomSlides.GetCustomSlideGroupNameByGroupID(Item("CustomSlideGroupID")) & "' from Schedule?" & Environment.NewLine &
                    "Note: This will not delete the custom slides from your computer, it will just be removed from this schedule."
            Else
                dialogText = "Remove Schedule Item?"
            End If

            If MessageBox.Show(dialogText, "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                Controller.DatabaseSchedule.DeleteScheduleItem(scheduleID)

                UpdateScheduleItemList()
            End If
        Catch ex As Exception
            Controller.LogEvent("ScheduleSettings - DeleteScheduleItem", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens ScheduleItemCreator modally for this item and rebuilds the rows once it closes,
    ''' however the dialog was closed.
    ''' </summary>
    Private Sub EditScheduleItem(sender As Object, e As RoutedEventArgs)
        Try
            Dim parts As String() = sender.Name.Split("_")
            Dim ScheduleID As Integer = parts(1)

            Dim w As New ScheduleItemCreator(CurrentSchedule, ScheduleID)
            w.ShowDialog()

            UpdateScheduleItemList()
        Catch ex As Exception
            Controller.LogEvent("ScheduleSettings - EditScheduleItem", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Moves a row up by swapping its OrderNumber with the row directly above it. For example, with
    ''' ScheduleItemIDList [7, 3, 9], clicking up on item 3 gives index 1, so item 7 takes 3's order
    ''' number and 3 takes 7's.
    ''' </summary>
    Private Sub MoveUp(sender As Object, e As RoutedEventArgs)
        Try
            Dim parts As String() = sender.Name.Split("_")
            Dim ScheduleId As Integer = parts(1)

            Dim ItemIsCurrent As Dictionary(Of String, String) = Controller.DatabaseSchedule.GetScheduleItemByScheduleItemID(ScheduleId, False)

            Dim index As Integer = ScheduleItemIDList.IndexOf(ScheduleId) ' we know the index now so the ScheduleItemList should already be a correct version 

            ' At the top row index is 0, so index - 1 is -1 and nothing changes; an ID not in the
            ' list gives IndexOf -1 and also fails.
            If index - 1 >= 0 And index - 1 <= ScheduleItemIDList.Count - 1 Then
                Dim ItemIsAbove As Dictionary(Of String, String) = Controller.DatabaseSchedule.GetScheduleItemByScheduleItemID(ScheduleItemIDList(index - 1), False)

                ' Both order numbers were read into dictionaries before either write, so the
                ' second update still uses the original value.
                Controller.DatabaseSchedule.EditScheduleItemOrderNumber(ItemIsAbove("ID"), ItemIsCurrent("OrderNumber"))
                Controller.DatabaseSchedule.EditScheduleItemOrderNumber(ItemIsCurrent("ID"), ItemIsAbove("OrderNumber"))

                UpdateScheduleItemList()

            End If

        Catch ex As Exception
            Controller.LogEvent("ScheduleSettings - MoveUp", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of MoveUp that swaps OrderNumber with the row directly below. On the last row index +
    ''' 1 equals Count, which fails the check, so nothing changes.
    ''' </summary>
    Private Sub MoveDown(sender As Object, e As RoutedEventArgs)
        Try
            Dim parts As String() = sender.Name.Split("_")
            Dim ScheduleId As Integer = parts(1)

            Dim ItemIsCurrent As Dictionary(Of String, String) = Controller.DatabaseSchedule.GetScheduleItemByScheduleItemID(ScheduleId, False)

            Dim index As Integer = ScheduleItemIDList.IndexOf(ScheduleId) ' we know the index now so the ScheduleItemList should already be a correct version 

            If index + 1 >= 0 And index + 1 <= ScheduleItemIDList.Count - 1 Then

                Dim ItemIsBelow As Dictionary(Of String, String) = Controller.DatabaseSchedule.GetScheduleItemByScheduleItemID(ScheduleItemIDList(index + 1), False)

                ' As in MoveUp, both order numbers were read before either write, so the two
                ' values are exchanged rather than overwritten.
                Controller.DatabaseSchedule.EditScheduleItemOrderNumber(ItemIsBelow("ID"), ItemIsCurrent("OrderNumber"))
                Controller.DatabaseSchedule.EditScheduleItemOrderNumber(ItemIsCurrent("ID"), ItemIsBelow("OrderNumber"))

                UpdateScheduleItemList()

            End If

        Catch ex As Exception
            Controller.LogEvent("ScheduleSettings - MoveDown", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Asks for a name and adds the schedule only when it is not blank and no existing schedule has
    ''' exactly that name. Cancelling the input box gives an empty string, which is ignored.
    ''' </summary>
    Private Sub ButtonAddSchedule_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddSchedule.Click
        Dim scheduleName As String = InputBox("Enter the name for your new Schedule", "New Schedule", "")

        If Not String.IsNullOrWhiteSpace(scheduleName) Then
            If Controller.DatabaseSchedule.GetScheduleNames().Contains(scheduleName) Then
                MessageBox.Show("A Schedule with this name already exists. Please choose a different name.", "Warning")
            Else
                Controller.DatabaseSchedule().AddSchedule(scheduleName)

                ' Refreshes this list, which reselects the first schedule, and the list kept by
                ' PresentationMainCC.
                UpdateScheduleList()
                PresentationMainCC.UpdateScheduleList()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when the current schedule still has items; an empty schedule is
    ''' removed at once.
    ''' </summary>
    Private Sub ButtonRemoveSchedule_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRemoveSchedule.Click

        If Not String.IsNullOrWhiteSpace(CurrentSchedule) Then

            Dim canDeleteScheduleItems As Boolean = True
            If Controller.DatabaseSchedule.GetScheduleItemsByScheduleName(CurrentSchedule, False).Count > 0 Then
                canDeleteScheduleItems = False

                If MessageBox.Show("This will delete this schedule, all Vote Files and Custom Slides inside this schedule will not be affected." & Environment.NewLine &
                       "Would you like to continue?", "Confirm Deletion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    canDeleteScheduleItems = True
                End If


            End If

            If canDeleteScheduleItems Then
                ' Items are deleted before the schedule itself, so no items remain under a removed
                ' schedule name.
                Controller.DatabaseSchedule.DeleteScheduleItemsByScheduleName(CurrentSchedule) ' this gets rid of any schedule items inside this schedule 
                Controller.DatabaseSchedule.DeleteSchedule(CurrentSchedule) 'this gets rid of the schedule 

                ' Both lists are rebuilt, and the first remaining schedule becomes current through
                ' its Checked handler.
                UpdateScheduleList()
                PresentationMainCC.UpdateScheduleList()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens ScheduleItemCreator with -1 in place of the item ID that EditScheduleItem passes, then
    ''' rebuilds the rows after the dialog closes.
    ''' </summary>
    Private Sub ButtonAddScheduleItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddScheduleItem.Click
        Dim w As New ScheduleItemCreator(CurrentSchedule, -1)

        w.ShowDialog()

        UpdateScheduleItemList()
    End Sub


End Class
