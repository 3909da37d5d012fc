' Lets the user pick from the sample images in a shared application-data folder and copies the
' chosen files into the project's image folder for the given type and group. The constructor
' settles the destination, then builds one bordered tile per image with an image and a checkbox.
' Each tile's counter ties its control names to the same position in FullImages. Ticking a box, or
' clicking its image, adds the path to SelectedImages and highlights the tile. The save button
' copies every selected file, renaming on name clashes, before closing.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
''' <summary>
''' Interaction logic for ImportSampleImage.xaml
''' </summary>
Public Class ImportSampleImage
    ''' <summary>
    ''' Supplies the preferences, image loading and event logging used throughout the window.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Full paths the user has ticked, in ticking order; the save loop copies from this list.
    ''' </summary>
    Dim SelectedImages As New List(Of String)
    ''' <summary>
    ''' Full path of every sample image in tile order, so index N belongs to the controls whose
    ''' names end in N.
    ''' </summary>
    Dim FullImages As New List(Of String)
    ''' <summary>
    ''' Copy target; stays empty if ImageType matches none of the cases below, and then the group
    ''' step is skipped.
    ''' </summary>
    Dim DestDirectory As String = ""
    Public Sub New(ByVal ImageType As String, ImageGroup As String)

        ' This call is required by the designer.
        InitializeComponent()
        Select Case ImageType
            Case "Background"
                DestDirectory = Controller.Preferences().ProjectFolderImagesBackground
            Case "Sponsor"
                DestDirectory = Controller.Preferences().ProjectFolderImagesSponsor
            Case "Player"
                DestDirectory = Controller.Preferences().ProjectFolderImagesPlayer
        End Select
        If DestDirectory <> "" Then
            ' A group other than Default selects its subfolder, but only when that subfolder
            ' already exists; otherwise images go to the type's root folder.
            If ImageGroup <> "Default" Then
                If Directory.Exists(DestDirectory + ImageGroup) Then
                    DestDirectory = DestDirectory + ImageGroup + "\"
                End If
            End If
        End If

        ' Add any initialization after the InitializeComponent() call.
        UpdateSampleImageList()

    End Sub
    Private Sub UpdateSampleImageList()
        '// Load Sample Images
        Try
            If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & "PelveTec" & "\" & "Sample Images") Then

                Dim FilenamesSampleImagesTemp As New List(Of String)
                ' Each extension is queried separately and appended, so tiles are grouped by
                ' extension in this order rather than sorted across the whole set.
                FilenamesSampleImagesTemp.AddRange(Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & "PelveTec" & "\" & "Sample Images", "*.jpg").ToList)
                FilenamesSampleImagesTemp.AddRange(Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & "PelveTec" & "\" & "Sample Images", "*.jpeg").ToList)
                FilenamesSampleImagesTemp.AddRange(Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & "PelveTec" & "\" & "Sample Images", "*.gif").ToList)
                FilenamesSampleImagesTemp.AddRange(Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & "PelveTec" & "\" & "Sample Images", "*.png").ToList)
                FilenamesSampleImagesTemp.AddRange(Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & "PelveTec" & "\" & "Sample Images", "*.bmp").ToList)

                ' Numbers the tiles from 0; it is appended to each control name so the handlers
                ' can recover the list index.
                Dim Counter As Integer = 0
                For Each filename As String In FilenamesSampleImagesTemp
                    FullImages.Add(Path.GetFullPath(filename))
                    Dim NewSampleImageStackpanel As New StackPanel
                    Dim NewSampleImageTextblock As New TextBlock
                    Dim NewSampleImage As New Image
                    Dim NewSampleImageCheckbox As New CheckBox
                    Dim NewSampleImageBorder As New Border
                    Dim bitmap As System.Windows.Media.Imaging.BitmapImage = Controller.LoadImageIntoCache(Path.GetFullPath(filename), 170)
                    NewSampleImage.Source = bitmap
                    NewSampleImage.Height = 170
                    NewSampleImage.Width = 200
                    NewSampleImage.Name = "SampleImage" & Counter
                    NewSampleImageCheckbox.HorizontalAlignment = Windows.HorizontalAlignment.Center
                    NewSampleImageCheckbox.Name = "SampleImageCheckBox" & Counter
                    ' RegisterName throws if a name is already in use, so a leftover registration
                    ' from an earlier load is removed for all three names first.
                    If Me.FindName("SampleImageCheckBox" & Counter) IsNot Nothing Then
                        Me.UnregisterName("SampleImageCheckBox" & Counter)
                        Me.UnregisterName("SampleImage" & Counter)
                        Me.UnregisterName("BorderSampleImage" & Counter)
                    End If
                    Me.RegisterName("SampleImageCheckBox" & Counter, NewSampleImageCheckbox)
                    Me.RegisterName("BorderSampleImage" & Counter, NewSampleImageBorder)
                    Me.RegisterName("SampleImage" & Counter, NewSampleImage)
                    ' Ticking and unticking go through CheckImage and UncheckImage, while a click
                    ' on the picture only toggles the box.
                    AddHandler NewSampleImageCheckbox.Checked, AddressOf CheckImage
                    AddHandler NewSampleImageCheckbox.Unchecked, AddressOf UncheckImage
                    AddHandler NewSampleImage.MouseLeftButtonUp, AddressOf CheckImageFromImage
                    NewSampleImageBorder.Margin = New Thickness(2)
                    NewSampleImageBorder.Width = 210
                    NewSampleImageStackpanel.Children.Add(NewSampleImage)
                    NewSampleImageStackpanel.Children.Add(NewSampleImageCheckbox)
                    NewSampleImageBorder.Child = NewSampleImageStackpanel
                    Me.WrapPanelSampleImageList.Children.Add(NewSampleImageBorder)

                    Counter = Counter + 1
                Next

            End If
        Catch ex As Exception
            ' A failure stops building further tiles; tiles already added stay in the panel.
            Controller.LogEvent("ImportSampleImage - UpdateSampleImageList", ex.Message)
            MessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
    Private Sub UncheckImage(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The checkbox name is "SampleImageCheckBox" plus the counter, a 19-character prefix, so
        ' "SampleImageCheckBox3" yields "3", which picks FullImages(3) and rebuilds the matching
        ' border name.
        Dim String1 As String = sender.Name.Substring(19)
        Dim ImageFile As String = FullImages(String1)
        SelectedImages.Remove(ImageFile)
        StyleImageAsUnselected("BorderSampleImage" & String1)
    End Sub
    ''' <summary>
    ''' Mirror of UncheckImage, reached both from a direct tick and from a click on the image.
    ''' </summary>
    Private Sub CheckImage(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim String1 As String = sender.Name.Substring(19)
        Dim ImageFile As String = FullImages(String1)
        SelectedImages.Add(ImageFile)
        StyleImageAsSelected("BorderSampleImage" & String1)
    End Sub
    Private Sub CheckImageFromImage(ByVal sender As Object, ByVal e As System.EventArgs)
        ' "SampleImage" is 11 characters, so "SampleImage3" yields "3"; toggling IsChecked raises
        ' Checked or Unchecked, keeping selection and styling in those two handlers.
        Dim String1 As String = sender.Name.Substring(11)
        Dim ImageCheckbox As CheckBox = FindName("SampleImageCheckBox" & String1)
        If ImageCheckbox.IsChecked = True Then
            ImageCheckbox.IsChecked = False
        Else
            ImageCheckbox.IsChecked = True
        End If
    End Sub
    Sub StyleImageAsUnselected(BorderControlName)
        Dim CurrentBorder As Border = FindName(BorderControlName)
        CurrentBorder.Background = Nothing
        CurrentBorder.BorderBrush = Nothing
        CurrentBorder.BorderThickness = New Thickness(0)

    End Sub
    ''' <summary>
    ''' Highlights a tile with a 1-pixel dark gray border and a light gray fill;
    ''' StyleImageAsUnselected clears all three properties again.
    ''' </summary>
    Sub StyleImageAsSelected(BorderControlName)
        Dim CurrentBorder As Border = FindName(BorderControlName)
        CurrentBorder.BorderThickness = New Thickness(1)
        CurrentBorder.BorderBrush = New SolidColorBrush(System.Windows.Media.Color.FromRgb(111, 111, 111))
        CurrentBorder.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(222, 222, 222))
    End Sub
    Private Sub ButtonSave_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
        Try
            Dim fileName As String = ""
            For Each SaveImage As String In SelectedImages
                ' Paths that no longer exist are skipped without a message.
                If File.Exists(SaveImage) Then
                    fileName = System.IO.Path.GetFileName(SaveImage)
                    ' On a name clash, numbered names are tried from 2 upward: if photo.jpg and
                    ' photo 2.jpg both exist, the copy becomes photo 3.jpg.
                    If File.Exists(DestDirectory + fileName) Then
                        Dim Counter As Integer = 2
                        While File.Exists(DestDirectory + System.IO.Path.GetFileNameWithoutExtension(fileName) & " " & Counter & System.IO.Path.GetExtension(fileName))
                            Counter = Counter + 1
                        End While
                        fileName = System.IO.Path.GetFileNameWithoutExtension(fileName) & " " & Counter & System.IO.Path.GetExtension(fileName)
                    End If
                    File.Copy(SaveImage, DestDirectory + fileName)
                End If
            Next
            ' The window closes only after the whole loop finishes; an exception leaves it open,
            ' and copies made before the failure remain.
            Me.Close()
        Catch ex As Exception
            Controller.LogEvent("ImportSampleImage - Save", ex.Message)
            MessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
End Class
