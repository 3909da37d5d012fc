' Fills the about window with the application's version and the current year. Clicking the website
' hyperlink opens the site in the default browser.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows

Public Class DialogAboutScreen

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        TextBlockVersion.Text = My.Application.Info.Version.ToString
        ' The leading space separates the year from the text placed before it in the layout.
        TextBlockYear.Text = " " & Today.Year

    End Sub

    Private Sub HyperlinkWebsiteLink_Click(sender As Object, e As RoutedEventArgs) Handles HyperlinkWebsiteLink.Click
        ' Any failure to start the browser is ignored, and Finally restores the normal cursor in
        ' every case.
        Try
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.AppStarting
            System.Diagnostics.Process.Start("http://www.tallyhouse.example/?utm_source=application&utm_medium=aboutscreen&utm_campaign=website")
        Catch
        Finally
            System.Windows.Input.Mouse.OverrideCursor = Nothing
        End Try
    End Sub


End Class
