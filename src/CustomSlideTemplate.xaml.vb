' Builds a slide from text and image elements, either from database rows for a slide ID or from
' lists passed in directly. Both paths turn each text into a centred, wrapping TextBlock and each
' image file that exists into an Image, collecting them in two shared lists. PutElementsOnSlide
' then picks a layout from the combined count and places the elements into DockPanel1 and Viewbox1
' to Viewbox4. When colours are requested, they are applied before any element is built. ShowSlide
' and HideSlide switch those hosts' visibility and keep the hidden flag in step for
' IsSlideContentHidden.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Data.SQLite

Class CustomSlideTemplate
    ''' <summary>
    ''' Every method here goes through this instance for preferences, database access, the image
    ''' cache and logging.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' Read from the slide's database row, then kept in step by ShowSlide and HideSlide.
    ''' </summary>
    Private SlideContentHidden As Boolean = False
    ''' <summary>
    ''' Stays empty when the row's HideTitle is true and on the manual path, whose SlideTitle
    ''' parameter shadows this field and never assigns it.
    ''' </summary>
    Private SlideTitle As String = ""

    ''' <summary>
    ''' Filled by both update methods and read by PutElementsOnSlide. Nothing here clears these
    ''' lists, so a second update call on one instance appends to the first call's elements, and the
    ''' layout is chosen from the combined counts.
    ''' </summary>
    Private GlobalImageElements As New List(Of System.Windows.Controls.Image)
    Private GlobalTextElements As New List(Of System.Windows.Controls.TextBlock)


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal SlideID As Integer, Optional Colourise As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        UpdateCustomSlideBySlideID(SlideID, Colourise)
    End Sub

    Public Sub New(ByVal TextElements As List(Of String), ImageElements As List(Of String), SlideTitle As String, FullScreen As Boolean, ImageFillType As String _
                   , Optional Colourise As Boolean = False)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        UpdateCustomSlideManually(TextElements, ImageElements, SlideTitle, FullScreen, ImageFillType, Colourise)

    End Sub

    ''' <summary>
    ''' Builds the slide from raw strings and full image paths instead of database rows. Texts are
    ''' placed before images in each layout's order.
    ''' </summary>
    Public Sub UpdateCustomSlideManually(TextElements As List(Of String), ImageElements As List(Of String), ByVal SlideTitle As String,
                                         FullScreen As Boolean, ImageFillType As String, Optional Colourise As Boolean = False)
        If Colourise Then
            ApplyCustomColours()
        End If

        ' This path always collapses the heading row, so no title is shown.
        RowDefinitionHeading.Height = New GridLength(0)

        For Each Text As String In TextElements
            Dim t1 As New TextBlock
            t1.TextAlignment = TextAlignment.Center
            t1.TextWrapping = TextWrapping.Wrap
            t1.Text = Text
            t1.FontFamily = New Windows.Media.FontFamily(Controller.Preferences().FontVotes)
            GlobalTextElements.Add(t1)
        Next


        For Each Image In ImageElements
            ' Paths that don't exist are skipped without notice, so fewer images than paths may
            ' reach the layout.
            If System.IO.File.Exists(Image) Then
                Dim i1 As New Windows.Controls.Image
                ' Only the exact string "UniformToFill" fills and crops. Any other value keeps the
                ' Image's default stretch and adds a 10-unit margin instead.
                If ImageFillType = "UniformToFill" Then
                    i1.Stretch = Media.Stretch.UniformToFill
                Else
                    i1.Margin = New Thickness(10)
                End If

                Dim bmpImage As BitmapImage = Controller.LoadImageIntoCache(Image, 1200)
                i1.Source = bmpImage

                GlobalImageElements.Add(i1)
            End If
        Next

        PutElementsOnSlide()


    End Sub

    ''' <summary>
    ''' Any exception is logged and shown in a message box, including a missing column or a
    ''' non-Boolean flag string. Elements built before the failure are then never placed.
    ''' </summary>
    Public Sub UpdateCustomSlideBySlideID(SlideID As Integer, Optional Colourise As Boolean = False)
        Try
            Dim SlideTextRow As New Dictionary(Of String, String)
            Dim SlideTextElementRows As New List(Of Dictionary(Of String, String))
            Dim SlideImageElementRows As New List(Of Dictionary(Of String, String))

            SlideTextRow = Controller.DatabaseCustomSlides().GetCustomSlideBySlideID(SlideID, True)
            SlideTextElementRows = Controller.DatabaseCustomSlides().GetSlideTextElements(SlideID)
            SlideImageElementRows = Controller.DatabaseCustomSlides().GetSlideImageElements(SlideID)


            ' An empty row means no slide was found, and the control is left blank with its
            ' default layout.
            If SlideTextRow.Count > 0 Then

                If Colourise Then
                    ApplyCustomColours()
                End If

                SlideContentHidden = CBool(SlideTextRow.Item("Hidden"))

                ' Boolean.Parse throws on text other than True/False in any case, which lands in
                ' the Catch below.
                If Boolean.Parse(SlideTextRow.Item("HideTitle")) = False Then
                    SlideTitle = SlideTextRow.Item("SlideTitle")
                End If

                ' The heading shows only when FullScreen is true and HideTitle is false. For
                ' example, FullScreen true with HideTitle true collapses the heading row.
                If Boolean.Parse(SlideTextRow.Item("FullScreen")) = True And Boolean.Parse(SlideTextRow.Item("HideTitle")) = False Then
                    Me.TextBlockHeading.Text = SlideTitle
                    Me.TextBlockHeading.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
                Else
                    RowDefinitionHeading.Height = New GridLength(0)
                End If

                ' Visibility is set on the host panels before their children are added, so later
                ' content is hidden or shown with them.
                If SlideContentHidden = True Then
                    HideSlide()
                Else
                    ShowSlide()
                End If

                'Text
                For Each Row In SlideTextElementRows
                    Dim t1 As New TextBlock
                    t1.TextAlignment = TextAlignment.Center
                    t1.TextWrapping = TextWrapping.Wrap
                    t1.Text = Row.Item("SlideText")
                    t1.FontFamily = New Windows.Media.FontFamily(Controller.Preferences.FontVotes)
                    GlobalTextElements.Add(t1)
                Next

                'Images
                For Each Row In SlideImageElementRows
                    ' ImageName is appended straight onto the folder preference, so that folder
                    ' string must already end with a path separator.
                    If System.IO.File.Exists(Controller.Preferences().ProjectFolderImagesCustomSlides & Row.Item("ImageName")) Then
                        Dim i1 As New Windows.Controls.Image
                        ' The fill type comes from the slide row, so every image on the slide gets
                        ' the same stretch or margin.
                        If SlideTextRow.Item("ImageFillType") = "UniformToFill" Then
                            i1.Stretch = Media.Stretch.UniformToFill
                        Else
                            i1.Margin = New Thickness(10)
                        End If

                        Dim bmpImage As BitmapImage = Controller.LoadImageIntoCache(Controller.Preferences().ProjectFolderImagesCustomSlides & Row.Item("ImageName"), 1200)
                        i1.Source = bmpImage

                        GlobalImageElements.Add(i1)
                    End If

                Next

                PutElementsOnSlide()
            End If
        Catch ex As Exception
            Controller.LogEvent("CustomSlideTemplate - UpdateCustomSlide", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Each text's width is tiered by character count before layout, then shrunk by 0.75 in most
    ''' multi-element cases. The Viewbox scales the block to fit, so a narrower width means more
    ''' wrapped lines and larger letters.
    ''' </summary>
    Private Sub PutElementsOnSlide()
        For i As Integer = 0 To GlobalTextElements.Count - 1
            GlobalTextElements(i).VerticalAlignment = VerticalAlignment.Center
            ' Worked example: 1500 characters gives width 500; exactly 1400 gives 350; 400 gives
            ' 300; 300 gives 200.
            If GlobalTextElements(i).Text.Count > 1400 Then
                GlobalTextElements(i).Width = 500
            ElseIf GlobalTextElements(i).Text.Count > 500 Then
                GlobalTextElements(i).Width = 350
            ElseIf GlobalTextElements(i).Text.Count > 300 Then
                GlobalTextElements(i).Width = 300
            Else
                GlobalTextElements(i).Width = 200
            End If
        Next

        ' Only totals of one to four are handled. With zero elements or more than four, nothing is
        ' placed and the slide stays empty.
        If GlobalImageElements.Count + GlobalTextElements.Count = 1 Then
            'If only 1 image/group of text
            If GlobalImageElements.Count = 1 Then
                'Full screen dockpanel
                Grid.SetRowSpan(DockPanel1, 2)
                Grid.SetColumnSpan(DockPanel1, 2)
                DockPanel1.Children.Add(GlobalImageElements.Item(0))
            ElseIf GlobalTextElements.Count = 1 Then
                'Full screen textblock
                Grid.SetRowSpan(Viewbox1, 2)
                Grid.SetColumnSpan(Viewbox1, 2)
                Viewbox1.Child = GlobalTextElements.Item(0)
            End If
        ElseIf GlobalImageElements.Count + GlobalTextElements.Count = 2 Then
            ' Rows 1 and 2 get a 0.7/0.3 star split, giving the image 70% of that height and the
            ' text 30%. This assumes the grid defines at least three rows.
            If GlobalImageElements.Count = 1 And GlobalTextElements.Count = 1 Then
                'Image on top, Text at bottom
                GridCustomSlides.RowDefinitions(1).Height = New GridLength(0.7, GridUnitType.Star)
                GridCustomSlides.RowDefinitions(2).Height = New GridLength(0.3, GridUnitType.Star)

                Grid.SetColumnSpan(Viewbox1, 2)
                Grid.SetColumnSpan(Viewbox3, 2)

                ' For example, a 200-wide text becomes 150 wide here.
                GlobalTextElements.Item(0).Width = GlobalTextElements.Item(0).Width * 0.75

                Viewbox1.Child = GlobalImageElements.Item(0)
                Viewbox3.Child = GlobalTextElements.Item(0)

            ElseIf GlobalImageElements.Count = 2 Then
                'Image on left, Image on right
                Grid.SetRowSpan(Viewbox1, 2)
                Grid.SetRowSpan(Viewbox2, 2)

                Viewbox1.Child = GlobalImageElements.Item(0)
                Viewbox2.Child = GlobalImageElements.Item(1)

            ElseIf GlobalTextElements.Count = 2 Then
                'Text on left, Text on right
                Grid.SetRowSpan(Viewbox1, 2)
                Grid.SetRowSpan(Viewbox2, 2)

                GlobalTextElements.Item(0).Width = GlobalTextElements.Item(0).Width * 0.75
                GlobalTextElements.Item(1).Width = GlobalTextElements.Item(1).Width * 0.75

                Viewbox1.Child = GlobalTextElements.Item(0)
                Viewbox2.Child = GlobalTextElements.Item(1)

            End If

        ElseIf GlobalImageElements.Count + GlobalTextElements.Count = 3 Then
            ' In every three-element case, Viewbox3 is widened across both columns to form a
            ' full-width bottom cell under Viewbox1 and Viewbox2.
            Grid.SetColumnSpan(Viewbox3, 2)
            ' Two images go on top and the text goes below. This is the only three-element case
            ' that leaves the text width unshrunk.
            If GlobalImageElements.Count = 2 And GlobalTextElements.Count = 1 Then
                Viewbox1.Child = GlobalImageElements.Item(0)
                Viewbox2.Child = GlobalImageElements.Item(1)
                Viewbox3.Child = GlobalTextElements.Item(0)
            ElseIf GlobalImageElements.Count = 1 And GlobalTextElements.Count = 2 Then
                GlobalTextElements.Item(0).Width = GlobalTextElements.Item(0).Width * 0.75
                GlobalTextElements.Item(1).Width = GlobalTextElements.Item(1).Width * 0.75
                Viewbox1.Child = GlobalTextElements.Item(0)
                Viewbox2.Child = GlobalTextElements.Item(1)
                Viewbox3.Child = GlobalImageElements.Item(0)
            ElseIf GlobalImageElements.Count = 3 Then
                Viewbox1.Child = GlobalImageElements.Item(0)
                Viewbox2.Child = GlobalImageElements.Item(1)
                Viewbox3.Child = GlobalImageElements.Item(2)
            ElseIf GlobalTextElements.Count = 3 Then
                GlobalTextElements.Item(0).Width = GlobalTextElements.Item(0).Width * 0.75
                GlobalTextElements.Item(1).Width = GlobalTextElements.Item(1).Width * 0.75
                GlobalTextElements.Item(2).Width = GlobalTextElements.Item(2).Width * 0.75
                Viewbox1.Child = GlobalTextElements.Item(0)
                Viewbox2.Child = GlobalTextElements.Item(1)
                Viewbox3.Child = GlobalTextElements.Item(2)
            End If

        ElseIf GlobalImageElements.Count + GlobalTextElements.Count = 4 Then
            ' With four elements, each Viewbox keeps its single cell, and images fill the
            ' lower-numbered boxes first.
            If GlobalImageElements.Count = 2 And GlobalTextElements.Count = 2 Then
                GlobalTextElements.Item(0).Width = GlobalTextElements.Item(0).Width * 0.75
                GlobalTextElements.Item(1).Width = GlobalTextElements.Item(1).Width * 0.75
                Viewbox1.Child = GlobalImageElements.Item(0)
                Viewbox2.Child = GlobalImageElements.Item(1)
                Viewbox3.Child = GlobalTextElements.Item(0)
                Viewbox4.Child = GlobalTextElements.Item(1)
            ElseIf GlobalImageElements.Count = 1 And GlobalTextElements.Count = 3 Then
                GlobalTextElements.Item(0).Width = GlobalTextElements.Item(0).Width * 0.75
                GlobalTextElements.Item(1).Width = GlobalTextElements.Item(1).Width * 0.75
                GlobalTextElements.Item(2).Width = GlobalTextElements.Item(2).Width * 0.75
                Viewbox1.Child = GlobalImageElements.Item(0)
                Viewbox2.Child = GlobalTextElements.Item(0)
                Viewbox3.Child = GlobalTextElements.Item(1)
                Viewbox4.Child = GlobalTextElements.Item(2)
            ElseIf GlobalImageElements.Count = 3 And GlobalTextElements.Count = 1 Then
                GlobalTextElements.Item(0).Width = GlobalTextElements.Item(0).Width * 0.75
                Viewbox1.Child = GlobalImageElements.Item(0)
                Viewbox2.Child = GlobalImageElements.Item(1)
                Viewbox3.Child = GlobalImageElements.Item(2)
                Viewbox4.Child = GlobalTextElements.Item(0)
            ElseIf GlobalImageElements.Count = 4 Then
                Viewbox1.Child = GlobalImageElements.Item(0)
                Viewbox2.Child = GlobalImageElements.Item(1)
                Viewbox3.Child = GlobalImageElements.Item(2)
                Viewbox4.Child = GlobalImageElements.Item(3)
            ElseIf GlobalTextElements.Count = 4 Then
                GlobalTextElements.Item(0).Width = GlobalTextElements.Item(0).Width * 0.75
                GlobalTextElements.Item(1).Width = GlobalTextElements.Item(1).Width * 0.75
                GlobalTextElements.Item(2).Width = GlobalTextElements.Item(2).Width * 0.75
                GlobalTextElements.Item(3).Width = GlobalTextElements.Item(3).Width * 0.75
                Viewbox1.Child = GlobalTextElements.Item(0)
                Viewbox2.Child = GlobalTextElements.Item(1)
                Viewbox3.Child = GlobalTextElements.Item(2)
                Viewbox4.Child = GlobalTextElements.Item(3)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows all five element hosts and clears the hidden flag. The heading is not affected.
    ''' </summary>
    Public Sub ShowSlide()
        DockPanel1.Visibility = Windows.Visibility.Visible
        Viewbox1.Visibility = Windows.Visibility.Visible
        Viewbox2.Visibility = Windows.Visibility.Visible
        Viewbox3.Visibility = Windows.Visibility.Visible
        Viewbox4.Visibility = Windows.Visibility.Visible

        SlideContentHidden = False
    End Sub

    Public Sub HideSlide()
        ' Hidden rather than Collapsed keeps each host's space in the layout, so the grid does not
        ' reflow while content is hidden.
        DockPanel1.Visibility = Windows.Visibility.Hidden
        Viewbox1.Visibility = Windows.Visibility.Hidden
        Viewbox2.Visibility = Windows.Visibility.Hidden
        Viewbox3.Visibility = Windows.Visibility.Hidden
        Viewbox4.Visibility = Windows.Visibility.Hidden

        SlideContentHidden = True
    End Sub

    ''' <summary>
    ''' Has no As clause, so the Boolean flag is returned as Object.
    ''' </summary>
    Public Function IsSlideContentHidden()
        Return SlideContentHidden
    End Function

    Public Function GetSlideTitle()
        Return SlideTitle
    End Function

    ''' <summary>
    ''' Sets the grid background and the inherited text colour from preferences. It runs before
    ''' elements are created, so new TextBlocks inherit the foreground.
    ''' </summary>
    Private Sub ApplyCustomColours()
        'Change Background
        If Controller.Preferences.UseGradient Then
            ' A vertical gradient runs from the start colour at the top centre to the end colour
            ' at the bottom centre.
            GridCustomSlides.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourEnd, New Point(0.5, 0), New Point(0.5, 1))
            If Controller.Preferences.OpacityOnSlideBackgrounds = True Then
                ' Opacity is set on the brush itself, so only the background fades and the
                ' elements on it do not.
                GridCustomSlides.Background.Opacity = Controller.Preferences.BackgroundOpacity
            End If
        Else
            ' Using the start colour at both ends makes the gradient brush a solid fill.
            GridCustomSlides.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
            If Controller.Preferences.OpacityOnSlideBackgrounds = True Then
                GridCustomSlides.Background.Opacity = Controller.Preferences.BackgroundOpacity
            End If
        End If

        'Change Text
        Me.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString(Controller.Preferences.TextColour), Color))
    End Sub
End Class
