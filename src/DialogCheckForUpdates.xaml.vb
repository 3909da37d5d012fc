' Shows the user a newer release. The constructor picks the download link, fills the version
' fields and builds the release notes text; any error is logged and shown in a message box. The
' download hyperlink opens that link with tracking parameters. The skip checkbox writes to the
' auto-update skip preference, which the constructor reads to decide whether the box starts
' ticked.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows

Public Class DialogCheckForUpdates

    ''' <summary>
    ''' This Controller supplies both the preferences read and written here and the event log used
    ''' when setting up the window fails.
    ''' </summary>
    Private Controller As New Controller
    Private DownloadLink As String = "http://tallyhouse.example/download/"
    Private LatestVersionGlobal As String = ""

    Public Sub New(ByVal LatestVersion As String, ByVal ReleaseNotes As String, ByVal ImportantInfo As String, ByVal CustomDownloadLink As String)

        ' This call is required by the designer.
        InitializeComponent()

        Try
            'if a custom download link is provided and is not an empty string, then use it
            Dim CustomDownloadUri As Uri = Nothing
            ' The custom link replaces the default only if it is non-blank, well formed, absolute
            ' and uses http or https; otherwise the default is kept.
            If Not String.IsNullOrWhiteSpace(CustomDownloadLink) AndAlso Uri.IsWellFormedUriString(CustomDownloadLink, UriKind.Absolute) _
                AndAlso Uri.TryCreate(CustomDownloadLink, UriKind.Absolute, CustomDownloadUri) _
                AndAlso (CustomDownloadUri.Scheme = Uri.UriSchemeHttp OrElse CustomDownloadUri.Scheme = Uri.UriSchemeHttps) Then
                DownloadLink = CustomDownloadLink
            End If

            LatestVersionGlobal = LatestVersion
            TextBlockLatestVersion.Text = LatestVersionGlobal
            TextBlockInstalledVersion.Text = My.Application.Info.Version.ToString

            'load the release notes
            Dim ReleaseNotesDisplay As String = ""

            'before loading release notes, insert any important info
            If Not String.IsNullOrWhiteSpace(ImportantInfo) Then
                ' Important info comes first in upper case with a blank line after it, so "fix"
                ' appears as "FIX" above the "Release Notes" heading.
                ReleaseNotesDisplay &= "IMPORTANT INFORMATION:" & Environment.NewLine
                ReleaseNotesDisplay &= ImportantInfo.ToUpper & Environment.NewLine & Environment.NewLine
            End If

            ReleaseNotesDisplay &= "Release Notes" & Environment.NewLine
            ReleaseNotesDisplay &= ReleaseNotes

            TextBoxReleaseNotes.Clear()
            TextBoxReleaseNotes.Text = ReleaseNotesDisplay

            ' The box starts ticked when this release is the one already saved as skipped, so
            ' reopening the dialog shows the earlier choice.
            If LatestVersion = Controller.Preferences.AutoUpdateSkipVersion Then
                CheckBoxAutoUpdateSkipVersion.IsChecked = True
            End If

        Catch ex As Exception
            Me.Controller.LogEvent("DialogNewVersion - Initialise", ex.Message)
            System.Windows.MessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    
    'download new version from website
    Private Sub HyperlinkDownload_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HyperlinkDownload.Click
        Try
            ' The version is joined straight onto the campaign value, so a latest version of 2.1
            ' gives the campaign newupdate2.1.
            Dim DownloadLinkTracking As String = "?utm_source=application&utm_medium=checkforupdates&utm_campaign=newupdate" & LatestVersionGlobal
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.AppStarting
            System.Diagnostics.Process.Start(DownloadLink & DownloadLinkTracking)
        Catch
        Finally
            System.Windows.Input.Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    Private Sub CheckBoxAutoUpdateSkipVersion_Click(sender As Object, e As RoutedEventArgs) Handles CheckBoxAutoUpdateSkipVersion.Click

        ' IsChecked is a nullable Boolean, and an unset value fails this test and takes the Else
        ' branch.
        If CheckBoxAutoUpdateSkipVersion.IsChecked = True Then
          Controller.Preferences().AutoUpdateSkipVersion = LatestVersionGlobal
        Else
            ' "-1" overwrites the saved version, so the box is no longer ticked when the dialog
            ' opens for this release again.
            Controller.Preferences().AutoUpdateSkipVersion = "-1"
        End If

    End Sub

    

End Class
