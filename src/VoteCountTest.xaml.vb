' Holds the state for a vote-count presentation: round and match counters, nested vote tallies,
' image path lists, on-screen control lists, display-mode flags and timers.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Collections.Generic
Imports System.Windows.Controls

Public Class VoteCountTest


    'classes
    Private Controller As New Controller
    Public Votes As New VoteClass

    'number tracking for current matches/votes etc
    Private CurrentRound As Integer = 1
    ''' <summary>
    ''' Match numbering starts at 0 while CurrentRound starts at 1.
    ''' </summary>
    Private CurrentMatch As Integer = 0
    Private MatchesInAllRounds As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Three string-keyed levels ending in integer counts; each inner value has the same shape as
    ''' RoundVotes.
    ''' </summary>
    Private AllVotesByRound As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Integer)))
    Private RoundVotes As New Dictionary(Of String, Dictionary(Of String, Integer))
    Private RoundNames As New ArrayList
    Private CurrentVoteVisible As Integer = 0
    Private CurrentBackgroundIndex As Integer = 0
    'Image arrays
    Private BackgroundImageLocationList As New List(Of List(Of String))
    Private SponsorImageLocationList As New List(Of List(Of String))
    Private PlayerImageLocationList As New List(Of List(Of String))
    Private SponsorImageArray As New List(Of List(Of String))
    Private VotePlayerNameControls As New List(Of TextBlock)
    ''' <summary>
    ''' Unlike VotePlayerNameControls, this list and the next are declared without New, so they are
    ''' Nothing until assigned.
    ''' </summary>
    Private VotePlayerTotalControls As List(Of TextBlock)
    Private VotePlayerPictureControls As List(Of Image)
    Private MaxVoteGetters As Integer = 0
    ''' <summary>
    ''' Starts at -1, one below MaxVoteGetters' starting value of 0.
    ''' </summary>
    Private CurrentVoteGetters As Integer = -1
    ''' <summary>
    ''' Nothing until a dictionary is assigned.
    ''' </summary>
    Private CurrentMatchVotes As Dictionary(Of String, Integer)
    Private IsFull As Boolean = False
    Private FullLeaderboardContent As New FullLeaderboard2
    Private FullLeaderboardActive As Boolean = False
    Private VoteTotalsHidden As Boolean = False
    Private ButtonsHidden As Boolean = False
    Private Top5LeaderboardHidden As Boolean = False
    Private CustomSlideActive As Boolean = False
    Private CurrentCustomSlideObject As Object
    Private FinalResultsScreenActive As Boolean = False
    Private RevealFromTop As Boolean = True
    Private CurrentRevealIndex As Integer = 0
    Private PlayerImageList As New Dictionary(Of String, String)
    Private ScheduleIndex As Integer = 0
    Private Schedule As New List(Of Dictionary(Of String, String))
    Private CurrentlyInitialised As Boolean = False
    Private PresentationTitle As String = ""
    Private IsVotesPresentation As Boolean = True
    Private CustomSlideGroupName As String = ""

    'timers
    Private Timer As New DispatcherTimer
    ''' <summary>
    ''' A new DispatcherTimer is not enabled until started, and its Tick handlers run on the
    ''' dispatcher thread.
    ''' </summary>
    Private TimerHideCursor As New DispatcherTimer
    Private TimerDisableKeyPress As New DispatcherTimer
    Private TimerPauseOnFinalResults As New DispatcherTimer

    ''' <summary>
    ''' Same string-to-integer shape as the innermost vote tallies.
    ''' </summary>
    Public Leaderboard As New Dictionary(Of String, Integer)

End Class
