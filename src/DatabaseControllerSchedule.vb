''' <summary>
''' Stores all schedule data.
''' </summary>
Public Class DatabaseControllerSchedule
    ''' <summary>
    ''' Every path, log entry, vote-file list, demo-mode check and custom-slide lookup in this class
    ''' goes through this instance, which the class creates for itself.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' ValidateScheduleItem passes each vote file's text to this object, and only a True result
    ''' lets a VoteFile item through; the field is public, so callers reach the same instance that
    ''' did the checking.
    ''' </summary>
    Public Votes As New VoteClass
    ''' <summary>
    ''' Guards against re-entry. Every query helper calls ValidateAndSetupDB first, and validation
    ''' itself runs queries (GetDBVersion, the migration, UpdateDBVersion). While this is True those
    ''' nested calls skip validation instead of recursing without end; it must be set back to False
    ''' afterwards so later queries validate again.
    ''' </summary>
    Private SkipValidation As Boolean = False


    'Queries
    'TABLES
    'Create
    Private QueryCreateTableScheduleItems As String = "CREATE TABLE ScheduleItems (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, PresentationType VARCHAR(50) NOT NULL, PresentationTitle VARCHAR(100), VoteFileName VARCHAR(100), CustomSlideGroupID INTEGER, ImageGroupBackground VARCHAR(100), ImageGroupSponsor VARCHAR(100), ImageGroupPlayer VARCHAR(100), StartRound INTEGER, ScheduleID INTEGER, OrderNumber INTEGER(5) NOT NULL DEFAULT(-1));"
    ''' <summary>
    ''' Name is UNIQUE, so AddSchedule with a name that already exists fails the constraint;
    ''' DBQueryInsert catches that, shows the error and returns -1.
    ''' </summary>
    Private QueryCreateTableSchedules As String = "CREATE TABLE Schedules (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, Name VARCHAR(50) UNIQUE);"
    ''' <summary>
    ''' Versions are added as new rows rather than overwritten, and QuerySelectDBVersion reads the
    ''' row with the highest ID, so the most recent insert is the current version.
    ''' </summary>
    Private QueryCreateTableDBSettings As String = "CREATE TABLE DBSettings (ID	INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, DBVersion VARCHAR NOT NULL, Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);"

    'Alter
    Private QueryAlterTable11p1 As String = "DROP table DBSettings;"
    ''' <summary>
    ''' The migration to 1.1 drops DBSettings and recreates it with the same shape, so any earlier
    ''' version rows are discarded.
    ''' </summary>
    Private QueryAlterTable11p2 As String = "CREATE TABLE DBSettings (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, DBVersion VARCHAR NOT NULL, Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);"
    Private QueryAlterTable11p3 As String = "INSERT INTO DBSettings (DBVersion) VALUES ('1.0.0.0');"
    ''' <summary>
    ''' The three statements are joined into one command text and run by a single ExecuteNonQuery
    ''' call, which System.Data.SQLite executes statement by statement.
    ''' </summary>
    Private QueryAlterTable11 As String = QueryAlterTable11p1 & QueryAlterTable11p2 & QueryAlterTable11p3

    'SELECT
    Private QuerySelectAllSchedules As String = "SELECT Name FROM Schedules;"
    ''' <summary>
    ''' The schedule is found by name through a subquery; an unknown name matches no ScheduleID, so
    ''' the result is an empty list. ORDER BY OrderNumber gives the display order the getters keep.
    ''' </summary>
    Private QuerySelectScheduleItemsByScheduleName As String = "SELECT ScheduleItems.ID, ScheduleItems.PresentationType, ScheduleItems.PresentationTitle, ScheduleItems.VoteFileName, ScheduleItems.CustomSlideGroupID, ScheduleItems.ImageGroupBackground, ScheduleItems.ImageGroupSponsor, ScheduleItems.ImageGroupPlayer, ScheduleItems.StartRound, ScheduleItems.OrderNumber FROM ScheduleItems, Schedules WHERE ScheduleItems.ScheduleID = Schedules.ID AND ScheduleItems.ScheduleID = (SELECT ID FROM Schedules WHERE Name = @input1) ORDER BY ScheduleItems.OrderNumber;"
    ''' <summary>
    ''' Same columns and ordering as the by-name query, but keyed directly on the schedule's ID.
    ''' </summary>
    Private QuerySelectScheduleItemsByScheduleID As String = "SELECT ScheduleItems.ID, ScheduleItems.PresentationType, ScheduleItems.PresentationTitle, ScheduleItems.VoteFileName, ScheduleItems.CustomSlideGroupID, ScheduleItems.ImageGroupBackground, ScheduleItems.ImageGroupSponsor, ScheduleItems.ImageGroupPlayer, ScheduleItems.StartRound, ScheduleItems.OrderNumber FROM ScheduleItems, Schedules WHERE ScheduleItems.ScheduleID = Schedules.ID AND ScheduleItems.ScheduleID = @input1 ORDER BY ScheduleItems.OrderNumber;"
    ''' <summary>
    ''' No join with Schedules, so an item is returned by its own ID whatever its ScheduleID holds.
    ''' </summary>
    Private QuerySelectScheduleItemByScheduleItemID As String = "SELECT ScheduleItems.ID, ScheduleItems.PresentationType, ScheduleItems.PresentationTitle, ScheduleItems.VoteFileName, ScheduleItems.CustomSlideGroupID, ScheduleItems.ImageGroupBackground, ScheduleItems.ImageGroupSponsor, ScheduleItems.ImageGroupPlayer, ScheduleItems.StartRound, ScheduleItems.OrderNumber FROM ScheduleItems WHERE ScheduleItems.ID = @input1;"
    Private QuerySelectDBVersion As String = "SELECT DBVersion FROM DBSettings ORDER BY ID DESC LIMIT 1;"
    ''' <summary>
    ''' MAX over no rows still yields one row whose value is NULL. The result column is literally
    ''' named "MAX(OrderNumber)", and GetLastOrderNumberScheduleItem reads it by that key.
    ''' </summary>
    Private QuerySelectLastOrderNumberScheduleItem As String = "SELECT MAX(OrderNumber) FROM ScheduleItems WHERE ScheduleID = (SELECT ID FROM Schedules WHERE Name = @input1)"

    'INSERT
    Private QueryInsertSchedule As String = "INSERT INTO Schedules (Name) VALUES (@input1);"
    ''' <summary>
    ''' The ten parameters are positional: the list built in AddScheduleItem must add values in
    ''' exactly this order. ScheduleID is resolved from the schedule name by a subquery, so an
    ''' unknown name stores NULL.
    ''' </summary>
    Private QueryInsertScheduleItem As String = "INSERT INTO ScheduleItems (PresentationType, PresentationTitle, VoteFileName, CustomSlideGroupID, ImageGroupBackground, ImageGroupSponsor, ImageGroupPlayer, StartRound, ScheduleID, OrderNumber) VALUES (@input1, @input2, @input3, @input4, @input5, @input6, @input7, @input8, (SELECT ID FROM Schedules WHERE Name = @input9), @input10);"
    ''' <summary>
    ''' Inserts rather than updates, which keeps the version history that QuerySelectDBVersion
    ''' depends on.
    ''' </summary>
    Private QueryInsertDBVersion As String = "INSERT INTO DBSettings (DBVersion) VALUES (@input1);"

    'DELETE
    Private QueryDeleteSchedule As String = "DELETE FROM Schedules WHERE Name = @input1;"
    ''' <summary>
    ''' Removes one item by its row ID; other items keep their OrderNumber values, so gaps can
    ''' appear.
    ''' </summary>
    Private QueryDeleteScheduleItem As String = "DELETE FROM ScheduleItems WHERE ID = @input1;"
    ''' <summary>
    ''' Resolves the schedule by name, so this must run before DeleteSchedule. Once the Schedules
    ''' row is gone the subquery finds nothing and the items are left behind.
    ''' </summary>
    Private QueryDeleteScheduleItemsByScheduleName As String = "DELETE FROM ScheduleItems WHERE ScheduleID = (SELECT ID FROM Schedules WHERE Name = @input1) AND ScheduleID > 0;"

    'UPDATE
    Private QueryUpdateScheduleItem As String = "UPDATE ScheduleItems SET PresentationType = @input1, PresentationTitle = @input2, VoteFileName = @input3, CustomSlideGroupID = @input4, ImageGroupBackground = @input5, ImageGroupSponsor = @input6, ImageGroupPlayer = @input7, StartRound = @input8, ScheduleID = (SELECT ID FROM Schedules WHERE Name = @input9) WHERE ID = @input10;"
    ''' <summary>
    ''' Touches only OrderNumber, which QueryUpdateScheduleItem never sets. Reordering always goes
    ''' through this query.
    ''' </summary>
    Private QueryUpdateScheduleItemOrderNumber As String = "UPDATE ScheduleItems SET OrderNumber = @input1 WHERE ID = @input2;"
    ''' <summary>
    ''' Renames the vote file in every item that references the old name, across all schedules.
    ''' </summary>
    Private QueryUpdateVoteFileName As String = "UPDATE ScheduleItems SET VoteFileName = @input1 WHERE VoteFileName = @input2;"
    Private QueryUpdateDBVersion As String = "UPDATE DBSettings SET DBVersion = @input1;"

    ''' <summary>
    ''' Validation runs once on construction, so the database file and tables exist before the first
    ''' call. The query helpers still validate again on each use.
    ''' </summary>
    Public Sub New()
        'Validate DB
        ValidateAndSetupDB()
    End Sub

#Region "Database Validation"
    'DB Validation    
    Public Sub ValidateAndSetupDB()
        ' Errors are logged and shown in a message box but never rethrown, so callers continue
        ' even if setup failed.
        Try
            ' Nothing is done while the project folder is unset or missing. VB's And evaluates
            ' both sides, so Directory.Exists also runs on a blank value.
            If Not String.IsNullOrWhiteSpace(Controller.Preferences().ProjectFolder) And IO.Directory.Exists(Controller.Preferences().ProjectFolder) Then
                ' True only while validation or a version update is already in progress further up
                ' the call stack.
                If Not SkipValidation Then
                    ' The config folder value is joined to "Schedule.db" directly, so it has to
                    ' end with its own path separator.
                    If Not IO.File.Exists(Controller.Preferences().ProjectFolderConfig & "Schedule.db") Then
                        'Not found - Create
                        Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", "Creating Schedule.db")
                        CreateScheduleDB()
                    Else
                        ' SQLiteConnection.CreateFile leaves a zero-length file. A 0-byte file
                        ' therefore means table creation never finished, and it is treated as
                        ' missing.
                        If FileLen(Controller.Preferences().ProjectFolderConfig & "Schedule.db") = 0 Then
                            'Is 0 bytes - Re-Create
                            Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", "Schedule.db is 0 bytes. Re-creating.")
                            ' Must be deleted first, because CreateScheduleDB does nothing while
                            ' the file exists.
                            IO.File.Delete(Controller.Preferences().ProjectFolderConfig & "Schedule.db")
                            CreateScheduleDB()
                        End If
                    End If
                    ' Set before GetDBVersion. That call goes through DBQuerySelect, which calls
                    ' this method again, and the flag makes the nested call skip straight through.
                    SkipValidation = True
                    'Check version - Update
                    If GetDBVersion() = "1.0.0.0" Then
                        Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", "Updating Schedule.db to 1.1.0.0")
                        ' DBQueryNonReturn returns -1 only when it caught an exception, so a
                        ' result of 0 or more means the script ran.
                        Dim Result As Integer = DBQueryNonReturn(QueryAlterTable11, New List(Of String))
                        If Result >= 0 Then
                            ' UpdateDBVersion sets and clears SkipValidation itself, so the flag
                            ' is already False when it returns.
                            UpdateDBVersion()
                        End If
                    End If
                    ' Reset so the next ordinary query performs validation again.
                    SkipValidation = False
                End If
            End If
        Catch ex As Exception
            ' Covers file-system errors as well as any exception from the nested version check and
            ' migration.
            Controller.LogEvent("DatabaseControllerSchedule - ValidateAndSetupDB", ex.Message)
            Windows.MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
#End Region

#Region "Classes"
    ''' <summary>
    ''' With ValidateItems set, each row is passed through ValidateScheduleItem, and rows that come
    ''' back empty are dropped while the OrderNumber order is kept. Without it, the raw rows are
    ''' returned with NULL columns as "".
    ''' </summary>
    Public Function GetScheduleItemsByScheduleName(ScheduleName As String, ValidateItems As Boolean) As List(Of Dictionary(Of String, String))
        Dim ScheduleItemList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectScheduleItemsByScheduleName, ScheduleName)
        Dim ScheduleItems As New List(Of Dictionary(Of String, String))
        If ValidateItems Then
            ' This initial dictionary is replaced on every iteration; only the validator's result
            ' is ever added.
            Dim ValidatedScheduleItem As New Dictionary(Of String, String)
            For Each ScheduleItem In ScheduleItemList
                ValidatedScheduleItem = ValidateScheduleItem(ScheduleItem)
                ' An empty dictionary is the validator's signal for an item that failed or has an
                ' unrecognised type.
                If ValidatedScheduleItem.Count > 0 Then
                    ScheduleItems.Add(ValidatedScheduleItem)
                End If
            Next
        Else
            ' Unvalidated rows have no VoteFileData or CustomSlideGroupName keys; only the
            ' validator adds those.
            ScheduleItems = ScheduleItemList
        End If
        Return ScheduleItems
    End Function

    ''' <summary>
    ''' Same flow as GetScheduleItemsByScheduleName. The integer ID is converted to text because
    ''' DBQuerySelect takes String parameters.
    ''' </summary>
    Public Function GetScheduleItemsByScheduleID(ScheduleID As Integer, ValidateItems As Boolean) As List(Of Dictionary(Of String, String))
        Dim ScheduleItemList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectScheduleItemsByScheduleID, ScheduleID)
        Dim ScheduleItems As New List(Of Dictionary(Of String, String))
        If ValidateItems Then
            Dim ValidatedScheduleItem As New Dictionary(Of String, String)
            For Each ScheduleItem In ScheduleItemList
                ValidatedScheduleItem = ValidateScheduleItem(ScheduleItem)
                If ValidatedScheduleItem.Count > 0 Then
                    ScheduleItems.Add(ValidatedScheduleItem)
                End If
            Next
        Else
            ScheduleItems = ScheduleItemList
        End If
        Return ScheduleItems
    End Function

    ''' <summary>
    ''' Returns an empty dictionary when no row has the ID or when validation rejects the row.
    ''' Otherwise it returns the single matching row, validated or raw.
    ''' </summary>
    Public Function GetScheduleItemByScheduleItemID(ScheduleItemID As Integer, ValidateItem As Boolean) As Dictionary(Of String, String)
        Dim ScheduleItem As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectScheduleItemByScheduleItemID, ScheduleItemID)
        Dim ScheduleItemNew As New Dictionary(Of String, String)
        If ValidateItem Then
            Dim ValidatedScheduleItem As New Dictionary(Of String, String)
            If ScheduleItem.Count > 0 Then
                ValidatedScheduleItem = ValidateScheduleItem(ScheduleItem.Item(0))
                If ValidatedScheduleItem.Count > 0 Then
                    ScheduleItemNew = ValidatedScheduleItem
                End If
            Else
                ' Returning here gives the same empty dictionary the fall-through would produce.
                Return New Dictionary(Of String, String)
            End If
        ElseIf ScheduleItem.Count > 0 Then
            ScheduleItemNew = ScheduleItem.Item(0)
        End If
        Return ScheduleItemNew
    End Function

    ''' <summary>
    ''' There is no ORDER BY, so names come back in whatever order SQLite returns the rows.
    ''' </summary>
    Public Function GetScheduleNames() As List(Of String)
        Dim ResultList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectAllSchedules)
        Dim ScheduleNames As New List(Of String)
        For Each ResultRow In ResultList
            ScheduleNames.Add(ResultRow("Name"))
        Next
        Return ScheduleNames
    End Function

    ''' <summary>
    ''' Returns "" when DBSettings has no rows. A blank stored version becomes "0"; any other value
    ''' is returned unchanged.
    ''' </summary>
    Public Function GetDBVersion() As String
        Dim ResultList As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectDBVersion)
        Dim Version As String = ""
        If ResultList.Count > 0 Then
            If Not String.IsNullOrWhiteSpace(ResultList.Item(0).Item("DBVersion")) Then
                Version = ResultList.Item(0).Item("DBVersion")
            Else
                ' The Integer 0 is implicitly converted to the String "0".
                Version = 0
            End If
        End If
        Return Version
    End Function

    ''' <summary>
    ''' Builds a fresh, normalised dictionary rather than editing the input. Only "VoteFile" and
    ''' "CustomSlideGroup" items produce entries, and they add type-specific keys (VoteFileData or
    ''' CustomSlideGroupName). Any rejected, unrecognised or failing item returns an empty
    ''' dictionary, which callers treat as "skip".
    ''' </summary>
    Public Function ValidateScheduleItem(ScheduleItem As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Try 'Catch errors with this function.
            Dim ScheduleItemDict As New Dictionary(Of String, String)
            ' A row without a PresentationType key, or with any other type, falls through and
            ' yields an empty dictionary with no warning.
            If ScheduleItem.ContainsKey("PresentationType") Then
                If ScheduleItem.Item("PresentationType") = "VoteFile" Then
                    'Validate
                    'Vote File Name
                    If Not String.IsNullOrWhiteSpace(ScheduleItem("VoteFileName")) And Controller.VoteFileList().Contains(ScheduleItem("VoteFileName")) Then
                        'Get votes if not already.
                        Dim VoteFileData As String = ""
                        ' Demo mode reads sample text through the Controller instead of the votes
                        ' folder. Either way the text is handed to the same validator.
                        If Controller.IsDemoMode Then
                            'SAMPLE DATA
                            VoteFileData = Controller.GetSampleVoteFileText(ScheduleItem("VoteFileName"))
                        Else
                            'REAL DATA
                            VoteFileData = IO.File.ReadAllText(Controller.Preferences().ProjectFolderVotes & ScheduleItem("VoteFileName") & ".csv")
                        End If

                        ' Only a True result admits the item. The file's full text is copied into
                        ' the result under "VoteFileData".
                        If Votes.ValidateAndGetVotes(VoteFileData) Then
                            'Valid
                            'Vote File ID
                            ScheduleItemDict.Add("ID", ScheduleItem("ID"))
                            'Presentation Type
                            ScheduleItemDict.Add("PresentationType", "VoteFile")
                            'Presentation Title
                            ScheduleItemDict.Add("PresentationTitle", ScheduleItem("PresentationTitle"))
                            'Vote File Name
                            ScheduleItemDict.Add("VoteFileName", ScheduleItem("VoteFileName"))
                            'Vote File Data
                            ScheduleItemDict.Add("VoteFileData", VoteFileData)
                            'Custom Slide Group ID
                            ScheduleItemDict.Add("CustomSlideGroupID", -1)
                            'Background Slides
                            If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupBackground")) Then
                                ' A blank image group is replaced with "Default", for all three
                                ' image groups of both item types.
                                ScheduleItemDict.Add("ImageGroupBackground", ScheduleItem("ImageGroupBackground"))
                            Else
                                ScheduleItemDict.Add("ImageGroupBackground", "Default")
                            End If
                            'Sponsor Slides
                            If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupSponsor")) Then
                                ScheduleItemDict.Add("ImageGroupSponsor", ScheduleItem("ImageGroupSponsor"))
                            Else
                                ScheduleItemDict.Add("ImageGroupSponsor", "Default")
                            End If
                            'Player Slides
                            If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupPlayer")) Then
                                ScheduleItemDict.Add("ImageGroupPlayer", ScheduleItem("ImageGroupPlayer"))
                            Else
                                ScheduleItemDict.Add("ImageGroupPlayer", "Default")
                            End If
                            'StartRound
                            If IsNumeric(ScheduleItem("StartRound")) Then
                                ' Kept only when numeric: a stored "3" stays "3", while "" (from a
                                ' NULL column) or "abc" becomes 1.
                                ScheduleItemDict.Add("StartRound", ScheduleItem("StartRound"))
                            Else
                                ScheduleItemDict.Add("StartRound", 1)
                            End If
                            'Order Number
                            ScheduleItemDict.Add("OrderNumber", ScheduleItem("OrderNumber"))
                        Else
                            'Vote File Invalid
                            Controller.LogEvent("DatabaseContollerSchedule - ValidateItem", "Vote File '" & ScheduleItem("VoteFileName") & "' exists but has invalid vote data")
                            ' The message box is modal, so each skipped item blocks until the
                            ' warning is dismissed.
                            Windows.MessageBox.Show("Vote File '" & ScheduleItem("VoteFileName") & "' is invalid and will be skipped.", "Warning")
                        End If
                    Else
                        'Vote File Not Found
                        Controller.LogEvent("DatabaseContollerSchedule - ValidateItem", "Vote File '" & ScheduleItem("VoteFileName") & "' could not be found")
                        ' This branch is also taken when VoteFileName is blank, not only when the
                        ' file is absent from the Controller's vote file list.
                        Windows.MessageBox.Show("Vote File '" & ScheduleItem("VoteFileName") & "' cannot be found and will be skipped.", "Warning")
                    End If
                ElseIf ScheduleItem.Item("PresentationType") = "CustomSlideGroup" Then
                    'Validate
                    'Custom Slide Group Name
                    Dim CustomSlideGroupName As String = Controller.DatabaseCustomSlides().GetCustomSlideGroupNameByGroupID(ScheduleItem("CustomSlideGroupID"))
                    ' The group is looked up by the stored ID. A blank name is treated as "group
                    ' not found", and the item is skipped.
                    If Not String.IsNullOrWhiteSpace(CustomSlideGroupName) Then
                        'Valid
                        'Custom Slide ID
                        ScheduleItemDict.Add("ID", ScheduleItem("ID"))
                        'Presentation Type
                        ScheduleItemDict.Add("PresentationType", "CustomSlideGroup")
                        'Presentation Title
                        ScheduleItemDict.Add("PresentationTitle", ScheduleItem("PresentationTitle"))
                        'Vote File Name
                        ScheduleItemDict.Add("VoteFileName", "")
                        'Custom Slide Group ID
                        ScheduleItemDict.Add("CustomSlideGroupID", ScheduleItem("CustomSlideGroupID"))
                        'Custom Slide Group Name
                        ScheduleItemDict.Add("CustomSlideGroupName", CustomSlideGroupName)
                        'Background Slides
                        If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupBackground")) Then
                            ScheduleItemDict.Add("ImageGroupBackground", ScheduleItem("ImageGroupBackground"))
                        Else
                            ScheduleItemDict.Add("ImageGroupBackground", "Default")
                        End If
                        'Sponsor Slides
                        If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupSponsor")) Then
                            ScheduleItemDict.Add("ImageGroupSponsor", ScheduleItem("ImageGroupSponsor"))
                        Else
                            ScheduleItemDict.Add("ImageGroupSponsor", "Default")
                        End If
                        'Player Slides
                        If Not String.IsNullOrWhiteSpace(ScheduleItem("ImageGroupPlayer")) Then
                            ScheduleItemDict.Add("ImageGroupPlayer", ScheduleItem("ImageGroupPlayer"))
                        Else
                            ScheduleItemDict.Add("ImageGroupPlayer", "Default")
                        End If
                        'StartRound
                        ScheduleItemDict.Add("StartRound", 1)
                        'Order Number
                        ScheduleItemDict.Add("OrderNumber", ScheduleItem("OrderNumber"))
                    Else
                        'Custom Slide File Name Not Found
                        Controller.LogEvent("DatabaseContollerSchedule - ValidateItem", "Custom Slide Group could not be found")
                        Windows.MessageBox.Show("Custom Slide Group cannot be found and will be skipped.", "Warning")
                    End If
                End If
            End If
            ' Still empty here for an unrecognised type or a rejected item.
            Return ScheduleItemDict
        Catch ex As Exception
            Controller.LogEvent("DatabaseControllerSchedule - ValidateScheduleItem", ex.Message)
            Windows.MessageBox.Show(ex.Message, "Error")
            ' Any exception, such as a missing key, becomes an empty dictionary, so the item is
            ' dropped like any other invalid one.
            Return New Dictionary(Of String, String) 'return a blank group - it is skipped anyways.
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest OrderNumber in the named schedule, -1 when it has no items, and 0 if an
    ''' exception occurs. For items ordered 0, 1 and 4, for example, it returns 4.
    ''' </summary>
    Public Function GetLastOrderNumberScheduleItem(ScheduleName As String) As Integer
        Dim OrderNumber As Integer = 0
        Try
            Dim ScheduleItem As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectLastOrderNumberScheduleItem, ScheduleName)
            ' An empty schedule or unknown name still yields one row, with NULL turned into "", so
            ' the value is not numeric and the result is -1. If DBQuerySelect failed and returned
            ' no rows, indexing item 0 throws and the catch returns 0.
            If IsNumeric(ScheduleItem(0)("MAX(OrderNumber)")) Then
                OrderNumber = ScheduleItem(0)("MAX(OrderNumber)")
            Else
                OrderNumber = -1
            End If
            Return OrderNumber
        Catch ex As Exception
            Controller.LogEvent("DatabaseController - GetLastOrderNumberScheduleItem", ex.Message)
            Windows.MessageBox.Show("Error: " & ex.Message)
            Return OrderNumber
        End Try
    End Function

    ''' <summary>
    ''' Does nothing for negative IDs; -1 is the ID given to items built by
    ''' ManuallyCreateScheduleItemDict that are not stored. OrderNumber is not changed here.
    ''' </summary>
    Public Sub EditScheduleItem(ScheduleItemID As Integer, PresentationType As String, PresentationTitle As String, VoteFileName As String, CustomSlideGroupName As String, ImageGroupBackground As String, ImageGroupSponsor As String, ImageGroupPlayer As String, StartRound As Integer, ScheduleName As String)
        If ScheduleItemID > -1 Then
            'Get Group ID from Name
            Dim CustomSlideGroupID As Integer = -1
            If Not String.IsNullOrWhiteSpace(CustomSlideGroupName) Then
                ' A blank group name stores -1. Otherwise the ID comes from the custom slides
                ' database.
                CustomSlideGroupID = Controller.DatabaseCustomSlides().GetCustomSlideGroupIDByGroupName(CustomSlideGroupName)
            End If
            ' Values are added in @input1..@input10 order, and integers are converted to strings.
            ' Moving a line would bind a value to the wrong column.
            Dim UpdateQueryList As New List(Of String)
            UpdateQueryList.Add(PresentationType)
            UpdateQueryList.Add(PresentationTitle)
            UpdateQueryList.Add(VoteFileName)
            UpdateQueryList.Add(CustomSlideGroupID)
            UpdateQueryList.Add(ImageGroupBackground)
            UpdateQueryList.Add(ImageGroupSponsor)
            UpdateQueryList.Add(ImageGroupPlayer)
            UpdateQueryList.Add(StartRound)
            UpdateQueryList.Add(ScheduleName)
            UpdateQueryList.Add(ScheduleItemID)
            ' The result is not checked; failures surface only through DBQueryNonReturn's log
            ' entry and message box.
            Dim Result As Integer = DBQueryNonReturn(QueryUpdateScheduleItem, UpdateQueryList)
        End If
    End Sub

    Public Sub EditVoteFileName(OldVoteFileName As String, NewVoteFileName As String)
        Dim UpdateQueryList As New List(Of String)
        UpdateQueryList.Add(NewVoteFileName)
        UpdateQueryList.Add(OldVoteFileName)
        Dim Result As Integer = DBQueryNonReturn(QueryUpdateVoteFileName, UpdateQueryList)
    End Sub

    ''' <summary>
    ''' Inserts a new version row. SkipValidation is raised so the DBQueryInsert call does not run
    ''' ValidateAndSetupDB again, and it is lowered again at the end.
    ''' </summary>
    Public Sub UpdateDBVersion()
        SkipValidation = True
        ' The version that both CreateScheduleDB and the 1.0 migration record.
        Dim NewVersion As String = "1.1.0.0"
        If Not String.IsNullOrWhiteSpace(NewVersion) Then
            Dim UpdateQueryList As New List(Of String)
            UpdateQueryList.Add(NewVersion)
            ' Goes through the insert helper because versions are appended, never overwritten.
            Dim Result As Integer = DBQueryInsert(QueryInsertDBVersion, UpdateQueryList)
        End If
        SkipValidation = False
    End Sub

    'Inserts
    Public Function AddScheduleItem(PresentationType As String, PresentationTitle As String, VoteFileName As String, CustomSlideGroupName As String, ImageGroupBackground As String, ImageGroupSponsor As String, ImageGroupPlayer As String, StartRound As Integer, ScheduleName As String, OrderNumber As Integer) As Integer
        'Get Group ID from Name
        Dim CustomSlideGroupID As Integer = -1
        If Not String.IsNullOrWhiteSpace(CustomSlideGroupName) Then
            ' A blank group name leaves -1, which vote-file items carry.
            CustomSlideGroupID = Controller.DatabaseCustomSlides().GetCustomSlideGroupIDByGroupName(CustomSlideGroupName)
        End If
        ' Order matches @input1..@input10 in QueryInsertScheduleItem, ending with the schedule
        ' name and OrderNumber.
        Dim UpdateQueryList As New List(Of String)
        UpdateQueryList.Add(PresentationType)
        UpdateQueryList.Add(PresentationTitle)
        UpdateQueryList.Add(VoteFileName)
        UpdateQueryList.Add(CustomSlideGroupID)
        UpdateQueryList.Add(ImageGroupBackground)
        UpdateQueryList.Add(ImageGroupSponsor)
        UpdateQueryList.Add(ImageGroupPlayer)
        UpdateQueryList.Add(StartRound)
        UpdateQueryList.Add(ScheduleName)
        UpdateQueryList.Add(OrderNumber)
        ' The return value is the new row's ID on success and -1 when the helper caught an
        ' exception.
        Return DBQueryInsert(QueryInsertScheduleItem, UpdateQueryList)
    End Function

    ''' <summary>
    ''' Returns the new schedule's row ID, or -1 when the insert fails, for example on a duplicate
    ''' name.
    ''' </summary>
    Public Function AddSchedule(Name As String) As Integer
        Dim UpdateQueryList As New List(Of String)
        UpdateQueryList.Add(Name)
        Return DBQueryInsert(QueryInsertSchedule, UpdateQueryList)
    End Function

    Public Sub DeleteScheduleItem(ScheduleItemID As Integer)
        Dim UpdateQueryList As New List(Of String)
        ' The integer ID is converted to text for the String list.
        UpdateQueryList.Add(ScheduleItemID)
        Dim Result As Integer = DBQueryNonReturn(QueryDeleteScheduleItem, UpdateQueryList)
    End Sub

    ''' <summary>
    ''' Items are not removed. Call DeleteScheduleItemsByScheduleName first, while the name can
    ''' still be resolved.
    ''' </summary>
    Public Sub DeleteSchedule(ScheduleName As String)
        Dim UpdateQueryList As New List(Of String)
        UpdateQueryList.Add(ScheduleName)
        Dim Result As Integer = DBQueryNonReturn(QueryDeleteSchedule, UpdateQueryList)
    End Sub

    ''' <summary>
    ''' Deletes every item whose ScheduleID resolves from the given name.
    ''' </summary>
    Public Sub DeleteScheduleItemsByScheduleName(ScheduleName As String)
        Dim UpdateQueryList As New List(Of String)
        UpdateQueryList.Add(ScheduleName)
        Dim Result As Integer = DBQueryNonReturn(QueryDeleteScheduleItemsByScheduleName, UpdateQueryList)
    End Sub

    ''' <summary>
    ''' Builds a dictionary shaped like a database row without touching the database. ID is -1 and
    ''' the schedule name is stored under the "ScheduleID" key, so it can go through the same
    ''' validation as stored rows.
    ''' </summary>
    Public Function ManuallyCreateScheduleItemDict(PresentationType As String, PresentationTitle As String, VoteFile As String, CustomSlideGroupName As String, ImageGroupBackground As String, ImageGroupSponsor As String, ImageGroupPlayer As String, StartRound As Integer, ScheduleName As String, OrderNumber As Integer, ValidateItem As Boolean) As List(Of Dictionary(Of String, String))
        Dim ScheduleItemList As New List(Of Dictionary(Of String, String))
        Dim ScheduleItemDict As New Dictionary(Of String, String)
        Dim ScheduleItemListNew As New List(Of Dictionary(Of String, String))

        'Get Group ID from Name
        Dim CustomSlideGroupID As Integer = -1
        If Not String.IsNullOrWhiteSpace(CustomSlideGroupName) Then
            ' Same name-to-ID resolution as the add and edit methods, with -1 when no group name
            ' is given.
            CustomSlideGroupID = Controller.DatabaseCustomSlides().GetCustomSlideGroupIDByGroupName(CustomSlideGroupName)
        End If

        'ID
        ScheduleItemDict.Add("ID", -1)
        'Presentation Type
        ScheduleItemDict.Add("PresentationType", PresentationType)
        'Presentation Title
        ScheduleItemDict.Add("PresentationTitle", PresentationTitle)
        'Vote File Name
        ScheduleItemDict.Add("VoteFileName", VoteFile)
        'Custom Slide Group ID
        ScheduleItemDict.Add("CustomSlideGroupID", CustomSlideGroupID)
        'Background Slides
        ScheduleItemDict.Add("ImageGroupBackground", ImageGroupBackground)
        'Sponsor Slides
        ScheduleItemDict.Add("ImageGroupSponsor", ImageGroupSponsor)
        'Player Slides
        ScheduleItemDict.Add("ImageGroupPlayer", ImageGroupPlayer)
        'StartRound
        ScheduleItemDict.Add("StartRound", StartRound)
        'ScheduleName
        ScheduleItemDict.Add("ScheduleID", ScheduleName)
        'Order Number
        ScheduleItemDict.Add("OrderNumber", OrderNumber)

        ' The list always has exactly one element. With validation, that element may be an empty
        ' dictionary, which is kept here, unlike in the getters.
        If ValidateItem Then
            'Validate Item
            ScheduleItemList.Add(ValidateScheduleItem(ScheduleItemDict))
        Else
            ' Unvalidated, the dictionary lacks VoteFileData and CustomSlideGroupName.
            ScheduleItemList.Add(ScheduleItemDict)
        End If
        ' A list is returned so the result has the same shape as the schedule getters' output.
        Return ScheduleItemList

    End Function

    ''' <summary>
    ''' Sets only the ordering position of one item.
    ''' </summary>
    Public Sub EditScheduleItemOrderNumber(ScheduleItemID As Integer, OrderNumber As Integer)
        Dim UpdateQueryList As New List(Of String)
        ' OrderNumber must be added first and the item ID second, matching @input1 and @input2.
        UpdateQueryList.Add(OrderNumber)
        UpdateQueryList.Add(ScheduleItemID)
        Dim Result As Integer = DBQueryNonReturn(QueryUpdateScheduleItemOrderNumber, UpdateQueryList)
    End Sub

#End Region

#Region "DB SetupAndQueries"
    ''' <summary>
    ''' Integer arguments arrive as strings. Every parameter the query names is bound, an empty
    ''' string included.
    ''' </summary>
    Private Function DBQuerySelect(Query As String, Optional Input1 As String = "", Optional Input2 As String = "", Optional Input3 As String = "") As List(Of Dictionary(Of String, String))
        'Validate DB
        ValidateAndSetupDB()

        ' On error this list is returned with whatever rows were read before the failure, possibly
        ' none.
        Dim ResultList As New List(Of Dictionary(Of String, String))
        ' A new connection is made and closed on every call; no connection is kept between calls.
        Dim conn As New SQLite.SQLiteConnection
        Try
            ' Has the framework's own parser read the connection string instead of the provider's
            ' built-in one.
            conn.ParseViaFramework = True
            ' The file path is placed in the connection string as is.
            conn.ConnectionString = "Data Source=" & Controller.Preferences().ProjectFolderConfig & "Schedule.db;"
            Dim command As New SQLite.SQLiteCommand(conn)
            conn.Open()
            command.CommandText = Query
            '1
            If Query.Contains("@input1") Then
                command.Parameters.Add(New SQLite.SQLiteParameter("@input1", Input1))
            End If
            '2
            If Query.Contains("@input2") Then
                command.Parameters.Add(New SQLite.SQLiteParameter("@input2", Input2))
            End If
            '3
            If Query.Contains("@input3") Then
                command.Parameters.Add(New SQLite.SQLiteParameter("@input3", Input3))
            End If

            'Execute and get results
            Dim reader As SQLite.SQLiteDataReader = command.ExecuteReader()
            ' Each row becomes a dictionary keyed by column name, with values implicitly converted
            ' to strings.
            While reader.Read()
                'Create a new dictionary
                Dim ResultRow As New Dictionary(Of String, String)
                'Add column name and result to dictionary
                For C As Integer = 0 To reader.FieldCount - 1
                    ' NULL columns become "". For example, a NULL StartRound arrives as "", which
                    ' ValidateScheduleItem then replaces with 1.
                    If Not IsDBNull(reader(C)) Then
                        ResultRow.Add(reader.GetName(C), reader(C))
                    Else
                        ResultRow.Add(reader.GetName(C), "")
                    End If
                Next
                ' Rows are appended in reader order, which keeps any ORDER BY from the query.
                ResultList.Add(ResultRow)
            End While
            conn.Close()
            Return ResultList
        Catch ex As Exception
            conn.Close()
            ' The whole exception object is passed to the log here, not just its message.
            Controller.LogEvent("DatabaseControllerSchedule - DBQuerySelect", ex)
            Windows.MessageBox.Show(ex.Message, "Error")
            Return ResultList
        End Try
    End Function

    Private Function DBQueryInsert(Query As String, InputList As List(Of String)) As Integer
        'Validate DB
        ValidateAndSetupDB()

        Dim QueryResult As Integer = -1
        Dim conn As New SQLite.SQLiteConnection
        Try
            conn.ParseViaFramework = True
            conn.ConnectionString = "Data Source=" & Controller.Preferences().ProjectFolderConfig & "Schedule.db;"
            Dim command As New SQLite.SQLiteCommand(conn)
            conn.Open()
            command.CommandText = Query
            Dim I As Integer = 1
            For Each Input As String In InputList
                ' The name is built from the counter, so a query's parameter names must run
                ' without gaps from @input1.
                command.Parameters.Add(New SQLite.SQLiteParameter("@input" & I, Input))
                I += 1
            Next
            QueryResult = command.ExecuteNonQuery
            If QueryResult > 0 Then
                ' Replaces the affected-row count with the ID of the row just inserted on this
                ' connection.
                QueryResult = conn.LastInsertRowId
            End If
            conn.Close()
            Return QueryResult
        Catch ex As Exception
            Controller.LogEvent("DatabaseControllerSchedule - DBQueryInsert", ex)
            Windows.MessageBox.Show(ex.Message, "Error")
            conn.Close()
            Return QueryResult
        End Try
    End Function

    ''' <summary>
    ''' Same positional binding as DBQueryInsert. Returns the number of rows affected, or -1 if an
    ''' exception was caught.
    ''' </summary>
    Private Function DBQueryNonReturn(Query As String, InputList As List(Of String)) As Integer
        'Validate DB
        ValidateAndSetupDB()

        Dim QueryResult As Integer = -1
        Dim conn As New SQLite.SQLiteConnection
        Try
            conn.ParseViaFramework = True
            conn.ConnectionString = "Data Source=" & Controller.Preferences().ProjectFolderConfig & "Schedule.db;"
            Dim command As New SQLite.SQLiteCommand(conn)
            conn.Open()
            command.CommandText = Query
            Dim I As Integer = 1
            For Each Input As String In InputList
                command.Parameters.Add(New SQLite.SQLiteParameter("@input" & I, Input))
                I += 1
            Next
            ' For a single UPDATE or DELETE this is the number of rows changed; 0 means no row
            ' matched.
            QueryResult = command.ExecuteNonQuery
            conn.Close()
            Return QueryResult
        Catch ex As Exception
            Controller.LogEvent("DatabaseControllerSchedule - DBQueryNonReturn", ex)
            Windows.MessageBox.Show(ex.Message, "Error")
            conn.Close()
            Return QueryResult
        End Try
    End Function

    ''' <summary>
    ''' Creates the config folder if needed, then the empty database file, the three tables, and
    ''' finally the version row.
    ''' </summary>
    Private Sub CreateScheduleDB()
        'Make New DB
        Dim conn As New SQLite.SQLiteConnection
        Try
            ' Rechecks both conditions so the method does nothing when the file already exists or
            ' the project folder is gone.
            If Not IO.File.Exists(Controller.Preferences().ProjectFolderConfig & "Schedule.db") And IO.Directory.Exists(Controller.Preferences().ProjectFolder) Then
                If Not IO.Directory.Exists(Controller.Preferences().ProjectFolderConfig) Then
                    IO.Directory.CreateDirectory(Controller.Preferences().ProjectFolderConfig)
                End If
                ' Creates a zero-length file. Until the tables are added, ValidateAndSetupDB would
                ' see 0 bytes and rebuild it.
                SQLite.SQLiteConnection.CreateFile(Controller.Preferences().ProjectFolderConfig & "Schedule.db")
                conn.ParseViaFramework = True
                conn.ConnectionString = "Data Source=" & Controller.Preferences().ProjectFolderConfig & "Schedule.db;"
                Dim command As New SQLite.SQLiteCommand(conn)
                Dim tmpresult As Integer
                ' The tables are created one command at a time on a single open connection.
                conn.Open()
                'Create tables
                'Schedules
                command.CommandText = QueryCreateTableSchedules
                ' Schedules is created before ScheduleItems, although the ScheduleItems definition
                ' has no foreign-key constraint.
                tmpresult = command.ExecuteNonQuery
                'ScheduleItems
                command.CommandText = QueryCreateTableScheduleItems
                tmpresult = command.ExecuteNonQuery
                'DBSettings
                command.CommandText = QueryCreateTableDBSettings
                tmpresult = command.ExecuteNonQuery
                ' Closed before UpdateDBVersion, which opens its own connection through
                ' DBQueryInsert.
                conn.Close()
                'Set DBVersion
                UpdateDBVersion()
            End If
        Catch ex As Exception
            ' A failure part-way is logged and shown; the tables created before the error stay in
            ' the file.
            Controller.LogEvent("DatabaseControllerSchedule - CreateScheduleDB", ex)
            Windows.MessageBox.Show(ex.Message, "Error")
            conn.Close()
        End Try
    End Sub
#End Region

End Class
