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
    Friend WithEvents ViewboxMatchHeading As System.Windows.Controls.Viewbox
    Friend WithEvents TextBlockMatchHeading As System.Windows.Controls.TextBlock
    Friend WithEvents ViewboxMatchMarkers As System.Windows.Controls.Viewbox
    Friend WithEvents GridMatchMarkers As System.Windows.Controls.Grid
    Friend WithEvents ViewboxMatchName As System.Windows.Controls.Viewbox
    Friend WithEvents TextBlockMatchName As System.Windows.Controls.TextBlock
    Friend WithEvents GridMatchVotesWrapper As System.Windows.Controls.Grid
    Friend WithEvents BorderMatchVotes As System.Windows.Controls.Border
    ''' <summary>
    ''' GradientStop is a Freezable, not a UIElement. If it is frozen, setting Color or Offset
    ''' through these fields throws, and animating them needs a stop that is not frozen.
    ''' </summary>
    Friend WithEvents BorderMatchVotesGradient0 As System.Windows.Media.GradientStop
    Friend WithEvents BorderMatchVotesGradient1 As System.Windows.Media.GradientStop
    Friend WithEvents ColumnDefinitionGridVotesTitle As System.Windows.Controls.ColumnDefinition
    Friend WithEvents Viewbox0VoteTitle As System.Windows.Controls.Viewbox
    Friend WithEvents TextBlock0VoteTitle As System.Windows.Controls.TextBlock
    Friend WithEvents Viewbox0VoteTitleObscure As System.Windows.Controls.Viewbox
    Friend WithEvents TextBlock0VoteTitleObscure As System.Windows.Controls.TextBlock
    Friend WithEvents Image0VotePlayerPicture As System.Windows.Controls.Image
    Friend WithEvents TextBlock0VotePlayerName As System.Windows.Controls.TextBlock
    Friend WithEvents TextBlock0VotePlayerTotal As System.Windows.Controls.TextBlock
    Friend WithEvents DockPanelFullLeaderboard As System.Windows.Controls.DockPanel
    Friend WithEvents ContentControlFullLeaderboard As System.Windows.Controls.ContentControl
    Friend WithEvents ViewboxCloseFullLeaderboard As System.Windows.Controls.Viewbox
    ''' <summary>
    ''' Hyperlink is flow content, not a Control, so it can only sit inside a TextBlock or flow
    ''' document.
    ''' </summary>
    Friend WithEvents HyperlinkCloseFullLeaderboard As System.Windows.Documents.Hyperlink
    Friend WithEvents DockPanelCustomSlide As System.Windows.Controls.DockPanel
    Friend WithEvents ContentControlCustomSlide As System.Windows.Controls.ContentControl
    Friend WithEvents ButtonFinalResultsFullLeaderboard As System.Windows.Controls.Button
    Friend WithEvents ButtonFinalResultsClosePresentation As System.Windows.Controls.Button
    Friend WithEvents ButtonFinalResultsNextPresentation As System.Windows.Controls.Button

    ''' <summary>
    ''' A parameterless delegate type, so a Sub with no arguments can be passed wherever a Delegate
    ''' instance is required.
    ''' </summary>
    Private Delegate Sub RunTick()
#End Region

#Region "Form Actions"
#End Region 'Form Actions

#Region "Cursor"
#End Region 'Cursor

#Region "Autorun"
#End Region 'Autorun
End Class
