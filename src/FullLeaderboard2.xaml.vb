' Shows a leaderboard of text keys with integer totals, ten rows per page, with links to page
' forward and back and to switch between three orderings: by votes, by name, and grouped by club.
' The main constructor copies the input and splits each key of the form "Name (Club)" into
' per-club boards. It then applies optional presentation styling and draws the first page. All
' drawing goes through UpdateLeaderboard, which picks a renderer from the OrderBy string and reads
' the shared StartingIndex and CurrentClubIndex. The renderers only ever disable the Next and
' Previous links, so every handler re-enables both links before it changes the page state and
' redraws. The public NextPage, PreviousPage and OrderBy methods click the same links, so they
' take the same path as a mouse click.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles
Imports MigraDoc.Rendering
Imports MigraDoc.RtfRendering
Imports MigraDoc.DocumentObjectModel.Tables

Public Class FullLeaderboard2
    Inherits UserControl

    '''The full leaderboard
    Dim Leaderboard As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Copy of the entries passed to the main constructor, taken before any sorting; in this class
    ''' it is read only while building the per-club boards. Leaderboard, declared above, is the list
    ''' the Votes and Name views page through, and it is replaced by a newly sorted dictionary on
    ''' each change of ordering.
    ''' </summary>
    Dim OriginalLeaderboard As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Instance created per control; supplies the preferences and theme colours used for styling
    ''' and the LogEvent call used when drawing fails.
    ''' </summary>
    Dim Controller As New Controller

    ''' <summary>
    ''' Zero-based position of the first entry on the current page, moved in steps of 10 by the Next
    ''' and Previous handlers. In Club order it indexes into the current club's board, not the whole
    ''' list. It may briefly go below 0 or past the end until UpdateLeaderboardOrderByClub moves to
    ''' a neighbouring club and resets it.
    ''' </summary>
    Dim StartingIndex As Integer = 0
    ''' <summary>
    ''' Index into ClubList of the club being shown in Club order; displayed as CurrentClubIndex + 1
    ''' of ClubList.Count.
    ''' </summary>
    Dim CurrentClubIndex As Integer = 0
    ''' <summary>
    ''' Selects the view; the code compares it against exactly these three strings, and any other
    ''' value makes UpdateLeaderboard draw nothing. It starts as Votes, and the Votes handler
    ''' ignores clicks while Votes is active, so the first page shows the input in its given order
    ''' until another ordering has been chosen.
    ''' </summary>
    Dim OrderBy As String = "Votes" '"Votes", "Club", "Name"
    ''' <summary>
    ''' Club name mapped to the entries whose key names that club, keeping full keys with their
    ''' totals in the order they came from the input. Built once in the constructor and never
    ''' re-sorted, so Club pages ignore the Votes and Name orderings.
    ''' </summary>
    Dim ClubLeaderboards As New Dictionary(Of String, Dictionary(Of String, Integer))
    ''' <summary>
    ''' Club names in the page order used by Club view, sorted once after parsing; its indexes match
    ''' CurrentClubIndex.
    ''' </summary>
    Dim ClubList As New List(Of String)

    ''' <summary>
    ''' Blank constructor: used when loading from XAML
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Main constructor for full leaderboard: requires the full leaderboard as input
    ''' </summary>
    ''' <param name="SetLeaderboard">The full leaderboard</param>
    Public Sub New(ByVal SetLeaderboard As Dictionary(Of String, Integer), Optional ByVal ShowPresentationColours As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()

        'Copy leaderboard into original leaderboard
        For Each kvp As KeyValuePair(Of String, Integer) In SetLeaderboard
            ' Copying entry by entry builds a separate dictionary, so later changes to the
            ' caller's dictionary do not alter the club boards built below. Keys are already
            ' unique in the source, so Add cannot meet a duplicate here.
            OriginalLeaderboard.Add(kvp.Key, kvp.Value)
        Next

        'Create the mini leaderboards
        Dim NameAndClub As String = ""
        Dim X As Integer = 0
        ' Sorts each entry into a club board by reading the last bracketed text in its key.
        ' Entries without a usable bracket pair are left out of Club view but still appear in the
        ' Votes and Name views.
        For Each kvp As KeyValuePair(Of String, Integer) In OriginalLeaderboard

            'Determine name and club from kvp.key: "(Name) (Club)", so find index of "(" and ")"
            Dim ClubStart As Integer = kvp.Key.LastIndexOf("(")
            Dim ClubEnd As Integer = kvp.Key.LastIndexOf(")")
            Dim FindName As String = ""
            Dim FindClub As String = ""

            ' LastIndexOf takes the final pair, so in "A (B) (C)" the club is C. ClubStart > 1
            ' demands at least two characters before the opening bracket, and ClubEnd > ClubStart
            ' needs the closing bracket after it; a missing bracket gives -1 and fails the test.
            ' Example: "Jane Smith (Riverside)" has '(' at 11 and ')' at 21, so the club is
            ' Substring(12, 9) = "Riverside".
            If ClubStart > 1 And ClubEnd > ClubStart Then
                FindName = kvp.Key.Substring(0, ClubStart).Trim
                ' The club text is trimmed, so "( Riverside )" and "(Riverside)" land in the same
                ' club board.
                FindClub = kvp.Key.Substring(ClubStart + 1, ClubEnd - ClubStart - 1).Trim

                'Add the club and name into club leaderboards
                If Not ClubLeaderboards.ContainsKey(FindClub) Then
                    'Add dictionary of name, key
                    ClubLeaderboards.Add(FindClub, New Dictionary(Of String, Integer))
                    ' The first member of a club creates its board and adds the club to ClubList,
                    ' so ClubList holds each club exactly once, in first-seen order until the sort
                    ' below.
                    ClubLeaderboards(FindClub).Add(kvp.Key, kvp.Value)
                    'Also add to club list
                    ClubList.Add(FindClub)
                Else
                    'Add name to that club
                    ClubLeaderboards(FindClub).Add(kvp.Key, kvp.Value)
                End If

            End If

        Next

        ' Sorting with the default string comparer fixes the order clubs are paged through;
        ' ClubLeaderboards is keyed by name, so only this list decides that order.
        ClubList.Sort()

        'If there's no clubs, disable the order by club link
        If ClubList.Count = 0 Then
            ' With no parsed clubs ClubList is empty and UpdateLeaderboardOrderByClub would fail
            ' on ClubList.Item(0), so the club link is hidden and disabled. OrderByClub checks
            ' IsEnabled and so also does nothing.
            TextBlockOrderByClub.Visibility = Windows.Visibility.Collapsed
            HyperlinkOrderByClub.IsEnabled = False
        End If

        ' The club counter line belongs only to Club view; HyperlinkOrderByClub_Click shows it and
        ' the other two ordering handlers hide it again.
        TextBlockFullLeaderboardTeamDesc.Visibility = Windows.Visibility.Collapsed

        '===Main portion
        Leaderboard = SetLeaderboard

        'Format
        FormatLeaderboard(ShowPresentationColours)

        ' Leaderboard now refers to the caller's own dictionary until a sort replaces it with a
        ' new one. Styling above runs outside this Try, so an unreadable colour preference raises
        ' out of the constructor, while a failure during drawing is logged and shown instead.
        Try
            'Update the leaderboard
            UpdateLeaderboard()
        Catch ex As Exception
            ' Logged under the same tag used by both renderers' catch blocks, then reported to the
            ' user; the control is still constructed with whatever the first page managed to draw.
            Controller.LogEvent("FullLeaderboard - Update", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try


    End Sub

    ''' <summary>
    ''' Format with fonts etc
    ''' </summary>
    Private Sub FormatLeaderboard(ByVal ShowPresentationColours As Object)

        ' The parameter is declared Object but the constructor passes a Boolean, and the If
        ' converts it back. When it is False nothing is restyled and the controls keep their
        ' existing look.
        If ShowPresentationColours Then
            'Formatting
            TextBlockFullLeaderboardPlayerOrder0.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            ' Like the line above, each brush parses the TextColour preference again;
            ' ConvertFromString accepts colour names or hex strings and throws on text it cannot
            ' read, which stops styling part-way.
            TextBlockFullLeaderboardPlayerOrder1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder6.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder7.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder8.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerOrder9.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            TextBlockFullLeaderboardPlayerName0.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName6.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName7.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName8.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerName9.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            TextBlockFullLeaderboardPlayerTotal0.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal1.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal2.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal3.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal4.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal5.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal6.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal7.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal8.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardPlayerTotal9.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            ' The rank column uses the heading font, while the name and total columns below use
            ' the votes font.
            TextBlockFullLeaderboardPlayerOrder0.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder1.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder2.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder3.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder4.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder5.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder6.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder7.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder8.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)
            TextBlockFullLeaderboardPlayerOrder9.FontFamily = New FontFamily(Controller.Preferences.FontHeadings)

            TextBlockFullLeaderboardPlayerName0.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName1.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName2.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName3.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName4.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName5.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName6.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName7.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName8.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerName9.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

            TextBlockFullLeaderboardPlayerTotal0.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal1.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal2.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal3.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal4.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal5.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal6.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal7.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal8.FontFamily = New FontFamily(Controller.Preferences.FontVotes)
            TextBlockFullLeaderboardPlayerTotal9.FontFamily = New FontFamily(Controller.Preferences.FontVotes)

            ' The navigation and ordering links and the description text take the same colour as
            ' the rows, so the whole slide matches.
            HyperlinkFullLeaderboardPrevious.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            HyperlinkFullLeaderboardNext.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            HyperlinkOrderByClub.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            HyperlinkOrderByVotes.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            HyperlinkOrderByName.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            TextBlockFullLeaderboardDesc.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockFullLeaderboardTeamDesc.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockOrderBy.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))
            TextBlockSeparator.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(Controller.Preferences.TextColour))

            ' The background is always a vertical LinearGradientBrush from top centre (0.5, 0) to
            ' bottom centre (0.5, 1). With gradients off, both stops use the start colour, giving
            ' a flat fill.
            If Controller.Preferences.UseGradient Then
                'Set gradient
                GridFullLeaderboardWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourEnd, New Point(0.5, 0), New Point(0.5, 1))
                'If we're doing a gradient, apply an opacity change if it's set (otherwise leave it)
                If Controller.Preferences.OpacityOnSlideBackgrounds = True Then
                    ' Opacity is set on the brush rather than the grid, so only the background
                    ' fades and the text on top stays fully opaque.
                    GridFullLeaderboardWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
                End If
            Else
                'Set standard
                GridFullLeaderboardWrapper.Background = New LinearGradientBrush(Controller.GetThemeColourStart, Controller.GetThemeColourStart, New Point(0.5, 0), New Point(0.5, 1))
                'Apply an opacity change if it's set (otherwise leave it)
                If Controller.Preferences.OpacityOnSlideBackgrounds = True Then
                    ' Same opacity rule as the gradient branch, applied to the flat fill.
                    GridFullLeaderboardWrapper.Background.Opacity = Controller.Preferences.BackgroundOpacity
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Update and draw the leaderboard
    ''' </summary>
    Public Sub UpdateLeaderboard()

        ' Name order reuses the votes renderer because both page through Leaderboard as it stands;
        ' they differ only in how HyperlinkOrderByName_Click and HyperlinkOrderByVotes_Click
        ' sorted it before calling here.
        If OrderBy = "Votes" Then
            UpdateLeaderboardOrderByVotes()
        ElseIf OrderBy = "Name" Then
            UpdateLeaderboardOrderByVotes()
        ElseIf OrderBy = "Club" Then
            ' Club order instead pages through one club's board at a time, chosen by
            ' CurrentClubIndex.
            UpdateLeaderboardOrderByClub()
        End If

    End Sub

    ''' <summary>
    ''' Update the leaderboard with anything required
    ''' </summary>
    Private Sub UpdateLeaderboardOrderByClub()

        ' Any exception here, such as an index error from ClubList, is logged and shown rather
        ' than leaving the method.
        Try
            ' Clearing the range text first means an empty board shows no numbers, because the
            ' values are only written back when the board has entries.
            TextBlockFullLeaderboardDescStartPlayer.Text = ""
            TextBlockFullLeaderboardDescEndPlayer.Text = ""
            TextBlockFullLeaderboardDescTotalPlayer.Text = ""

            ' Reads the current club's board before any page change so the bounds test below can
            ' use its Count. This throws if ClubList is empty, which the constructor guards
            ' against by disabling the club link.
            Dim WorkingLeaderboard As Dictionary(Of String, Integer) = ClubLeaderboards(ClubList.Item(CurrentClubIndex))

            'Do we need to change page?
            If StartingIndex < 0 AndAlso CurrentClubIndex >= 1 Then
                'Yes we do
                CurrentClubIndex -= 1
                ' Moving back from the first page of a club lands on the first page of the
                ' previous club, not its last, because StartingIndex is reset to 0. Example: on
                ' club 2 at index 0, Previous sets StartingIndex to -10, so club 1 is shown from
                ' entry 1.
                StartingIndex = 0
                WorkingLeaderboard = ClubLeaderboards(ClubList.Item(CurrentClubIndex))
            End If

            ' Paging past the last entry of a club moves to the next club's first page. Example: a
            ' club of 12 at index 10 becomes 20 after Next, and 20 > 11 switches club; at index 0
            ' it becomes 10, which is not past 11, so rows 11 and 12 of the same club are shown
            ' first.
            If StartingIndex > WorkingLeaderboard.Count - 1 AndAlso CurrentClubIndex < ClubList.Count - 1 Then
                'Yes we do
                CurrentClubIndex += 1
                StartingIndex = 0
                WorkingLeaderboard = ClubLeaderboards(ClubList.Item(CurrentClubIndex))
            End If


            'Check if we need to update buttons
            TextBlockFullLeaderboardTeamDescCurrentTeam.Text = CurrentClubIndex + 1 'CurrentClubIndex is zero indexed
            ' Shows the club position as 1-based over the number of clubs; the Integer values
            ' become text through VB's implicit conversion.
            TextBlockFullLeaderboardTeamDescTotalTeam.Text = ClubList.Count

            ' Next stays usable unless this is the last club and no entry lies beyond the current
            ' ten. Example: a last club of 10 at index 0 gives 10 > 9, so Next is disabled; with
            ' 11 entries 10 > 10 is false and Next stays on for the eleventh. This method only
            ' disables; the click handlers re-enable both links before calling.
            If StartingIndex + 10 > WorkingLeaderboard.Count - 1 And CurrentClubIndex >= ClubList.Count - 1 Then
                'End of the line!
                HyperlinkFullLeaderboardNext.IsEnabled = False
            End If
            ' Previous is disabled only on the first page of the first club. On later clubs it
            ' stays enabled, because stepping below 0 is handled above as a move to the previous
            ' club.
            If StartingIndex - 10 < 0 And CurrentClubIndex <= 0 Then
                'End of the line!
                HyperlinkFullLeaderboardPrevious.IsEnabled = False
            End If

            'Leaderboards start at #1
            If WorkingLeaderboard.Count > 0 Then

                'We only set start if there is actually numbers to show
                TextBlockFullLeaderboardDescStartPlayer.Text = StartingIndex + 1

                'But the end could be anywhere, make sure there's enough to show!
                If StartingIndex + 10 > WorkingLeaderboard.Count Then
                    ' The last shown position is capped at the board size: with 23 entries and
                    ' StartingIndex 20 the range reads 21 to 23 of 23.
                    TextBlockFullLeaderboardDescEndPlayer.Text = WorkingLeaderboard.Count
                Else
                    ' A full page ends ten places after its start, e.g. 1 to 10 when StartingIndex
                    ' is 0.
                    TextBlockFullLeaderboardDescEndPlayer.Text = StartingIndex + 10
                End If

                'Total is easy
                TextBlockFullLeaderboardDescTotalPlayer.Text = WorkingLeaderboard.Count

                'Fill the 10 rows on the board
                If WorkingLeaderboard.Count - 1 >= StartingIndex Then
                    ' Each of the ten slots k shows entry StartingIndex + k with rank
                    ' StartingIndex + k + 1, or is blanked when that entry does not exist. Ranks
                    ' are positions within the club's board and restart at 1 for each club.
                    ' ElementAt walks the dictionary's enumeration from the start on each call, so
                    ' rows follow its enumeration order.
                    TextBlockFullLeaderboardPlayerOrder0.Text = StartingIndex + 1
                    TextBlockFullLeaderboardPlayerName0.Text = WorkingLeaderboard.ElementAt(StartingIndex).Key
                    TextBlockFullLeaderboardPlayerTotal0.Text = WorkingLeaderboard.ElementAt(StartingIndex).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder0.Text = ""
                    TextBlockFullLeaderboardPlayerName0.Text = ""
                    TextBlockFullLeaderboardPlayerTotal0.Text = ""
                End If
                ' Same test shifted by one: with 12 entries and StartingIndex 10, 11 >= 11 fills
                ' this slot, and slots 2 to 9 are blanked.
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 1 Then
                    TextBlockFullLeaderboardPlayerOrder1.Text = StartingIndex + 2
                    TextBlockFullLeaderboardPlayerName1.Text = WorkingLeaderboard.ElementAt(StartingIndex + 1).Key
                    TextBlockFullLeaderboardPlayerTotal1.Text = WorkingLeaderboard.ElementAt(StartingIndex + 1).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder1.Text = ""
                    TextBlockFullLeaderboardPlayerName1.Text = ""
                    TextBlockFullLeaderboardPlayerTotal1.Text = ""
                End If
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 2 Then
                    TextBlockFullLeaderboardPlayerOrder2.Text = StartingIndex + 3
                    TextBlockFullLeaderboardPlayerName2.Text = WorkingLeaderboard.ElementAt(StartingIndex + 2).Key
                    TextBlockFullLeaderboardPlayerTotal2.Text = WorkingLeaderboard.ElementAt(StartingIndex + 2).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder2.Text = ""
                    TextBlockFullLeaderboardPlayerName2.Text = ""
                    TextBlockFullLeaderboardPlayerTotal2.Text = ""
                End If
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 3 Then
                    TextBlockFullLeaderboardPlayerOrder3.Text = StartingIndex + 4
                    TextBlockFullLeaderboardPlayerName3.Text = WorkingLeaderboard.ElementAt(StartingIndex + 3).Key
                    TextBlockFullLeaderboardPlayerTotal3.Text = WorkingLeaderboard.ElementAt(StartingIndex + 3).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder3.Text = ""
                    TextBlockFullLeaderboardPlayerName3.Text = ""
                    TextBlockFullLeaderboardPlayerTotal3.Text = ""
                End If
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 4 Then
                    TextBlockFullLeaderboardPlayerOrder4.Text = StartingIndex + 5
                    TextBlockFullLeaderboardPlayerName4.Text = WorkingLeaderboard.ElementAt(StartingIndex + 4).Key
                    TextBlockFullLeaderboardPlayerTotal4.Text = WorkingLeaderboard.ElementAt(StartingIndex + 4).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder4.Text = ""
                    TextBlockFullLeaderboardPlayerName4.Text = ""
                    TextBlockFullLeaderboardPlayerTotal4.Text = ""
                End If
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 5 Then
                    TextBlockFullLeaderboardPlayerOrder5.Text = StartingIndex + 6
                    TextBlockFullLeaderboardPlayerName5.Text = WorkingLeaderboard.ElementAt(StartingIndex + 5).Key
                    TextBlockFullLeaderboardPlayerTotal5.Text = WorkingLeaderboard.ElementAt(StartingIndex + 5).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder5.Text = ""
                    TextBlockFullLeaderboardPlayerName5.Text = ""
                    TextBlockFullLeaderboardPlayerTotal5.Text = ""
                End If
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 6 Then
                    TextBlockFullLeaderboardPlayerOrder6.Text = StartingIndex + 7
                    TextBlockFullLeaderboardPlayerName6.Text = WorkingLeaderboard.ElementAt(StartingIndex + 6).Key
                    TextBlockFullLeaderboardPlayerTotal6.Text = WorkingLeaderboard.ElementAt(StartingIndex + 6).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder6.Text = ""
                    TextBlockFullLeaderboardPlayerName6.Text = ""
                    TextBlockFullLeaderboardPlayerTotal6.Text = ""
                End If
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 7 Then
                    TextBlockFullLeaderboardPlayerOrder7.Text = StartingIndex + 8
                    TextBlockFullLeaderboardPlayerName7.Text = WorkingLeaderboard.ElementAt(StartingIndex + 7).Key
                    TextBlockFullLeaderboardPlayerTotal7.Text = WorkingLeaderboard.ElementAt(StartingIndex + 7).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder7.Text = ""
                    TextBlockFullLeaderboardPlayerName7.Text = ""
                    TextBlockFullLeaderboardPlayerTotal7.Text = ""
                End If
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 8 Then
                    TextBlockFullLeaderboardPlayerOrder8.Text = StartingIndex + 9
                    TextBlockFullLeaderboardPlayerName8.Text = WorkingLeaderboard.ElementAt(StartingIndex + 8).Key
                    TextBlockFullLeaderboardPlayerTotal8.Text = WorkingLeaderboard.ElementAt(StartingIndex + 8).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder8.Text = ""
                    TextBlockFullLeaderboardPlayerName8.Text = ""
                    TextBlockFullLeaderboardPlayerTotal8.Text = ""
                End If
                If WorkingLeaderboard.Count - 1 >= StartingIndex + 9 Then
                    ' The tenth slot carries rank StartingIndex + 10, matching the end value of a
                    ' full page in the range text.
                    TextBlockFullLeaderboardPlayerOrder9.Text = StartingIndex + 10
                    TextBlockFullLeaderboardPlayerName9.Text = WorkingLeaderboard.ElementAt(StartingIndex + 9).Key
                    TextBlockFullLeaderboardPlayerTotal9.Text = WorkingLeaderboard.ElementAt(StartingIndex + 9).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder9.Text = ""
                    TextBlockFullLeaderboardPlayerName9.Text = ""
                    TextBlockFullLeaderboardPlayerTotal9.Text = ""
                End If

            End If


        Catch ex As Exception
            Controller.LogEvent("FullLeaderboard - Update", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Update the leaderboard with anything required
    ''' </summary>
    Private Sub UpdateLeaderboardOrderByVotes()

        ' Works like the club renderer but over the whole Leaderboard with no club switching, so
        ' StartingIndex is always a position in the full list.
        Try
            TextBlockFullLeaderboardDescStartPlayer.Text = ""
            TextBlockFullLeaderboardDescEndPlayer.Text = ""
            TextBlockFullLeaderboardDescTotalPlayer.Text = ""

            'Check if we need to update buttons
            If StartingIndex + 10 > Leaderboard.Count - 1 Then
                'End of the line!
                HyperlinkFullLeaderboardNext.IsEnabled = False
            End If
            ' Together with the Next test above: Next is disabled once no entry lies past the
            ' current ten (StartingIndex + 10 > Count - 1), and Previous on the first page.
            ' Example with 20 entries: at StartingIndex 10, 20 > 19 disables Next; with 21 entries
            ' it stays enabled and the next page shows only entry 21.
            If StartingIndex - 10 < 0 Then
                'End of the line!
                HyperlinkFullLeaderboardPrevious.IsEnabled = False
            End If

            'Leaderboards start at #1
            If Leaderboard.Count > 0 Then

                'We only set start if there is actually numbers to show
                TextBlockFullLeaderboardDescStartPlayer.Text = StartingIndex + 1

                'But the end could be anywhere, make sure there's enough to show!
                If StartingIndex + 10 > Leaderboard.Count Then
                    ' With 23 entries at StartingIndex 20 the range reads 21 to 23 of 23; with no
                    ' entries the range text stays blank from the clearing above.
                    TextBlockFullLeaderboardDescEndPlayer.Text = Leaderboard.Count
                Else
                    TextBlockFullLeaderboardDescEndPlayer.Text = StartingIndex + 10
                End If

                'Total is easy
                TextBlockFullLeaderboardDescTotalPlayer.Text = Leaderboard.Count

                'Fill the 10 rows on the board
                If Leaderboard.Count - 1 >= StartingIndex Then
                    ' Rows are filled exactly as in Club view. Ranks here are positions in the
                    ' current ordering, so after a Name sort rank 1 is the first key
                    ' alphabetically, not the highest total.
                    TextBlockFullLeaderboardPlayerOrder0.Text = StartingIndex + 1
                    TextBlockFullLeaderboardPlayerName0.Text = Leaderboard.ElementAt(StartingIndex).Key
                    TextBlockFullLeaderboardPlayerTotal0.Text = Leaderboard.ElementAt(StartingIndex).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder0.Text = ""
                    TextBlockFullLeaderboardPlayerName0.Text = ""
                    TextBlockFullLeaderboardPlayerTotal0.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 1 Then
                    TextBlockFullLeaderboardPlayerOrder1.Text = StartingIndex + 2
                    TextBlockFullLeaderboardPlayerName1.Text = Leaderboard.ElementAt(StartingIndex + 1).Key
                    TextBlockFullLeaderboardPlayerTotal1.Text = Leaderboard.ElementAt(StartingIndex + 1).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder1.Text = ""
                    TextBlockFullLeaderboardPlayerName1.Text = ""
                    TextBlockFullLeaderboardPlayerTotal1.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 2 Then
                    TextBlockFullLeaderboardPlayerOrder2.Text = StartingIndex + 3
                    TextBlockFullLeaderboardPlayerName2.Text = Leaderboard.ElementAt(StartingIndex + 2).Key
                    TextBlockFullLeaderboardPlayerTotal2.Text = Leaderboard.ElementAt(StartingIndex + 2).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder2.Text = ""
                    TextBlockFullLeaderboardPlayerName2.Text = ""
                    TextBlockFullLeaderboardPlayerTotal2.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 3 Then
                    TextBlockFullLeaderboardPlayerOrder3.Text = StartingIndex + 4
                    TextBlockFullLeaderboardPlayerName3.Text = Leaderboard.ElementAt(StartingIndex + 3).Key
                    TextBlockFullLeaderboardPlayerTotal3.Text = Leaderboard.ElementAt(StartingIndex + 3).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder3.Text = ""
                    TextBlockFullLeaderboardPlayerName3.Text = ""
                    TextBlockFullLeaderboardPlayerTotal3.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 4 Then
                    TextBlockFullLeaderboardPlayerOrder4.Text = StartingIndex + 5
                    TextBlockFullLeaderboardPlayerName4.Text = Leaderboard.ElementAt(StartingIndex + 4).Key
                    TextBlockFullLeaderboardPlayerTotal4.Text = Leaderboard.ElementAt(StartingIndex + 4).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder4.Text = ""
                    TextBlockFullLeaderboardPlayerName4.Text = ""
                    TextBlockFullLeaderboardPlayerTotal4.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 5 Then
                    TextBlockFullLeaderboardPlayerOrder5.Text = StartingIndex + 6
                    TextBlockFullLeaderboardPlayerName5.Text = Leaderboard.ElementAt(StartingIndex + 5).Key
                    TextBlockFullLeaderboardPlayerTotal5.Text = Leaderboard.ElementAt(StartingIndex + 5).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder5.Text = ""
                    TextBlockFullLeaderboardPlayerName5.Text = ""
                    TextBlockFullLeaderboardPlayerTotal5.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 6 Then
                    TextBlockFullLeaderboardPlayerOrder6.Text = StartingIndex + 7
                    TextBlockFullLeaderboardPlayerName6.Text = Leaderboard.ElementAt(StartingIndex + 6).Key
                    TextBlockFullLeaderboardPlayerTotal6.Text = Leaderboard.ElementAt(StartingIndex + 6).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder6.Text = ""
                    TextBlockFullLeaderboardPlayerName6.Text = ""
                    TextBlockFullLeaderboardPlayerTotal6.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 7 Then
                    TextBlockFullLeaderboardPlayerOrder7.Text = StartingIndex + 8
                    TextBlockFullLeaderboardPlayerName7.Text = Leaderboard.ElementAt(StartingIndex + 7).Key
                    TextBlockFullLeaderboardPlayerTotal7.Text = Leaderboard.ElementAt(StartingIndex + 7).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder7.Text = ""
                    TextBlockFullLeaderboardPlayerName7.Text = ""
                    TextBlockFullLeaderboardPlayerTotal7.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 8 Then
                    TextBlockFullLeaderboardPlayerOrder8.Text = StartingIndex + 9
                    TextBlockFullLeaderboardPlayerName8.Text = Leaderboard.ElementAt(StartingIndex + 8).Key
                    TextBlockFullLeaderboardPlayerTotal8.Text = Leaderboard.ElementAt(StartingIndex + 8).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder8.Text = ""
                    TextBlockFullLeaderboardPlayerName8.Text = ""
                    TextBlockFullLeaderboardPlayerTotal8.Text = ""
                End If
                If Leaderboard.Count - 1 >= StartingIndex + 9 Then
                    ' Rank StartingIndex + 10 on the last slot matches the end value of a full
                    ' page in the range text.
                    TextBlockFullLeaderboardPlayerOrder9.Text = StartingIndex + 10
                    TextBlockFullLeaderboardPlayerName9.Text = Leaderboard.ElementAt(StartingIndex + 9).Key
                    TextBlockFullLeaderboardPlayerTotal9.Text = Leaderboard.ElementAt(StartingIndex + 9).Value
                Else
                    TextBlockFullLeaderboardPlayerOrder9.Text = ""
                    TextBlockFullLeaderboardPlayerName9.Text = ""
                    TextBlockFullLeaderboardPlayerTotal9.Text = ""
                End If

            End If


        Catch ex As Exception
            Controller.LogEvent("FullLeaderboard - Update", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Only StartingIndex changes here; in Club order UpdateLeaderboardOrderByClub decides whether
    ''' the step crosses into the next club.
    ''' </summary>
    Private Sub HyperlinkFullLeaderboardNext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HyperlinkFullLeaderboardNext.Click

        'Increment the starting index
        StartingIndex += 10

        'May or may not need to do the following
        HyperlinkFullLeaderboardNext.IsEnabled = True
        ' Both links are re-enabled first because the renderers can only disable them; without
        ' this, a link switched off on an earlier page would stay off.
        HyperlinkFullLeaderboardPrevious.IsEnabled = True

        'Also, if we're ordered by default, or alph name, we're going to try to fix it to the right value here...
        If (OrderBy = "Votes" Or OrderBy = "Name") AndAlso StartingIndex + 10 > Leaderboard.Count Then
            ' For Votes and Name this check compares with Count rather than Count - 1, and the
            ' renderer then applies its own test. Example with 20 entries moving to StartingIndex
            ' 10: here 20 > 20 is false, but the renderer's 20 > 19 disables Next.
            HyperlinkFullLeaderboardNext.IsEnabled = False
        End If

        'Update the leaderboard
        UpdateLeaderboard()

    End Sub

    ''' <summary>
    ''' Steps back ten entries; in Club order a result below 0 becomes a move to the previous club
    ''' inside UpdateLeaderboardOrderByClub.
    ''' </summary>
    Private Sub HyperlinkFullLeaderboardPrevious_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HyperlinkFullLeaderboardPrevious.Click

        'Decrement the starting index
        StartingIndex -= 10

        'May or may not need to do the following
        HyperlinkFullLeaderboardNext.IsEnabled = True
        ' Re-enabled for the same reason as in the Next handler: the renderer can only turn them
        ' off.
        HyperlinkFullLeaderboardPrevious.IsEnabled = True

        'Also, if we're ordered by default, or alph name, we're going to try to fix it to the right value here...
        If (OrderBy = "Votes" Or OrderBy = "Name") AndAlso StartingIndex - 10 < 0 Then
            ' On Votes or Name, reaching index 0 disables Previous before the redraw; the renderer
            ' repeats the same test.
            HyperlinkFullLeaderboardPrevious.IsEnabled = False
        End If

        'Update the leaderboard
        UpdateLeaderboard()

    End Sub

    ''' <summary>
    ''' Go to the next page
    ''' </summary>
    Public Sub NextPage()

        ' Acts only when the link is enabled, so callers get the same bounds and the same handler
        ' as a click on the link; on the last page this does nothing.
        If HyperlinkFullLeaderboardNext.IsEnabled = True Then
            HyperlinkFullLeaderboardNext.DoClick()
        End If

    End Sub

    ''' <summary>
    ''' Go to the previous page
    ''' </summary>
    Public Sub PreviousPage()

        ' Same pattern as NextPage: does nothing on the first page, otherwise runs
        ' HyperlinkFullLeaderboardPrevious_Click.
        If HyperlinkFullLeaderboardPrevious.IsEnabled = True Then
            HyperlinkFullLeaderboardPrevious.DoClick()
        End If

    End Sub

    ''' <summary>
    ''' Order by club
    ''' </summary>
    Public Sub OrderByClub()

        ' The constructor disables this link when no club could be parsed, and then this call does
        ' nothing.
        If HyperlinkOrderByClub.IsEnabled = True Then
            HyperlinkOrderByClub.DoClick()
        End If

    End Sub

    ''' <summary>
    ''' Order by votes
    ''' </summary>
    Public Sub OrderByVotes()

        ' Runs HyperlinkOrderByVotes_Click when the link is enabled; that handler ignores the call
        ' if Votes order is already active.
        If HyperlinkOrderByVotes.IsEnabled = True Then
            HyperlinkOrderByVotes.DoClick()
        End If

    End Sub

    ''' <summary>
    ''' Order by name
    ''' </summary>
    Public Sub OrderByName()

        ' Same as OrderByVotes for the Name link; its handler ignores repeat requests.
        If HyperlinkOrderByName.IsEnabled = True Then
            HyperlinkOrderByName.DoClick()
        End If

    End Sub

    ''' <summary>
    ''' Order by club click
    ''' </summary>
    Private Sub HyperlinkOrderByClub_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HyperlinkOrderByClub.Click

        ' A second click while already in Club order is ignored, so it does not jump back to the
        ' first club.
        If Not OrderBy = "Club" Then
            'May or may not need to do the following
            HyperlinkFullLeaderboardNext.IsEnabled = True
            HyperlinkFullLeaderboardPrevious.IsEnabled = True
            TextBlockFullLeaderboardTeamDesc.Visibility = Windows.Visibility.Visible

            ' Club view always starts at the first page of the alphabetically first club; both
            ' indexes must be reset before UpdateLeaderboard reads them. Leaderboard is not
            ' touched, as club pages come from ClubLeaderboards.
            StartingIndex = 0
            CurrentClubIndex = 0

            OrderBy = "Club"

            'Update the leaderboard
            UpdateLeaderboard()
        End If

    End Sub

    ''' <summary>
    ''' Sorts by total and shows the first page. It is ignored while Votes order is active, which
    ''' includes the state right after construction, so the input order is kept until another order
    ''' has been chosen.
    ''' </summary>
    Private Sub HyperlinkOrderByVotes_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HyperlinkOrderByVotes.Click

        If Not OrderBy = "Votes" Then
            'May or may not need to do the following
            HyperlinkFullLeaderboardNext.IsEnabled = True
            HyperlinkFullLeaderboardPrevious.IsEnabled = True
            TextBlockFullLeaderboardTeamDesc.Visibility = Windows.Visibility.Collapsed

            ' The new ordering starts from page one because positions from the previous ordering
            ' do not map onto it; CurrentClubIndex is left alone because the Club handler resets
            ' it on entry.
            StartingIndex = 0

            OrderBy = "Votes"

            'Update the leaderboard
            Leaderboard = Leaderboard.OrderByDescending(Function(x) x.Value).ToDictionary(Function(x) x.Key, Function(y) y.Value)
            ' Leaderboard was replaced above by a new dictionary sorted by descending total, no
            ' longer the caller's dictionary; the display relies on it enumerating in the order
            ' entries were added. OrderByDescending is a stable sort, so ties keep their previous
            ' order: after a Name sort, entries with equal totals appear alphabetically.
            UpdateLeaderboard()
        End If

    End Sub

    ''' <summary>
    ''' Sorts entries alphabetically by their full key and shows the first page; a repeat while
    ''' already in Name order is ignored.
    ''' </summary>
    Private Sub HyperlinkOrderByName_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HyperlinkOrderByName.Click

        If Not OrderBy = "Name" Then
            'May or may not need to do the following
            HyperlinkFullLeaderboardNext.IsEnabled = True
            HyperlinkFullLeaderboardPrevious.IsEnabled = True
            TextBlockFullLeaderboardTeamDesc.Visibility = Windows.Visibility.Collapsed

            ' Same reset as the Votes handler: page one of the newly sorted list.
            StartingIndex = 0

            OrderBy = "Name"

            'Update the leaderboard
            Leaderboard = Leaderboard.OrderBy(Function(x) x.Key).ToDictionary(Function(x) x.Key, Function(y) y.Value)
            ' OrderBy compared whole keys with the default string comparer, so "Name (Club)" keys
            ' sort by their leading name text, with the club text counting only as later
            ' characters of the string. The result is drawn by UpdateLeaderboardOrderByVotes
            ' through the Name branch.
            UpdateLeaderboard()
        End If

    End Sub

End Class
