' Lets the user pick a season, region, league and club from a fixtures table in a SQL Server
' database. The user then ticks one or more divisions, previews a division's rounds, and saves
' each ticked division as a CSV vote file. Each combo box choice stores its value in a Current
' field and starts a BackgroundWorker whose DoWork runs a parameterised query through
' ConnectDatabase into a result list; its completion handler then rebuilds the next control on the
' UI thread. Choices must be made in order, because each query filters on every value chosen above
' it. The form is disabled while any worker runs, and GetFixture feeds both the preview and the
' export.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Public Class DownloadFixture
    ''' <summary>
    ''' Used here only for LogEvent, IsValidFileName and Preferences.ProjectFolderVotes.
    ''' </summary>
    Dim Controller As New Controller

    Public Votes As New VoteClass

    ''' <summary>
    ''' The workers read these selections as query arguments, so each must be set before its worker
    ''' starts; an empty string means nothing is chosen at that level.
    ''' </summary>
    Dim CurrentSeason As String = ""
    Dim CurrentRegion As String = ""
    Dim CurrentLeague As String = ""
    ''' <summary>
    ''' Holds "All" instead of a team name when the league-wide first item of the club list is
    ''' chosen.
    ''' </summary>
    Dim CurrentClub As String = ""
    Dim CurrentFixtureDivision As String = ""

    ''' <summary>
    ''' Names of ticked division checkboxes, in the order they were ticked; ButtonSubmit_Click
    ''' exports one file per entry.
    ''' </summary>
    Dim SelectedDivisionList As New List(Of String)

    ''' <summary>
    ''' There is one worker per level so each query runs off the UI thread. A BackgroundWorker
    ''' cannot be started again while busy, which is why ShowAsLoading disables every control that
    ''' starts one.
    ''' </summary>
    Private WithEvents bgwSeason As New BackgroundWorker
    Private WithEvents bgwRegion As New BackgroundWorker
    Private WithEvents bgwLeague As New BackgroundWorker
    Private WithEvents bgwClub As New BackgroundWorker
    Private WithEvents bgwDivision As New BackgroundWorker
    Private WithEvents bgwPreviewFixture As New BackgroundWorker

    ''' <summary>
    ''' Each list holds one dictionary per returned row, keyed by column name. DoWork replaces the
    ''' list, and the matching completion handler reads it on the UI thread.
    ''' </summary>
    Dim CurrentDBResultSeason As New List(Of Dictionary(Of String, String))
    Dim CurrentDBResultRegion As New List(Of Dictionary(Of String, String))
    Dim CurrentDBResultLeague As New List(Of Dictionary(Of String, String))
    Dim CurrentDBResultClub As New List(Of Dictionary(Of String, String))
    Dim CurrentDBResultDivision As New List(Of Dictionary(Of String, String))
    Dim CurrentDBResultFixture As New List(Of Dictionary(Of String, String))

    Dim QueryGetSeasons As String = "SELECT Season FROM FullFixture GROUP BY Season"
    Dim QueryGetRegionsBySeason As String = "SELECT RegionName FROM FullFixture WHERE Season = @input1 GROUP BY RegionName"
    Dim QueryGetRegions As String = "SELECT RegionName FROM FullFixture GROUP BY RegionName"
    Dim QueryGetLeaguesByRegionSeason As String = "SELECT LeagueName FROM FullFixture WHERE Season = @input1 AND RegionName = @input2 GROUP BY LeagueName ORDER BY LeagueName"
    ''' <summary>
    ''' UNION merges home and away teams and drops duplicates, so each club appears once; the alias
    ''' TeamName is the key UpdateClubList reads.
    ''' </summary>
    Dim QueryGetClubsByLeague As String = "SELECT HomeTeam AS 'TeamName' FROM FullFixture WHERE Season = @input1 AND RegionName = @input2 AND LeagueName = @input3 UNION SELECT AwayTeam AS 'TeamName' FROM FullFixture WHERE Season = @input1 AND RegionName = @input2 AND LeagueName = @input3"
    Dim QueryGetDivisionsByClub As String = "SELECT DivisionName FROM FullFixture WHERE Season = @input1 AND RegionName = @input2 AND LeagueName = @input3 AND (HomeTeam = @input4 OR AwayTeam = @input4) GROUP BY DivisionName"
    Dim QueryGetDivisionsByLeague As String = "SELECT DivisionName FROM FullFixture WHERE Season = @input1 AND RegionName = @input2 AND LeagueName = @input3 GROUP BY DivisionName"
    ''' <summary>
    ''' ORDER BY Round gives the row order that GetFixture relies on when it inserts bye rows by
    ''' index.
    ''' </summary>
    Dim QueryGetFixtureByClub As String = "SELECT Round, HomeTeam, AwayTeam FROM FullFixture WHERE Season = @input1 AND RegionName = @input2 AND LeagueName = @input3 AND (HomeTeam = @input4 OR AwayTeam = @input4) AND DivisionName = @input5 ORDER BY Round"
    Dim QueryGetFixtureByLeague As String = "SELECT Round, HomeTeam, AwayTeam FROM FullFixture WHERE Season = @input1 AND RegionName = @input2 AND LeagueName = @input3 AND DivisionName = @input4 ORDER BY Round"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ImageLoading.Visibility = Windows.Visibility.Hidden

        ' Only the season prompt shows at start; each later prompt appears once the level above
        ' has a selection.
        TextBlockRegion.Visibility = Windows.Visibility.Hidden
        TextBlockLeague.Visibility = Windows.Visibility.Hidden
        TextBlockClub.Visibility = Windows.Visibility.Hidden
        TextBlockDivision.Visibility = Windows.Visibility.Hidden

        ' ShowAsLoading can follow RunWorkerAsync because RunWorkerCompleted is raised on the UI
        ' thread, which is still busy in this constructor, so the completion handler cannot run
        ' before it.
        bgwSeason.RunWorkerAsync()
        ShowAsLoading()
    End Sub

    Private Sub bgwSeason_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwSeason.DoWork
        CurrentDBResultSeason.Clear()
        ' On a database error ConnectDatabase returns an empty list, so the season box ends up
        ' empty rather than failing.
        CurrentDBResultSeason = ConnectDatabase(QueryGetSeasons) 'Retrieve seasons
    End Sub

    Private Sub bgwSeason_Finished(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwSeason.RunWorkerCompleted
        UpdateSeasonList()
        StopShowAsLoading()
    End Sub

    Private Sub bgwRegion_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwRegion.DoWork
        CurrentDBResultRegion.Clear()
        ' Waits one second on the worker thread before querying, so the loading image stays
        ' visible at least that long.
        System.Threading.Thread.Sleep(1000)
        CurrentDBResultRegion = ConnectDatabase(QueryGetRegionsBySeason, CurrentSeason) 'Set all regions for selected season as default list
    End Sub

    Private Sub bgwRegion_Finished(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwRegion.RunWorkerCompleted
        UpdateRegionList()
        StopShowAsLoading()
    End Sub

    Private Sub bgwLeague_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwLeague.DoWork
        CurrentDBResultLeague.Clear()
        CurrentDBResultLeague = ConnectDatabase(QueryGetLeaguesByRegionSeason, CurrentSeason, CurrentRegion)
    End Sub

    Private Sub bgwLeague_Finished(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwLeague.RunWorkerCompleted
        UpdateLeagueList()
        StopShowAsLoading()
    End Sub

    Private Sub bgwClub_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwClub.DoWork
        CurrentDBResultClub.Clear()
        CurrentDBResultClub = ConnectDatabase(QueryGetClubsByLeague, CurrentSeason, CurrentRegion, CurrentLeague)
    End Sub

    Private Sub bgwClub_Finished(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwClub.RunWorkerCompleted
        UpdateClubList()
        StopShowAsLoading()
    End Sub

    Private Sub bgwDivision_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwDivision.DoWork
        CurrentDBResultDivision.Clear()

        ' "All" picks the league-wide query with three arguments; otherwise the club is passed as
        ' @input4 to match both home and away teams.
        If CurrentClub = "All" Then 'All clubs selected
            CurrentDBResultDivision = ConnectDatabase(QueryGetDivisionsByLeague, CurrentSeason, CurrentRegion, CurrentLeague)
        Else
            CurrentDBResultDivision = ConnectDatabase(QueryGetDivisionsByClub, CurrentSeason, CurrentRegion, CurrentLeague, CurrentClub)
        End If
    End Sub

    Private Sub bgwDivision_Finished(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwDivision.RunWorkerCompleted
        UpdateDivisionList()
        StopShowAsLoading()
    End Sub

    Private Sub bgwPreviewFixture_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwPreviewFixture.DoWork
        CurrentDBResultFixture.Clear()
        ' The controls are disabled while this runs, so the Current fields GetFixture reads cannot
        ' change mid-query.
        CurrentDBResultFixture = GetFixture(CurrentFixtureDivision)
    End Sub

    Private Sub bgwPreviewFixture_Finished(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwPreviewFixture.RunWorkerCompleted
        PreviewFixture()
        StopShowAsLoading()
    End Sub

    Private Sub UpdateSeasonList()
        ComboBoxSeason.Items.Clear()

        For Each dic As Dictionary(Of String, String) In CurrentDBResultSeason
            Dim ComboBoxItem As New ComboBoxItem
            ' The key must match the selected column name, here Season.
            ComboBoxItem.Content = dic("Season")
            ComboBoxSeason.Items.Add(ComboBoxItem)
        Next
    End Sub

    Private Sub UpdateRegionList()
        ComboBoxRegion.Items.Clear()

        For Each dic As Dictionary(Of String, String) In CurrentDBResultRegion
            Dim ComboBoxItem As New ComboBoxItem
            ComboBoxItem.Content = dic("RegionName")
            ComboBoxRegion.Items.Add(ComboBoxItem)
        Next
    End Sub
    Private Sub UpdateLeagueList()
        ComboBoxLeague.Items.Clear()

        For Each dic As Dictionary(Of String, String) In CurrentDBResultLeague
            Dim ComboBoxItem As New ComboBoxItem
            ComboBoxItem.Content = dic("LeagueName")
            ComboBoxLeague.Items.Add(ComboBoxItem)
        Next
    End Sub

    Private Sub UpdateClubList()
        ComboBoxClub.Items.Clear()

        ' Always the first item. ComboBoxClub_SelectionChanged compares against this exact text to
        ' switch to league-wide queries, so the two strings must stay identical.
        Dim ComboBoxItemAllClubs As New ComboBoxItem
        ComboBoxItemAllClubs.Content = "All Clubs (League Fixture)"
        ComboBoxClub.Items.Add(ComboBoxItemAllClubs)

        For Each dic As Dictionary(Of String, String) In CurrentDBResultClub
            Dim ComboBoxItem As New ComboBoxItem
            ComboBoxItem.Content = dic("TeamName")
            ComboBoxClub.Items.Add(ComboBoxItem)
        Next
    End Sub

    Private Sub UpdateDivisionList()
        ' Clearing the ticked list and preview here keeps divisions ticked for an earlier club
        ' from being exported with the new one.
        StackPanelDivisions.Children.Clear()
        SelectedDivisionList.Clear()
        TextBoxFixturePreview.Clear()
        TextBlockFixturePreviewDivisionName.Text = ""
        CurrentFixtureDivision = ""

        For Each dic As Dictionary(Of String, String) In CurrentDBResultDivision
            Dim CheckBox As New CheckBox
            Dim TextBlock As New TextBlock
            ' SelectDivision and DeselectDivision read this text back through sender.Content.Text,
            ' so it must stay the plain division name.
            TextBlock.Text = dic("DivisionName")
            TextBlock.ToolTip = dic("DivisionName")
            TextBlock.TextTrimming = TextTrimming.CharacterEllipsis

            CheckBox.VerticalContentAlignment = VerticalAlignment.Center
            CheckBox.Content = TextBlock
            StackPanelDivisions.Children.Add(CheckBox)

            ' Handlers are attached only to the new checkboxes; the old ones were removed by
            ' Children.Clear above.
            AddHandler CheckBox.Checked, AddressOf SelectDivision
            AddHandler CheckBox.Unchecked, AddressOf DeselectDivision

        Next
    End Sub

    Private Sub SelectDivision(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' sender.Content.Text is late-bound and works because every checkbox built in
        ' UpdateDivisionList has a TextBlock as content. Each tick previews the division just
        ' ticked, replacing any earlier preview.
        SelectedDivisionList.Add(sender.Content.Text)
        CurrentFixtureDivision = sender.Content.Text
        bgwPreviewFixture.RunWorkerAsync()

        ShowAsLoading()
    End Sub

    Private Sub DeselectDivision(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' List.Remove drops the first matching name only, and the preview is left as it was.
        SelectedDivisionList.Remove(sender.Content.Text)
    End Sub

    ''' <summary>
    ''' Returns the rows for one division under the current season, region, league and club. For a
    ''' single club it also inserts an empty row for each missing round number up to the highest
    ''' seen, which PreviewFixture and ButtonSubmit_Click render as a bye. League-wide results are
    ''' returned as queried.
    ''' </summary>
    Private Function GetFixture(Division As String) As List(Of Dictionary(Of String, String))
        Dim DBResultFixtureTemp As New List(Of Dictionary(Of String, String))

        If CurrentClub = "All" Then 'All clubs selected
            DBResultFixtureTemp = ConnectDatabase(QueryGetFixtureByLeague, CurrentSeason, CurrentRegion, CurrentLeague, Division)
        Else 'specific club selected
            DBResultFixtureTemp = ConnectDatabase(QueryGetFixtureByClub, CurrentSeason, CurrentRegion, CurrentLeague, CurrentClub, Division)

            'this code exists as some fixtures do not contain the correct number of rounds (some include "Totals")
            'eg. for a 10 round fixture, some will have up to 15 rows containing not only the regular 10 rounds, but also an additional 5 with null HomeTeam and AwayTeam fields
            'as this work is sometimes more important than the SQL code it has been put into VB.

            Dim HighestRoundNumber As Integer
            Dim ListOfRoundsPresent As New List(Of Integer)

            ' Collects each distinct numeric round and the highest of them. HighestRoundNumber
            ' starts at 0, so with no numeric rounds the fill loop below does nothing.
            For Each dic As Dictionary(Of String, String) In DBResultFixtureTemp
                ' ListOfRoundsPresent holds Integers, so each Round string is converted to a
                ' number when it is checked and added. Rows with a non-numeric Round are left out.
                If IsNumeric(dic("Round")) AndAlso Not ListOfRoundsPresent.Contains(dic("Round")) Then
                    ListOfRoundsPresent.Add(dic("Round"))
                    If dic("Round") > HighestRoundNumber Then
                        HighestRoundNumber = dic("Round")
                    End If
                End If
            Next

            ' Example: rows for rounds 1, 2, 4 and 5 give a highest of 5. At i = 3 the round is
            ' missing, so an empty row goes in at index 2, giving the order 1, 2, 3, 4, 5.
            ' Inserting at i - 1 keeps the order only while the rows before it are rounds 1 to i -
            ' 1, as ORDER BY Round provides.
            For i = 1 To HighestRoundNumber
                If Not ListOfRoundsPresent.Contains(i.ToString) Then
                    Dim dic As New Dictionary(Of String, String)
                    dic.Add("Round", i.ToString)
                    dic.Add("HomeTeam", "")
                    dic.Add("AwayTeam", "")
                    ListOfRoundsPresent.Add(i.ToString)
                    DBResultFixtureTemp.Insert(i - 1, dic)
                End If
            Next

        End If
        Return DBResultFixtureTemp
    End Function

    ''' <summary>
    ''' Writes one line per row, such as "Round 3: Bye" when both team names are blank, or "Round 4:
    ''' Home v Away". The heading comes from CurrentFixtureDivision, set by SelectDivision.
    ''' </summary>
    Private Sub PreviewFixture()
        TextBoxFixturePreview.Clear()
        TextBlockFixturePreviewDivisionName.Text = ""
        Dim FixtureAsString As String = ""

        For Each dic As Dictionary(Of String, String) In CurrentDBResultFixture
            If String.IsNullOrWhiteSpace(dic("HomeTeam")) And String.IsNullOrWhiteSpace(dic("AwayTeam")) Then
                FixtureAsString &= "Round " & dic("Round") & ": Bye" & Environment.NewLine
            Else
                FixtureAsString &= "Round " & dic("Round") & ": " & _
                    dic("HomeTeam") & " v " & dic("AwayTeam") & Environment.NewLine
            End If
        Next
        TextBlockFixturePreviewDivisionName.Text = CurrentFixtureDivision
        TextBoxFixturePreview.Text = FixtureAsString
    End Sub

    Private Function ConnectDatabase(Query As String, Optional Input1 As String = "", Optional Input2 As String = "", Optional Input3 As String = "", Optional Input4 As String = "", Optional Input5 As String = "") As List(Of Dictionary(Of String, String))
        Dim DBResult As New List(Of Dictionary(Of String, String))

        Dim ConnectionString As String = "Server=tcp:fixtures-db.example,1433;Initial Catalog=PelveTec;Persist Security Info=False;User ID=<DB_USER>;Password=<DB_PASSWORD>;MultipleActiveResultSets=False;Encrypt=True;TrustServerCertificate=False;Connection Timeout=10;"
        Dim cnxn As New SqlConnection(ConnectionString)
        Try
            cnxn.Open()
            Dim cmd As New SqlCommand(Query, cnxn)

            ' An empty argument adds no parameter, so a query that names that parameter fails on
            ' execution and takes the Catch path.
            If Input1 <> "" Then
                cmd.Parameters.Add(New SqlParameter("@input1", Input1))
            End If

            If Input2 <> "" Then
                cmd.Parameters.Add(New SqlParameter("@input2", Input2))
            End If

            If Input3 <> "" Then
                cmd.Parameters.Add(New SqlParameter("@input3", Input3))
            End If

            If Input4 <> "" Then
                cmd.Parameters.Add(New SqlParameter("@input4", Input4))
            End If

            If Input5 <> "" Then
                cmd.Parameters.Add(New SqlParameter("@input5", Input5))
            End If

            Dim reader As SqlDataReader = cmd.ExecuteReader()

            While reader.Read()
                Dim dic As New Dictionary(Of String, String)

                For i As Integer = 0 To reader.FieldCount - 1
                    If Not IsDBNull(reader(i)) Then
                        ' Each value is converted to a string on Add, so callers compare and
                        ' display text; a round number arrives as, for example, "3".
                        dic.Add(reader.GetName(i), reader(i))
                    Else
                        dic.Add(reader.GetName(i), "")
                    End If
                Next
                DBResult.Add(dic)
            End While

            cnxn.Close()
            cnxn.Dispose()
            cmd.Dispose()

            Return DBResult

        Catch ex As Exception
            cnxn.Close()
            cnxn.Dispose()
            Controller.LogEvent("DownloadFixture - ConnectDatabase", ex.Message)
            MessageBox.Show("Error finding fixtures." & Environment.NewLine & _
                            "Ensure you are conected to the internet and try again", "Error")

            Return New List(Of Dictionary(Of String, String))
        End Try
    End Function

    Private Sub ComboBoxSeason_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxSeason.SelectionChanged
        If ComboBoxSeason.SelectedIndex > -1 Then
            ' SelectedValue is the ComboBoxItem itself because items are added as ComboBoxItem
            ' objects with no SelectedValuePath; its Content holds the season text.
            CurrentSeason = TryCast(ComboBoxSeason.SelectedValue, ComboBoxItem).Content
            TextBlockRegion.Visibility = Windows.Visibility.Visible
            bgwRegion.RunWorkerAsync()
            ShowAsLoading()
        Else
            TextBlockRegion.Visibility = Windows.Visibility.Hidden
            ComboBoxRegion.Items.Clear()
            CurrentSeason = ""
        End If
        ' The league prompt is hidden either way and reappears only once a region is chosen.
        TextBlockLeague.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub ComboBoxRegion_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxRegion.SelectionChanged
        If ComboBoxRegion.SelectedIndex > -1 Then
            CurrentRegion = TryCast(ComboBoxRegion.SelectedValue, ComboBoxItem).Content
            TextBlockLeague.Visibility = Windows.Visibility.Visible
            bgwLeague.RunWorkerAsync()
            ShowAsLoading()
        Else
            TextBlockLeague.Visibility = Windows.Visibility.Hidden
            ComboBoxLeague.Items.Clear()
            CurrentRegion = ""
        End If
        ' The club prompt is hidden either way and reappears only once a league is chosen.
        TextBlockClub.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub ComboBoxLeague_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxLeague.SelectionChanged
        If ComboBoxLeague.SelectedIndex > -1 Then
            CurrentLeague = TryCast(ComboBoxLeague.SelectedValue, ComboBoxItem).Content
            TextBlockClub.Visibility = Windows.Visibility.Visible
            bgwClub.RunWorkerAsync()
            ShowAsLoading()
        Else
            TextBlockClub.Visibility = Windows.Visibility.Hidden
            ComboBoxClub.Items.Clear()
            CurrentLeague = ""
        End If
        ' The division prompt is hidden either way and reappears only once a club is chosen.
        TextBlockDivision.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub ComboBoxClub_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxClub.SelectionChanged
        If ComboBoxClub.SelectedIndex > -1 Then
            CurrentClub = TryCast(ComboBoxClub.SelectedValue, ComboBoxItem).Content
            ' Maps the first item's text to the "All" marker that bgwDivision_DoWork and
            ' GetFixture test.
            If CurrentClub = "All Clubs (League Fixture)" Then
                CurrentClub = "All"
            End If
            TextBlockDivision.Visibility = Windows.Visibility.Visible
            bgwDivision.RunWorkerAsync()
            ShowAsLoading()
        Else
            ' Also reached when ButtonSubmit_Click sets SelectedIndex to -1, which resets the
            ' divisions, the ticked list and the preview.
            TextBlockDivision.Visibility = Windows.Visibility.Hidden
            StackPanelDivisions.Children.Clear()
            SelectedDivisionList.Clear()
            TextBoxFixturePreview.Clear()
            TextBlockFixturePreviewDivisionName.Text = ""
            CurrentClub = ""
        End If
    End Sub

    ''' <summary>
    ''' Writes one CSV per ticked division into ProjectFolderVotes, named after the division. Each
    ''' fixture is fetched again through GetFixture on the UI thread rather than taken from the
    ''' preview, giving lines such as "3,Bye" or "4,Home v Away".
    ''' </summary>
    Private Sub ButtonSubmit_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonSubmit.Click
        Try
            If SelectedDivisionList.Count > 0 Then

                For Each Division As String In SelectedDivisionList 'for each division
                    Dim CSVContent As String = "" 'reset CSV string for new division
                    For Each dic As Dictionary(Of String, String) In GetFixture(Division) 'generate csv for division
                        If String.IsNullOrWhiteSpace(dic("HomeTeam")) And String.IsNullOrWhiteSpace(dic("AwayTeam")) Then
                            CSVContent &= dic("Round") & ",Bye" & Environment.NewLine
                        Else
                            CSVContent &= dic("Round") & "," & dic("HomeTeam") & " v " & dic("AwayTeam") & Environment.NewLine
                        End If
                    Next

                    'if fixture contains details --- create or open files.
                    If Not String.IsNullOrWhiteSpace(CSVContent) Then
                        ' The division name is used as the file name, and a name that is not a
                        ' valid file name is skipped. ProjectFolderVotes is joined to it directly,
                        ' so it must end with a path separator.
                        Dim CanWrite As Boolean = Controller.IsValidFileName(Division)
                        ' An existing file is written only if the user answers Yes; otherwise that
                        ' division is skipped and the loop moves on.
                        If CanWrite AndAlso IO.File.Exists(Controller.Preferences.ProjectFolderVotes & Division & ".csv") Then
                            'vote file already exists - ask whether to overwrite it or skip it
                            CanWrite = False
                            If (MessageBox.Show("A vote file with the name '" & Division & "' already exists." & Environment.NewLine _
                                                    & "Would you like to overwrite this file?", "Overwrite?", MessageBoxButton.YesNo) = MessageBoxResult.Yes) Then
                                CanWrite = True
                            End If
                        End If

                        If CanWrite Then
                            IO.File.WriteAllText(Controller.Preferences.ProjectFolderVotes & Division & ".csv", CSVContent)
                        End If

                    Else
                        ' An empty fixture for one division is logged and reported but does not
                        ' stop the remaining divisions.
                        Controller.LogEvent("DownloadFixture - ButtonSubmit_Click", "Selected fixture is empty")
                        MessageBox.Show("Fixture for '" & Division & "' could not be found.", "Message")
                    End If

                Next
                ' Shown after the loop whether or not each division was written.
                MessageBox.Show("Vote Files successfully downloaded. You can now close this window.", "Complete")
                ' Clearing the club selection runs the reset branch of
                ' ComboBoxClub_SelectionChanged, emptying the division list ready for another
                ' download.
                ComboBoxClub.SelectedIndex = -1
            Else
                MessageBox.Show("No fixtures were selected.", "Warning")
            End If

        Catch ex As Exception
            Controller.LogEvent("DownloadFixture - ButtonSubmit_Click", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Disables every control that can start a worker, so no worker is started while one is busy;
    ''' each completion handler undoes this through StopShowAsLoading.
    ''' </summary>
    Private Sub ShowAsLoading()
        ImageLoading.Visibility = Windows.Visibility.Visible
        ComboBoxSeason.IsEnabled = False
        ComboBoxRegion.IsEnabled = False
        ComboBoxLeague.IsEnabled = False
        ComboBoxClub.IsEnabled = False
        GroupBoxDivisions.IsEnabled = False
        ButtonSubmit.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Called from every completion handler, including after a failed query, since ConnectDatabase
    ''' catches its own errors and still returns a list.
    ''' </summary>
    Private Sub StopShowAsLoading()
        ImageLoading.Visibility = Windows.Visibility.Hidden
        ComboBoxSeason.IsEnabled = True
        ComboBoxRegion.IsEnabled = True
        ComboBoxLeague.IsEnabled = True
        ComboBoxClub.IsEnabled = True
        GroupBoxDivisions.IsEnabled = True
        ButtonSubmit.IsEnabled = True
    End Sub

End Class
