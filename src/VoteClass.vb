' Loads vote records from a comma-separated file or string, validates them, and answers queries
' over them for display and export. ValidateAndGetVotes parses each line into a string array
' (round, match name, then player and vote pairs) and stores the accepted set in FullVotes, which
' the query methods read. GetRoundNameList caches the round names derived from FullVotes until the
' next load or ClearVotes. GetVotesByRound groups one round into match → player → total,
' optionally surrounded by database custom slides, and CalculateLeaderboard, the exports and
' ConvertVotesForMaxPlayersPerScreen build on it. Set VoteFile and call ValidateAndGetVotes (or
' pass it text) before querying; exports write CSV or, through MigraDoc and PDFsharp, a PDF.
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Tables
Imports MigraDoc.Rendering
Public Class VoteClass
    ''' <summary>
    ''' Each VoteClass creates its own Controller, used here for demo mode, preferences, custom
    ''' slide lookups and logging.
    ''' </summary>
    Dim Controller As New Controller
    ''' <summary>
    ''' The accepted records, each a String() of round, match name, then player and amount pairs,
    ''' e.g. {"1","Final","Ann","5","Bob","3"}. Emptied when validation finds errors or there is no
    ''' source. Elements are read late-bound, so their strings are converted to numbers wherever
    ''' they are compared with or added to Integers.
    ''' </summary>
    Dim FullVotes As Array = {}
    ''' <summary>
    ''' VoteFileLocation is the full path from VoteFile; VoteFileName is that path's name without
    ''' extension, used as the key for file-specific custom slides and as a PDF header line.
    ''' </summary>
    Dim VoteFileLocation As String = "", VoteFileName As String = ""
    ''' <summary>
    ''' Cache for GetRoundNameList; an empty list means not yet built, so it is rebuilt on every
    ''' call while FullVotes is empty.
    ''' </summary>
    Dim SavedRoundNameList As New ArrayList

    ''' <summary>
    ''' Setting a path only records it; nothing is read until ValidateAndGetVotes runs.
    ''' </summary>
    Public Property VoteFile As String
        Get
            Return VoteFileLocation
        End Get
        Set(ByVal value As String)
            ' In demo mode the path is accepted even when no file exists there.
            If System.IO.File.Exists(value) Or Controller.IsDemoMode Then
                VoteFileLocation = value
                VoteFileName = System.IO.Path.GetFileNameWithoutExtension(value)
            Else
                ' A path to a missing file clears the records, the round cache and the stored
                ' names, not just the path.
                ClearVotes()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Returns True only when every line passes; FullVotes then holds every non-blank line as a
    ''' trimmed string array. With errors, one dialog lists them all by line number and FullVotes is
    ''' emptied. A non-empty VoteString is parsed instead of the file and clears all current state
    ''' first. Either way the round-name cache is reset so it is rebuilt from the new records.
    ''' </summary>
    Public Function ValidateAndGetVotes(Optional ByVal VoteString As String = "") As Boolean
        Dim StringVoteRecord As New ArrayList
        Dim ResultsValid As Boolean = True
        Dim ErrorMessage As String = ""
        Dim PlayerNumber As Integer = 0
        Dim LineData(-1) As String
        SavedRoundNameList.Clear()

        If System.IO.File.Exists(VoteFileLocation) Or VoteString <> "" Then
            If VoteString = "" Then
                Try
                    ' A read failure, such as a file locked by another program, returns False and
                    ' leaves FullVotes as it was.
                    LineData = System.IO.File.ReadAllLines(VoteFileLocation)
                Catch ex As Exception
                    System.Windows.MessageBox.Show("An error occured opening the file." + Environment.NewLine + "Ensure the file is not open in another window and try again.", "File Open Error")
                    Return False
                End Try
            Else
                ' Clearing here also drops VoteFileLocation and VoteFileName, so GetVotesByRound
                ' skips file-specific custom slides for string input.
                ClearVotes()
                LineData = VoteString.Split(Environment.NewLine)
            End If
            Try
                Dim Record As String
                For Each Record In LineData
                    ' PlayerNumber counts every line, blank ones included, so it is the 1-based
                    ' line number shown in error messages.
                    PlayerNumber += 1
                    ' Strips all trailing commas and the spaces around them, so empty trailing
                    ' cells form no fields: "1,Final,Ann,5, ,," becomes "1,Final,Ann,5" after
                    ' three passes.
                    Do While Not String.IsNullOrWhiteSpace(Record) AndAlso Record.Trim(" "c).EndsWith(",")
                        Record = Record.Trim(" "c)
                        Record = Record.Substring(0, Record.Count() - 1)
                    Loop

                    If Not String.IsNullOrWhiteSpace(Record) Then
                        ' Field 0 is the round, field 1 the match name, and from field 2 on
                        ' alternating player name and amount. A line with no comma leaves Data
                        ' with one element, so reading Data(1) raises and the outer Catch reports
                        ' it and returns False.
                        Dim Data = Split(Record, ",")

                        Data(0) = Data(0).Trim
                        ' Rounds must be numeric because later code compares them with Integers
                        ' and fills gaps in the round list by number.
                        If Not IsNumeric(Data(0)) Then
                            ResultsValid = False
                            ErrorMessage = ErrorMessage & "Line " & PlayerNumber & ": Invalid Round Number" & Environment.NewLine
                        End If

                        Data(1) = Data(1).Trim
                        If String.IsNullOrWhiteSpace(Data(1)) Then
                            ResultsValid = False
                            ErrorMessage = ErrorMessage & "Line " & PlayerNumber & ": No Match Name Entered" & Environment.NewLine
                        End If

                        Dim IsValidVote As Boolean = False
                        Dim VoteErrorMessage As String = ""
                        ' Two fields mean a match with no players; it gets no vote checks and is
                        ' kept, and queries show it only when asked for empty-vote matches.
                        If Data.Length > 2 Then
                            ' An even field count means every player has an amount; "1,Final,Ann"
                            ' with three fields is a mismatch.
                            If Data.Length Mod 2 = 0 Then
                                ' i moves by two per pass (the i += 1 below plus Next), so Data(i
                                ' + 1) and Data(i + 2) walk the pairs: with 6 fields, i = 1 reads
                                ' fields 2 and 3, then i = 3 reads fields 4 and 5.
                                For i = 1 To Data.Length - 2
                                    ' Any pair with text is checked. A line whose pairs are all
                                    ' blank reports no error.
                                    If Data(i + 1).Trim <> "" Or Data(i + 2).Trim <> "" Then IsValidVote = True
                                    ' Name and amount are tested untrimmed here and trimmed only
                                    ' after the checks.
                                    If Data(i + 1) = "" Then
                                        VoteErrorMessage &= "Line " & PlayerNumber & ": " & i & " Vote Not Entered" & Environment.NewLine
                                    ElseIf Not IsNumeric(Data(i + 2)) Then
                                        VoteErrorMessage &= "Line " & PlayerNumber & ": Vote amount is not numeric" & Environment.NewLine
                                    Else
                                        IsValidVote = True
                                    End If

                                    Data(i + 1) = Data(i + 1).Trim
                                    Data(i + 2) = Data(i + 2).Trim
                                    i += 1
                                Next
                            Else
                                ' An unpaired field count is always reported, since IsValidVote is
                                ' forced on.
                                IsValidVote = True
                                VoteErrorMessage &= "Line " & PlayerNumber & ": Vote/Player Mismatch" & Environment.NewLine
                            End If
                        End If

                        ' Collected vote errors enter the report only under IsValidVote, which the
                        ' pair loop or the mismatch branch sets.
                        If IsValidVote And VoteErrorMessage <> "" Then
                            ResultsValid = False
                            ErrorMessage += VoteErrorMessage
                        End If

                        VoteErrorMessage = ""

                        ' Records are gathered even when they have errors, but the list is
                        ' committed below only when the whole input is valid.
                        StringVoteRecord.Add(Data)
                    End If
                Next
                LineData = Nothing

                ' FullVotes is replaced as a whole, so records from an earlier load are never
                ' mixed with new ones.
                If ResultsValid Then
                    FullVotes = StringVoteRecord.ToArray
                    Return True
                Else
                    Dim ErrorDialog As New Dialog()
                    ErrorDialog.Heading = "The following errors were found."
                    ErrorDialog.DTitle = "Validate Results File"
                    ErrorDialog.Message = ErrorMessage
                    ErrorDialog.ShowDialog()
                    FullVotes = {}
                    Return False
                End If

            Catch ex As Exception
                ' Any unexpected exception, such as the single-field line above, is logged and
                ' shown; FullVotes keeps its previous records unless string input already cleared
                ' them.
                Controller.LogEvent("VoteClass - ValidateAndGetVotes", ex)
                System.Windows.MessageBox.Show("Error: " + ex.Message, "Error")
                Return False
            End Try
        Else
            ' Neither an existing file nor a string was given, so there is nothing to load.
            FullVotes = {}
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds round name → match → player → total for each round in GetRoundNameList order, each
    ''' through GetVotesByRound, so the same filtering, name de-duplication and sorting apply. Round
    ''' names are strings and are converted to the Integer parameter when passed.
    ''' </summary>
    Public Function GetAllVotesByRound(Optional ByVal IncludeEmptyVoteMatches As Boolean = False, Optional ByVal IncludeCustomSlides As Boolean = False) As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Integer)))
        Dim AllVotesWithRoundNames As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Integer)))
        For Each TheRound As String In GetRoundNameList()
            AllVotesWithRoundNames.Add(TheRound, GetVotesByRound(TheRound, IncludeEmptyVoteMatches, IncludeCustomSlides))
        Next
        Return AllVotesWithRoundNames
    End Function

    ''' <summary>
    ''' Returns match name → player → total for the records of Round, added in record order. With
    ''' IncludeCustomSlides, slides of position 0 are added before the matches and position 1 after
    ''' them, "Global" ones ahead of the current file's, each keyed "SVC Custom Slide|" plus its ID
    ''' with an empty vote table. CalculateLeaderboard and GetMatchesInRound count or index these
    ''' entries by position, so this order is part of the result. An exception is logged, shown and
    ''' yields an empty dictionary.
    ''' </summary>
    Public Function GetVotesByRound(ByVal Round As Integer, Optional ByVal IncludeEmptyVoteMatches As Boolean = False, Optional ByVal IncludeCustomSlides As Boolean = False) As Dictionary(Of String, Dictionary(Of String, Integer))
        Try
            Dim VotesInRound As New Dictionary(Of String, Dictionary(Of String, Integer))

            If IncludeCustomSlides Then
                For Each CustomSlide As Dictionary(Of String, String) In Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", Round, 0, True)
                    VotesInRound.Add("SVC Custom Slide|" + CustomSlide("ID"), New Dictionary(Of String, Integer))
                Next
                ' File-specific slides are looked up only when a file name is known; string input
                ' clears it.
                If Not String.IsNullOrWhiteSpace(VoteFileName) Then
                    For Each CustomSlide As Dictionary(Of String, String) In Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName, Round, 0, True)
                        VotesInRound.Add("SVC Custom Slide|" + CustomSlide("ID"), New Dictionary(Of String, Integer))
                    Next
                End If
            End If

            For Each VoteRecord In FullVotes
                ' Records with only round and name are skipped unless IncludeEmptyVoteMatches is
                ' set.
                If VoteRecord.length > 2 Or IncludeEmptyVoteMatches Then
                    Dim LocalVoteTable As New Dictionary(Of String, Integer)
                    ' VoteRecord(0) is a string; late binding converts it for the numeric
                    ' comparison with Round.
                    If VoteRecord(0) = Round Then
                        Dim LocationName As String = VoteRecord(1)
                        Dim LocationNameCounter As Integer = 1
                        ' Repeated match names in one round get a counter suffix: two "Final"
                        ' records become "Final" and "Final 2", and if "Final 2" is already taken
                        ' the counter keeps rising to "Final 3".
                        Do While VotesInRound.ContainsKey(LocationName)
                            LocationNameCounter += 1
                            LocationName = VoteRecord(1) & " " & LocationNameCounter
                        Loop

                        VotesInRound.Add(LocationName, New Dictionary(Of String, Integer))
                        ' Same two-step pair walk as in validation: i + 1 is the player, i + 2 the
                        ' amount.
                        For i = 1 To VoteRecord.length - 2
                            ' Blank pairs, stored as empty strings after validation, are skipped,
                            ' so no empty player key is created.
                            If Not String.IsNullOrEmpty(VoteRecord(i + 1)) And Not String.IsNullOrEmpty(VoteRecord(i + 2)) Then
                                ' The amount string is converted to Integer on add; a player
                                ' listed twice in one match gets the sum, so "Ann,5,Ann,2" gives
                                ' Ann 7.
                                If Not VotesInRound(LocationName).ContainsKey(VoteRecord(i + 1)) Then
                                    VotesInRound(LocationName).Add(VoteRecord(i + 1), VoteRecord(i + 2))
                                Else
                                    VotesInRound(LocationName)(VoteRecord(i + 1)) += VoteRecord(i + 2)
                                End If
                            End If
                            i += 1
                        Next
                        ' Players are reordered by total from the DisplayOrder preference: "Desc"
                        ' puts the highest first, any other value the lowest first. The table is
                        ' rebuilt from the sorted sequence with ToDictionary.
                        If Controller.Preferences().DisplayOrder = "Desc" Then
                            VotesInRound(LocationName) = VotesInRound(LocationName).OrderByDescending(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
                        Else
                            VotesInRound(LocationName) = VotesInRound(LocationName).OrderBy(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
                        End If
                    End If
                End If
            Next
            ' Position 1 slides follow all matches of the round.
            If IncludeCustomSlides Then
                For Each CustomSlide As Dictionary(Of String, String) In Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", Round, 1, True)
                    VotesInRound.Add("SVC Custom Slide|" + CustomSlide("ID"), New Dictionary(Of String, Integer))
                Next
                If Not String.IsNullOrWhiteSpace(VoteFileName) Then
                    For Each CustomSlide As Dictionary(Of String, String) In Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName, Round, 1, True)
                        VotesInRound.Add("SVC Custom Slide|" + CustomSlide("ID"), New Dictionary(Of String, Integer))
                    Next
                End If
            End If
            Return VotesInRound

        Catch ex As Exception
            Controller.LogEvent("VoteClass - GetVotesByRound", ex)
            System.Windows.MessageBox.Show("Error: " + ex.Message, "Error")
            Return New Dictionary(Of String, Dictionary(Of String, Integer))
        End Try
    End Function

    ''' <summary>
    ''' Collects every custom slide of a slide group under one pseudo round keyed "1", each with an
    ''' empty vote table, giving the same three-level shape as GetAllVotesByRound without any vote
    ''' records.
    ''' </summary>
    Public Function GetSlidesFromCustomSlideGroup(ByVal CustomSlideGroup As String) As Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Integer)))
        Dim TotalSlide As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, Integer)))
        Dim RoundData As New Dictionary(Of String, Dictionary(Of String, Integer))
        For Each CustomSlide As Dictionary(Of String, String) In Controller.DatabaseCustomSlides.GetCustomSlidesBySlideGroup(CustomSlideGroup, True)
            RoundData.Add("SVC Custom Slide|" + CustomSlide("ID"), New Dictionary(Of String, Integer))
        Next
        TotalSlide.Add("1", RoundData)
        Return TotalSlide
    End Function

    ''' <summary>
    ''' Same grouping, name de-duplication and sorting as GetVotesByRound, but over a
    ''' caller-supplied record array instead of FullVotes and with no custom slides; the records
    ''' must have the FullVotes layout.
    ''' </summary>
    Public Function GetVotesByRoundCustomFullVotes(ByVal Round As Integer, ByVal CustomFullVotes As Array, Optional ByVal IncludeEmptyVoteMatches As Boolean = False) As Dictionary(Of String, Dictionary(Of String, Integer))
        Try
            Dim VotesInRound As New Dictionary(Of String, Dictionary(Of String, Integer))

            For Each VoteRecord In CustomFullVotes
                If VoteRecord.length > 2 Or IncludeEmptyVoteMatches Then
                    Dim LocalVoteTable As New Dictionary(Of String, Integer)
                    If VoteRecord(0) = Round Then
                        Dim LocationName As String = VoteRecord(1)
                        Dim LocationNameCounter As Integer = 1
                        Do While VotesInRound.ContainsKey(LocationName)
                            LocationNameCounter += 1
                            LocationName = VoteRecord(1) & " " & LocationNameCounter
                        Loop

                        VotesInRound.Add(LocationName, New Dictionary(Of String, Integer))
                        For i = 1 To VoteRecord.length - 2
                            If Not String.IsNullOrEmpty(VoteRecord(i + 1)) And Not String.IsNullOrEmpty(VoteRecord(i + 2)) Then
                                If Not VotesInRound(LocationName).ContainsKey(VoteRecord(i + 1)) Then
                                    VotesInRound(LocationName).Add(VoteRecord(i + 1), VoteRecord(i + 2))
                                Else
                                    VotesInRound(LocationName)(VoteRecord(i + 1)) += VoteRecord(i + 2)
                                End If
                            End If
                            i += 1
                        Next
                        If Controller.Preferences().DisplayOrder = "Desc" Then
                            VotesInRound(LocationName) = VotesInRound(LocationName).OrderByDescending(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
                        Else
                            VotesInRound(LocationName) = VotesInRound(LocationName).OrderBy(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
                        End If
                    End If
                End If
            Next
            Return VotesInRound

        Catch ex As Exception
            Controller.LogEvent("VoteClass - GetVotesByRoundCustomFullVotes", ex)
            System.Windows.MessageBox.Show("Error: " + ex.Message, "Error")
            Return New Dictionary(Of String, Dictionary(Of String, Integer))
        End Try
    End Function


    ''' <summary>
    ''' Returns one array per record of the round: the match name followed by every remaining field
    ''' unchanged, e.g. {"Final","Ann","5","Bob","3"}. Unlike GetVotesByRound it neither skips empty
    ''' matches, merges repeated players nor sorts.
    ''' </summary>
    Public Function GetVotesByRoundOLD(ByVal Round As Integer) As Array
        Dim VotesOutputted As New ArrayList
        For Each VoteRecord In FullVotes
            Dim LocalVoteTable As New ArrayList
            If VoteRecord(0) = Round Then
                LocalVoteTable.Add(VoteRecord(1))
                ' With no step of two here, every field from index 2 on is copied, names and
                ' amounts alike.
                For i = 1 To VoteRecord.Length - 2
                    LocalVoteTable.Add(VoteRecord(i + 1))
                Next
                VotesOutputted.Add(LocalVoteTable.ToArray())
            End If
        Next
        Return VotesOutputted.ToArray()
    End Function


    ''' <summary>
    ''' Distinct player names over all records, sorted with the default string comparer, whatever
    ''' their amounts. Names come straight from the records, so an all-blank pair kept by validation
    ''' adds an empty string.
    ''' </summary>
    Public Function GetAllPlayersWithVotes() As List(Of String)
        Dim AllPlayers As New List(Of String)
        For Each VoteRecord As String() In FullVotes
            For i = 1 To VoteRecord.Length - 2
                If Not AllPlayers.Contains(VoteRecord(i + 1)) Then
                    AllPlayers.Add(VoteRecord(i + 1))
                End If
                i += 1
            Next
        Next
        AllPlayers.Sort()
        Return AllPlayers
    End Function

    ''' <summary>
    ''' Totals each player's votes over rounds 1 to CompletedRounds, plus, when CompletedMatches is
    ''' 0 or more, the first CompletedMatches + 1 entries of the next round, and returns them
    ''' highest first. With the defaults every round is counted. Example: CompletedRounds 2 and
    ''' CompletedMatches 1 count rounds 1 and 2 in full and the first two entries of round 3. Zero
    ''' amounts are skipped, so a player with only zeros is absent. An exception is shown and yields
    ''' an empty dictionary.
    ''' </summary>
    Public Function CalculateLeaderboard(Optional ByVal CompletedRounds As Object = -1, Optional ByVal CompletedMatches As Object = -1) As Dictionary(Of String, Integer)
        Dim Overall As New Dictionary(Of String, Integer)
        Try
            ' GetTotalRounds() + 1 reaches one past the last round; GetVotesByRound finds no
            ' matches there, so that extra pass adds nothing.
            If CompletedRounds = -1 Then
                CompletedRounds = GetTotalRounds() + 1
            End If
            ' Round is Object because the parameters are; rounds are walked numerically from 1, so
            ' a round numbered 0 or below is never included.
            For Round As Object = 1 To CompletedRounds
                Dim VotesInRound As Dictionary(Of String, Dictionary(Of String, Integer)) = GetVotesByRound(Round, True)
                For Each Match In VotesInRound
                    For i = 0 To Match.Value.Count - 1
                        If Match.Value.Values(i) <> 0 Then
                            If Not Overall.ContainsKey(Match.Value.Keys(i)) Then
                                Overall.Add(Match.Value.Keys(i), Match.Value.Values(i))
                            Else
                                Overall(Match.Value.Keys(i)) += Match.Value.Values(i)
                            End If
                        End If
                    Next
                Next
            Next
            If CompletedMatches > -1 Then
                ' Custom slides are included, so Match indexes the round's entries with slides
                ' counted as positions; a slide's empty table adds nothing.
                Dim VotesInRound As Dictionary(Of String, Dictionary(Of String, Integer)) = GetVotesByRound(CompletedRounds + 1, True, True)
                ' Match runs from 0 to CompletedMatches inclusive; positions past the last entry
                ' are skipped by the count check below.
                For Match As Object = 0 To CompletedMatches
                    If VotesInRound.Count >= Match + 1 Then
                        For i = 0 To VotesInRound.Values(Match).Count - 1
                            If VotesInRound.Values(Match).Values(i) <> 0 Then
                                If Not Overall.ContainsKey(VotesInRound.Values(Match).Keys(i)) Then
                                    Overall.Add(VotesInRound.Values(Match).Keys(i), VotesInRound.Values(Match).Values(i))
                                Else
                                    Overall(VotesInRound.Values(Match).Keys(i)) += VotesInRound.Values(Match).Values(i)
                                End If
                            End If
                        Next
                    End If
                Next
            End If

            Overall.Remove("")

            ' Players with equal totals keep the order in which they were first added, as
            ' OrderByDescending is a stable sort.
            Return Overall.OrderByDescending(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
        Catch ex As Exception
            Controller.LogEvent("VoteClass - CalculateLeaderboard", ex)
            System.Windows.MessageBox.Show("Error: " + ex.Message, "")
            Return New Dictionary(Of String, Integer)
        End Try
    End Function

    ''' <summary>
    ''' The higher of two counts: the round of the last record and the number of round names.
    ''' Example: rounds 1, 1, 2, 4 in that order give 4 from the last record and 4 names ("1", "2",
    ''' "4" plus the filled gap "3"); with round 5 before a last record of round 2, the name list
    ''' still gives 5.
    ''' </summary>
    Public Function GetTotalRounds() As Integer
        Dim VoteRounds As Integer
        If FullVotes.Length > 0 Then
            ' The last record's round string is converted to Integer on assignment; records are
            ' not sorted here, so it is the highest round only when the input lists rounds in
            ' order.
            VoteRounds = FullVotes(FullVotes.Length - 1)(0)
        Else
            VoteRounds = 0
        End If

        Dim RoundInList As Integer = GetRoundNameList().Count

        If VoteRounds > RoundInList Then
            Return VoteRounds
        Else
            Return RoundInList
        End If
    End Function

    ''' <summary>
    ''' Returns the round's entry count, custom slides and empty matches included, minus one, i.e.
    ''' the index of its last entry; a round with no entries gives -1.
    ''' </summary>
    Public Function GetMatchesInRound(ByVal Round As Integer) As Integer
        Dim VotesInRound As Dictionary(Of String, Dictionary(Of String, Integer)) = GetVotesByRound(Round, True, True)
        If VotesInRound.Count() >= 0 Then
            Return VotesInRound.Count() - 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Counts one per vote record, empty-vote matches included, plus, when IncludeCustomSlides is
    ''' set, custom slides in every position. A round found in records but not in the name list is
    ''' added with its record count.
    ''' </summary>
    Public Function GetMatchesInAllRounds(ByVal IncludeCustomSlides As Boolean) As Dictionary(Of String, Integer)
        ' Keys start as the names from GetRoundNameList, in its order.
        Dim Matches As New Dictionary(Of String, Integer)
        For Each Round As String In GetRoundNameList()
            Matches.Add(Round, 0)
            If IncludeCustomSlides Then
                Matches(Round) += Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", Round, 0, True).Count
                Matches(Round) += Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition("Global", Round, 1, True).Count
                Matches(Round) += Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName, Round, 0, True).Count
                Matches(Round) += Controller.DatabaseCustomSlides.GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName, Round, 1, True).Count
            End If
        Next
        ' Record rounds are used as string keys, so they match the name-list strings exactly.
        For Each VoteRecord In FullVotes
            If Matches.ContainsKey(VoteRecord(0)) Then
                Matches(VoteRecord(0)) += 1
            Else
                Matches.Add(VoteRecord(0), 1)
            End If
        Next
        Return Matches
    End Function

    ''' <summary>
    ''' Returns the FullVotes array itself, not a copy; a later load assigns a new array and leaves
    ''' the returned one as it was.
    ''' </summary>
    Public Function GetAllVotes() As Array
        Return FullVotes
    End Function

    ''' <summary>
    ''' Maps the RoundMatchNumber-th record (counting from 0) of a round to its index in FullVotes.
    ''' Example: rounds 1, 1, 2, 2, 2 with Round 2 and RoundMatchNumber 1 give 3. Only records are
    ''' counted, never custom slides, and when no such record exists the result is 0, the same as
    ''' for the first record.
    ''' </summary>
    Public Function GetFullVotesMatchID(ByVal Round As Integer, ByVal RoundMatchNumber As Integer) As Integer
        Dim MatchCount As Integer = 0, VoteCount As Integer = 0, TrueMatchCount As Integer = 0
        For Each VoteRecord In FullVotes
            If VoteRecord(0) = Round Then
                If MatchCount = RoundMatchNumber Then
                    TrueMatchCount = VoteCount
                End If
                MatchCount += 1
            End If
            VoteCount += 1
        Next
        Return TrueMatchCount
    End Function

    ''' <summary>
    ''' Same index lookup as GetFullVotesMatchID, over a caller-supplied record array.
    ''' </summary>
    Public Function GetFullVotesMatchIDCustomFullVotes(ByVal Round As Integer, ByVal RoundMatchNumber As Integer, ByVal CustomFullVotes As Array) As Integer
        Dim MatchCount As Integer = 0, VoteCount As Integer = 0, TrueMatchCount As Integer = 0
        For Each VoteRecord In CustomFullVotes
            If VoteRecord(0) = Round Then
                If MatchCount = RoundMatchNumber Then
                    TrueMatchCount = VoteCount
                End If
                MatchCount += 1
            End If
            VoteCount += 1
        Next
        Return TrueMatchCount
    End Function

    ''' <summary>
    ''' Resets to the unloaded state; VoteFile must be set and ValidateAndGetVotes called again
    ''' before queries return records.
    ''' </summary>
    Public Sub ClearVotes()
        FullVotes = {}
        SavedRoundNameList.Clear()
        VoteFileLocation = ""
        VoteFileName = ""
    End Sub

    ''' <summary>
    ''' Builds the round names once and caches them: distinct round strings in record order, then
    ''' each missing name from "1" up to the highest numeric round appended at the end. Example:
    ''' rounds "1", "4", "4" give "1", "4", "2", "3". On an exception the cache is returned as it
    ''' stands.
    ''' </summary>
    Public Function GetRoundNameList() As ArrayList
        Try
            ' Only ValidateAndGetVotes and ClearVotes empty this cache.
            If SavedRoundNameList.Count = 0 Then
                Dim RoundList As New ArrayList
                Dim HighestTextMatch As Integer = -1
                For Each VoteRecord In FullVotes
                    If Not RoundList.Contains(VoteRecord(0)) Then
                        RoundList.Add(VoteRecord(0))
                        ' HighestTextMatch tracks the largest numeric round, which sets how far
                        ' the gap filling below runs.
                        If VoteRecord(0) > HighestTextMatch And IsNumeric(VoteRecord(0)) Then
                            HighestTextMatch = VoteRecord(0)
                        End If
                    End If
                Next
                ' Gaps are filled with string names so they match record rounds as text; a round
                ' written "02" is a different string from "2", so both would appear.
                For r = 1 To HighestTextMatch
                    If Not RoundList.Contains(r.ToString()) Then
                        RoundList.Add(r.ToString())
                    End If
                Next
                SavedRoundNameList = RoundList
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteClass - GetRoundNameList", ex.Message)
            System.Windows.MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
        Return SavedRoundNameList
    End Function


    ''' <summary>
    ''' Asks for a target file and dispatches on the chosen filter: index 1, the first entry, is PDF
    ''' and index 2 is CSV. Cancelling the dialog does nothing. ReportName selects the content and
    ''' ExtraData carries the round for "Votes In Round".
    ''' </summary>
    Public Sub ExportData(ByVal FileName As String, ByVal ReportName As String, Optional ExtraData As String = "")
        Try
            Dim ExportStringList As New List(Of String)
            Dim FileDialog As New Microsoft.Win32.SaveFileDialog
            FileDialog.FileName = FileName
            FileDialog.AddExtension = True
            FileDialog.Filter = "PDF|*.pdf|CSV (Comma delimited)|*.csv"
            Dim FileDialogReturn As Nullable(Of Boolean) = FileDialog.ShowDialog
            ' ShowDialog returns Nullable(Of Boolean); only an explicit True continues.
            If FileDialogReturn = True Then
                Try
                    If FileDialog.FilterIndex = 1 Then
                        ExportAsPDF(ReportName, FileDialog.FileName, ExtraData)
                    ElseIf FileDialog.FilterIndex = 2 Then
                        ExportAsCSV(ReportName, FileDialog.FileName, ExtraData)
                    End If
                Catch ex As Exception
                    Controller.LogEvent("ModifyVotes - Export Data", ex)
                    System.Windows.MessageBox.Show("An error occured with the Export." + Environment.NewLine + ex.Message)
                End Try
            End If
        Catch ex As Exception
            Controller.LogEvent("VoteClass - Export Data", ex)
            System.Windows.MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Writes one report as plain lines, overwriting SaveLocation, then reports success; a
    ''' ReportName not handled below writes an empty file.
    ''' </summary>
    Private Sub ExportAsCSV(ByVal ReportName As String, ByVal SaveLocation As String, Optional ExtraData As String = "")
        Try
            Dim ExportStringList As New List(Of String)
            Select Case ReportName
                Case "Players with Votes"
                    ExportStringList = GetAllPlayersWithVotes()
                Case "Full Leaderboard"
                    Dim Leaderboard As New List(Of String)
                    For Each Player In CalculateLeaderboard()
                        ' One "player,total" line per player, highest total first.
                        ExportStringList.Add(Player.Key & "," & Player.Value)
                    Next
                Case "All Votes"
                    Dim VoteLines As New List(Of String)
                    For Each Vote As String() In GetAllVotes()
                        ' Each record is written in the same comma-separated layout the loader
                        ' parses: round, match, then player and amount pairs.
                        ExportStringList.Add(String.Join(",", Vote))
                    Next
                Case "Votes In Round"
                    Dim VoteLines As New List(Of String)
                    For Each Vote As String() In GetAllVotes()
                        ' The round is compared as text, so ExtraData must be written exactly as
                        ' in the records.
                        If Vote(0) = ExtraData Then
                            ExportStringList.Add(String.Join(",", Vote))
                        End If
                    Next
            End Select
            System.IO.File.WriteAllLines(SaveLocation, ExportStringList)
            System.Windows.MessageBox.Show("Export Successful")
        Catch ex As Exception
            Controller.LogEvent("VoteClass - ExportToCSV", ex.Message)
            System.Windows.MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a MigraDoc document with a header (page x of y, file name, report title), a footer
    ''' and named styles, fills the body for the chosen report, renders it with PDFsharp, saves it
    ''' to SaveLocation and opens it. Errors at any step are logged and shown.
    ''' </summary>
    Private Sub ExportAsPDF(ByVal ReportName As String, ByVal SaveLocation As String, Optional ExtraData As String = "")
        Try
            'Document Settings
            Dim pdf As New MigraDoc.DocumentObjectModel.Document()
            Dim ReportSection As Section = pdf.AddSection()
            ' Plain numbers here are MigraDoc points: a 120-point top margin, with header and
            ' footer 20 points from the page edges.
            pdf.LastSection.PageSetup.TopMargin = 120
            pdf.LastSection.PageSetup.HeaderDistance = 20
            pdf.LastSection.PageSetup.FooterDistance = 20

            'Page Header Settings
            Dim AppName As New MigraDoc.DocumentObjectModel.Paragraph
            AppName.Format.Alignment = ParagraphAlignment.Center
            AppName.Format.Font.Size = 10
            AppName.AddText("PelveTec")
            Dim FileNameTitle As New MigraDoc.DocumentObjectModel.Paragraph
            FileNameTitle.Format.Font.Size = 20
            FileNameTitle.Format.Alignment = ParagraphAlignment.Center
            ' VoteFileName is empty after string input, leaving this header line blank.
            FileNameTitle.AddText(VoteFileName)
            Dim ReportTitle As New MigraDoc.DocumentObjectModel.Paragraph
            ReportTitle.Format.Font.Size = 18
            ReportTitle.Format.Alignment = ParagraphAlignment.Center
            Dim PageNumber As New MigraDoc.DocumentObjectModel.Paragraph
            PageNumber.Format.Font.Size = 14
            PageNumber.AddPageField()
            PageNumber.AddText(" of ")
            PageNumber.AddNumPagesField()
            ' ReportTitle is placed in the header now and gets its text in the Select below, one
            ' title per report.
            ReportSection.Headers.Primary.Add(PageNumber)
            ReportSection.Headers.Primary.Add(FileNameTitle)
            ReportSection.Headers.Primary.Add(ReportTitle)
            ReportSection.Footers.Primary.Add(AppName)

            'Document Style Settings
            Dim ReportStyle As Style
            ' RoundHeading and MatchNameHeading are referred to by name in AddFormattedText below,
            ' so these names must match those calls.
            ReportStyle = pdf.Styles.AddStyle("RoundHeading", "Normal")
            ReportStyle.Font.Name = "Tahoma"
            ReportStyle.Font.Size = 16
            ReportStyle.Font.Bold = True
            ReportStyle.Font.Underline = Underline.Single
            ReportStyle.Font.Color = Colors.Black
            ReportStyle.ParagraphFormat.PageBreakBefore = False
            ReportStyle.ParagraphFormat.SpaceAfter = 10
            ReportStyle.ParagraphFormat.SpaceBefore = 20
            ReportStyle.ParagraphFormat.Alignment = ParagraphAlignment.Center
            ReportStyle = pdf.Styles.AddStyle("RoundHeadingPageBreak", "Normal")
            ReportStyle.Font.Name = "Tahoma"
            ReportStyle.Font.Size = 16
            ReportStyle.Font.Bold = True
            ReportStyle.Font.Underline = Underline.Single
            ReportStyle.Font.Color = Colors.Black
            ReportStyle.ParagraphFormat.PageBreakBefore = True
            ReportStyle.ParagraphFormat.SpaceAfter = 10
            ReportStyle.ParagraphFormat.SpaceBefore = 20
            ReportStyle.ParagraphFormat.Alignment = ParagraphAlignment.Center
            ReportStyle = pdf.Styles.AddStyle("MatchNameHeading", "Normal")
            ReportStyle.Font.Name = "Tahoma"
            ReportStyle.Font.Size = 15
            ReportStyle.Font.Bold = True
            ReportStyle.Font.Color = Colors.Black
            ReportStyle.ParagraphFormat.PageBreakBefore = False
            ReportStyle.ParagraphFormat.SpaceBefore = 20
            ReportStyle.ParagraphFormat.SpaceAfter = 10
            ReportStyle.ParagraphFormat.Alignment = ParagraphAlignment.Left
            ' Heading1, Heading2 and Normal are built-in MigraDoc styles, changed in place rather
            ' than added.
            ReportStyle = pdf.Styles("Heading1")
            ReportStyle.Font.Name = "Tahoma"
            ReportStyle.Font.Size = 22
            ReportStyle.Font.Bold = True
            ReportStyle.Font.Color = Colors.Black
            ReportStyle.ParagraphFormat.PageBreakBefore = True
            ReportStyle.ParagraphFormat.SpaceAfter = 10
            ReportStyle.ParagraphFormat.Alignment = ParagraphAlignment.Center
            ReportStyle = pdf.Styles("Heading2")
            ReportStyle.Font.Name = "Tahoma"
            ReportStyle.Font.Size = 18
            ReportStyle.Font.Bold = True
            ReportStyle.Font.Color = Colors.Black
            ReportStyle.Font.Italic = True
            ReportStyle.ParagraphFormat.PageBreakBefore = False
            ReportStyle.ParagraphFormat.SpaceAfter = 30
            ReportStyle.ParagraphFormat.Alignment = ParagraphAlignment.Center
            ' Normal's Tahoma 15 applies to every body paragraph and to whatever the styles based
            ' on Normal leave unset.
            ReportStyle = pdf.Styles("Normal")
            ReportStyle.Font.Name = "Tahoma"
            ReportStyle.Font.Size = 15
            ReportStyle.ParagraphFormat.SpaceBefore = 4
            ReportStyle.ParagraphFormat.SpaceAfter = 4

            'Page Title
            Select Case ReportName
                Case "Players with Votes"
                    ReportTitle.AddText("Players with Votes")
                    Dim CurrentRound As String = ""
                    For Each thing In GetAllPlayersWithVotes()
                        ReportSection.AddParagraph(thing)
                    Next
                Case "Full Leaderboard"
                    ReportTitle.AddText("Full Leaderboard")
                    Dim Leaderboard As Table = ReportSection.AddTable()
                    Dim ClassNames As New List(Of String)
                    ' Rank counts rows from 1 in leaderboard order, so equal totals still get
                    ' consecutive ranks.
                    Dim rank As Integer = 1
                    Dim LeaderboardCell As New Cell
                    Dim LeaderboardRow As New Row
                    Leaderboard.Format.Alignment = ParagraphAlignment.Center
                    ' Three columns of 40, 230 and 60 points hold rank, player name and total.
                    Leaderboard.AddColumn(New Unit(40))
                    Leaderboard.AddColumn(230)
                    Leaderboard.AddColumn(60)
                    For Each Player In CalculateLeaderboard()
                        LeaderboardRow = Leaderboard.AddRow()
                        LeaderboardCell = LeaderboardRow(0)
                        LeaderboardCell.AddParagraph(rank)
                        LeaderboardCell.Format.Font.Bold = True
                        LeaderboardCell = LeaderboardRow(1)
                        LeaderboardCell.AddParagraph(Player.Key)
                        LeaderboardCell.Format.Alignment = ParagraphAlignment.Left
                        LeaderboardCell = LeaderboardRow(2)
                        LeaderboardCell.AddParagraph(Player.Value)
                        rank += 1
                    Next
                Case "All Votes"
                    ReportTitle.AddText("All Votes")
                    Dim IsPageBreakAfterRound As Boolean = False
                    ' The user is asked once per export whether each round after the first starts
                    ' a new page.
                    If System.Windows.MessageBox.Show("Page Break After Each Round?", "Page Break", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.Yes Then
                        IsPageBreakAfterRound = True
                    End If
                    ' Each match is written as one paragraph with KeepTogether and fixed 22-point
                    ' lines, so a match's name and votes are not split across pages; a fresh
                    ' paragraph with the same settings is started after each one is added.
                    Dim parag As New Paragraph
                    parag.Format.KeepTogether = True
                    parag.Format.LineSpacing = 22
                    parag.Format.LineSpacingRule = LineSpacingRule.Exactly
                    Dim FirstPass As Boolean = True
                    ' GetAllVotesByRound(True) includes matches without votes but no custom
                    ' slides.
                    For Each Round In GetAllVotesByRound(True)
                        ' The round heading goes into the pending paragraph, which reaches the
                        ' section only with the round's first match; the page break is added to
                        ' the section at once, so it lands before that paragraph and the heading
                        ' opens the new page.
                        If IsPageBreakAfterRound And Not FirstPass Then
                            parag.AddFormattedText("Round " + Round.Key, "RoundHeading")
                            ReportSection.AddPageBreak()
                            parag.AddLineBreak()
                            parag.AddLineBreak()
                        Else
                            parag.AddFormattedText("Round " + Round.Key, "RoundHeading")
                            parag.AddLineBreak()
                            parag.AddLineBreak()
                        End If
                        FirstPass = False
                        For Each Match In Round.Value
                            parag.AddFormattedText(Match.Key, "MatchNameHeading")
                            parag.AddLineBreak()
                            For Each Vote In Match.Value
                                ' Each vote line reads "amount - player", e.g. "5 - Ann", in the
                                ' DisplayOrder sort.
                                parag.AddFormattedText(Vote.Value & " - " & Vote.Key)
                                parag.AddLineBreak()
                            Next
                            ReportSection.Add(parag)
                            parag = New Paragraph
                            parag.Format.KeepTogether = True
                            parag.Format.LineSpacing = 22
                            parag.Format.LineSpacingRule = LineSpacingRule.Exactly
                            ' An empty paragraph after each match adds vertical space before the
                            ' next.
                            ReportSection.AddParagraph()
                        Next
                        ' Adds what is pending after the round's matches: normally an empty
                        ' paragraph, but for a round with no matches it is the round heading
                        ' itself.
                        ReportSection.Add(parag)
                        parag = New Paragraph
                        parag.Format.KeepTogether = True
                        parag.Format.LineSpacing = 22
                        parag.Format.LineSpacingRule = LineSpacingRule.Exactly
                    Next
                Case "Votes In Round"
                    ReportTitle.AddText("Round " + ExtraData + " Votes")
                    Dim parag As New Paragraph
                    parag.Format.KeepTogether = True
                    parag.Format.LineSpacing = 22
                    parag.Format.LineSpacingRule = LineSpacingRule.Exactly
                    ' ExtraData is converted to the Integer round; matches without votes are left
                    ' out here, unlike the All Votes report.
                    For Each Match In GetVotesByRound(ExtraData, False)
                        parag.AddFormattedText(Match.Key, "MatchNameHeading")
                        parag.AddLineBreak()
                        For Each Vote In Match.Value
                            parag.AddFormattedText(Vote.Value & " - " & Vote.Key)
                            parag.AddLineBreak()
                        Next
                        ReportSection.Add(parag)
                        parag = New Paragraph
                        parag.Format.KeepTogether = True
                        parag.Format.LineSpacing = 22
                        parag.Format.LineSpacingRule = LineSpacingRule.Exactly
                        ReportSection.AddParagraph()
                    Next
            End Select


            'Print to PDF
            ' Tahoma is not among the Windows fonts that PDFsharp resolves itself, so a fallback
            ' resolver supplies a face. Both settings are made once, before the first export.
            If PdfSharp.Fonts.GlobalFontSettings.FallbackFontResolver Is Nothing Then
                PdfSharp.Fonts.GlobalFontSettings.UseWindowsFontsUnderWindows = True
                PdfSharp.Fonts.GlobalFontSettings.FallbackFontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
            End If
            ' Renders the document model to a PDFsharp document, saves it over SaveLocation, then
            ' starts the saved file so it opens.
            Dim help As PdfDocumentRenderer = New PdfDocumentRenderer()
            help.Document = pdf
            help.RenderDocument()
            help.PdfDocument.Save(SaveLocation)
            Process.Start(SaveLocation)
        Catch ex As Exception
            Controller.LogEvent("VoteClass - ExportToPDF", ex.Message)
            System.Windows.MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites FullVotes so no record holds more than MaxPlayers players, splitting larger matches
    ''' into continuation records named with " 2", " 3" and so on. Example with MaxPlayers 3 and a
    ''' match "Final" of 7 players: "Final" gets the first 3, "Final 2" the next 3, "Final 3" the
    ''' last. Players come from GetVotesByRound, so repeats are already summed, blank pairs dropped,
    ''' match names de-duplicated and order set by DisplayOrder; empty matches stay as two-field
    ''' records. The round-name cache is not cleared.
    ''' </summary>
    Public Sub ConvertVotesForMaxPlayersPerScreen(ByVal MaxPlayers As Integer)
        Try
            Dim CanSkip As Boolean = True
            Dim Converted As New ArrayList
            ' Rounds are walked numerically from 1 to GetTotalRounds, so the rebuilt records are
            ' grouped by round in ascending order, and records of a round outside that range are
            ' dropped.
            For Round = 1 To GetTotalRounds()
                ' Custom slides are excluded, so only vote records are rebuilt.
                For Each SingleMatch In GetVotesByRound(Round, True, False)
                    Dim SingleSplitMatch As New ArrayList
                    SingleSplitMatch.Add(Round.ToString())
                    SingleSplitMatch.Add(SingleMatch.Key)

                    ' PlayerIndex is the 1-based slot the next player takes in the current record;
                    ' SplitMatchIndex counts records already completed for this match.
                    Dim PlayerIndex As Integer = 1, SplitMatchIndex As Integer = 0
                    Dim SplitVotes As New Dictionary(Of String, Integer)
                    For Each Player In SingleMatch.Value
                        ' Trace for MaxPlayers 3: players 1 to 3 fill the record and leave
                        ' PlayerIndex at 4; player 4 flushes it and starts "Final 2" with itself,
                        ' and the reset to 1 plus the increment below makes PlayerIndex 2.
                        If PlayerIndex <= MaxPlayers Then
                            SingleSplitMatch.Add(Player.Key)
                            SingleSplitMatch.Add(CStr(Player.Value))
                        Else
                            SplitMatchIndex += 1
                            Converted.Add(SingleSplitMatch.ToArray(GetType(String)))
                            SingleSplitMatch = New ArrayList
                            SingleSplitMatch.Add(Round.ToString())
                            ' The part number is appended to the already de-duplicated key, so a
                            ' second "Final" record, keyed "Final 2", that splits yields "Final 2
                            ' 2".
                            SingleSplitMatch.Add(SingleMatch.Key + " " + CStr(SplitMatchIndex + 1))
                            SingleSplitMatch.Add(Player.Key)
                            SingleSplitMatch.Add(CStr(Player.Value))
                            PlayerIndex = 1
                        End If
                        PlayerIndex += 1
                    Next
                    ' Records are kept as String arrays, the type every reader of FullVotes casts
                    ' them to.
                    Converted.Add(SingleSplitMatch.ToArray(GetType(String)))
                Next
            Next
            ' FullVotes is replaced only after every round is converted, so an exception leaves
            ' the previous records in place.
            FullVotes = Converted.ToArray()
        Catch ex As Exception
            Controller.LogEvent("VoteClass - ConvertVotesForMaxPlayersPerScreen", ex)
            System.Windows.MessageBox.Show("Error: " + ex.Message, "Error")
        End Try
    End Sub


End Class
