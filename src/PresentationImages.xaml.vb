' Builds and manages a WPF panel for a project's image files: background, sponsor and player
' images kept in group subfolders, plus a single logo. Each Update...ImageList method clears one
' panel and rebuilds its tiles from the files on disk. It registers numbered control names so that
' click handlers can parse the number back out of the sender's name and look up the path at that
' index in the matching Full list. Checkbox handlers add and remove paths in the public Temp lists
' and restyle the tile. The radio buttons set the active category, which decides where imports,
' new groups, group deletion and sample imports apply, and file changes are followed by a rebuild
' so tile numbers match the new listing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Holds per-category file lists and selection state alongside the XAML-declared panels, combos and
''' overlay controls it fills and shows or hides.
''' </summary>
Public Class PresentationImages

    ''' <summary>
    ''' Source of preferences (base folders for each category and the saved group names), event
    ''' logging, cached image loading and file-name validation for every method below.
    ''' </summary>
    Dim Controller As New Controller()

    Public Votes As New VoteClass()

    '==================================================================================================================================================
    '== Create Dialog Boxes
    '==================================================================================================================================================

    Private OpenFileDialogVotesFile As New OpenFileDialog
    ''' <summary>
    ''' Shared by every import; Multiselect is switched per call in ImportImages, off for the logo
    ''' and on for the other categories.
    ''' </summary>
    Private OpenFileDialogImages As New OpenFileDialog
    Private OpenFileDialogBackgroundImages As New OpenFileDialog
    Private OpenFileDialogSponsorImages As New OpenFileDialog
    Private OpenFileDialogPlayerImages As New OpenFileDialog
    Private FolderBrowserDialogPlayerImages As New System.Windows.Forms.FolderBrowserDialog
    Private FolderBrowserDialogProjectFolder As New System.Windows.Forms.FolderBrowserDialog

    '==================================================================================================================================================
    '== UserControl Initialise
    '== Set Filters For Dialog Boxes
    '== Fill Drop Down Menus for Image Groups on Images Page
    '== Load Pre-Defined Images for BackgroundImages, SponorImages and PlayerImages based on the selected image group within the Drop Down Menu
    '==================================================================================================================================================
    Dim FullBackgroundImagesList As New List(Of String)
    ''' <summary>
    ''' The Full lists hold every image path of the current group in tile order, so a tile's numeric
    ''' suffix is its index here; the Temp lists start as copies and then track only the checked
    ''' tiles.
    ''' </summary>
    Dim FullSponsorImagesList As New List(Of String)
    Dim FullPlayerImagesList As New List(Of String)
    Public TempBackgroundImagesList As New List(Of String)
    Public TempSponsorImagesList As New List(Of String)
    ''' <summary>
    ''' Filled by UpdateLogoImageList with at most one path, the first logo file found.
    ''' </summary>
    Public TempLogoImagesList As New List(Of String)
    Public TempPlayerImagesList As New List(Of String)

    ''' <summary>
    ''' Empty until a category radio button is checked; otherwise one of "Background", "Sponsor",
    ''' "Player" or "Logo", and compared against those exact strings throughout.
    ''' </summary>
    Private CurrentImageCategoryActive As String = ""
    ''' <summary>
    ''' An empty string stands for the "Default" group, whose images sit directly in the category's
    ''' base folder rather than in a subfolder.
    ''' </summary>
    Private CurrentImageGroupBackground As String = ""
    Private CurrentImageGroupSponsor As String = ""
    Private CurrentImageGroupPlayer As String = ""
    ''' <summary>
    ''' Reset to False when the new-group overlay closes.
    ''' </summary>
    Private OverlayActive As Boolean = False

    ''' <summary>
    ''' Order matters: checking the background radio button first sets the active category, then the
    ''' group combos are filled (which can trigger the list rebuilds through their SelectionChanged
    ''' handlers), and the logo panel is built last because it has no group combo.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        'Set Filters For Dialog Boxes
        OpenFileDialogVotesFile.Filter = "Text Files|*.txt;*.csv"
        ' Shared image filter for all four categories; the later listing only picks up these same
        ' five extensions.
        OpenFileDialogImages.Filter = "Image Files|*.jpg;*.jpeg;*.gif;*.bmp;*.png"
        OpenFileDialogImages.Multiselect = True

        Try

            ' Only the background group combo starts visible, matching the background radio button
            ' checked just below.
            ComboBoxImageGroupSponsor.Visibility = Windows.Visibility.Collapsed
            ComboBoxImageGroupPlayer.Visibility = Windows.Visibility.Collapsed
            ' Its Checked handler sets the image category that Add Group and Import Sample Images act on.
            RadioButtonImageTypeBackground.IsChecked = True

            ' Fills each group combo from the category's subfolders and reselects the group saved
            ' in preferences.
            UpdateAllImageGroupLists()
            UpdateLogoImageList()

        Catch ex As Exception
            ' On failure the three grouped panels are emptied so no half-built tiles remain on
            ' screen before the error is shown.
            Controller.LogEvent("PresentationImages - Initialise. Loading Images", ex)
            WrapPanelBackgroundImageViewer.Children.Clear()
            WrapPanelSponsorImageViewer.Children.Clear()
            WrapPanelPlayerImageViewer.Children.Clear()
            MessageBox.Show(ex.Message, "Error Loading Presentation Images")
        End Try
    End Sub

    '==================================================================================================================================================
    '== Populate Background Image List Viewer
    '==================================================================================================================================================
    Public Sub UpdateBackgroundImageList()

        ' Rebuilds the background tiles for the group selected in the combo and resets both lists,
        ' so every path starts out selected.
        Try
            TempBackgroundImagesList = New List(Of String)
            FullBackgroundImagesList = New List(Of String)
            ' Clearing the panel also detaches the XAML placeholder text block, which is what
            ' allows it to be added back below when the group has no images.
            WrapPanelBackgroundImageViewer.Children.Clear()

            Dim FilteredList As New List(Of String)

            Dim SelectedImageGroup As String = ""
            ' Requires a selection; with SelectedIndex at -1 the Item lookup throws, and the Catch
            ' below logs and shows the error.
            Dim SelectedImageGroupRaw As String = CType(ComboBoxImageGroupBackground.Items.Item(ComboBoxImageGroupBackground.SelectedIndex), ComboBoxItem).Content

            ' "Default" maps to no subfolder, so the listing reads the base folder itself.
            If Not SelectedImageGroupRaw = "Default" Then
                SelectedImageGroup = SelectedImageGroupRaw
            End If

            ' The group name is appended to the base folder with no separator added, so a base
            ' path ending in a separator plus "Summer" names that group's subfolder.
            If Directory.Exists(Controller.Preferences().ProjectFolderImagesBackground & SelectedImageGroup) Then
                ' Files are gathered one extension at a time, so tiles appear grouped by type
                ' (jpg, jpeg, gif, png, bmp) and not in a single alphabetical order.
                FilteredList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesBackground & SelectedImageGroup, "*.jpg").ToList)
                FilteredList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesBackground & SelectedImageGroup, "*.jpeg").ToList)
                FilteredList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesBackground & SelectedImageGroup, "*.gif").ToList)
                FilteredList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesBackground & SelectedImageGroup, "*.png").ToList)
                FilteredList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesBackground & SelectedImageGroup, "*.bmp").ToList)

            Else
                ' Only the background list reports a missing folder; it then continues and shows
                ' the empty-group placeholder.
                MessageBox.Show("trying to show images but folder was not found")
            End If


            ' Both the tile's position and the suffix of its control names; it must stay in step
            ' with the order paths are added to the Full list.
            Dim ImageCount As Integer = 0

            'Windows.Controls.Image - reprsents the individual image
            'WrapPanel - is a control that will resize to fit new images as they are added
            'TextBlock - is the info printed on the images

            For Each imagename As String In FilteredList
                ' Full paths are stored so the Remove calls in the uncheck handlers can match them
                ' exactly.
                TempBackgroundImagesList.Add(Path.GetFullPath(imagename))
                FullBackgroundImagesList.Add(Path.GetFullPath(imagename))
                Dim imagestack As New StackPanel     'Holder for the image and it's info
                Dim wrapStack As New WrapPanel       'Holder left to right wrapping panel
                Dim Img As New Windows.Controls.Image ' Create New Image Display
                Dim DeleteIcon As New Windows.Controls.Image ' Create New Image Icon for the delete function
                Dim ImgDesc As New TextBlock         ' Create New Text Description For Image
                Dim imagecheck As New Windows.Controls.CheckBox 'Holder for the selection checkbox
                Dim borderRect As New Windows.Controls.Border ' Create border for selection image

                Dim ShowTextOnly As Boolean = False

                ' The flag is True for fewer than 12 files, which gives full 150x150 thumbnails;
                ' with 12 or more, each tile holds only a trimmed file-name label, which avoids
                ' decoding many images. For example, 5 files give thumbnails, 12 give labels.
                If FilteredList.Count() < 12 Then
                    ShowTextOnly = True
                End If


                If ShowTextOnly Then
                    Dim imagesource As BitmapImage = Controller.LoadImageIntoCache(Path.GetFullPath(imagename))
                    Img.Source = imagesource
                    Img.Height = 150
                    Img.Width = 150
                    Img.Name = "BackgroundImage" & ImageCount
                Else
                    ImgDesc.Text = Path.GetFileNameWithoutExtension(imagename)
                    ImgDesc.TextTrimming = TextTrimming.CharacterEllipsis
                    ImgDesc.ToolTip = Path.GetFileNameWithoutExtension(imagename)
                    ImgDesc.MaxWidth = 126
                End If

                ' A relative Uri, resolved against the application's base location, so
                ' img\cross.png must ship with the program.
                DeleteIcon.Source = New BitmapImage(New Uri("img\cross.png", UriKind.Relative))
                DeleteIcon.Height = 10
                DeleteIcon.Width = 10
                DeleteIcon.Cursor = Cursors.Hand
                DeleteIcon.Name = "BackgroundImageDelete" & ImageCount
                DeleteIcon.HorizontalAlignment = HorizontalAlignment.Left
                DeleteIcon.ToolTip = "Delete Image"

                imagecheck.HorizontalAlignment = HorizontalAlignment.Center
                ' Set before the Checked handler is attached below, so building the tile does not
                ' fire CheckBackgroundImage and add the path a second time.
                imagecheck.IsChecked = True
                imagecheck.Name = "BackgroundImageCheckBox" & ImageCount

                'Checkbox will come after the image in the UI

                'If we already have a control with this name, remove it before preocessing the event
                If Me.FindName("BackgroundImageCheckBox" & ImageCount) IsNot Nothing Then
                    Me.UnregisterName("BackgroundImageCheckBox" & ImageCount)
                    Me.UnregisterName("BorderBackgroundImage" & ImageCount)
                    Me.UnregisterName("BackgroundImage" & ImageCount)
                End If

                'Register Control Names
                'Controls can be referenced by name
                Me.RegisterName("BackgroundImageCheckBox" & ImageCount, imagecheck)
                ' The border is registered so StyleImageAsSelected and StyleImageAsUnselected can
                ' find it by name from the checkbox handlers.
                Me.RegisterName("BorderBackgroundImage" & ImageCount, borderRect)
                Me.RegisterName("BackgroundImage" & ImageCount, Img)

                ' The handlers share one method per action for all tiles; they tell tiles apart
                ' only by the numeric suffix in the sender's Name.
                AddHandler DeleteIcon.MouseLeftButtonUp, AddressOf DeleteBackgroundImage
                AddHandler imagecheck.Checked, AddressOf CheckBackgroundImage
                AddHandler imagecheck.Unchecked, AddressOf UncheckBackgroundImage
                AddHandler Img.MouseLeftButtonUp, AddressOf CheckBackgroundImageFromImage

                ' These colours match StyleImageAsSelected, so a fresh tile looks selected,
                ' consistent with its checked box.
                borderRect.Margin = New Thickness(2)
                borderRect.BorderThickness = New Thickness(1)
                borderRect.BorderBrush = New SolidColorBrush(Color.FromRgb(111, 111, 111))
                borderRect.Background = New SolidColorBrush(Color.FromRgb(222, 222, 222))
                borderRect.Width = 160

                ' Thumbnail layout stacks delete icon, image and checkbox vertically; label layout
                ' puts checkbox, name and delete icon on one row.
                If ShowTextOnly Then
                    imagestack.Children.Add(DeleteIcon)
                    imagestack.Children.Add(Img)
                    imagestack.Children.Add(imagecheck)
                Else
                    DeleteIcon.Margin = New Thickness(4, 0, 0, 0)
                    wrapStack.Children.Add(imagecheck)
                    wrapStack.Children.Add(ImgDesc)
                    wrapStack.Children.Add(DeleteIcon)
                    imagestack.Children.Add(wrapStack)
                End If

                ' Add stack panel with image and label to border rectange
                borderRect.Child = imagestack

                ' Add border rectange to WrapPanel
                WrapPanelBackgroundImageViewer.Children.Add(borderRect)
                ' Incremented only after the tile and its names are registered, so the suffix of
                ' the next tile equals its index in the Full list.
                ImageCount = ImageCount + 1
            Next

            ' With no files the placeholder text block is placed back into the empty panel;
            ' otherwise it is collapsed.
            If ImageCount = 0 Then
                WrapPanelBackgroundImageViewer.Children.Add(TextBlockAddSampleImagesBackground)
                TextBlockAddSampleImagesBackground.Visibility = Windows.Visibility.Visible
            Else
                TextBlockAddSampleImagesBackground.Visibility = Windows.Visibility.Collapsed
            End If

            FilteredList.Clear()
            FilteredList = New List(Of String)

        Catch ex As Exception
            ' Any failure, including a missing selection or an unreadable image, is logged and
            ' shown; the panel keeps whatever tiles were built before the failure.
            Controller.LogEvent("Presentation Images - UpdateBackgroundImageList", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error") 'screen pop-up
        End Try

    End Sub

    '==================================================================================================================================================
    '== Populate Sponsor Image List Viewer
    '==================================================================================================================================================
    Public Sub UpdateSponsorImageList()

        ' Same rebuild as the background list, but for the sponsor folder and names prefixed
        ' "Sponsor"; a missing group folder just gives an empty panel.
        Try
            TempSponsorImagesList = New List(Of String)
            FullSponsorImagesList = New List(Of String)
            WrapPanelSponsorImageViewer.Children.Clear()

            Dim ImagesList As New List(Of String)


            Dim ImageGroup As String = ""
            ' Requires a selected item; SelectedIndex -1 throws and lands in the Catch below.
            Dim ImageGroupSelectedRaw As String = CType(ComboBoxImageGroupSponsor.Items.Item(ComboBoxImageGroupSponsor.SelectedIndex), ComboBoxItem).Content

            If Not ImageGroupSelectedRaw = "Default" Then
                ImageGroup = ImageGroupSelectedRaw
            End If

            ' The group name is appended directly to the sponsor base folder; "Default" adds
            ' nothing and reads the base folder.
            If Directory.Exists(Controller.Preferences().ProjectFolderImagesSponsor & ImageGroup) Then

                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesSponsor & ImageGroup, "*.jpg").ToList)
                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesSponsor & ImageGroup, "*.jpeg").ToList)
                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesSponsor & ImageGroup, "*.gif").ToList)
                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesSponsor & ImageGroup, "*.png").ToList)
                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesSponsor & ImageGroup, "*.bmp").ToList)

            End If

            Dim ImageCount As Integer = 0

            'Windows.Controls.Image - represents the individual image
            'WrapPanel - is a control that will resize to fit new images as they are added
            'TextBlock - is the info printed on the images

            For Each imagename As String In ImagesList

                TempSponsorImagesList.Add(Path.GetFullPath(imagename))
                FullSponsorImagesList.Add(Path.GetFullPath(imagename))
                Dim imagestack As New StackPanel     'Holder for the image and it's info
                Dim wrapStack As New WrapPanel       'Holder left to right wrapping panel
                Dim ImgDesc As New TextBlock         ' Create New Text Description For Image
                Dim Img As New Windows.Controls.Image ' Create New Image Display
                Dim DeleteIcon As New Windows.Controls.Image ' Create New Image Icon for the delete function
                Dim imagecheck As New Windows.Controls.CheckBox 'Holder for the selection checkbox
                Dim borderRect As New Windows.Controls.Border ' Create border for selection image

                Dim ShowTextOnly As Boolean = False

                ' Fewer than 12 sponsor files gives thumbnail tiles; 12 or more gives label-only
                ' tiles.
                If ImagesList.Count() < 12 Then
                    ShowTextOnly = True
                End If

                If ShowTextOnly Then
                    Dim imagesource As BitmapImage = Controller.LoadImageIntoCache(Path.GetFullPath(imagename))
                    Img.Source = imagesource
                    Img.Height = 150
                    Img.Width = 150
                    Img.Name = "SponsorImage" & ImageCount
                Else
                    ImgDesc.Text = Path.GetFileNameWithoutExtension(imagename)
                    ImgDesc.TextTrimming = TextTrimming.CharacterEllipsis
                    ImgDesc.ToolTip = Path.GetFileNameWithoutExtension(imagename)
                    ImgDesc.MaxWidth = 126
                End If

                DeleteIcon.Source = New BitmapImage(New Uri("img\cross.png", UriKind.Relative))
                DeleteIcon.Height = 10
                DeleteIcon.Width = 10
                DeleteIcon.Cursor = Cursors.Hand
                DeleteIcon.Name = "SponsorImageDelete" & ImageCount
                DeleteIcon.HorizontalAlignment = HorizontalAlignment.Left
                DeleteIcon.ToolTip = "Delete Image"

                imagecheck.HorizontalAlignment = HorizontalAlignment.Center
                ' Checked before the handler is attached, so no duplicate path is added to
                ' TempSponsorImagesList.
                imagecheck.IsChecked = True
                imagecheck.Name = "SponsorImageCheckBox" & ImageCount

                'Checkbox will come after the image in the UI

                'If we already have a control with this name, remove it before preocessing the event
                If Me.FindName("SponsorImageCheckBox" & ImageCount) IsNot Nothing Then
                    ' Releases the names from the previous rebuild, since registering an existing
                    ' name throws.
                    Me.UnregisterName("SponsorImageCheckBox" & ImageCount)
                    Me.UnregisterName("BorderSponsorImage" & ImageCount)
                    Me.UnregisterName("SponsorImage" & ImageCount)
                End If

                'Register Control Names
                'Controls can be referenced by name
                Me.RegisterName("SponsorImageCheckBox" & ImageCount, imagecheck)
                Me.RegisterName("BorderSponsorImage" & ImageCount, borderRect)
                Me.RegisterName("SponsorImage" & ImageCount, Img)

                AddHandler DeleteIcon.MouseLeftButtonUp, AddressOf DeleteSponsorImage
                AddHandler imagecheck.Checked, AddressOf CheckSponsorImage
                AddHandler imagecheck.Unchecked, AddressOf UncheckSponsorImage
                AddHandler Img.MouseLeftButtonUp, AddressOf CheckSponsorImageFromImage

                borderRect.Margin = New Thickness(2)
                borderRect.BorderThickness = New Thickness(1)
                borderRect.BorderBrush = New SolidColorBrush(Color.FromRgb(111, 111, 111))
                borderRect.Background = New SolidColorBrush(Color.FromRgb(222, 222, 222))
                borderRect.Width = 160

                If ShowTextOnly Then
                    imagestack.Children.Add(DeleteIcon)
                    imagestack.Children.Add(Img)
                    imagestack.Children.Add(imagecheck)
                Else
                    DeleteIcon.Margin = New Thickness(4, 0, 0, 0)
                    wrapStack.Children.Add(imagecheck)
                    wrapStack.Children.Add(ImgDesc)
                    wrapStack.Children.Add(DeleteIcon)
                    imagestack.Children.Add(wrapStack)
                End If

                ' Add stack panel with image and label to border rectange
                borderRect.Child = imagestack

                ' Add border rectange to WrapPanel
                WrapPanelSponsorImageViewer.Children.Add(borderRect)
                ' Keeps the name suffix equal to the path's index in FullSponsorImagesList.
                ImageCount = ImageCount + 1
            Next

            If ImageCount = 0 Then
                WrapPanelSponsorImageViewer.Children.Add(TextBlockAddSampleImagesSponsor)
                TextBlockAddSampleImagesSponsor.Visibility = Windows.Visibility.Visible
            Else
                TextBlockAddSampleImagesSponsor.Visibility = Windows.Visibility.Collapsed
            End If

            ' The placeholder is reused from XAML; it can only be re-added because the panel was
            ' cleared at the top.
            ImagesList.Clear()
            ImagesList = New List(Of String)

        Catch ex As Exception
            Controller.LogEvent("Presentation Images - UpdateSponsorImageList", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error") 'screen pop-up
        End Try

    End Sub

    '==================================================================================================================================================
    '== Populate Player Image List Viewer
    '==================================================================================================================================================
    Public Sub UpdatePlayerImageList()

        ' Player tiles differ from the other categories: no selection checkbox, an edit icon that
        ' renames the file, and a background colour showing whether the file name matches a known
        ' player.
        Try

            WrapPanelPlayerImageViewer.Children.Clear()
            TempPlayerImagesList = New List(Of String)
            FullPlayerImagesList = New List(Of String)

            Dim ImagesList As New List(Of String)

            Dim ImageGroup As String = ""
            ' Requires a selected group; with none selected the lookup throws and the error is
            ' shown.
            Dim ImageGroupSelectedRaw As String = CType(ComboBoxImageGroupPlayer.Items.Item(ComboBoxImageGroupPlayer.SelectedIndex), ComboBoxItem).Content

            If Not ImageGroupSelectedRaw = "Default" Then
                ImageGroup = ImageGroupSelectedRaw
            End If

            ' A missing player group folder gives an empty panel with no message.
            If Directory.Exists(Controller.Preferences().ProjectFolderImagesPlayer & ImageGroup) Then

                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesPlayer & ImageGroup, "*.jpg").ToList)
                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesPlayer & ImageGroup, "*.jpeg").ToList)
                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesPlayer & ImageGroup, "*.gif").ToList)
                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesPlayer & ImageGroup, "*.png").ToList)
                ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesPlayer & ImageGroup, "*.bmp").ToList)

            End If

            Dim ImageCount As Integer = 0

            'Windows.Controls.Image - represents the individual image
            'WrapPanel - is a control that will resize to fit new images as they are added
            'TextBlock - is the info printed on the images

            For Each imagename As String In ImagesList

                ' Paths are still collected in both lists so the delete and edit handlers can find
                ' a file by its tile number.
                TempPlayerImagesList.Add(Path.GetFullPath(imagename))
                FullPlayerImagesList.Add(Path.GetFullPath(imagename))

                Dim imagestack As New StackPanel     'Holder for the image and it's info
                Dim wrapStack As New WrapPanel       'Holder left to right wrapping panel
                Dim ImgDesc As New TextBlock         ' Create New Text Description For Image
                Dim Img As New Windows.Controls.Image ' Create New Image Display
                Dim DeleteIcon As New Windows.Controls.Image ' Create New Image Icon for the delete function
                Dim EditIcon As New Windows.Controls.Image ' Create New Image Icon for the edit function
                Dim borderRect As New Windows.Controls.Border ' Create border for selection image
                Dim playertextblock As New TextBlock

                Dim ShowTextOnly As Boolean = False

                ' Fewer than 12 files gives thumbnails, otherwise label-only tiles with name, edit
                ' and delete on one row.
                If ImagesList.Count() < 12 Then
                    ShowTextOnly = True
                End If

                If ShowTextOnly Then
                    Dim imagesource As BitmapImage = Controller.LoadImageIntoCache(Path.GetFullPath(imagename), 200)
                    Img.Source = imagesource
                    Img.Height = 150
                    Img.Width = 150
                    Img.Name = "PlayerImage" & ImageCount
                End If

                DeleteIcon.Source = New BitmapImage(New Uri("img\cross.png", UriKind.Relative))
                DeleteIcon.Height = 10
                DeleteIcon.Width = 10
                DeleteIcon.Cursor = Cursors.Hand
                DeleteIcon.Name = "PlayerImageDelete" & ImageCount
                DeleteIcon.HorizontalAlignment = HorizontalAlignment.Left
                DeleteIcon.ToolTip = "Delete Image"

                ' Relative Uri like the delete icon; img\edit.png must be present beside the
                ' application.
                EditIcon.Source = New BitmapImage(New Uri("img\edit.png", UriKind.Relative))
                EditIcon.Height = 12
                EditIcon.Width = 12
                EditIcon.Margin = New Thickness(5, 2, 2, 2)
                EditIcon.Cursor = Cursors.Hand
                EditIcon.Name = "PlayerImageEdit" & ImageCount
                EditIcon.ToolTip = "Edit Player Name"

                playertextblock.TextTrimming = TextTrimming.CharacterEllipsis
                playertextblock.TextAlignment = TextAlignment.Center

                ' Green (150,255,150) when the file name without extension equals an entry in
                ' FullPlayerList, red (255,150,150) otherwise; for example "John Smith.png" is
                ' green only if "John Smith" is in the list, with the exact same spelling and
                ' case.
                If FullPlayerList.Contains(Path.GetFileNameWithoutExtension(imagename)) Then
                    borderRect.Background = New SolidColorBrush(Color.FromRgb(150, 255, 150))
                Else
                    borderRect.Background = New SolidColorBrush(Color.FromRgb(255, 150, 150))
                End If
                ' The text block gets its own numbered name so it can be registered and released
                ' like the other named controls.
                playertextblock.Name = "TextBlockName" & ImageCount
                playertextblock.Text = Path.GetFileNameWithoutExtension(imagename)
                playertextblock.ToolTip = Path.GetFileName(imagename)
                playertextblock.MaxWidth = 130

                'If we already have a control with this name, remove it before preocessing the event
                If Me.FindName("TextBlockName" & ImageCount) IsNot Nothing Then
                    ' The text block name is the marker for the previous rebuild, and its image
                    ' name is released together with it.
                    Me.UnregisterName("TextBlockName" & ImageCount)
                    Me.UnregisterName("PlayerImage" & ImageCount)
                End If

                'Register Control Names
                'Controls can be referenced by name
                Me.RegisterName("TextBlockName" & ImageCount, playertextblock)
                Me.RegisterName("PlayerImage" & ImageCount, Img)

                ' Only delete and edit are wired here; tile numbers are read from the icons' Name
                ' suffixes.
                AddHandler DeleteIcon.MouseLeftButtonUp, AddressOf DeletePlayerImage
                AddHandler EditIcon.MouseLeftButtonUp, AddressOf EditPlayerImageName

                borderRect.Margin = New Thickness(2)
                borderRect.BorderThickness = New Thickness(1)
                borderRect.BorderBrush = New SolidColorBrush(Color.FromRgb(111, 111, 111))
                borderRect.Width = 160

                ' Thumbnail layout puts the name and edit icon on a centred row beneath the image.
                If ShowTextOnly Then
                    imagestack.Children.Add(DeleteIcon)
                    imagestack.Children.Add(Img)
                    wrapStack.Children.Add(playertextblock)
                    wrapStack.Children.Add(EditIcon)
                    wrapStack.HorizontalAlignment = HorizontalAlignment.Center
                    imagestack.Children.Add(wrapStack)
                Else
                    ' The narrower limit leaves room on the row for both icons.
                    playertextblock.MaxWidth = 120
                    wrapStack.Children.Add(playertextblock)
                    wrapStack.Children.Add(EditIcon)
                    wrapStack.Children.Add(DeleteIcon)
                    imagestack.Children.Add(wrapStack)
                End If

                ' Add stack panel with image and label to border rectange
                borderRect.Child = imagestack

                ' Add border rectange to WrapPanel
                WrapPanelPlayerImageViewer.Children.Add(borderRect)
                ImageCount = ImageCount + 1
            Next

            If ImageCount = 0 Then
                WrapPanelPlayerImageViewer.Children.Add(TextBlockAddSampleImagesPlayer)
                TextBlockAddSampleImagesPlayer.Visibility = Windows.Visibility.Visible
            Else
                TextBlockAddSampleImagesPlayer.Visibility = Windows.Visibility.Collapsed
            End If

            ImagesList.Clear()
            ImagesList = New List(Of String)

        Catch ex As Exception
            Controller.LogEvent("Presentation Images - UpdatePlayerImageList", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error") 'screen pop-up
        End Try

    End Sub

    '==================================================================================================================================================
    '== Populate Logo Image List Viewer
    '==================================================================================================================================================
    Public Sub UpdateLogoImageList()
        ' Only the first logo image found is shown

        Try

            ' Unlike the other lists this one has no group and no Full list, since only one logo
            ' tile is ever built.
            TempLogoImagesList = New List(Of String)
            WrapPanelLogoImageViewer.Children.Clear()

            Dim ImagesList As New List(Of String)

            ' Reads the logo folder directly; if it is missing GetFiles throws and the Catch shows
            ' the error.
            ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesLogo, "*.jpg").ToList)
            ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesLogo, "*.jpeg").ToList)
            ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesLogo, "*.gif").ToList)
            ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesLogo, "*.png").ToList)
            ImagesList.AddRange(Directory.GetFiles(Controller.Preferences().ProjectFolderImagesLogo, "*.bmp").ToList)

            ' Only ImagesList(0) is used, and because files are gathered jpg first, a jpg wins
            ' over a png when both exist.
            If ImagesList.Count() > 0 Then

                TempLogoImagesList.Add(Path.GetFullPath(ImagesList(0)))
                Dim imagestack As New StackPanel     'Holder for the image and it's info
                Dim ImgDesc As New WrapPanel         ' Create New Text Description For Image
                Dim Img As New Windows.Controls.Image ' Create New Image Display
                Dim DeleteIcon As New Windows.Controls.Image ' Create New Image Icon for the delete function
                Dim borderRect As New Windows.Controls.Border ' Create border for selection image

                Dim imagesource As BitmapImage = Controller.LoadImageIntoCache(Path.GetFullPath(ImagesList(0)), 200)
                Img.Source = imagesource

                Img.Height = 150
                Img.Width = 150

                ' Fixed names with suffix 0 because there is never more than one logo tile.
                Img.Name = "LogoImage0"

                DeleteIcon.Source = New BitmapImage(New Uri("img\cross.png", UriKind.Relative))
                DeleteIcon.Height = 10
                DeleteIcon.Width = 10
                DeleteIcon.Cursor = Cursors.Hand
                DeleteIcon.Name = "LogoDelete0"
                DeleteIcon.HorizontalAlignment = HorizontalAlignment.Left

                'If we already have a control with this name, remove it before preocessing the event
                If Me.FindName("LogoImage0") IsNot Nothing Then
                    ' Releases the previous logo names so RegisterName below does not throw on a
                    ' rebuild.
                    Me.UnregisterName("BorderLogoImage0")
                    Me.UnregisterName("LogoImage0")
                End If

                'Register Control Names
                'Controls can be referenced by name
                Me.RegisterName("BorderLogoImage0", borderRect)
                Me.RegisterName("LogoImage0", Img)

                ' DeleteLogoImage clears the whole logo folder, so the handler needs no tile
                ' number.
                AddHandler DeleteIcon.MouseLeftButtonUp, AddressOf DeleteLogoImage

                borderRect.Margin = New Thickness(2)
                borderRect.BorderThickness = New Thickness(1)
                borderRect.BorderBrush = New SolidColorBrush(Color.FromRgb(111, 111, 111))
                borderRect.Background = New SolidColorBrush(Color.FromRgb(222, 222, 222))
                borderRect.Width = 160

                imagestack.Children.Add(DeleteIcon)
                imagestack.Children.Add(Img)

                ' Add stack panel with image to border rectange
                borderRect.Child = imagestack

                ' Add border rectange to WrapPanel
                WrapPanelLogoImageViewer.Children.Add(borderRect)

                ImagesList.Clear()
                ImagesList = New List(Of String)
            End If

        Catch ex As Exception
            Controller.LogEvent("Presentation Images - UpdateLogoImageList", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error") 'screen pop-up
        End Try
    End Sub

    '==================================================================================================================================================
    '== Populate All Image List Viewer
    '==================================================================================================================================================
    Public Sub UpdateAllImageLists()
        ' Runs the four rebuilds in turn; each catches its own errors, so a failure in one does
        ' not stop the others.
        UpdateBackgroundImageList()
        UpdateSponsorImageList()
        UpdatePlayerImageList()
        UpdateLogoImageList()
    End Sub

    '==================================================================================================================================================
    '== Image Selectors
    '==================================================================================================================================================
    Private Sub UncheckBackgroundImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the checkbox name
        Dim checkboxNameFull As String = sender.Name
        ' "BackgroundImageCheckBox" is 23 characters, so "BackgroundImageCheckBox7".Substring(23)
        ' gives "7", which is converted to the list index when used with Item below.
        Dim imageID As String = checkboxNameFull.Substring(23)

        '2) find the filename at this ID
        Dim imgNameFromIndex As String = FullBackgroundImagesList.Item(imageID)
        '4) remove this image from the list
        TempBackgroundImagesList.Remove(imgNameFromIndex)
        '5) style this image
        StyleImageAsUnselected("BorderBackgroundImage" & imageID)

    End Sub
    ''' <summary>
    ''' Runs when a tile's box changes to checked, including through CheckBackgroundImageFromImage;
    ''' the path is appended at the end, so after toggling, TempBackgroundImagesList can be in a
    ''' different order from the folder listing.
    ''' </summary>
    Private Sub CheckBackgroundImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the checkbox name
        Dim checkboxNameFull As String = sender.Name
        ' Same 23-character prefix as the uncheck handler, so the suffix is the tile index.
        Dim imageID As String = checkboxNameFull.Substring(23)

        '2) find the filename at this ID
        Dim imgNameFromIndex As String = FullBackgroundImagesList.Item(imageID)
        '4) add this image to the list
        TempBackgroundImagesList.Add(imgNameFromIndex)
        '5) style this image
        StyleImageAsSelected("BorderBackgroundImage" & imageID)

    End Sub
    ''' <summary>
    ''' Removes the first matching path from the sponsor selection and clears the tile's border
    ''' styling.
    ''' </summary>
    Private Sub UncheckSponsorImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the checkbox name
        Dim checkboxNameFull As String = sender.Name
        ' "SponsorImageCheckBox" is 20 characters, e.g. "SponsorImageCheckBox3" gives "3".
        Dim imageID As String = checkboxNameFull.Substring(20)

        '2) find the filename at this ID
        Dim imgNameFromIndex As String = FullSponsorImagesList.Item(imageID)
        '4) remove this image from the list
        TempSponsorImagesList.Remove(imgNameFromIndex)
        '5) style this image
        StyleImageAsUnselected("BorderSponsorImage" & imageID)

    End Sub
    ''' <summary>
    ''' Appends the sponsor path to the selection and restores the selected styling.
    ''' </summary>
    Private Sub CheckSponsorImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the checkbox name
        Dim checkboxNameFull As String = sender.Name
        Dim imageID As String = checkboxNameFull.Substring(20)

        '2) find the filename at this ID
        Dim imgNameFromIndex As String = FullSponsorImagesList.Item(imageID)
        '4) add this image to the list
        TempSponsorImagesList.Add(imgNameFromIndex)
        '5) style this image
        StyleImageAsSelected("BorderSponsorImage" & imageID)

    End Sub
    Private Sub UncheckPlayerImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the checkbox name
        Dim checkboxNameFull As String = sender.Name
        ' "PlayerImageCheckBox" is 19 characters, so the remaining suffix is the tile index.
        Dim imageID As String = checkboxNameFull.Substring(19)

        '2) find the filename at this ID
        Dim imgNameFromIndex As String = FullPlayerImagesList.Item(imageID)
        '4) remove this image from the list
        TempPlayerImagesList.Remove(imgNameFromIndex)
        '5) style this image
        StyleImageAsUnselected("BorderPlayerImage" & imageID)

    End Sub
    ''' <summary>
    ''' Mirrors CheckBackgroundImage for the player lists and a "BorderPlayerImage" border name.
    ''' </summary>
    Private Sub CheckPlayerImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the checkbox name
        Dim checkboxNameFull As String = sender.Name
        Dim imageID As String = checkboxNameFull.Substring(19)

        '2) find the filename at this ID
        Dim imgNameFromIndex As String = FullPlayerImagesList.Item(imageID)
        '4) add this image to the list
        TempPlayerImagesList.Add(imgNameFromIndex)
        '5) style this image
        StyleImageAsSelected("BorderPlayerImage" & imageID)

    End Sub
    ''' <summary>
    ''' Clicking a thumbnail toggles its checkbox, which in turn fires the Checked or Unchecked
    ''' handler that updates the list and styling.
    ''' </summary>
    Private Sub CheckBackgroundImageFromImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the image name
        Dim ImageName As String = sender.Name
        ' "BackgroundImage" is 15 characters, so "BackgroundImage12" gives "12".
        Dim ImageID As String = ImageName.Substring(15)
        Dim CheckBoxControlName As String = "BackgroundImageCheckBox" & ImageID
        ' Requires the checkbox for this number to be registered, which each background rebuild
        ' does for every tile.
        Dim checkbox As CheckBox = Me.FindName(CheckBoxControlName)
        '2) toggle the checkbox for this ID
        If checkbox.IsChecked Then
            checkbox.IsChecked = False
        Else
            checkbox.IsChecked = True
        End If


    End Sub
    Private Sub CheckSponsorImageFromImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the image name
        Dim ImageName As String = sender.Name
        ' "SponsorImage" is 12 characters, so the suffix is the tile number used to find its
        ' checkbox.
        Dim ImageID As String = ImageName.Substring(12)
        Dim CheckBoxControlName As String = "SponsorImageCheckBox" & ImageID
        Dim checkbox As CheckBox = Me.FindName(CheckBoxControlName)
        '2) toggle the checkbox for this ID
        If checkbox.IsChecked Then
            checkbox.IsChecked = False
        Else
            checkbox.IsChecked = True
        End If


    End Sub
    Private Sub CheckPlayerImageFromImage(ByVal sender As Object, ByVal e As EventArgs)

        '1) parse the image number from the image name
        Dim ImageName As String = sender.Name
        ' "PlayerImage" is 11 characters; the checkbox is looked up by the "PlayerImageCheckBox"
        ' name with the same number.
        Dim ImageID As String = ImageName.Substring(11)
        Dim CheckBoxControlName As String = "PlayerImageCheckBox" & ImageID
        Dim checkbox As CheckBox = Me.FindName(CheckBoxControlName)
        '2) toggle the checkbox for this ID
        If checkbox.IsChecked Then
            checkbox.IsChecked = False
        Else
            checkbox.IsChecked = True
        End If

    End Sub
    ''' <summary>
    ''' The border must be registered under this name; the parameter is untyped and is passed
    ''' straight to FindName.
    ''' </summary>
    Public Sub StyleImageAsUnselected(ByVal BorderControlName)
        Dim ImageBorder As Border = Me.FindName(BorderControlName)
        'ImageBorder is the object that contains the image

        'Clear interior background color from Image Border Object
        ImageBorder.Background = Nothing

        'Clear border color from Image Border Object
        ImageBorder.BorderBrush = Nothing

        'Clear border thickness from Image Border Object
        ImageBorder.BorderThickness = New Thickness(0)
    End Sub
    ''' <summary>
    ''' Restores the exact look a tile gets when built (grey 111 border one unit thick, grey 222
    ''' fill), so a re-checked tile matches an untouched one.
    ''' </summary>
    Public Sub StyleImageAsSelected(ByVal BorderControlName)
        'ImageBorder is the object that contains the image
        Dim ImageBorder As Border = Me.FindName(BorderControlName)

        'Add border thickness to Image Border Object
        ImageBorder.BorderThickness = New Thickness(1)

        'Add border color to Image Border Object
        ImageBorder.BorderBrush = New SolidColorBrush(Color.FromRgb(111, 111, 111))

        'Add interior background color to Image Border Object
        ImageBorder.Background = New SolidColorBrush(Color.FromRgb(222, 222, 222))
    End Sub

    ''' <summary>
    ''' Deletes the file behind a background tile after a yes/no prompt, then rebuilds the whole
    ''' panel so tile numbers again match the new listing.
    ''' </summary>
    Private Sub DeleteBackgroundImage(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'Step 1 - Get the image ID from the user control name that called this event
            Dim ControlName As String = sender.Name
            ' "BackgroundImageDelete" is 21 characters, so "BackgroundImageDelete4" gives "4", the
            ' index into FullBackgroundImagesList.
            Dim imageID As String = ControlName.Substring(21)

            'Step 2 - Lookup the full path name in the collection of possible images
            Dim imgNameFromIndex As String = FullBackgroundImagesList.Item(imageID)

            'Step 3 - Create the Image Control Name from the Image ID
            Dim ImageControlName As String = "BackgroundImage" & imageID
            Dim TheImage As Windows.Controls.Image = Me.FindName(ImageControlName)


            ' Choosing No leaves the file and the panel untouched.
            Dim result As MessageBoxResult = MessageBox.Show("Delete Background Image '" & Path.GetFileName(imgNameFromIndex) & "'?", "Delete Image", MessageBoxButton.YesNo)
            ' If Yes
            If result = MessageBoxResult.Yes Then

                'Step 4 - Delete the image off the system drive
                File.Delete(imgNameFromIndex)

                'Step 5 - Update the image lists
                UpdateBackgroundImageList()

            End If

        Catch ex As Exception
            ' A delete that fails, for example on a file in use, is logged and shown, and the
            ' panel is not rebuilt.
            Controller.LogEvent("Presentation Images - DeleteBackgroundImage", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error") 'screen pop-up
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as DeleteBackgroundImage for sponsor tiles.
    ''' </summary>
    Private Sub DeleteSponsorImage(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'Step 1 - Get the image ID from the user control name that called this event
            Dim ControlName As String = sender.Name
            ' "SponsorImageDelete" is 18 characters, leaving the tile number.
            Dim imageID As String = ControlName.Substring(18)

            'Step 2 - Lookup the full path name in the collection of possible images
            Dim imgNameFromIndex As String = FullSponsorImagesList.Item(imageID)

            'Step 3 - Create the Image Control Name from the Image ID
            Dim ImageControlName As String = "SponsorImage" & imageID
            Dim TheImage As Windows.Controls.Image = Me.FindName(ImageControlName)

            Dim result As MessageBoxResult = MessageBox.Show("Delete Sponsor Image '" & Path.GetFileName(imgNameFromIndex) & "'?", "Delete Image", MessageBoxButton.YesNo)
            ' If Yes
            If result = MessageBoxResult.Yes Then

                'Step 4 - Delete the image off the system drive
                File.Delete(imgNameFromIndex)

                'Step 5 - Update the image lists
                UpdateSponsorImageList()

            End If

        Catch ex As Exception
            Controller.LogEvent("Presentation Images - DeleteSponsorImage", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error") 'screen pop-up
        End Try
    End Sub
    ''' <summary>
    ''' Same flow for player tiles; deleting also removes the image from any green or red name
    ''' matching.
    ''' </summary>
    Private Sub DeletePlayerImage(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'Step 1 - Get the image ID from the user control name that called this event
            Dim ControlName As String = sender.Name
            ' "PlayerImageDelete" is 17 characters, leaving the tile number.
            Dim imageID As String = ControlName.Substring(17)

            'Step 2 - Lookup the full path name in the collection of possible images
            Dim imgNameFromIndex As String = FullPlayerImagesList.Item(imageID)

            'Step 3 - Create the Image Control Name from the Image ID
            Dim ImageControlName As String = "PlayerImage" & imageID
            Dim TheImage As Windows.Controls.Image = Me.FindName(ImageControlName)

            Dim result As MessageBoxResult = MessageBox.Show("Delete Player Image '" & Path.GetFileName(imgNameFromIndex) & "'?", "Delete Image", MessageBoxButton.YesNo)
            ' If Yes
            If result = MessageBoxResult.Yes Then

                'Step 4 - Delete the image off the system drive
                File.Delete(imgNameFromIndex)

                'Step 5 - Update the image lists
                UpdatePlayerImageList()

            End If

        Catch ex As Exception
            Controller.LogEvent("Presentation Images - DeletePlayerImage", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error") 'screen pop-up
        End Try
    End Sub
    ''' <summary>
    ''' Clears every file in the logo folder, not only the one shown and not only image types,
    ''' because a single logo is the rule.
    ''' </summary>
    Private Sub DeleteLogoImage(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'Step 1 - Get all files in the logo folder

            Dim LogoFiles() As String = Directory.GetFiles(Controller.Preferences().ProjectFolderImagesLogo)
            'Step 2 - Delete the images off the system drive

            Dim result As MessageBoxResult = MessageBox.Show("Clear Logo Images?", "Delete Image", MessageBoxButton.YesNo)
            ' If Yes
            If (result = MessageBoxResult.Yes) Then
                ' The rebuild below runs whether or not the user confirmed, so the panel always
                ' reflects the folder.
                If LogoFiles.Count > 0 Then
                    For Each Logo In LogoFiles
                        File.Delete(Logo)
                    Next
                End If
            End If

            'Step 3 - Update the image lists
            UpdateLogoImageList()

        Catch ex As Exception
            Controller.LogEvent("Presentation Images - DeleteLogoImage", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error") 'screen pop-up
        End Try
    End Sub
    '==================================================================================================================================================
    '== Player Images - Edit
    '==================================================================================================================================================

    Private Sub EditPlayerImageName(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Opens a modal window to choose a new name for a player image, then renames the file on
        ' disk keeping its folder and extension.
        Try

            Dim ControlName As String = sender.Name
            ' "PlayerImageEdit" is 15 characters, so "PlayerImageEdit2" gives "2", the index into
            ' FullPlayerImagesList.
            Dim ImageID As String = ControlName.Substring(15)
            Dim imgNameFromIndex As String = FullPlayerImagesList.Item(ImageID)
            Dim imgNameFromIndexMinusExtension As String = Path.GetFileNameWithoutExtension(imgNameFromIndex)
            Dim imgNameFromIndexPathOnly As String = Path.GetDirectoryName(imgNameFromIndex)
            Dim imgNameFromIndexExtensionOnly As String = Path.GetExtension(imgNameFromIndex)

            ' Built in code rather than XAML: a heading, the image, an editable combo of player
            ' names and a Save button, one per grid row.
            Dim newchildwindow As New Window

            Dim newGrid As New Grid
            newchildwindow.Width = 420
            newchildwindow.Height = 320
            newchildwindow.ResizeMode = ResizeMode.NoResize
            newchildwindow.WindowStyle = WindowStyle.ToolWindow
            newchildwindow.Title = "Select Player Name"

            newGrid.RowDefinitions.Add(New RowDefinition())
            newGrid.RowDefinitions.Add(New RowDefinition())
            newGrid.RowDefinitions.Add(New RowDefinition())
            newGrid.RowDefinitions.Add(New RowDefinition())

            ' Rows 0 and 1 are fixed at 50 and 150 to fit the heading and the 150-high image; rows
            ' 2 and 3 share what remains of the 320 height.
            newGrid.RowDefinitions(0).Height = New GridLength(50)
            newGrid.RowDefinitions(1).Height = New GridLength(150)


            Dim bitmap As New BitmapImage()
            bitmap.BeginInit()
            ' OnLoad reads the whole file at EndInit and IgnoreImageCache forces a fresh read, so
            ' the preview does not keep the file open and File.Move below can rename it.
            bitmap.CacheOption = BitmapCacheOption.OnLoad
            bitmap.CreateOptions = BitmapCreateOptions.IgnoreImageCache
            bitmap.UriSource = New Uri(imgNameFromIndexPathOnly & "\" & imgNameFromIndexMinusExtension & imgNameFromIndexExtensionOnly, UriKind.Absolute)
            bitmap.EndInit()

            Dim img As New System.Windows.Controls.Image
            img.Source = bitmap
            img.Height = 150
            img.Width = 150

            Dim playertextblock1 As New TextBlock
            playertextblock1.Text = "Select the Player - Div: " & DivisionName
            playertextblock1.FontSize = 14
            playertextblock1.Margin = New System.Windows.Thickness(2)

            Dim playertextblock2 As New TextBlock
            playertextblock2.Text = "Change division on previous screen"
            playertextblock2.FontSize = 12
            playertextblock2.Margin = New System.Windows.Thickness(2)


            Dim cb As New ComboBox
            cb.FontSize = 16
            cb.Margin = New System.Windows.Thickness(5)
            ' Editable so the user can type a name that is not in the player list.
            cb.IsEditable = True
            cb.VerticalContentAlignment = VerticalAlignment.Center

            For Each player As String In FullPlayerList
                Dim item As ComboBoxItem = New ComboBoxItem
                item.Content = player
                cb.Items.Add(item)
            Next

            ' Starts with the current name, so closing without a change leaves the text equal to
            ' it and skips the rename.
            cb.Text = imgNameFromIndexMinusExtension

            Dim btn As New Button
            btn.Content = "Save"
            btn.VerticalAlignment = VerticalAlignment.Center
            btn.HorizontalAlignment = HorizontalAlignment.Left
            btn.Margin = New System.Windows.Thickness(5)

            ' Save only closes the window; closing with the title-bar button reaches the same
            ' checks below, so the typed text is applied either way.
            AddHandler btn.Click, Sub(sender1, e1) newchildwindow.Close()

            Dim panelTop As New StackPanel
            panelTop.Children.Add(playertextblock1)
            panelTop.Children.Add(playertextblock2)
            Grid.SetRow(panelTop, 0)

            Grid.SetRow(img, 1)
            Grid.SetRow(cb, 2)
            Grid.SetRow(btn, 3)

            newGrid.Children.Add(panelTop)
            newGrid.Children.Add(img)
            newGrid.Children.Add(cb)
            newGrid.Children.Add(btn)

            newchildwindow.Content = newGrid

            cb.Focus()

            ' Blocks until the window closes; cb.Text is read afterwards.
            newchildwindow.ShowDialog()

            ' Nothing happens when the text is blank or unchanged.
            If Not String.IsNullOrWhiteSpace(cb.Text) And Not imgNameFromIndexMinusExtension = cb.Text Then
                ' Rejects "." and ".." and any backslash, so the new name cannot point outside the
                ' image's own folder.
                If Not cb.Text = "." And Not cb.Text = ".." And cb.Text.IndexOf("\") = -1 Then

                    ' The path is rebuilt from folder, name and extension, which gives back the
                    ' original file path.
                    If File.Exists(imgNameFromIndexPathOnly & "\" & imgNameFromIndexMinusExtension & imgNameFromIndexExtensionOnly) Then
                        ' Refuses to overwrite; renaming "a.png" to "b" fails here if "b.png"
                        ' already exists in the same folder.
                        If Not File.Exists(imgNameFromIndexPathOnly & "\" & cb.Text & imgNameFromIndexExtensionOnly) Then
                            ' Rename Image
                            File.Move(imgNameFromIndexPathOnly & "\" & imgNameFromIndexMinusExtension & imgNameFromIndexExtensionOnly, imgNameFromIndexPathOnly & "\" & cb.Text & imgNameFromIndexExtensionOnly)
                            ' Rebuilding refreshes the tile label and its green or red match
                            ' against the player list.
                            UpdatePlayerImageList()
                        Else
                            MessageBox.Show("An image with this name already exists. Rename this or the other image.", "Error")
                        End If
                    Else
                        MessageBox.Show("Image Not Found. Please close PelveTec and try again.", "Error")
                    End If

                Else
                    MessageBox.Show("Name contains invalid characters.", "Error")
                End If

            End If

        Catch ex As Exception
            Controller.LogEvent("PresentationImages - EditPlayerImageName", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    '==================================================================================================================================================
    '== Load Image Selector Tabs
    '==================================================================================================================================================
    Private Sub RadioButtonImageTypeBackground_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonImageTypeBackground.Checked
        ' Each category handler shows only its own panel and group combo, collapses the others,
        ' and records the category that later button handlers act on.
        WrapPanelSponsorImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelPlayerImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelBackgroundImageViewer.Visibility = Windows.Visibility.Visible
        WrapPanelLogoImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelImageGroup.Visibility = Windows.Visibility.Visible
        ComboBoxImageGroupSponsor.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupPlayer.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupBackground.Visibility = Windows.Visibility.Visible

        ' Sample import is offered for the three grouped categories only.
        ButtonImportSampleImages.Visibility = Windows.Visibility.Visible

        CurrentImageCategoryActive = "Background"

    End Sub

    Private Sub RadioButtonImageTypeSponsor_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonImageTypeSponsor.Checked
        WrapPanelBackgroundImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelPlayerImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelSponsorImageViewer.Visibility = Windows.Visibility.Visible
        WrapPanelLogoImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelImageGroup.Visibility = Windows.Visibility.Visible
        ComboBoxImageGroupPlayer.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupBackground.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupSponsor.Visibility = Windows.Visibility.Visible

        ButtonImportSampleImages.Visibility = Windows.Visibility.Visible

        CurrentImageCategoryActive = "Sponsor"

    End Sub

    Private Sub RadioButtonImageTypePlayer_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonImageTypePlayer.Checked
        WrapPanelBackgroundImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelSponsorImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelPlayerImageViewer.Visibility = Windows.Visibility.Visible
        WrapPanelLogoImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelImageGroup.Visibility = Windows.Visibility.Visible
        ComboBoxImageGroupBackground.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupSponsor.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupPlayer.Visibility = Windows.Visibility.Visible

        ButtonImportSampleImages.Visibility = Windows.Visibility.Visible

        CurrentImageCategoryActive = "Player"

    End Sub

    ''' <summary>
    ''' Logo has no groups, so the group panel is collapsed.
    ''' </summary>
    Private Sub RadioButtonImageTypeLogo_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonImageTypeLogo.Checked

        WrapPanelBackgroundImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelSponsorImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelPlayerImageViewer.Visibility = Windows.Visibility.Collapsed
        WrapPanelLogoImageViewer.Visibility = Windows.Visibility.Visible
        WrapPanelImageGroup.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupBackground.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupSponsor.Visibility = Windows.Visibility.Collapsed
        ComboBoxImageGroupPlayer.Visibility = Windows.Visibility.Collapsed

        ' Hidden rather than Collapsed, so the button keeps its layout space and the surrounding
        ' controls do not shift.
        ButtonImportSampleImages.Visibility = Windows.Visibility.Hidden

        CurrentImageCategoryActive = "Logo"

    End Sub

    '==================================================================================================================================================
    '== Import Image Button
    '==================================================================================================================================================
    Private Sub ButtonImportImages_Click(sender As Object, e As RoutedEventArgs) Handles ButtonImportImages.Click

        ' Guards the case where no category radio button has been checked yet.
        If Not String.IsNullOrWhiteSpace(CurrentImageCategoryActive) Then
            ImportImages(CurrentImageCategoryActive)
        Else
            MessageBox.Show("No Image Category Selected", "Message")
        End If

    End Sub

    '==================================================================================================================================================
    '== Image Group Selector Update
    '==================================================================================================================================================

    Private Sub UpdateAllImageGroupLists()
        ' Each combo is refilled with the group name saved in preferences as its requested
        ' selection.
        UpdateImageGroupListBackground(Controller.Preferences().ImageGroupBackground)
        UpdateImageGroupListSponsor(Controller.Preferences().ImageGroupSponsor)
        UpdateImageGroupListPlayer(Controller.Preferences().ImageGroupPlayer)
    End Sub

    ''' <summary>
    ''' Lists "Default" first, then one item per subfolder of the category's base folder, then
    ''' selects the requested group.
    ''' </summary>
    Private Sub UpdateImageGroupListBackground(Optional SelectedImageGroup As String = "Default")
        Try

            ComboBoxImageGroupBackground.SelectedIndex = 0
            ' Clearing leaves no selection and raises SelectionChanged with index -1, which the
            ' handler ignores.
            ComboBoxImageGroupBackground.Items.Clear()

            Dim item As New ComboBoxItem
            item.Content = "Default"
            ComboBoxImageGroupBackground.Items.Add(item)

            ' Only direct subfolders become groups; a missing base folder throws and the Catch
            ' shows the error.
            For Each folder As String In Directory.GetDirectories(Controller.Preferences().ProjectFolderImagesBackground)
                item = New ComboBoxItem
                item.Content = Path.GetFileName(folder)
                ComboBoxImageGroupBackground.Items.Add(item)
            Next

            ' If the requested group is not matched, SelectedValue stays blank and the "Default"
            ' fallback is tried; a selection change that results here runs the SelectionChanged
            ' handler, which stores the group and rebuilds the tiles.
            ComboBoxImageGroupBackground.SelectedValue = SelectedImageGroup
            If String.IsNullOrWhiteSpace(ComboBoxImageGroupBackground.SelectedValue) Then
                ComboBoxImageGroupBackground.SelectedValue = "Default"
            End If


        Catch ex As Exception
            Controller.LogEvent("PresentationImages - UpdateImageGroupListBackground", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Same as UpdateImageGroupListBackground for the sponsor folder.
    ''' </summary>
    Private Sub UpdateImageGroupListSponsor(Optional SelectedImageGroup As String = "Default")
        Try

            ComboBoxImageGroupSponsor.Items.Clear()


            Dim item As ComboBoxItem
            item = New ComboBoxItem
            item.Content = "Default"
            ComboBoxImageGroupSponsor.Items.Add(item)

            For Each folder As String In Directory.GetDirectories(Controller.Preferences().ProjectFolderImagesSponsor)
                item = New ComboBoxItem
                item.Content = Path.GetFileName(folder)
                ComboBoxImageGroupSponsor.Items.Add(item)
            Next

            ComboBoxImageGroupSponsor.SelectedValue = SelectedImageGroup
            If String.IsNullOrWhiteSpace(ComboBoxImageGroupSponsor.SelectedValue) Then
                ComboBoxImageGroupSponsor.SelectedValue = "Default"
            End If


        Catch ex As Exception
            Controller.LogEvent("PresentationImages - UpdateImageGroupListSponsor", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Same as UpdateImageGroupListBackground for the player folder.
    ''' </summary>
    Private Sub UpdateImageGroupListPlayer(Optional SelectedImageGroup As String = "Default")
        Try

            ComboBoxImageGroupPlayer.Items.Clear()

            Dim item As ComboBoxItem
            item = New ComboBoxItem
            item.Content = "Default"
            ComboBoxImageGroupPlayer.Items.Add(item)

            For Each folder As String In Directory.GetDirectories(Controller.Preferences().ProjectFolderImagesPlayer)
                item = New ComboBoxItem
                item.Content = Path.GetFileName(folder)
                ComboBoxImageGroupPlayer.Items.Add(item)
            Next

            ComboBoxImageGroupPlayer.SelectedValue = SelectedImageGroup
            If String.IsNullOrWhiteSpace(ComboBoxImageGroupPlayer.SelectedValue) Then
                ComboBoxImageGroupPlayer.SelectedValue = "Default"
            End If

        Catch ex As Exception
            Controller.LogEvent("PresentationImages - UpdateImageGroupListPlayer", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub
    '==================================================================================================================================================
    '== Import Images
    '==================================================================================================================================================

    Private Sub ImportImages(ByVal ImageCategory As String)
        Try
            ' Any other category string is rejected with a message.
            If ImageCategory = "Background" Or ImageCategory = "Sponsor" Or ImageCategory = "Player" Or ImageCategory = "Logo" Then
                Dim CanImport As Boolean = True
                If ImageCategory = "Logo" Then
                    ' An existing logo of any file type triggers the replace question; declining
                    ' leaves CanImport False and ends the import.
                    Dim CurrentLogo() As String = Directory.GetFiles(Controller.Preferences().ProjectFolderImages & ImageCategory & "\")
                    If CurrentLogo.Count > 0 Then
                        CanImport = False
                        Dim Ret As MessageBoxResult = MessageBox.Show("A logo already exists. Would you like to replace your current logo?", "Overwrite", MessageBoxButton.YesNo)
                        If Ret = MessageBoxResult.Yes Then
                            For Each Logo As String In CurrentLogo
                                ' Existing logos are deleted as soon as the user agrees, before
                                ' the file dialog opens, so cancelling that dialog afterwards
                                ' leaves no logo.
                                File.Delete(Logo)
                            Next
                            CanImport = True
                        End If
                    End If
                End If

                ' =====================================
                ' == Set Default Destination Folders ==
                ' =====================================

                Dim DestinationFolder As String = ""
                ' The destination is the current group's folder; for "Default" the stored group is
                ' empty, so the path ends in the base folder plus a separator.
                Select Case ImageCategory
                    Case "Background"
                        DestinationFolder = Controller.Preferences().ProjectFolderImagesBackground & CurrentImageGroupBackground & "\"
                    Case "Sponsor"
                        DestinationFolder = Controller.Preferences().ProjectFolderImagesSponsor & CurrentImageGroupSponsor & "\"
                    Case "Player"
                        DestinationFolder = Controller.Preferences().ProjectFolderImagesPlayer & CurrentImageGroupPlayer & "\"
                    Case "Logo"
                        DestinationFolder = Controller.Preferences().ProjectFolderImagesLogo & "\"
                End Select

                If CanImport Then

                    If ImageCategory = "Logo" Then
                        ' Single selection for the logo matches the rule of one logo file.
                        OpenFileDialogImages.Multiselect = False
                    Else
                        OpenFileDialogImages.Multiselect = True
                    End If


                    ' The nullable result is True only when files were chosen; otherwise nothing
                    ' is imported and no message appears.
                    Dim OpenFileDialogResult As Nullable(Of Boolean) = OpenFileDialogImages.ShowDialog()

                    Dim CurrentImageControl As String = Nothing

                    'Loop through each file selected
                    If OpenFileDialogResult = True Then

                        Dim ImagesBigger As Boolean = False
                        Dim AlreadyExists As Boolean = False

                        For Each imagefilename As String In OpenFileDialogImages.FileNames

                            If File.Exists(imagefilename) Then
                                Dim fInfo As New IO.FileInfo(imagefilename)
                                ' 3 * 1024 * 1024 = 3,145,728 bytes; a 3.5 MB file (about
                                ' 3,670,016 bytes) sets the warning flag.
                                If fInfo.Length > (3 * 1024 * 1024) Then
                                    ImagesBigger = True
                                End If
                                ' Detects a name clash in the destination; the save below would
                                ' otherwise overwrite the existing file without asking.
                                If File.Exists(DestinationFolder & Path.GetFileName(imagefilename)) Then
                                    AlreadyExists = True
                                End If
                            End If
                        Next

                        ' Answering No keeps the flag True, which skips the overwrite question and
                        ' ends in "Import was cancelled."
                        If ImagesBigger = True Then
                            Dim BiggerResult As MessageBoxResult = MessageBox.Show("One or more of the images you selected are larger then 3MB. This can cause performance problems during the presentation. Would you still like to import these images?", "Warning", MessageBoxButton.YesNo)
                            If BiggerResult = MessageBoxResult.Yes Then
                                ImagesBigger = False
                            End If
                        End If
                        ' Only asked once the size question is settled; answering No here also
                        ' cancels the whole import.
                        If AlreadyExists = True And ImagesBigger = False Then
                            Dim AlreadyExistsResult As MessageBoxResult = MessageBox.Show("Images with one or more of these names already exist is your Project Folder. Would you like to overwrite these images?", "Warning", MessageBoxButton.YesNo)
                            If AlreadyExistsResult = MessageBoxResult.Yes Then
                                AlreadyExists = False
                            End If
                        End If

                        ' The import is all or nothing: both flags must be cleared, so no file is
                        ' copied unless every warning was accepted.
                        If ImagesBigger = False And AlreadyExists = False Then
                            ' Each file is decoded and saved again through System.Drawing instead
                            ' of copied, so the stored file is re-encoded. It is decoded from a
                            ' copy in memory, so the source file is never held open, even when it
                            ' is the file being overwritten.
                            For Each strSelectedfiles As String In OpenFileDialogImages.FileNames
                                'Set Rotation Flag as no rotation
                                Dim ImageRotation As System.Drawing.RotateFlipType = System.Drawing.RotateFlipType.RotateNoneFlipNone
                                ' Setup a bitmap to process the file
                                Dim pic As System.Drawing.Bitmap = System.Drawing.Image.FromStream(New MemoryStream(File.ReadAllBytes(strSelectedfiles)))
                                'create a collection to hold EXIF values
                                Dim pPis() As PropertyItem = pic.PropertyItems
                                ' Create a boolean property for when EXIF exists
                                Dim bExists As Boolean = False
                                ' Look for EXIF data, and find Orientation
                                For Each pPi As PropertyItem In pPis
                                    'if you find the Orientation EXIF value (ID = 274)
                                    If pPi.Id = &H112 Then
                                        'set rotation to match EXIF
                                        Select Case BitConverter.ToInt16(pPi.Value, 0)
                                            ' EXIF orientation 1 is upright, 3 upside down, 6 and
                                            ' 8 turned a quarter either way; other values keep the
                                            ' default of no rotation, so mirrored orientations are
                                            ' saved unchanged.
                                            Case 1
                                                ImageRotation = System.Drawing.RotateFlipType.RotateNoneFlipNone
                                            Case 3
                                                ImageRotation = System.Drawing.RotateFlipType.Rotate180FlipNone
                                            Case 6
                                                ImageRotation = System.Drawing.RotateFlipType.Rotate90FlipNone
                                            Case 8
                                                ImageRotation = System.Drawing.RotateFlipType.Rotate270FlipNone
                                        End Select
                                        ' Rotating the pixels stores the image upright for viewers
                                        ' that ignore the EXIF orientation.
                                        pic.RotateFlip(ImageRotation)
                                    End If
                                Next
                                ' Keeps the source file's name in the destination folder and
                                ' overwrites a file already there.
                                pic.Save(DestinationFolder & Path.GetFileName(strSelectedfiles))
                                pic.Dispose()
                                pic = Nothing
                            Next
                            ' Only the affected category's panel is rebuilt so the new images
                            ' appear as selected tiles.
                            If ImageCategory = "Background" Then
                                UpdateBackgroundImageList()
                            ElseIf ImageCategory = "Sponsor" Then
                                UpdateSponsorImageList()
                            ElseIf ImageCategory = "Player" Then
                                UpdatePlayerImageList()
                            ElseIf ImageCategory = "Logo" Then
                                UpdateLogoImageList()
                            End If

                        Else
                            MessageBox.Show("Import was cancelled.", "Message")
                        End If
                    End If
                End If
            Else
                ' Reached with any category outside the four known names.
                MessageBox.Show("Image Category Not Valid.", "Message")
            End If

        Catch ex As Exception
            Controller.LogEvent("PresentationImages - ImportImage " & ImageCategory & " Image", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    Private FullPlayerList As New List(Of String)
    ''' <summary>
    ''' Setting the list rebuilds the player tiles so the green and red matching reflects the new
    ''' names; the same list fills the edit dialog's combo.
    ''' </summary>
    Public Property SetFullPlayerList() As List(Of String)
        Get
            Return FullPlayerList
        End Get
        Set(ByVal value As List(Of String))
            FullPlayerList = value
            UpdatePlayerImageList()
        End Set
    End Property

    Private DivisionName As String = ""
    ''' <summary>
    ''' The division name is only shown in the heading of the edit dialog.
    ''' </summary>
    Public Property SetDivisionName() As String
        Get
            Return DivisionName
        End Get
        Set(ByVal value As String)
            DivisionName = value
        End Set
    End Property

    Private ImageViewerVisible As Boolean = True

    '==================================================================================================================================================
    '== Create a new Image Group
    '==================================================================================================================================================
    Private Sub ButtonAddImageGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddImageGroup.Click

        ' Opens the new-group overlay with an empty entry box; ButtonSaveOverlayContent_Click and
        ' ButtonCancelOverlayContent_Click close it.
        TextBoxOverlayEntry.Text = ""
        DockPanelBackgroundOverlay.Visibility = Windows.Visibility.Visible
        BorderOverlayWrapper.Visibility = Windows.Visibility.Visible

    End Sub

    Private Sub ButtonSaveOverlayContent_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSaveOverlayContent.Click

        Dim BasePath As String = ""

        ' BasePath stays empty for the logo category, which has no groups.
        Select Case CurrentImageCategoryActive
            Case "Background"
                BasePath = Controller.Preferences().ProjectFolderImagesBackground
            Case "Sponsor"
                BasePath = Controller.Preferences().ProjectFolderImagesSponsor
            Case "Player"
                BasePath = Controller.Preferences().ProjectFolderImagesPlayer
        End Select

        ' If a folder with this name already exists nothing happens and the overlay stays open.
        If Not Directory.Exists(BasePath & TextBoxOverlayEntry.Text) Then
            ' "Default" is refused because it already stands for the base folder, and "None" is
            ' refused as well.
            If Controller.IsValidFileName(TextBoxOverlayEntry.Text) And Not TextBoxOverlayEntry.Text = "Default" And Not TextBoxOverlayEntry.Text = "None" Then
                Directory.CreateDirectory(BasePath & TextBoxOverlayEntry.Text)

                ' Update the image group list and select the new group
                Select Case CurrentImageCategoryActive
                    Case "Background"
                        ' Refills the combo and requests the new group, which then becomes the
                        ' active group for imports.
                        UpdateImageGroupListBackground(TextBoxOverlayEntry.Text)
                    Case "Sponsor"
                        UpdateImageGroupListSponsor(TextBoxOverlayEntry.Text)
                    Case "Player"
                        UpdateImageGroupListPlayer(TextBoxOverlayEntry.Text)
                End Select

                ' The overlay closes only after a successful create; an invalid name leaves it
                ' open with a message.
                DockPanelBackgroundOverlay.Visibility = Windows.Visibility.Hidden
                BorderOverlayWrapper.Visibility = Windows.Visibility.Hidden
                TextBoxOverlayEntry.Text = ""
                OverlayActive = False
            Else
                MessageBox.Show("Name is invalid or contains invalid characters.", "Message")
            End If

        End If

    End Sub

    Private Sub ButtonCancelOverlayContent_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancelOverlayContent.Click

        ' Cancelling discards the typed name and creates nothing.
        DockPanelBackgroundOverlay.Visibility = Windows.Visibility.Hidden
        BorderOverlayWrapper.Visibility = Windows.Visibility.Hidden
        OverlayActive = False
        TextBoxOverlayEntry.Text = ""

    End Sub

    ''' <summary>
    ''' Runs when the background group changes: stores it, saves it in preferences, then rebuilds
    ''' the tiles.
    ''' </summary>
    Private Sub ComboBoxImageGroupBackground_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxImageGroupBackground.SelectionChanged
        ' Check if an image group was selected
        If ComboBoxImageGroupBackground.SelectedIndex > -1 Then
            ' Store the selected image group
            Dim selectedImageGroup As String = CType(ComboBoxImageGroupBackground.Items.Item(ComboBoxImageGroupBackground.SelectedIndex), ComboBoxItem).Content

            ' Skips a selection that reads as blank.
            If Not String.IsNullOrWhiteSpace(selectedImageGroup) Then

                If selectedImageGroup = "Default" Then
                    ' Stored as empty so folder paths built from it point to the base folder
                    ' itself.
                    CurrentImageGroupBackground = ""
                Else
                    CurrentImageGroupBackground = selectedImageGroup
                End If

                ' The raw combo text, including "Default", is what gets saved, and
                ' UpdateAllImageGroupLists reads it back at start-up.
                Controller.Preferences().ImageGroupBackground = selectedImageGroup
                Controller.Preferences().SavePreferences()

                UpdateBackgroundImageList()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the background handler for the sponsor group.
    ''' </summary>
    Private Sub ComboBoxImageGroupSponsor_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxImageGroupSponsor.SelectionChanged
        ' Check if an image group was selected
        If ComboBoxImageGroupSponsor.SelectedIndex > -1 Then
            ' Store the selected image group
            Dim selectedImageGroup As String = CType(ComboBoxImageGroupSponsor.Items.Item(ComboBoxImageGroupSponsor.SelectedIndex), ComboBoxItem).Content

            If Not String.IsNullOrWhiteSpace(selectedImageGroup) Then

                If selectedImageGroup = "Default" Then
                    CurrentImageGroupSponsor = ""
                Else
                    CurrentImageGroupSponsor = selectedImageGroup
                End If

                Controller.Preferences().ImageGroupSponsor = selectedImageGroup
                Controller.Preferences().SavePreferences()

                UpdateSponsorImageList()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the background handler for the player group.
    ''' </summary>
    Private Sub ComboBoxImageGroupPlayer_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxImageGroupPlayer.SelectionChanged
        ' Check if an image group was selected
        If ComboBoxImageGroupPlayer.SelectedIndex > -1 Then
            ' Store the selected image group
            Dim selectedImageGroup As String = CType(ComboBoxImageGroupPlayer.Items.Item(ComboBoxImageGroupPlayer.SelectedIndex), ComboBoxItem).Content

            If Not String.IsNullOrWhiteSpace(selectedImageGroup) Then

                If selectedImageGroup = "Default" Then
                    CurrentImageGroupPlayer = ""
                Else
                    CurrentImageGroupPlayer = selectedImageGroup
                End If

                Controller.Preferences().ImageGroupPlayer = selectedImageGroup
                Controller.Preferences().SavePreferences()

                UpdatePlayerImageList()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the active category's current group folder and everything in it, after a
    ''' confirmation that states how many files are inside.
    ''' </summary>
    Private Sub ButtonRemoveImageGroup_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRemoveImageGroup.Click
        ' This function will delete the current Image Group and all images in this group. Images will be deleted from the file system

        Try
            Dim ImageGroupValid As Boolean = False
            Dim ImageGroupPath As String = ""

            Select Case CurrentImageCategoryActive
                Case "Background"
                    ImageGroupPath = Controller.Preferences().ProjectFolderImagesBackground & CurrentImageGroupBackground
                    ' "Default" is stored as an empty string, so this blank test is what stops the
                    ' base folder itself from being deleted.
                    If Not CurrentImageGroupBackground = "Default" And Not String.IsNullOrWhiteSpace(CurrentImageGroupBackground) Then
                        ImageGroupValid = True
                    End If
                Case "Sponsor"
                    ImageGroupPath = Controller.Preferences().ProjectFolderImagesSponsor & CurrentImageGroupSponsor
                    If Not CurrentImageGroupSponsor = "Default" And Not String.IsNullOrWhiteSpace(CurrentImageGroupSponsor) Then
                        ImageGroupValid = True
                    End If
                Case "Player"
                    ImageGroupPath = Controller.Preferences().ProjectFolderImagesPlayer & CurrentImageGroupPlayer
                    If Not CurrentImageGroupPlayer = "Default" And Not String.IsNullOrWhiteSpace(CurrentImageGroupPlayer) Then
                        ImageGroupValid = True
                    End If
            End Select

            ' For the logo category the path stays empty, Directory.Exists returns False and
            ' nothing is deleted.
            If Directory.Exists(ImageGroupPath) And ImageGroupValid Then
                Dim ImagesInGroup() As String = Directory.GetFiles(ImageGroupPath)
                Dim ImageDescription As String = ""
                ' Counts every file in the folder, not only images; one file reads "1 image" and
                ' seven read "7 images".
                If ImagesInGroup.Count = 1 Then
                    ImageDescription = "1 image"
                Else
                    ImageDescription = ImagesInGroup.Count & " images"
                End If

                If MessageBox.Show("Deleting an image group will delete all images inside of the group." & Environment.NewLine & "This group contains " & ImageDescription & ".", "Warning", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    ' Recursive, so subfolders are removed too.
                    Directory.Delete(ImageGroupPath, True)

                    Select Case CurrentImageCategoryActive
                        Case "Background"
                            ' Refilling with "Default" requests the base folder group now that the
                            ' deleted group is gone.
                            UpdateImageGroupListBackground("Default")
                        Case "Sponsor"
                            UpdateImageGroupListSponsor("Default")
                        Case "Player"
                            UpdateImageGroupListPlayer("Default")
                    End Select
                End If

            End If


        Catch ex As Exception
            Controller.LogEvent("PresentationImages - ButtonRemoveImageGroup_Click", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves the import-sample button and the three placeholder links; the active
    ''' category decides which folder is used.
    ''' </summary>
    Private Sub HyperlinkAddSampleImages_Click(sender As Object, e As RoutedEventArgs) Handles ButtonImportSampleImages.Click, HyperlinkAddSampleImagesBackground.Click, HyperlinkAddSampleImagesSponsor.Click, HyperlinkAddSampleImagesPlayer.Click
        Dim SelectedImageCategory As String = ""
        Dim SelectedImageGroup As String = ""
        Select Case CurrentImageCategoryActive
            Case "Background"
                SelectedImageCategory = "Background"
                SelectedImageGroup = CurrentImageGroupBackground
            Case "Sponsor"
                SelectedImageCategory = "Sponsor"
                SelectedImageGroup = CurrentImageGroupSponsor
            Case "Player"
                SelectedImageCategory = "Player"
                SelectedImageGroup = CurrentImageGroupPlayer
        End Select

        ' For the logo category both arguments stay empty strings.
        Dim ImportWindow As New ImportSampleImage(SelectedImageCategory, SelectedImageGroup)
        ImportWindow.ShowDialog()

        ' After the modal window closes, the active category's panel is rebuilt so any imported
        ' samples appear; the logo panel is not refreshed here.
        Select Case CurrentImageCategoryActive
            Case "Background"
                UpdateBackgroundImageList()
            Case "Sponsor"
                UpdateSponsorImageList()
            Case "Player"
                UpdatePlayerImageList()
        End Select

    End Sub

End Class
