' Builds a new custom slide or edits an existing one, holding its text and image elements in two
' in-memory lists. Those lists drive both the on-screen element list and a live preview. The
' constructor chooses the mode from its arguments: a new slide for a vote file, a new slide for a
' slide group, or editing a stored slide by ID, which is first loaded from the database. The add
' and delete handlers change the lists, set a change flag and call UpdateElementList, which
' rebuilds the rows, applies the element limit and refreshes the preview through
' UpdateCustomSlideSample. ButtonSave_Click checks the round and title, then inserts a new slide
' with its content or updates the existing one, rewriting text or images only when their flag was
' set.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.IO.Compression
Imports System.IO

Public Class CustomSlideCreator2

    ''' <summary>
    ''' Gives this window its database access, preferences and event logging, and is used by every
    ''' method below.
    ''' </summary>
    Dim Controller As New Controller
    Public Votes As New VoteClass 'Only a copy of votes is contained in this class

    ''' <summary>
    ''' Held as a field so that ButtonAddImage_Click reuses one dialog instance across clicks.
    ''' </summary>
    Dim OpenFileDialogImages As New Microsoft.Win32.OpenFileDialog()

    ''' <summary>
    ''' Stays False until the last step of the constructor, so the fill-type radio handler refreshes
    ''' the preview only after the window has been filled.
    ''' </summary>
    Dim PreFillComplete As Boolean = False

    ''' <summary>
    ''' Because of the ElseIf in the constructor, at most one of CurrentVoteFile and
    ''' CurrentSlideGroup is set, with the vote file winning. Both are passed as they are to
    ''' AddSlide and EditSlide, so the unset one goes as Nothing.
    ''' </summary>
    Dim CurrentVoteFile As String = Nothing
    Dim CurrentSlideGroup As String = Nothing
    ''' <summary>
    ''' Stays -1 unless the constructor gets a SlideID above zero, which then becomes the key for
    ''' every load and edit call.
    ''' </summary>
    Dim CurrentSlideID As String = -1
    ''' <summary>
    ''' Defaults to 1 and is overwritten by the stored Round when editing. It reaches TextBoxRound
    ''' only at the end of the constructor.
    ''' </summary>
    Dim CurrentRound As Integer = 1

    ''' <summary>
    ''' The two "new" flags exclude each other. IsEditingSlide is set independently and decides
    ''' which branch of ButtonSave_Click runs.
    ''' </summary>
    Dim IsNewVoteFileSlide As Boolean = False
    Dim IsNewSlideGroupSlide As Boolean = False
    Dim IsEditingSlide As Boolean = False
    Dim OverrideSlideFolderName As String = ""

    Dim ImageChanged As Boolean = False

    ''' <summary>
    ''' Replaced by a fresh instance every time UpdateCustomSlideSample runs.
    ''' </summary>
    Dim CurrentCustomSlideObject As CustomSlideTemplate

    ''' <summary>
    ''' True while the text-entry overlay is shown. The cancel handler only hides the overlay and
    ''' clears the text when this is set.
    ''' </summary>
    Dim OverlayActive As Boolean = False
    ''' <summary>
    ''' Keeps the raw text, including line breaks, in entry order. Each entry's index is encoded in
    ''' the name of its delete icon.
    ''' </summary>
    Dim TextElements As New List(Of String)
    ''' <summary>
    ''' Images loaded from the database are held as the custom slides folder path plus the stored
    ''' name. Files picked in the dialog keep the full path they were picked from.
    ''' </summary>
    Dim ImageElements As New List(Of String)
    ''' <summary>
    ''' Set by any add or delete. Save rewrites text or reconciles images only when the matching
    ''' flag is True, and a new slide ignores both flags.
    ''' </summary>
    Dim TextElementsChanged As Boolean = False
    Dim ImageElementsChanged As Boolean = False
    Dim ConfirmedImagesToImport As New List(Of String)

    ''' <summary>
    ''' A non-empty VoteFile takes priority over SlideGroup. A SlideID above zero adds editing mode,
    ''' overwrites the header with the ID and loads the stored slide.
    ''' </summary>
    Public Sub New(VoteFile As String, SlideGroup As String, SlideID As Integer)

        ' Diese Methode wurde zum Entwerfen des Designers benötigt.
        InitializeComponent()

        ' Hidden until UpdateElementList finds exactly one image and no text.
        WrapPanelImageFillType.Visibility = Windows.Visibility.Hidden

        If Not String.IsNullOrWhiteSpace(VoteFile) Then
            'A new slide from a vote file
            IsNewVoteFileSlide = True
            CurrentVoteFile = VoteFile
            TextBlockCustomSlideHeader.Text = "New Custom Slide - " & CurrentVoteFile
        ElseIf Not String.IsNullOrWhiteSpace(SlideGroup) Then
            'A new slide from a slide group
            IsNewSlideGroupSlide = True
            CurrentSlideGroup = SlideGroup
            ' Hidden for slide-group slides, whose order number on save depends only on the group
            ' and not on round or position.
            WrapPanelRoundSelectionWrapper.Visibility = Windows.Visibility.Collapsed
            TextBlockCustomSlideHeader.Text = "New Custom Slide - " & CurrentSlideGroup
        End If

        If SlideID > 0 Then
            'There is a preexisting slide to be editing
            IsEditingSlide = True
            CurrentSlideID = SlideID
            TextBlockCustomSlideHeader.Text = "Editing Custom Slide - " & CurrentSlideID
            ' Runs before TextBoxRound is set below, so the round read from the database is the
            ' one displayed.
            PreFillSlideDetails()
        End If

        TextBoxRound.Text = CurrentRound

        PreFillComplete = True

    End Sub

    ''' <summary>
    ''' Loads the slide row, its text rows and its image rows for CurrentSlideID into the controls
    ''' and lists, then rebuilds the list once. If anything throws, the error is logged and shown,
    ''' and the fields not yet reached keep their designer defaults.
    ''' </summary>
    Private Sub PreFillSlideDetails()

        Try

            'Populate all the data if the slide exists
            Dim SlideDataRaw = Controller.DatabaseCustomSlides.GetCustomSlideBySlideID(CurrentSlideID, True)
            CurrentRound = SlideDataRaw.Item("Round")
            TextBoxSlideTitle.Text = SlideDataRaw.Item("SlideTitle")
            CheckBoxContentHidden.IsChecked = SlideDataRaw.Item("Hidden")
            CheckBoxFullScreen.IsChecked = SlideDataRaw.Item("FullScreen")
            CheckBoxHideTitle.IsChecked = SlideDataRaw.Item("HideTitle")
            ' Only the value "UniformToFill" selects the Fill radio button. Any other stored value
            ' leaves the default choice.
            If SlideDataRaw.Item("ImageFillType") = "UniformToFill" Then
                RadioButtonImageFillTypeFill.IsChecked = True
            End If

            ' Stored position 0 selects the first combo entry and 1 selects the second. Any other
            ' value leaves the combo as designed.
            If SlideDataRaw.Item("RoundPosition") = 0 Then
                ComboBoxRoundPosition.SelectedIndex = 0
            ElseIf SlideDataRaw.Item("RoundPosition") = 1 Then
                ComboBoxRoundPosition.SelectedIndex = 1
            End If

            'Get Text elements
            Dim SlideTextRaw = Controller.DatabaseCustomSlides.GetSlideTextElements(CurrentSlideID)
            For Each SlideTextElement In SlideTextRaw
                TextElements.Add(SlideTextElement.Item("SlideText"))
            Next

            'Get Image elements
            Dim SlideImageRaw = Controller.DatabaseCustomSlides.GetSlideImageElements(CurrentSlideID)
            ' Images whose file no longer exists in the custom slides folder are dropped without
            ' notice. Their database rows stay until a later image change makes save delete rows
            ' that are missing from the list.
            For Each SlideImageElement In SlideImageRaw
                'Check the image still exist
                If File.Exists(Controller.Preferences.ProjectFolderImagesCustomSlides & SlideImageElement.Item("ImageName")) Then
                    ImageElements.Add(Controller.Preferences.ProjectFolderImagesCustomSlides & SlideImageElement.Item("ImageName"))
                End If
            Next

            UpdateElementList()

        Catch ex As Exception
            Controller.LogEvent("CustomSlideCreator - PreFillSlideDetails", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds every row from scratch. Each row is a cross icon plus a label, and the icon is
    ''' named "ImageDeleteText_n" or "ImageDeleteImage_n", where n restarts at 0 for each list.
    ''' After any removal the rebuilt names again match list positions, which the delete handlers
    ''' rely on.
    ''' </summary>
    Private Sub UpdateElementList()

        Try

            StackPanelSlideContentList.Children.Clear()

            'Text
            Dim Count As Integer = 0
            For Each TextBlock In TextElements
                Dim ContentWrapper As New WrapPanel
                Dim ContentText As New TextBlock
                Dim DeleteElement As New System.Windows.Controls.Image

                'Delete image element
                DeleteElement.Source = New BitmapImage(New Uri("img\cross.png", UriKind.Relative))
                DeleteElement.Height = 10
                DeleteElement.Width = 10
                DeleteElement.Cursor = System.Windows.Input.Cursors.Hand
                DeleteElement.Name = "ImageDeleteText_" & Count
                DeleteElement.HorizontalAlignment = HorizontalAlignment.Left
                DeleteElement.VerticalAlignment = VerticalAlignment.Center
                DeleteElement.ToolTip = "Delete Element"
                AddHandler DeleteElement.MouseLeftButtonUp, AddressOf DeleteTextElement

                ' Line breaks become spaces so each row stays on one line, and the replacement
                ' keeps the length unchanged. For example, a 40-character text shows its first 27
                ' characters plus " ..." inside quotes, with the full text in the tooltip.
                If TextBlock.Length > 30 Then
                    ContentText.Text = Chr(34) & TextBlock.Replace(vbCr, " ").Replace(vbLf, " ").Substring(0, 27) & " ..." & Chr(34)
                Else
                    ContentText.Text = Chr(34) & TextBlock.Replace(vbCr, " ").Replace(vbLf, " ") & Chr(34)
                End If
                ContentText.ToolTip = TextBlock
                ContentText.FontSize = 18
                ContentText.VerticalAlignment = VerticalAlignment.Center
                ContentText.Margin = New Thickness(2, 0, 0, 0)

                ContentWrapper.Children.Add(DeleteElement)
                ContentWrapper.Children.Add(ContentText)
                StackPanelSlideContentList.Children.Add(ContentWrapper)
                Count += 1
            Next

            'Images
            Count = 0
            For Each Image In ImageElements
                Dim ContentWrapper As New WrapPanel
                Dim ContentText As New TextBlock
                Dim DeleteElement As New System.Windows.Controls.Image

                'Delete image element
                DeleteElement.Source = New BitmapImage(New Uri("img\cross.png", UriKind.Relative))
                DeleteElement.Height = 10
                DeleteElement.Width = 10
                DeleteElement.Cursor = System.Windows.Input.Cursors.Hand
                DeleteElement.Name = "ImageDeleteImage_" & Count
                DeleteElement.HorizontalAlignment = HorizontalAlignment.Left
                DeleteElement.VerticalAlignment = VerticalAlignment.Center
                DeleteElement.ToolTip = "Delete Element"
                AddHandler DeleteElement.MouseLeftButtonUp, AddressOf DeleteImageElement

                ' Only the file name is shown, shortened by the same 27-character rule as text,
                ' for example a 35-character name becomes 27 characters plus " ...".
                If Path.GetFileName(Image).Length > 30 Then
                    ContentText.Text = Path.GetFileName(Image).Substring(0, 27) & " ..."
                Else
                    ContentText.Text = Path.GetFileName(Image)
                End If
                ContentText.ToolTip = Path.GetFileName(Image)
                ContentText.FontSize = 18
                ContentText.VerticalAlignment = VerticalAlignment.Center
                ContentText.Margin = New Thickness(2, 0, 0, 0)

                ContentWrapper.Children.Add(DeleteElement)
                ContentWrapper.Children.Add(ContentText)
                StackPanelSlideContentList.Children.Add(ContentWrapper)
                Count += 1
            Next

            ' The limit of four counts text and images together, so 3 texts and 1 image disable
            ' both add buttons.
            If TextElements.Count + ImageElements.Count >= 4 Then
                ButtonAddText.IsEnabled = False
                ButtonAddImage.IsEnabled = False
            Else
                ButtonAddText.IsEnabled = True
                ButtonAddImage.IsEnabled = True
            End If

            'Only show Image fil type if a single image is selected, and there is no text elements
            If ImageElements.Count = 1 And TextElements.Count = 0 Then
                WrapPanelImageFillType.Visibility = Windows.Visibility.Visible
            Else
                WrapPanelImageFillType.Visibility = Windows.Visibility.Hidden
            End If

            UpdateCustomSlideSample()

        Catch ex As Exception
            Controller.LogEvent("CustomSlideCreator - UpdateElementList", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the list index from the text after "_" in the clicked icon's name. After confirmation
    ''' it removes that entry, flags the text as changed and rebuilds the list so the icons are
    ''' renumbered. Any exception, for example from an index outside the list, is logged and shown.
    ''' </summary>
    Private Sub DeleteTextElement(sender As Object, e As EventArgs)
        Try
            Dim ImageText As String() = sender.Name.Split("_")

            If IsNumeric(ImageText(1) And Not String.IsNullOrWhiteSpace(TextElements.ElementAt(ImageText(1)))) Then
                If MessageBox.Show("Delete Text Element?", "Delete Text", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    TextElements.RemoveAt(ImageText(1))
                    TextElementsChanged = True
                    UpdateElementList()
                End If
            End If

        Catch ex As Exception
            Controller.LogEvent("Presentation Images - DeleteTextElement", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as DeleteTextElement, but for ImageElements and the image change flag.
    ''' Only the list entry is removed here, and any database change waits for save.
    ''' </summary>
    Private Sub DeleteImageElement(sender As Object, e As EventArgs)
        Try
            Dim ImageText As String() = sender.Name.Split("_")

            If IsNumeric(ImageText(1) And Not String.IsNullOrWhiteSpace(ImageElements.ElementAt(ImageText(1)))) Then
                If MessageBox.Show("Delete Image Element?", "Delete Image", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    ImageElements.RemoveAt(ImageText(1))
                    ImageElementsChanged = True
                    UpdateElementList()
                End If
            End If

        Catch ex As Exception
            Controller.LogEvent("Presentation Images - DeleteImageElement", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Both checks run before anything is saved, so a bad round and an empty title show two
    ''' messages in turn, and nothing is written.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
        Try
            Dim RoundNumber As Integer = 1
            Dim ValidRound As Boolean = True

            If IsNumeric(TextBoxRound.Text) Then
                RoundNumber = TextBoxRound.Text
            Else
                MessageBox.Show("Round not valid", "Error")
                ValidRound = False
            End If

            If String.IsNullOrWhiteSpace(TextBoxSlideTitle.Text) Then
                MessageBox.Show("Slide Title Not Entered", "Error")
                ValidRound = False
            End If

            If ValidRound Then
                If Not IsEditingSlide Then
                    Dim RoundPosition As String = ""

                    ' The combo entry's text picks the position: "Start" gives 0 and "End" gives
                    ' 1. If neither word appears, the position stays an empty string.
                    If TryCast(ComboBoxRoundPosition.SelectedValue, ComboBoxItem).Content.IndexOf("Start") > -1 Then
                        RoundPosition = 0
                    ElseIf TryCast(ComboBoxRoundPosition.SelectedValue, ComboBoxItem).Content.IndexOf("End") > -1 Then
                        RoundPosition = 1
                    End If

                    ' Saved as "UniformToFill" only for a single image with no text and Fill
                    ' chosen. Otherwise it is "Fit", even if Fill is still checked from an earlier
                    ' layout.
                    Dim ImageFillType = "Fit"
                    If ImageElements.Count = 1 And TextElements.Count = 0 Then
                        If RadioButtonImageFillTypeFill.IsChecked Then
                            ImageFillType = "UniformToFill"
                        End If
                    End If


                    ' A vote-file slide goes after the last slide with the same vote file, round
                    ' and position, and a slide-group slide goes after the last one in its group.
                    ' For example, a last order of 3 gives 4, and the fallback is 1.
                    Dim NewOrderNumber As Integer = 1

                    If IsNewVoteFileSlide Then
                        NewOrderNumber = Controller.DatabaseCustomSlides.GetLastOrderNumberVoteFile(CurrentVoteFile, RoundNumber, RoundPosition) + 1
                    ElseIf IsNewSlideGroupSlide Then
                        NewOrderNumber = Controller.DatabaseCustomSlides.GetLastOrderNumberSlideGroup(CurrentSlideGroup) + 1
                    End If

                    Dim NewSlideID As Integer = 0
                    ' AddSlide returns the new ID, and content is written only when it is above
                    ' zero. The window closes either way.
                    NewSlideID = Controller.DatabaseCustomSlides.AddSlide(TextBoxSlideTitle.Text, CheckBoxHideTitle.IsChecked, CheckBoxContentHidden.IsChecked, CheckBoxFullScreen.IsChecked, ImageFillType, CurrentVoteFile, CurrentSlideGroup, RoundNumber, RoundPosition, NewOrderNumber)

                    'Add content to slide if new slide created
                    If NewSlideID > 0 Then
                        For Each TextBlock In TextElements
                            Controller.DatabaseCustomSlides.AddSlideContentText(NewSlideID, TextBlock)
                        Next

                        For Each Image In ImageElements
                            ' Each image is passed as the path held in the list, which for a new
                            ' slide is the path picked in the dialog.
                            Controller.DatabaseCustomSlides.AddSlideContentImage(NewSlideID, Image)
                        Next

                    End If

                    Me.Close()

                    'Editing Slide
                Else
                    ' The order number is not recalculated here, so an edited slide keeps its
                    ' place.
                    Dim RoundPosition As String = ""

                    If TryCast(ComboBoxRoundPosition.SelectedValue, ComboBoxItem).Content.IndexOf("Start") > -1 Then
                        RoundPosition = 0
                    ElseIf TryCast(ComboBoxRoundPosition.SelectedValue, ComboBoxItem).Content.IndexOf("End") > -1 Then
                        RoundPosition = 1
                    End If

                    Dim ImageFillType = "Fit"
                    If ImageElements.Count = 1 And TextElements.Count = 0 Then
                        If RadioButtonImageFillTypeFill.IsChecked Then
                            ImageFillType = "UniformToFill"
                        End If
                    End If

                    Controller.DatabaseCustomSlides.EditSlide(CurrentSlideID, TextBoxSlideTitle.Text, CheckBoxHideTitle.IsChecked, CheckBoxContentHidden.IsChecked, CheckBoxFullScreen.IsChecked, ImageFillType, CurrentVoteFile, CurrentSlideGroup, RoundNumber, RoundPosition)
                    ' Text is rewritten wholesale: every stored text row is deleted, then the list
                    ' is inserted again in its current order.
                    If TextElementsChanged Then
                        Controller.DatabaseCustomSlides.DeleteSlideTextBySlideID(CurrentSlideID)
                        For Each TextBlock In TextElements
                            Controller.DatabaseCustomSlides.AddSlideContentText(CurrentSlideID, TextBlock)
                        Next
                    End If

                    'Images
                    If ImageElementsChanged Then
                        'Loop through current listing of image, and delete it from the db if its not included in the list
                        Dim SlideImagesRaw = Controller.DatabaseCustomSlides.GetSlideImageElements(CurrentSlideID)
                        For Each ImageElementRaw In SlideImagesRaw
                            If Not ImageElements.Contains(Controller.Preferences.ProjectFolderImagesCustomSlides & ImageElementRaw.Item("ImageName")) Then
                                'Delete image from list
                                Controller.DatabaseCustomSlides.DeleteSlideImageByImageID(ImageElementRaw.Item("ID"))
                            End If
                        Next
                        'Loop through the list of propsed images. Add all the new ones to the db list
                        For Each ImageElement In ImageElements
                            ' Rows loaded from the database carry the custom slides folder prefix
                            ' (see 165), while files picked in the dialog keep their original
                            ' path. Only entries that match no stored row are treated as new and
                            ' added, even when picked from inside that folder.
                            If Not SlideImagesRaw.Exists(Function(Row) Controller.Preferences.ProjectFolderImagesCustomSlides & Row.Item("ImageName") = ImageElement) Then
                                Controller.DatabaseCustomSlides.AddSlideContentImage(CurrentSlideID, ImageElement)
                            End If
                        Next
                    End If

                    Me.Close()

                End If
            End If

        Catch ex As Exception
            Controller.LogEvent("CustomSlideCreator - Save", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new preview from the current lists, title text and full-screen box, then swaps it
    ''' into the content control. The fill type passed is an empty string instead of "Fit" when Fill
    ''' does not apply.
    ''' </summary>
    Private Sub UpdateCustomSlideSample()

        Dim ImageFillType As String = ""

        If ImageElements.Count = 1 And TextElements.Count = 0 Then
            If RadioButtonImageFillTypeFill.IsChecked Then
                ImageFillType = "UniformToFill"
            End If
        End If

        CurrentCustomSlideObject = New CustomSlideTemplate(TextElements, ImageElements, TextBoxSlideTitle.Text, CheckBoxFullScreen.IsChecked, ImageFillType, True)
        ContentControlCustomSlideSample.Content = CurrentCustomSlideObject

    End Sub

    ''' <summary>
    ''' Only opens the overlay with an empty entry box. The text is added by
    ''' ButtonSaveTextContent_Click.
    ''' </summary>
    Private Sub ButtonAddText_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddText.Click
        OverlayActive = True

        TextBoxOverlayEntry.Text = ""

        'Show the overlay
        DockPanelBackgroundOverlay.Visibility = Windows.Visibility.Visible
        BorderOverlayWrapper.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub ButtonSaveTextContent_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSaveOverlayContent.Click
        ' Blank or whitespace-only entries are ignored and the overlay stays open.
        If Not String.IsNullOrWhiteSpace(TextBoxOverlayEntry.Text) Then
            TextElements.Add(TextBoxOverlayEntry.Text)
            TextBoxOverlayEntry.Text = ""

            'Hide the overlay
            DockPanelBackgroundOverlay.Visibility = Windows.Visibility.Hidden
            BorderOverlayWrapper.Visibility = Windows.Visibility.Hidden

            OverlayActive = False
            TextElementsChanged = True
            UpdateElementList()
        End If
    End Sub

    ''' <summary>
    ''' Discards whatever was typed. Nothing is added to TextElements.
    ''' </summary>
    Private Sub ButtonCancelTextContent_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancelOverlayContent.Click
        If OverlayActive Then
            TextBoxOverlayEntry.Text = ""
            'Hide the overlay
            DockPanelBackgroundOverlay.Visibility = Windows.Visibility.Hidden
            BorderOverlayWrapper.Visibility = Windows.Visibility.Hidden
            OverlayActive = False
        End If
    End Sub

    ''' <summary>
    ''' Allows a single image file. Files over 3 × 1024 × 1024 = 3,145,728 bytes need confirmation,
    ''' and answering No skips the add. Only the picked path is stored in the list here.
    ''' </summary>
    Private Sub ButtonAddImage_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddImage.Click
        Try
            OpenFileDialogImages.Multiselect = False
            OpenFileDialogImages.Filter = "Image Files|*.jpg;*.jpeg;*.gif;*.bmp;*.png"

            Dim Result As Boolean? = OpenFileDialogImages.ShowDialog()

            Dim SelectedImage As String = Nothing
            Dim AddImage As Boolean = True
            If Result = True Then
                If IO.File.Exists(OpenFileDialogImages.FileName) Then
                    Dim FileInformation As New System.IO.FileInfo(OpenFileDialogImages.FileName)
                    If FileInformation.Length > 3 * 1024 * 1024 Then
                        If MessageBox.Show("The image you selected is larger then 3MB. This can cause performance problems during the presentation. Would you still like to import this image?", "Warning", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                            AddImage = False
                        End If
                    End If
                    If AddImage Then
                        ImageElements.Add(OpenFileDialogImages.FileName)
                        ImageElementsChanged = True
                        UpdateElementList()
                    End If
                End If
            End If

        Catch ex As Exception
            Controller.LogEvent("CustomSlideCreator - AddImage", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler. It only refreshes the preview, and the choice is
    ''' written to the database by ButtonSave_Click.
    ''' </summary>
    Private Sub RadioButtonImageFillTypeFill_Click(sender As Object, e As RoutedEventArgs) Handles RadioButtonImageFillTypeFit.Click, RadioButtonImageFillTypeFill.Click
        If PreFillComplete Then
            UpdateCustomSlideSample()
        End If
    End Sub
End Class
