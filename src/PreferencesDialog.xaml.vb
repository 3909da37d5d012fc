' Backs a WPF preferences panel that mirrors the settings held in Controller.Preferences through
' check boxes, radio buttons, text boxes, a slider and two font combo boxes. The constructor fills
' the font lists and then calls LoadPreferences, which copies each stored value into its control.
' SavePreferences reads the controls back, checks the free-text fields, writes the values and asks
' Preferences to persist them. Many control events lead into SetAsChanged, which raises the
' PrefChanged flag that PreferencesChanged reports, but only while CurrentSettingsLoaded is True,
' so loading does not count as an edit. A hover link previews the chosen theme and text colours on
' the panel itself and undoes the preview when the mouse leaves.
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class PreferencesDialog
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Source of the Preferences object that every load, save and reset in this class reads or
    ''' writes; each dialog instance creates its own Controller.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Dirty flag returned by PreferencesChanged. Only SetAsChanged sets it. It is cleared at the
    ''' end of LoadPreferences and after a save that completes, so a save that throws leaves it set.
    ''' </summary>
    Dim PrefChanged As Boolean = False
    ''' <summary>
    ''' Gate for SetAsChanged. It is False while LoadPreferences writes into the controls, because
    ''' those writes raise the same Click, TextChanged and SelectionChanged events a user edit
    ''' would. It starts False, so events raised during construction are ignored too.
    ''' </summary>
    Dim CurrentSettingsLoaded As Boolean = False

    ''' <summary>
    ''' Lets the host ask whether any control has been edited since the last load or save, for
    ''' example to decide whether to prompt before closing.
    ''' </summary>
    Public Function PreferencesChanged() As Boolean

        Return PrefChanged

    End Function

    ''' <summary>
    ''' Reads every control into Controller.Preferences and then persists them all in one call.
    ''' Free-text fields are checked first: a value that fails its check either falls back to a
    ''' fixed value or leaves the stored preference as it was. Any exception is logged and shown in
    ''' a message box, and PrefChanged is then not cleared.
    ''' </summary>
    Public Sub SavePreferences()

        Try

            Controller.Preferences.FinalResultsWhenHidden = CheckBoxFinalResultsWhenHidden.IsChecked

            ' The round number is saved only while the check box is on. With the box on, "3"
            ' stores 3 and "abc" stores 1; with the box off, -1 is stored whatever the text.
            ' LoadPreferences treats any value of 0 or less as off, so a typed "0" reloads as
            ' unchecked.
            If CheckBoxAutoHideTotals.IsChecked Then
                If IsNumeric(TextBoxAutoHideTotalsRound.Text) Then
                    Controller.Preferences.AutoHideTotalsRound = TextBoxAutoHideTotalsRound.Text
                Else
                    Controller.Preferences.AutoHideTotalsRound = 1
                End If
            Else
                Controller.Preferences.AutoHideTotalsRound = -1
            End If

            ' Only the first checked button in the group is used, and if none is checked the
            ' stored HideLeaderboard value is left unchanged. The strings written here are the
            ' ones LoadPreferences compares against, so both sides must be kept in step.
            If RadioButtonHideLeaderboardAlways.IsChecked Then
                Controller.Preferences.HideLeaderboard = "Always"
            ElseIf RadioButtonHideLeaderboardTotalsHidden.IsChecked Then
                Controller.Preferences.HideLeaderboard = "WhenTotalsHidden"
            ElseIf RadioButtonHideLeaderboardNever.IsChecked Then
                Controller.Preferences.HideLeaderboard = "Never"
            End If

            Controller.Preferences.FullScreen = CheckBoxShowInFullScreen.IsChecked
            Controller.Preferences.HideButtons = CheckBoxHideButtons.IsChecked
            Controller.Preferences.StartOnLeaderboardMidPresentation = CheckBoxStartOnLeaderboardMidPresentation.IsChecked

            ' Follows the same pattern as the leaderboard group, storing "Show", "Obscure" or
            ' "Hide", with no write when nothing is checked.
            If RadioButtonVotesBeforeRevealShow.IsChecked Then
                Controller.Preferences.VotesBeforeReveal = "Show"
            ElseIf RadioButtonVotesBeforeRevealObscure.IsChecked Then
                Controller.Preferences.VotesBeforeReveal = "Obscure"
            ElseIf RadioButtonVotesBeforeRevealHide.IsChecked Then
                Controller.Preferences.VotesBeforeReveal = "Hide"
            End If

            ' A non-numeric entry, including an empty box, quietly keeps the previously stored
            ' MaxPlayers.
            If IsNumeric(TextBoxMaxPlayers.Text) Then
                Controller.Preferences.MaxPlayers = TextBoxMaxPlayers.Text
            End If

            ' DisplayOrder and RevealOrder are separate groups, each stored as "Asc" or "Desc" and
            ' left unchanged when neither button is checked.
            If RadioButtonDisplayOrderDesc.IsChecked Then
                Controller.Preferences.DisplayOrder = "Desc"
            ElseIf RadioButtonDisplayOrderAsc.IsChecked Then
                Controller.Preferences.DisplayOrder = "Asc"
            End If

            If RadioButtonRevealOrderDesc.IsChecked Then
                Controller.Preferences.RevealOrder = "Desc"
            ElseIf RadioButtonRevealOrderAsc.IsChecked Then
                Controller.Preferences.RevealOrder = "Asc"
            End If


            Controller.Preferences.PlayerImagesMatchVotes = CheckBoxPlayerImagesMatchVotes.IsChecked
            Controller.Preferences.PlayerImagesLeaderboards = CheckBoxPlayerImagesLeaderboards.IsChecked
            Controller.Preferences.PlayerImagesFinalResults = CheckBoxPlayerImagesFinalResults.IsChecked


            ' Unlike the other radio groups, this one always writes a value. Anything other than
            ' Logo or Sponsor, including no button checked, stores "None".
            If RadioButtonHeaderImageLogo.IsChecked Then
                Controller.Preferences.HeaderImage = "Logo"
            ElseIf RadioButtonHeaderImageSponsor.IsChecked Then
                Controller.Preferences.HeaderImage = "Sponsor"
            Else
                Controller.Preferences.HeaderImage = "None"
            End If

            ' Both boxes are encoded as one comma-joined string. LoadPreferences decodes it with
            ' Contains, so each name is tested on its own and "None" clears both boxes. For
            ' example, both boxes ticked gives "Logo,Sponsor", which reloads with both ticked.
            If CheckBoxBottomImageLogo.IsChecked And CheckBoxBottomImageSponsor.IsChecked Then
                Controller.Preferences.BottomImage = "Logo,Sponsor"
            ElseIf CheckBoxBottomImageLogo.IsChecked Then
                Controller.Preferences.BottomImage = "Logo"
            ElseIf CheckBoxBottomImageSponsor.IsChecked Then
                Controller.Preferences.BottomImage = "Sponsor"
            Else
                Controller.Preferences.BottomImage = "None"
            End If

            If RadioButtonImageBarSizeLarge.IsChecked Then
                Controller.Preferences.ImageBarSize = "Large"
            ElseIf RadioButtonImageBarSizeSmall.IsChecked Then
                Controller.Preferences.ImageBarSize = "Small"
            End If

            ' The pattern is not anchored, so on its own it would accept a longer text that
            ' contains a colour. The length test closes that gap, since a seven-character text
            ' holding a seven-character match must be exactly that match. For example, "#1A2B3C"
            ' is saved, while "#1A2B3C4" (length 8) and "1A2B3C" (no hash) leave ThemeColour1
            ' unchanged. The same test guards the swatches, the colour dialogs and the preview.
            If Regex.IsMatch(TextBoxBackgroundColour1.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour1.Text.Length = 7 Then
                Controller.Preferences.ThemeColour1 = TextBoxBackgroundColour1.Text
            End If

            ' The second theme colour goes through the same check, and an invalid entry keeps the
            ' old value.
            If Regex.IsMatch(TextBoxBackgroundColour2.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour2.Text.Length = 7 Then
                Controller.Preferences.ThemeColour2 = TextBoxBackgroundColour2.Text
            End If

            Controller.Preferences.UseGradient = CheckBoxUseGradient.IsChecked

            ' The stored text colour is the WPF Color string, which includes alpha: black becomes
            ' "#FF000000" and white "#FFFFFFFF", exactly the strings LoadPreferences tests. Any
            ' state other than Black checked, including neither button checked, saves white.
            If RadioButtonTextColourBlack.IsChecked Then
                Controller.Preferences.TextColour = Color.FromRgb(0, 0, 0).ToString
            Else
                Controller.Preferences.TextColour = Color.FromRgb(255, 255, 255).ToString
            End If

            ' The slider value is copied across without any range check in this method.
            Controller.Preferences.BackgroundOpacity = SliderBackgroundOpacity.Value
            Controller.Preferences.OpacityOnSlideBackgrounds = CheckBoxOpacityOnSlideBackgrounds.IsChecked

            ' Three choices map to named constants and two map to plain numbers: 0 for All and -1
            ' for Skip. LoadPreferences tests the same values in the same order, so a new option
            ' needs a distinct value on both sides.
            If RadioButtonFinalResultsPlayersToShow1.IsChecked Then
                Controller.Preferences.FinalResultsPlayersToShow = Constants.FinalResultsHoistPlayers.Winner
            ElseIf RadioButtonFinalResultsPlayersToShow3.IsChecked Then
                Controller.Preferences.FinalResultsPlayersToShow = Constants.FinalResultsHoistPlayers.TopThree
            ElseIf RadioButtonFinalResultsPlayersToShow5.IsChecked Then
                Controller.Preferences.FinalResultsPlayersToShow = Constants.FinalResultsHoistPlayers.Fixed5
            ElseIf RadioButtonFinalResultsPlayersToShowAll.IsChecked Then
                Controller.Preferences.FinalResultsPlayersToShow = 0
            ElseIf RadioButtonFinalResultsPlayersToShowSkip.IsChecked Then
                Controller.Preferences.FinalResultsPlayersToShow = -1
            End If

            ' The stored font name is whatever the combo box reports as SelectedValue.
            ' LoadPreferences assigns SelectedValue from the same preference to select it again.
            Controller.Preferences.FontHeadings = CStr(ComboBoxFontHeadings.SelectedValue)
            Controller.Preferences.FontVotes = CStr(ComboBoxFontVotes.SelectedValue)

            ' The interval is clamped to the range 0.5 to 3600 by rewriting the text box before it
            ' is stored. For example, "0.2" becomes "0.5" and "5000" becomes "3600", so both the
            ' box and the preference show the clamped value, while "10" is stored unchanged.
            ' Non-numeric text keeps the previous interval.
            If IsNumeric(TextBoxAutoRunInterval.Text) Then
                If Double.Parse(TextBoxAutoRunInterval.Text) < 0.5 Then
                    ' Writing the box raises TextChanged and so reaches SetAsChanged, but
                    ' PrefChanged is cleared again once the save below completes.
                    TextBoxAutoRunInterval.Text = 0.5
                ElseIf Double.Parse(TextBoxAutoRunInterval.Text) > 3600 Then
                    TextBoxAutoRunInterval.Text = 3600
                End If
                Controller.Preferences.AutoRunInterval = TextBoxAutoRunInterval.Text
            End If

            Controller.Preferences.AutoRunStartOnLoad = CheckBoxAutoRunStartOnLoad.IsChecked
            Controller.Preferences.AutoRunPauseOnFinalResults = CheckBoxAutoRunPauseOnFinalResults.IsChecked
            Controller.Preferences.AutoRunPauseOnCustomSlide = CheckBoxAutoRunPauseOnCustomSlide.IsChecked

            ' Persists all the values written above in one call. If it throws, the catch block
            ' reports the error and PrefChanged keeps its current value.
            Controller.Preferences.SavePreferences()

            ' Cleared only after the whole save has run without an exception, so the host then
            ' sees the dialog as unchanged.
            PrefChanged = False

        Catch ex As Exception
            ' Failures are logged with a fixed context label and then shown to the user. The
            ' exception is not rethrown, so a caller cannot tell from the call itself that the
            ' save failed.
            Controller.LogEvent("PreferencesDialog - Save Preferences", ex.Message)
            System.Windows.Forms.MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the controls, fills both font combo boxes and loads the stored preferences, in that
    ''' order. InitializeComponent must run before any control is touched, and the combo boxes must
    ''' hold their items before LoadPreferences selects the stored fonts.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        ' Installed system fonts are listed through System.Drawing and filtered against a fixed
        ' set of names, so only fonts that are both wanted and present on this machine are
        ' offered.
        Dim FontCollection As New System.Drawing.Text.InstalledFontCollection
        Dim RequiredFonts As New List(Of String)
        Dim cbi1, cbi2 As ComboBoxItem

        ' The names must match FontFamily.Name exactly, including case, because List.Contains uses
        ' ordinary string equality. A listed font that is not installed is simply absent from both
        ' combo boxes.
        RequiredFonts.Add("Arial")
        RequiredFonts.Add("Baskerville Old Face")
        RequiredFonts.Add("Broadway")
        RequiredFonts.Add("Calisto MT")
        RequiredFonts.Add("Cambria")
        RequiredFonts.Add("Century Gothic")
        RequiredFonts.Add("Copperplate Gothic Light")
        RequiredFonts.Add("Copperplate Gothic Bold")
        RequiredFonts.Add("Courier New")
        RequiredFonts.Add("Georgia")
        RequiredFonts.Add("Harrington")
        RequiredFonts.Add("Impact")
        RequiredFonts.Add("Jokerman")
        RequiredFonts.Add("Lucida Calligraphy")
        RequiredFonts.Add("Old English Text MT")
        RequiredFonts.Add("Papyrus")
        RequiredFonts.Add("Segoe UI Black")
        RequiredFonts.Add("Stencil")
        RequiredFonts.Add("Times New Roman")
        RequiredFonts.Add("Verdana")

        ' Each matching family gets two separate ComboBoxItem objects, one for each combo box,
        ' because a WPF element can belong to only one parent. Each item is drawn in its own font
        ' and shows the family name as its content.
        For Each f As System.Drawing.FontFamily In FontCollection.Families
            If RequiredFonts.Contains(f.Name) Then
                cbi1 = New ComboBoxItem
                cbi2 = New ComboBoxItem
                cbi1.FontFamily = New FontFamily(f.Name)
                cbi2.FontFamily = New FontFamily(f.Name)
                cbi1.Content = f.Name
                cbi2.Content = f.Name
                ComboBoxFontHeadings.Items.Add(cbi1)
                ComboBoxFontVotes.Items.Add(cbi2)
            End If

        Next

        ' Releases the installed-font collection once the names have been copied. The combo items
        ' hold WPF FontFamily objects built from those names, not the System.Drawing families.
        FontCollection.Dispose()

        ' Runs last so the font items already exist when the stored fonts are selected.
        LoadPreferences()

    End Sub

    ''' <summary>
    ''' Copies every stored preference into its control and resets the dirty state. It is called by
    ''' the constructor and after a reset to defaults, and it is public so the host can discard
    ''' unsaved edits by reloading. A stored string that matches none of a group's options leaves
    ''' that group's buttons as they were.
    ''' </summary>
    Public Sub LoadPreferences()

        ' Suppresses SetAsChanged while the load runs; it is set back to True only at the end.
        CurrentSettingsLoaded = False

        CheckBoxFinalResultsWhenHidden.IsChecked = Controller.Preferences.FinalResultsWhenHidden

        ' Any positive round turns the option on and shows its input. Zero or a negative value,
        ' such as the -1 that SavePreferences writes for off, hides the input. The text box is
        ' written only in the positive case, so when the option is off it keeps whatever text it
        ' had. Hidden, rather than Collapsed, keeps the panel's space in the layout.
        If Controller.Preferences.AutoHideTotalsRound > 0 Then
            CheckBoxAutoHideTotals.IsChecked = True
            TextBoxAutoHideTotalsRound.Text = Controller.Preferences.AutoHideTotalsRound
            WrapPanelAutoHideTotalsRound.Visibility = Windows.Visibility.Visible
        Else
            CheckBoxAutoHideTotals.IsChecked = False
            WrapPanelAutoHideTotalsRound.Visibility = Windows.Visibility.Hidden
        End If

        If Controller.Preferences.HideLeaderboard = "Always" Then
            RadioButtonHideLeaderboardAlways.IsChecked = True
        ElseIf Controller.Preferences.HideLeaderboard = "WhenTotalsHidden" Then
            RadioButtonHideLeaderboardTotalsHidden.IsChecked = True
        ElseIf Controller.Preferences.HideLeaderboard = "Never" Then
            RadioButtonHideLeaderboardNever.IsChecked = True
        End If

        CheckBoxShowInFullScreen.IsChecked = Controller.Preferences.FullScreen
        CheckBoxHideButtons.IsChecked = Controller.Preferences.HideButtons
        CheckBoxStartOnLeaderboardMidPresentation.IsChecked = Controller.Preferences.StartOnLeaderboardMidPresentation
        ' The number is converted to text implicitly when it is assigned to Text.
        TextBoxMaxPlayers.Text = Controller.Preferences.MaxPlayers

        If Controller.Preferences.VotesBeforeReveal = "Show" Then
            RadioButtonVotesBeforeRevealShow.IsChecked = True
        ElseIf Controller.Preferences.VotesBeforeReveal = "Obscure" Then
            RadioButtonVotesBeforeRevealObscure.IsChecked = True
        ElseIf Controller.Preferences.VotesBeforeReveal = "Hide" Then
            RadioButtonVotesBeforeRevealHide.IsChecked = True
        End If


        If Controller.Preferences.DisplayOrder = "Asc" Then
            RadioButtonDisplayOrderAsc.IsChecked = True
        ElseIf Controller.Preferences.DisplayOrder = "Desc" Then
            RadioButtonDisplayOrderDesc.IsChecked = True
        End If

        If Controller.Preferences.RevealOrder = "Asc" Then
            RadioButtonRevealOrderAsc.IsChecked = True
        ElseIf Controller.Preferences.RevealOrder = "Desc" Then
            RadioButtonRevealOrderDesc.IsChecked = True
        End If

        If Controller.Preferences.HeaderImage = "Logo" Then
            RadioButtonHeaderImageLogo.IsChecked = True
        ElseIf Controller.Preferences.HeaderImage = "Sponsor" Then
            RadioButtonHeaderImageSponsor.IsChecked = True
        ElseIf Controller.Preferences.HeaderImage = "None" Then
            RadioButtonHeaderImageNone.IsChecked = True
        End If

        ' The comma-joined value written by SavePreferences is decoded by substring search, so
        ' "Logo,Sponsor" ticks both boxes, "Logo" ticks one and "None" ticks neither.
        If Controller.Preferences.BottomImage.Contains("Logo") Then
            CheckBoxBottomImageLogo.IsChecked = True
        Else
            CheckBoxBottomImageLogo.IsChecked = False
        End If

        If Controller.Preferences.BottomImage.Contains("Sponsor") Then
            CheckBoxBottomImageSponsor.IsChecked = True
        Else
            CheckBoxBottomImageSponsor.IsChecked = False
        End If

        If Controller.Preferences.ImageBarSize = "Large" Then
            RadioButtonImageBarSizeLarge.IsChecked = True
        ElseIf Controller.Preferences.ImageBarSize = "Small" Then
            RadioButtonImageBarSizeSmall.IsChecked = True
        End If

        CheckBoxPlayerImagesMatchVotes.IsChecked = Controller.Preferences.PlayerImagesMatchVotes
        CheckBoxPlayerImagesLeaderboards.IsChecked = Controller.Preferences.PlayerImagesLeaderboards
        CheckBoxPlayerImagesFinalResults.IsChecked = Controller.Preferences.PlayerImagesFinalResults

        ' The colour strings are shown exactly as stored. Assigning them raises TextChanged, which
        ' repaints each swatch, or paints it white if the text is not a valid #RRGGBB.
        TextBoxBackgroundColour1.Text = Controller.Preferences.ThemeColour1
        TextBoxBackgroundColour2.Text = Controller.Preferences.ThemeColour2
        CheckBoxUseGradient.IsChecked = Controller.Preferences.UseGradient

        ' These are the exact strings that Color.ToString produces in SavePreferences. Any other
        ' stored value leaves both text-colour buttons as they were.
        If Controller.Preferences.TextColour = "#FF000000" Then
            RadioButtonTextColourBlack.IsChecked = True
        ElseIf Controller.Preferences.TextColour = "#FFFFFFFF" Then
            RadioButtonTextColourWhite.IsChecked = True
        End If

        SliderBackgroundOpacity.Value = Controller.Preferences.BackgroundOpacity
        CheckBoxOpacityOnSlideBackgrounds.IsChecked = Controller.Preferences.OpacityOnSlideBackgrounds

        ' Mirrors the mapping in SavePreferences, with 0 meaning All and -1 meaning Skip.
        If Controller.Preferences.FinalResultsPlayersToShow = Constants.FinalResultsHoistPlayers.Winner Then
            RadioButtonFinalResultsPlayersToShow1.IsChecked = True
        ElseIf Controller.Preferences.FinalResultsPlayersToShow = Constants.FinalResultsHoistPlayers.TopThree Then
            RadioButtonFinalResultsPlayersToShow3.IsChecked = True
        ElseIf Controller.Preferences.FinalResultsPlayersToShow = Constants.FinalResultsHoistPlayers.Fixed5 Then
            RadioButtonFinalResultsPlayersToShow5.IsChecked = True
        ElseIf Controller.Preferences.FinalResultsPlayersToShow = 0 Then
            RadioButtonFinalResultsPlayersToShowAll.IsChecked = True
        ElseIf Controller.Preferences.FinalResultsPlayersToShow = -1 Then
            RadioButtonFinalResultsPlayersToShowSkip.IsChecked = True
        End If

        ' Reselects the stored fonts by value, which relies on the items the constructor has
        ' already added.
        ComboBoxFontHeadings.SelectedValue = Controller.Preferences.FontHeadings
        ComboBoxFontVotes.SelectedValue = Controller.Preferences.FontVotes

        TextBoxAutoRunInterval.Text = Controller.Preferences.AutoRunInterval
        CheckBoxAutoRunStartOnLoad.IsChecked = Controller.Preferences.AutoRunStartOnLoad
        CheckBoxAutoRunPauseOnFinalResults.IsChecked = Controller.Preferences.AutoRunPauseOnFinalResults
        CheckBoxAutoRunPauseOnCustomSlide.IsChecked = Controller.Preferences.AutoRunPauseOnCustomSlide

        ' Both flags are set only after every control has been written, so the events raised above
        ' do not count as edits.
        PrefChanged = False

        CurrentSettingsLoaded = True

    End Sub


    ''' <summary>
    ''' Live swatch for the first colour box. Because sender is typed Object, .Text is resolved
    ''' late-bound at run time. Valid #RRGGBB text fills the rectangle with that colour, and
    ''' anything else, including a half-typed value, shows white. The same event also reaches
    ''' SetAsChanged.
    ''' </summary>
    Private Sub TextBoxBackgroundColour1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxBackgroundColour1.TextChanged

        If Regex.IsMatch(sender.Text, "#[0-9a-fA-F]{6}") And sender.Text.Length = 7 Then
            RectangleBackgroundColour1.Fill = New BrushConverter().ConvertFrom(sender.Text)
        Else
            RectangleBackgroundColour1.Fill = New BrushConverter().ConvertFrom("#ffffff")
        End If

    End Sub

    ''' <summary>
    ''' Updates the swatch for the second colour box in the same way.
    ''' </summary>
    Private Sub TextBoxBackgroundColour2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxBackgroundColour2.TextChanged

        If Regex.IsMatch(sender.Text, "#[0-9a-fA-F]{6}") And sender.Text.Length = 7 Then
            RectangleBackgroundColour2.Fill = New BrushConverter().ConvertFrom(sender.Text)
        Else
            RectangleBackgroundColour2.Fill = New BrushConverter().ConvertFrom("#ffffff")
        End If

    End Sub

    ''' <summary>
    ''' Opens the Windows Forms colour picker when the first swatch is clicked and writes the result
    ''' back as #RRGGBB text. That text change repaints the swatch and marks the dialog as changed.
    ''' </summary>
    Private Sub RectangleBackgroundColor1_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RectangleBackgroundColour1.MouseLeftButtonUp

        Dim cd As New System.Windows.Forms.ColorDialog
        Dim colour As String

        cd.FullOpen = True
        ' Seeds the dialog with the current text so it opens on the colour already chosen. Text
        ' that is not a valid "#RRGGBB" leaves the dialog's default colour, black.
        If Regex.IsMatch(TextBoxBackgroundColour1.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour1.Text.Length = 7 Then cd.Color = System.Drawing.ColorTranslator.FromHtml(TextBoxBackgroundColour1.Text)
        ' The ShowDialog result is not checked. On cancel, cd.Color still holds the colour seeded
        ' above, so the text box is rewritten with that colour.
        cd.ShowDialog()
        ' ToArgb packs alpha, red, green and blue into one integer, and hex formatting gives the
        ' eight digits AARRGGBB for an opaque colour; Substring(2) then drops the alpha pair. For
        ' example, opaque red 0x1A, green 0x2B and blue 0x3C give "FF1A2B3C", so the box receives
        ' "#1A2B3C".
        colour = cd.Color.ToArgb.ToString("X")
        TextBoxBackgroundColour1.Text = "#" & colour.Substring(2)

    End Sub

    ''' <summary>
    ''' Picker for the second swatch. It builds the text exactly as the first does, by dropping the
    ''' alpha pair from the hex ARGB value.
    ''' </summary>
    Private Sub RectangleBackgroundColor2_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles RectangleBackgroundColour2.MouseLeftButtonUp

        Dim cd As New System.Windows.Forms.ColorDialog
        Dim Colour As String

        cd.FullOpen = True
        ' Seeds the dialog from the second colour box, under the same rule as the first.
        If Regex.IsMatch(TextBoxBackgroundColour2.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour2.Text.Length = 7 Then cd.Color = System.Drawing.ColorTranslator.FromHtml(TextBoxBackgroundColour2.Text)
        cd.ShowDialog()
        Colour = cd.Color.ToArgb.ToString("X")
        TextBoxBackgroundColour2.Text = "#" & Colour.Substring(2)

    End Sub

    ''' <summary>
    ''' Previews the theme on the dialog while the mouse is over the test link. The background
    ''' changes only when both colour boxes hold valid #RRGGBB text, while the text recolouring
    ''' depends only on the White button. MouseLeave undoes both.
    ''' </summary>
    Private Sub HyperlinkColorTest_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles HyperlinkColorTest.MouseEnter

        If Regex.IsMatch(TextBoxBackgroundColour1.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour1.Text.Length = 7 And Regex.IsMatch(TextBoxBackgroundColour2.Text, "#[0-9a-fA-F]{6}") And TextBoxBackgroundColour2.Text.Length = 7 Then

            ' With the gradient on, the background runs from colour 1 at the top to colour 2 at
            ' the bottom. The points are relative to the grid, so (0.5, 0) is top centre and (0.5,
            ' 1) is bottom centre.
            If CheckBoxUseGradient.IsChecked Then

                GridWrapper.Background = New LinearGradientBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), ColorConverter.ConvertFromString(TextBoxBackgroundColour2.Text), New Point(0.5, 0), New Point(0.5, 1))

            Else

                ' Without the gradient, both stops use colour 1, which gives a flat fill, and
                ' colour 2 is shown instead as the border brush.
                GridWrapper.Background = New LinearGradientBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), ColorConverter.ConvertFromString(TextBoxBackgroundColour1.Text), New Point(0.5, 0), New Point(0.5, 1))
                BorderGrid.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(TextBoxBackgroundColour2.Text))

            End If

        End If

        ' Only the White choice needs a change, because black text is what MouseLeave restores;
        ' with Black selected nothing is repainted. Each control gets its own new brush.
        If RadioButtonTextColourWhite.IsChecked Then

            Dim WhiteColour As Color = Color.FromRgb(255, 255, 255)

            CheckBoxFinalResultsWhenHidden.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxAutoHideTotals.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockAutoHideTotals.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHideTotalsDesc.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxShowInFullScreen.Foreground = New SolidColorBrush(WhiteColour)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(WhiteColour)
            GroupBoxVotesBeforeReveal.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonVotesBeforeRevealShow.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonVotesBeforeRevealObscure.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonVotesBeforeRevealHide.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxHideButtons.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxBottomImageLogo.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxBottomImageSponsor.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonHeaderImageLogo.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonHeaderImageNone.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonHeaderImageSponsor.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonImageBarSizeLarge.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonImageBarSizeSmall.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHeaderImage.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockBottomImage.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockBackgroundOpacity.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockImageBarSize.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockFontHeadings.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockFontVotes.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHeadingFonts.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHeadingGeneral.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHeadingColours.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHeadingImages.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHeadingHideTotals.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxPlayerImagesMatchVotes.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxPlayerImagesLeaderboards.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxPlayerImagesFinalResults.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockMaxPlayers.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockMaxPlayersTip.Foreground = New SolidColorBrush(WhiteColour)
            GroupBoxDisplayOrderHeader.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonDisplayOrderDesc.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonDisplayOrderAsc.Foreground = New SolidColorBrush(WhiteColour)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonRevealOrderDesc.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonRevealOrderAsc.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHideButtonsTip.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockPlayerImagesHeading.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockBackgroundColorsHeading.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockTextColourHeading.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonTextColourBlack.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonTextColourWhite.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxUseGradient.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxOpacityOnSlideBackgrounds.Foreground = New SolidColorBrush(WhiteColour)
            RunOpacityOnSlideBackgroundTip.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHeadingFinalResults.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockFinalResultsPlayersToShow.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonFinalResultsPlayersToShow1.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonFinalResultsPlayersToShow3.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonFinalResultsPlayersToShow5.Foreground = New SolidColorBrush(WhiteColour)
            RadioButtonFinalResultsPlayersToShowAll.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockHeadingAutoRun.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockAutoRunDesc.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxAutoRunStartOnLoad.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxAutoRunPauseOnFinalResults.Foreground = New SolidColorBrush(WhiteColour)
            CheckBoxAutoRunPauseOnCustomSlide.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockAutoRunIntervalTip.Foreground = New SolidColorBrush(WhiteColour)
            TextBlockAutoRunInterval.Foreground = New SolidColorBrush(WhiteColour)

        End If

    End Sub

    ''' <summary>
    ''' Ends the preview. Setting the two brushes to Nothing removes the preview fill and border.
    ''' Text colours are restored only when White was chosen, which matches the condition under
    ''' which MouseEnter changed them.
    ''' </summary>
    Private Sub HyperlinkColorTest_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles HyperlinkColorTest.MouseLeave

        GridWrapper.Background = Nothing
        BorderGrid.BorderBrush = Nothing

        If RadioButtonTextColourWhite.IsChecked Then

            Dim BlackColour As Color = Color.FromRgb(0, 0, 0)
            ' A dark grey, 87 in each channel, is restored on the tip and description texts so
            ' they stay visually below the main labels. Every other recoloured control returns to
            ' pure black.
            Dim BlackColourDim As Color = Color.FromRgb(87, 87, 87)

            CheckBoxFinalResultsWhenHidden.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxAutoHideTotals.Foreground = New SolidColorBrush(BlackColour)
            TextBlockAutoHideTotals.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHideTotalsDesc.Foreground = New SolidColorBrush(BlackColourDim)
            CheckBoxShowInFullScreen.Foreground = New SolidColorBrush(BlackColour)
            GroupBoxVotesBeforeReveal.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonVotesBeforeRevealShow.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonVotesBeforeRevealObscure.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonVotesBeforeRevealHide.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxHideButtons.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxBottomImageLogo.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxBottomImageSponsor.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonHeaderImageLogo.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonHeaderImageNone.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonHeaderImageSponsor.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonImageBarSizeLarge.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonImageBarSizeSmall.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHeaderImage.Foreground = New SolidColorBrush(BlackColour)
            TextBlockBottomImage.Foreground = New SolidColorBrush(BlackColour)
            TextBlockBackgroundOpacity.Foreground = New SolidColorBrush(BlackColour)
            TextBlockImageBarSize.Foreground = New SolidColorBrush(BlackColour)
            TextBlockFontHeadings.Foreground = New SolidColorBrush(BlackColour)
            TextBlockFontVotes.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHeadingFonts.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHeadingGeneral.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHeadingColours.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHeadingImages.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHeadingHideTotals.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxPlayerImagesMatchVotes.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxPlayerImagesLeaderboards.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxPlayerImagesFinalResults.Foreground = New SolidColorBrush(BlackColour)
            TextBlockMaxPlayers.Foreground = New SolidColorBrush(BlackColour)
            TextBlockMaxPlayersTip.Foreground = New SolidColorBrush(BlackColourDim)
            GroupBoxDisplayOrderHeader.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonDisplayOrderDesc.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonDisplayOrderAsc.Foreground = New SolidColorBrush(BlackColour)
            GroupBoxRevealOrderHeader.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonRevealOrderDesc.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonRevealOrderAsc.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHideButtonsTip.Foreground = New SolidColorBrush(BlackColourDim)
            TextBlockPlayerImagesHeading.Foreground = New SolidColorBrush(BlackColour)
            TextBlockBackgroundColorsHeading.Foreground = New SolidColorBrush(BlackColour)
            TextBlockTextColourHeading.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonTextColourBlack.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonTextColourWhite.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxUseGradient.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxOpacityOnSlideBackgrounds.Foreground = New SolidColorBrush(BlackColour)
            RunOpacityOnSlideBackgroundTip.Foreground = New SolidColorBrush(BlackColourDim)
            TextBlockHeadingFinalResults.Foreground = New SolidColorBrush(BlackColour)
            TextBlockFinalResultsPlayersToShow.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonFinalResultsPlayersToShow1.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonFinalResultsPlayersToShow3.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonFinalResultsPlayersToShow5.Foreground = New SolidColorBrush(BlackColour)
            RadioButtonFinalResultsPlayersToShowAll.Foreground = New SolidColorBrush(BlackColour)
            TextBlockHeadingAutoRun.Foreground = New SolidColorBrush(BlackColour)
            TextBlockAutoRunDesc.Foreground = New SolidColorBrush(BlackColourDim)
            CheckBoxAutoRunStartOnLoad.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxAutoRunPauseOnFinalResults.Foreground = New SolidColorBrush(BlackColour)
            CheckBoxAutoRunPauseOnCustomSlide.Foreground = New SolidColorBrush(BlackColour)
            TextBlockAutoRunIntervalTip.Foreground = New SolidColorBrush(BlackColourDim)
            TextBlockAutoRunInterval.Foreground = New SolidColorBrush(BlackColour)

        End If

        End Sub


    ''' <summary>
    ''' Shows or hides the round input to match the box. Each time the box is ticked, the round is
    ''' reset to 1 and any earlier text is replaced. This Click also reaches SetAsChanged.
    ''' </summary>
    Private Sub CheckBoxAutoHideTotals_Click(sender As Object, e As RoutedEventArgs) Handles CheckBoxAutoHideTotals.Click

        If CheckBoxAutoHideTotals.IsChecked Then

            WrapPanelAutoHideTotalsRound.Visibility = Windows.Visibility.Visible
            ' Assigning the number 1 to Text converts it to "1" and raises TextChanged.
            TextBoxAutoHideTotalsRound.Text = 1

        Else

            WrapPanelAutoHideTotalsRound.Visibility = Windows.Visibility.Hidden

        End If

    End Sub

    ''' <summary>
    ''' Asks Preferences to restore its defaults, reloads every control from them and reports the
    ''' reset in the status text. LoadPreferences ends by clearing PrefChanged, so the dialog reads
    ''' as unchanged afterwards.
    ''' </summary>
    Private Sub HyperlinkResetToDefaults_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkResetToDefaults.Click

        Controller.Preferences.ResetToDefaults()

        LoadPreferences()

        TextBlockSaveResult.Text = "Preferences Reset To Defaults"

    End Sub

    ''' <summary>
    ''' One shared handler for every editable control. Its empty parameter list is accepted by
    ''' Visual Basic's relaxed delegate conversion, even though the events carry different argument
    ''' types. A control not listed here never sets PrefChanged, so new controls must be added to
    ''' this list.
    ''' </summary>
    Private Sub SetAsChanged() Handles _
        CheckBoxFinalResultsWhenHidden.Click, _
        CheckBoxAutoHideTotals.Click, _
        CheckBoxShowInFullScreen.Click, _
        CheckBoxHideButtons.Click, _
        CheckBoxStartOnLeaderboardMidPresentation.Click, _
        CheckBoxBottomImageLogo.Click, _
        CheckBoxBottomImageSponsor.Click, _
        CheckBoxUseGradient.Click, _
        CheckBoxPlayerImagesMatchVotes.Click, _
        CheckBoxPlayerImagesLeaderboards.Click, _
        CheckBoxPlayerImagesFinalResults.Click, _
        CheckBoxOpacityOnSlideBackgrounds.Click, _
        CheckBoxAutoRunStartOnLoad.Click, _
        CheckBoxAutoRunPauseOnFinalResults.Click, _
        CheckBoxAutoRunPauseOnCustomSlide.Click, _
        RadioButtonVotesBeforeRevealShow.Click, _
        RadioButtonVotesBeforeRevealObscure.Click, _
        RadioButtonVotesBeforeRevealHide.Click, _
        RadioButtonDisplayOrderAsc.Click, _
        RadioButtonDisplayOrderDesc.Click, _
        RadioButtonRevealOrderAsc.Click, _
        RadioButtonRevealOrderDesc.Click, _
        RadioButtonHeaderImageLogo.Click, _
        RadioButtonHeaderImageSponsor.Click, _
        RadioButtonHeaderImageNone.Click, _
        RadioButtonImageBarSizeLarge.Click, _
        RadioButtonImageBarSizeSmall.Click, _
        RadioButtonTextColourBlack.Click, _
        RadioButtonTextColourWhite.Click, _
        RadioButtonFinalResultsPlayersToShow1.Click, _
        RadioButtonFinalResultsPlayersToShow3.Click, _
        RadioButtonFinalResultsPlayersToShow5.Click, _
        RadioButtonFinalResultsPlayersToShowAll.Click, _
        RadioButtonFinalResultsPlayersToShowSkip.Click, _
        RadioButtonHideLeaderboardAlways.Click, _
        RadioButtonHideLeaderboardTotalsHidden.Click, _
        RadioButtonHideLeaderboardNever.Click, _
        SliderBackgroundOpacity.ValueChanged, _
        TextBoxMaxPlayers.TextChanged, _
        TextBoxBackgroundColour1.TextChanged, _
        TextBoxBackgroundColour2.TextChanged, _
        TextBoxAutoHideTotalsRound.TextChanged, _
        TextBoxAutoRunInterval.TextChanged, _
        ComboBoxFontHeadings.SelectionChanged, _
        ComboBoxFontVotes.SelectionChanged

        ' Edits count only after LoadPreferences has finished. The flag is never cleared here,
        ' only by a save or a reload.
        If CurrentSettingsLoaded = True Then
            PrefChanged = True
        End If

    End Sub

End Class
