''' <summary>
''' Values shared between the preferences and the screens that read them.
''' </summary>
Public Class Constants
    ''' <summary>
    ''' How many players the final results hoist up (Preferences.FinalResultsPlayersToShow). 0 shows
    ''' all players and -1 skips the final results; neither needs a name here.
    ''' </summary>
    Public Enum FinalResultsHoistPlayers
        Winner = 1
        TopThree = 3
        Fixed5 = 5
    End Enum
End Class
