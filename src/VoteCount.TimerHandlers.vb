' Timer callbacks for the vote-count window, each forwarding its tick to one window method so the
' timer wiring stays apart from the work it triggers; none of them reads sender or e.
Imports System
Imports System.Deployment.Application
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Automation
Imports System.Windows.Automation.Peers
Imports System.Windows.Automation.Provider
Imports System.Windows.Controls.Primitives

Partial Public Class VoteCount
    Inherits System.Windows.Window

#Region "Declarations"

    ''' <summary>
    ''' Parameterless delegate shape for a tick action.
    ''' </summary>
    Private Delegate Sub RunTick()
#End Region

#Region "Form Actions"
    ''' <summary>
    ''' Each tick of this timer clears any leaderboard name highlighting.
    ''' </summary>
    Private Sub OnTimedEvent(sender As Object, e As EventArgs)
        UnHighlightLeaderboardNames()
    End Sub

    Private Sub OnTimedEventDisableKeyPress(sender As Object, e As EventArgs)
        DisableKeyPress()
    End Sub

    Private Sub OnTimedEventPauseOnFinalResults(sender As Object, e As EventArgs)
        PauseOnFinalResults()
    End Sub
#End Region 'Form Actions

#Region "Cursor"
    Private Sub OnTimedEventHideCursor(sender As Object, e As EventArgs)
        HideCursor()
    End Sub
#End Region 'Cursor

#Region "Autorun"
    ''' <summary>
    ''' The timer is stopped for the step; DoAutoRun starts it again or ends auto-run.
    ''' </summary>
    Private Sub OnTimedEventAutoRun(sender As Object, e As EventArgs)
        ' Stopping first means the next interval only begins once DoAutoRun restarts the timer.
        TimerAutoRun.Stop()
        DoAutoRun()
    End Sub
#End Region 'Autorun
End Class
