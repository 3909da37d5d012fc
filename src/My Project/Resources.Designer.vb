Namespace My.Resources

    ''' <summary>
    ''' The project's string resources (My Project\Resources.resx): the sample vote files, one
    ''' record a line with CRLF breaks.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("PelveTec.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property VoteSampleClub() As String
            Get
                Return ResourceManager.GetString("VoteSampleClub")
            End Get
        End Property

        Friend ReadOnly Property VoteSampleClubMultipleVoteCards() As String
            Get
                Return ResourceManager.GetString("VoteSampleClubMultipleVoteCards")
            End Get
        End Property

        Friend ReadOnly Property VoteSampleLeague() As String
            Get
                Return ResourceManager.GetString("VoteSampleLeague")
            End Get
        End Property
    End Module
End Namespace
