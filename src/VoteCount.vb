Imports System
Imports Microsoft.VisualBasic
Imports System.IO.Compression
Imports System.Threading
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Threading


''' <summary>
''' Interaction logic for the window that displays the voting results
''' </summary>
Partial Public Class VoteCount
    Inherits System.Windows.Window

    'Controller used by the window
    Private Controller As New Controller

    'Votes used by the window
    Public Votes As New VoteClass

    'Current round
    Private CurrentRound As Integer = 1

    'Current match number
    Private CurrentMatch As Integer = 0

    'Dictionary of matches in all rounds
    Private MatchesInAllRounds As New Dictionary(Of String, Integer)

    'Dictionary of all the votes for the players in all rounds
    Private AllVotesByRound As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Integer)))

    'Dictionary of the current rounds votes for players in current rounds
    'Consists of a dictionary of rounds which contain a dictionary of players
    'who were voted for, and how many votes each received.
    Private RoundVotes As New Dictionary(Of String, Dictionary(Of String, Integer))

    'Arraylist to hold the names of the rounds of voting
    Private RoundNames As New ArrayList

    'Variable to keep track of the last item revealed. A VoteBox is made of
    'several items
    Private CurrentVoteVisible As Integer = 0

    'Variable to keep track of the current background
    Private CurrentBackgroundIndex As Integer = 0

    'Gets the location of all the background pictures stored
    Private BackgroundImageLocationList As New List(Of List(Of String))

    'Gets the location of all the sponsor pictures stored
    Private SponsorImageLocationList As New List(Of List(Of String))

    'Gets the location of all the player pictures stored
    Private PlayerImageLocationList As New List(Of List(Of String))

    'Gets the location of all the logo pictures stored
    Private LogoImageLocationList As New List(Of List(Of String))

    'Array to hold the sponsors pictures
    Private SponsorImageArray As New List(Of List(Of String))

    'Array to hold the names of players that recieved votes and were
    'displayed on screen
    Private VotePlayerNameControls As New List(Of TextBlock)

    'Array to hold the total number of votes for players that recieved votes
    'and are displayed on screen
    Private VotePlayerTotalControls As List(Of TextBlock)

    'Array to hold the images of players that recieved votes and are displayed
    'on screen
    Private VotePlayerPictureControls As List(Of Image)

    'Counter to keep track of the number of boxes that are displayed
    Private MaxVoteGetters As Integer = 0

    'Counter to keep track of the number of votes a person has gotten
    Private CurrentVoteGetters As Integer = -1

    'CurrentMatchVotes holds the current matches votes 
    Private CurrentMatchVotes As Dictionary(Of String, Integer)

    'Boolean Variable to test if at the last round
    'The boolean value starts off as false
    'then is updated when a certain round is reached
    Private IsFull As Boolean = False

    'variable to hold the full leader board
    Private FullLeaderboardContent As New FullLeaderboard2

    'boolean variable to determine if the full leaderboard screen is active
    Private FullLeaderboardActive As Boolean = False

    'boolean variable to determine if the vote totals are hidden
    Private VoteTotalsHidden As Boolean = False

    'boolean variable to determine if the control Buttons are hidden
    Private ButtonsHidden As Boolean = False

    'boolean variable to determine if the controls for the top 5 leaderboard are hidden
    Private Top5LeaderboardHidden As Boolean = False

    'boolean variable to determine if the custom slider is active
    Private CustomSlideActive As Boolean = False

    'variable to store current custom slide object
    Private CurrentCustomSlideObject As Object

    'Boolean variable to determine if final results screen is active
    Private FinalResultsScreenActive As Boolean = False

    'Variable to determine if reveal is top down or bottom up
    Private RevealFromTop As Boolean = True

    'Variable to keep track of the current reveal position
    Private CurrentRevealIndex As Integer = 0

    'Dictionary to hold the player images
    Private PlayerImageList As New Dictionary(Of String, String)

    'Current presentation schedule position
    Private ScheduleIndex As Integer = 0

    'Array to hold the presentation schedule
    Private Schedule As New List(Of Dictionary(Of String, String))

    'Boolean if all the data is initialised or not
    Private CurrentlyInitialised As Boolean = False

    'Boolean if we are currently in autorun mode
    Private AutoRunActive As Boolean = False

    'Boolean if the autorun is to restart
    Private AutoRunRestart As Boolean = False

    'Boolean if enter is pressed. Seems to be a bug when enter is used that it is used twice
    Private EnterPressedLogically As Boolean = False

    'Presentation title
    Private PresentationTitle As String = ""

    'Is the current presentation votes or custom slides
    Private IsVotesPresentation As Boolean = True

    'Name of the group that the current custom slide belongs to
    Private CustomSlideGroupName As String = ""

    ''' <summary>
    ''' DispatcherTimer raises Tick on the thread that created it, here the window's UI thread, so
    ''' Tick handlers can update controls directly without Invoke.
    ''' </summary>
    Private Timer As New DispatcherTimer

    ''' <summary>
    ''' Each delay has its own timer, so stopping or changing the interval of one leaves the others
    ''' running unchanged.
    ''' </summary>
    Private TimerHideCursor As New DispatcherTimer
    Private TimerDisableKeyPress As New DispatcherTimer
    Private TimerPauseOnFinalResults As New DispatcherTimer
    Private TimerAutoRun As New DispatcherTimer

    'Dictionary to hold the leaderboard
    Public Leaderboard As New Dictionary(Of String, Integer)



    ''' <summary>
    ''' Constructer to set initialise values and update ckass
    ''' </summary>
    Public Sub New(ByVal NewSchedule As List(Of Dictionary(Of String, String)))
        InitializeComponent()
        ' This stores the caller's list itself, not a copy, so changes the caller makes later are
        ' seen here. It replaces the empty list from the field initializer and is set before the
        ' combobox is filled below. ScheduleIndex is compared against Schedule.Count when moving
        ' between presentations, so the two must stay in step.
        Schedule = NewSchedule

        'check if there are items in combobox
        If (Me.ComboBoxPresentationTitle.Items.Count = 0) Then
            'call method to populate combobox
            UpdateScheduleList()

            'set first valie in combobox
            ComboBoxPresentationTitle.SelectedIndex = 0
            ' The XAML style makes the combobox neither hit-testable nor focusable, so the user
            ' cannot pick a presentation from it directly; the selection is moved in code instead.
            ' The title is copied from the selected value here. If nothing is selected,
            ' SelectedValue is Nothing and CStr turns it into an empty title rather than throwing.
            TextBlockPresentationTitle.Text = CStr(ComboBoxPresentationTitle.SelectedValue)
        End If

    End Sub

    'Move to next scheduled presentation
    Private Sub MoveToNextScheduledPresentation()
        'check that there is a next presentation
        If (Schedule.Count > ScheduleIndex + 1) Then
            'move to next
            Me.ComboBoxPresentationTitle.SelectedIndex += 1

        End If
    End Sub

    'Move to previous scheduled presentation
    Private Sub MoveToPreviousScheduledPresentation()
        'check that there is a previous presentation
        If (ScheduleIndex - 1 > -1) Then
            'move to previous
            Me.ComboBoxPresentationTitle.SelectedIndex -= 1

        End If

    End Sub
End Class
