' Shows one tutorial section at a time in a window, choosing the page from the name passed to the
' constructor or from the radio button the user clicks. Every route into a section goes through
' UpdateTutorialContent. It builds a fresh page, checks the matching radio button, loads the
' always-show checkbox from the preferences object and records the section name. The checkbox
' handler and GetCurrentTutorialSectionName later read that name. Ticking the checkbox writes the
' flag back for the current section and saves preferences at once, while the checkbox and its grid
' row are collapsed when the caller asks for no button and after any radio button click.
Imports System.Windows

Public Class Tutorial
    ''' <summary>
    ''' Each Tutorial window creates its own Controller, so preference reads, preference writes and
    ''' LogEvent calls all go through this instance's Preferences.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' Holds the page built by the latest lookup; it is Object-typed and only reaches the screen
    ''' through ContentControlTutorialContent.
    ''' </summary>
    Dim CurrentContentControl = Nothing
    ''' <summary>
    ''' Shared key between UpdateTutorialContent and CheckBoxAlwaysShow_Click: the checkbox handler
    ''' picks which preference to write purely from this value, so it must equal one of the Select
    ''' Case labels exactly.
    ''' </summary>
    Dim CurrentTutorialSectionName As String

    ''' <summary>
    ''' For example New Tutorial("Images", True) shows the Images page with the checkbox ticked or
    ''' cleared according to ShowTutorialImages.
    ''' </summary>
    Public Sub New(TutorialSection As String, ShowAlwaysShowButton As Boolean)
        InitializeComponent()
        ' For an empty or whitespace section, the placeholder text stays visible, no radio button
        ' is checked, and the section name stays Nothing. UpdateTutorialContent runs last, so an
        ' unknown name ends with an empty section name and the placeholder shown.
        If Not String.IsNullOrWhiteSpace(TutorialSection) Then
            CurrentTutorialSectionName = TutorialSection
            TextBlockNoSection.Visibility = Windows.Visibility.Collapsed
            UpdateTutorialContent(TutorialSection)
        End If

        ' Hiding happens after the content load, so the checkbox value is still set for the
        ' section even when the box ends up collapsed.
        If Not ShowAlwaysShowButton Then
            HideAlwaysShowButton()
        End If
    End Sub

    ''' <summary>
    ''' Collapsing the checkbox alone would leave its grid row's space; setting the row height to
    ''' zero removes that gap. Nothing in this class makes the checkbox visible again, so once
    ''' hidden it stays hidden for the window's life.
    ''' </summary>
    Private Sub HideAlwaysShowButton()
        CheckBoxAlwaysShow.Visibility = Windows.Visibility.Collapsed
        RowDefinitionAlwaysShow.Height = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the constructor got a blank name, an empty string when the last lookup
    ''' matched no section or threw after the reset, and otherwise one of the thirteen names handled
    ''' in UpdateTutorialContent.
    ''' </summary>
    Public Function GetCurrentTutorialSectionName() As String
        Return CurrentTutorialSectionName
    End Function

    ''' <summary>
    ''' Maps a section name to its page; each call builds a new page object, even when the same
    ''' section is chosen twice, so a page's earlier state is not kept.
    ''' </summary>
    Private Sub UpdateTutorialContent(TutorialSectionName As String)
        Try
            ' Cleared first so an unmatched name leaves it empty for the check below; an exception
            ' before a case's last line also leaves it empty, so CheckBoxAlwaysShow_Click then
            ' writes no preference.
            CurrentTutorialSectionName = ""
            Select Case TutorialSectionName
                Case "GettingStarted"
                    CurrentContentControl = New TutorialGettingStarted
                    ' Only six sections have a stored always-show flag and load it here:
                    ' GettingStarted, PresentationPreferences, Images, CustomSlides, Schedule and
                    ' EnteringVotes.
                    CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialGettingStarted
                    RadioButtonTutorialSectionGettingStarted.IsChecked = True
                    CurrentTutorialSectionName = "GettingStarted"
                Case "PresentationPreferences"
                    CurrentContentControl = New TutorialPresentationPreferences
                    CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialPresentationPreferences
                    RadioButtonTutorialSectionPresentationPreferences.IsChecked = True
                    CurrentTutorialSectionName = "PresentationPreferences"
                Case "Images"
                    CurrentContentControl = New TutorialImages
                    CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialImages
                    RadioButtonTutorialSectionImages.IsChecked = True
                    CurrentTutorialSectionName = "Images"
                Case "CustomSlides"
                    CurrentContentControl = New TutorialCustomSlides
                    CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialCustomSlides
                    RadioButtonTutorialSectionCustomSlides.IsChecked = True
                    CurrentTutorialSectionName = "CustomSlides"
                Case "Schedule"
                    CurrentContentControl = New TutorialScheduling
                    CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialSchedule
                    RadioButtonTutorialSectionSchedule.IsChecked = True
                    CurrentTutorialSectionName = "Schedule"
                Case "KeyControls"
                    ' Sections without a flag leave the checkbox in whatever state the previous
                    ' section or its initial setting left it.
                    CurrentContentControl = New TutorialKeyControls
                    RadioButtonTutorialSectionKeyControls.IsChecked = True
                    CurrentTutorialSectionName = "KeyControls"
                Case "RunningPresentation"
                    CurrentContentControl = New TutorialRunningPresentation
                    RadioButtonTutorialSectionRunningPresentation.IsChecked = True
                    CurrentTutorialSectionName = "RunningPresentation"
                Case "CreatingFixture"
                    CurrentContentControl = New TutorialCreatingFixture
                    RadioButtonTutorialSectionCreatingFixture.IsChecked = True
                    CurrentTutorialSectionName = "CreatingFixture"
                Case "EnteringVotes"
                    CurrentContentControl = New TutorialEnteringVotes
                    CheckBoxAlwaysShow.IsChecked = Controller.Preferences.ShowTutorialEnteringVotes
                    RadioButtonTutorialSectionEnteringVotes.IsChecked = True
                    CurrentTutorialSectionName = "EnteringVotes"
                Case "ManageVoteFiles"
                    CurrentContentControl = New TutorialManageVoteFiles
                    RadioButtonTutorialSectionManageVoteFiles.IsChecked = True
                    CurrentTutorialSectionName = "ManageVoteFiles"
                Case "EditAsCSV"
                    CurrentContentControl = New TutorialEditAsCSV
                    RadioButtonTutorialSectionEditAsCSV.IsChecked = True
                    CurrentTutorialSectionName = "EditAsCSV"
                Case "Archiving"
                    CurrentContentControl = New TutorialArchiving
                    RadioButtonTutorialSectionArchiving.IsChecked = True
                    CurrentTutorialSectionName = "Archiving"
                Case "Backups"
                    CurrentContentControl = New TutorialBackups
                    RadioButtonTutorialSectionBackups.IsChecked = True
                    CurrentTutorialSectionName = "Backups"
            End Select

            ' The name acts as the success marker: it is non-empty only when a case ran to its
            ' end, so content is swapped in only for a recognised section.
            If CurrentTutorialSectionName <> "" Then
                ContentControlTutorialContent.Content = CurrentContentControl
                TextBlockNoSection.Visibility = Windows.Visibility.Collapsed
            Else
                ' The previous page is dropped rather than kept, so the view never shows a page
                ' that disagrees with the empty section name.
                ContentControlTutorialContent.Content = Nothing
                TextBlockNoSection.Visibility = Windows.Visibility.Visible
            End If
        Catch ex As Exception
            ' Errors are logged under this method's name and shown to the user; the window stays
            ' open with whatever content was set before the failure.
            Controller.LogEvent("Tutorial - UpdateTutorialContent", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the checkbox state into the preference for the current section and saves right away,
    ''' so the choice persists without any separate save step.
    ''' </summary>
    Private Sub CheckBoxAlwaysShow_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CheckBoxAlwaysShow.Click
        Try
            Select Case CurrentTutorialSectionName
                Case "GettingStarted"
                    Controller.Preferences.ShowTutorialGettingStarted = CheckBoxAlwaysShow.IsChecked
                Case "PresentationPreferences"
                    Controller.Preferences.ShowTutorialPresentationPreferences = CheckBoxAlwaysShow.IsChecked
                Case "Images"
                    Controller.Preferences.ShowTutorialImages = CheckBoxAlwaysShow.IsChecked
                Case "CustomSlides"
                    Controller.Preferences.ShowTutorialCustomSlides = CheckBoxAlwaysShow.IsChecked
                Case "Schedule"
                    Controller.Preferences.ShowTutorialSchedule = CheckBoxAlwaysShow.IsChecked
                ' These seven sections have no stored flag; their empty cases change nothing and
                ' control continues to the save below, as it also does for an empty or Nothing
                ' name.
                Case "KeyControls"
                Case "RunningPresentation"
                Case "CreatingFixture"
                Case "EnteringVotes"
                    Controller.Preferences.ShowTutorialEnteringVotes = CheckBoxAlwaysShow.IsChecked
                Case "ManageVoteFiles"
                Case "EditAsCSV"
                Case "Archiving"
                Case "Backups"
            End Select
            ' Runs on every click, including sections with no flag, so preferences are saved even
            ' when nothing changed.
            Controller.Preferences.SavePreferences()
        Catch ex As Exception
            Controller.LogEvent("Tutorial - CheckBoxAlwaysShow_Click", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Each radio handler loads its section by the string the Select Case expects and then
    ''' collapses the checkbox; for example, opening with ShowAlwaysShowButton True and then
    ''' clicking Images shows the Images page with no checkbox.
    ''' </summary>
    Private Sub RadioButtonTutorialSectionGettingStarted_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionGettingStarted.Click
        UpdateTutorialContent("GettingStarted")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionPresentationPreferences_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionPresentationPreferences.Click
        UpdateTutorialContent("PresentationPreferences")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionImages_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionImages.Click
        UpdateTutorialContent("Images")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionCustomSlides_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionCustomSlides.Click
        UpdateTutorialContent("CustomSlides")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionSchedule_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionSchedule.Click
        UpdateTutorialContent("Schedule")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionKeyControls_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionKeyControls.Click
        UpdateTutorialContent("KeyControls")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionRunningPresentation_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionRunningPresentation.Click
        UpdateTutorialContent("RunningPresentation")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionCreatingFixture_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionCreatingFixture.Click
        UpdateTutorialContent("CreatingFixture")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionEnteringVotes_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionEnteringVotes.Click
        UpdateTutorialContent("EnteringVotes")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionManageVoteFiles_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionManageVoteFiles.Click
        UpdateTutorialContent("ManageVoteFiles")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionEditAsCSV_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionEditAsCSV.Click
        UpdateTutorialContent("EditAsCSV")
        HideAlwaysShowButton()
    End Sub

    Private Sub RadioButtonTutorialSectionArchiving_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionArchiving.Click
        UpdateTutorialContent("Archiving")
        HideAlwaysShowButton()
    End Sub

    ''' <summary>
    ''' The string passed here must equal the case label in UpdateTutorialContent; a mismatch would
    ''' leave the placeholder showing and the section name empty.
    ''' </summary>
    Private Sub RadioButtonTutorialSectionBackups_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RadioButtonTutorialSectionBackups.Click
        UpdateTutorialContent("Backups")
        HideAlwaysShowButton()
    End Sub

End Class
