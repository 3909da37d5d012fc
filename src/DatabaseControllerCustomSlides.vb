' Stores custom slides, their text and image entries, named slide groups and a schema version in a
' SQLite file called Custom Slides.db inside the project's config folder. Each query method builds
' a list of parameter values and hands it to one of three private helpers. Each helper first runs
' ValidateAndSetupDB, so the file is created or upgraded before the query runs. Rows come back as
' dictionaries keyed by column name, with every value held as text, and the slide getters can pass
' them through ValidateCustomSlide to normalise them. The SkipValidation flag stops the version
' check and the version write from re-entering validation through those same helpers. Each image
' entry pairs a row with a file copied into the custom slide images folder, so the delete paths
' remove the file before the row.
Imports System.Data.SQLite
Imports System.IO
Imports System.Windows

Public Class DatabaseControllerCustomSlides

    ''' <summary>
    ''' Supplies the project folder paths read from Preferences and the LogEvent sink that every
    ''' catch block writes to. The config and images folder paths are joined directly to file names,
    ''' so they are expected to end with a path separator.
    ''' </summary>
    Private Controller As New Controller
    ''' <summary>
    ''' Re-entrancy guard. While it is True, ValidateAndSetupDB does nothing. This lets GetDBVersion
    ''' and UpdateDBVersion run queries through helpers that would otherwise call validation again
    ''' and loop.
    ''' </summary>
    Private SkipValidation As Boolean = False

    'CustomSlides
    '    ID, INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL
    '    SlideTitle, VARCHAR(100)
    '    HideTitle, BOOLEAN NOT NULL DEFAULT(0)
    '    Hidden, BOOLEAN NOT NULL DEFAULT(0)
    '    FullScreen, BOOLEAN NOT NULL DEFAULT(0)
    '   ImageFillType, VARCHAR(50) NOT NULL DEFAULT('')
    '    VoteFileName, VARCHAR(100)
    '    SlideGroupID, INTEGER (this is a reference to CustomSlideGroups.ID)
    '    Round, VARCHAR(20)
    '    RoundPosition, INTEGER DEFAULT(0)
    '    OrderNumber, INTEGER(5) NOT NULL  DEFAULT(-1)

    ''CustomSlideText
    'ID, INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL
    'SlideID, INTEGER NOT NULL (Reference to CustomSlides.ID)
    'SlideText, TEXT(200)

    ''CustomSlideImage 
    'ID, INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL
    'SlideID, INTEGER NOT NULL (Reference to CustomSlides.ID)
    'ImageName, VARCHAR(100)

    ''CustomSlideGroups
    'ID, INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL
    'Name, VARCHAR(50) UNIQUE

    'DBSettings
    'ID	INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL
    'DBVersion    VARCHAR NOT NULL
    'Date	DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP

#Region "Create DB Query"
    Dim QueryCreateTableCustomSlides As String = "CREATE TABLE CustomSlides (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, SlideTitle VARCHAR(100), HideTitle BOOLEAN NOT NULL DEFAULT(0), Hidden BOOLEAN NOT NULL DEFAULT(0), FullScreen BOOLEAN NOT NULL DEFAULT(0), ImageFillType VARCHAR(50) NOT NULL DEFAULT(''), VoteFileName VARCHAR(100), SlideGroupID INTEGER, Round VARCHAR(20), RoundPosition INTEGER DEFAULT(0), OrderNumber INTEGER(5) NOT NULL  DEFAULT(-1));"
    Dim QueryCreateTableCustomSlideText As String = "CREATE TABLE CustomSlideText (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, SlideID Integer NOT NULL, SlideText TEXT(200));"
    Dim QueryCreateTableCustomSlideImage As String = "CREATE TABLE CustomSlideImage (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, SlideID Integer NOT NULL, ImageName VARCHAR(100));"
    Dim QueryCreateTableCustomSlideGroups As String = "CREATE TABLE CustomSlideGroups (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, Name VARCHAR(50) UNIQUE);"
    Dim QueryCreateTableDBSettings As String = "CREATE TABLE DBSettings (ID" & vbTab & "INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, DBVersion VARCHAR NOT NULL, Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);"

#End Region

#Region "Update DB Query"

    Dim QueryAlterTable11p1 As String = "ALTER table CustomSlides ADD COLUMN ImageFillType VARCHAR(50) NOT NULL DEFAULT('');"
    Dim QueryAlterTable11p2 As String = "DROP table DBSettings;"
    Dim QueryAlterTable11p3 As String = "CREATE TABLE DBSettings (ID INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, DBVersion VARCHAR NOT NULL, Date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP);"
    Dim QueryAlterTable11p4 As String = "INSERT INTO DBSettings (DBVersion) VALUES ('1.0.0.0');"
    ''' <summary>
    ''' The four statements are joined into one command text. They reach SQLite as a single
    ''' ExecuteNonQuery call and run in the order they are concatenated.
    ''' </summary>
    Dim QueryAlterTable11 As String = QueryAlterTable11p1 & QueryAlterTable11p2 & QueryAlterTable11p3 & QueryAlterTable11p4

#End Region

#Region "Select DB Query"
    ''' <summary>
    ''' Sorts by round, then position within the round, then OrderNumber, so slides in the same
    ''' round and position keep their manual order.
    ''' </summary>
    Dim QuerySelectAllCustomSlides As String = "SELECT ID, SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber FROM CustomSlides ORDER BY Round, RoundPosition, CustomSlides.OrderNumber;"

    Dim QuerySelectCustomSlideBySlideID As String = "SELECT ID, SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber FROM CustomSlides WHERE ID = @input1;"

    Dim QuerySelectCustomSlidesByVoteFile As String = "SELECT ID, SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber FROM CustomSlides WHERE VoteFileName = @input1 ORDER BY CustomSlides.Round, CustomSlides.RoundPosition, CustomSlides.OrderNumber;"

    Dim QuerySelectCustomSlidesByVoteFileAndRoundPosition As String = "SELECT ID, SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber FROM CustomSlides WHERE VoteFileName = @input1 AND Round = @input2 AND RoundPosition = @input3 ORDER BY CustomSlides.Round, CustomSlides.RoundPosition, CustomSlides.OrderNumber;"

    ''' <summary>
    ''' The inner join drops slides whose SlideGroupID is NULL or points at no group. Only slides in
    ''' a group whose Name matches exactly are returned, sorted by OrderNumber alone.
    ''' </summary>
    Dim QuerySelectCustomSlidesBySlideGroup As String = "SELECT CustomSlides.ID, CustomSlides.SlideTitle,CustomSlides.HideTitle, CustomSlides.Hidden, CustomSlides.FullScreen, CustomSlides.ImageFillType,  CustomSlides.VoteFileName, CustomSlides.SlideGroupID, CustomSlides.Round, CustomSlides.RoundPosition, CustomSlides.OrderNumber FROM CustomSlides, CustomSlideGroups WHERE CustomSlides.SlideGroupID = CustomSlideGroups.ID AND CustomSlideGroups.Name = @input1 ORDER BY CustomSlides.OrderNumber;"

    Dim QuerySelectCustomSlideText As String = "SELECT CustomSlideText.ID, CustomSlideText.SlideID, CustomSlideText.SlideText FROM CustomSlideText WHERE CustomSlideText.SlideID = @input1;"

    Dim QuerySelectCustomSlideImages As String = "SELECT CustomSlideImage.ID, CustomSlideImage.SlideID, CustomSlideImage.ImageName FROM CustomSlideImage WHERE CustomSlideImage.SlideID = @input1;"

    Dim QuerySelectCustomSlideImageByImageID As String = "SELECT CustomSlideImage.ID, CustomSlideImage.SlideID, CustomSlideImage.ImageName FROM CustomSlideImage WHERE CustomSlideImage.ID = @input1;"

    Dim QuerySelectAllCustomSlidesContent As String = "SELECT CustomSlideText.ID, CustomSlideText.SlideID, CustomSlideText.SlideText FROM CustomSlideText;"

    ''' <summary>
    ''' GROUP BY yields one row per distinct Round value for the vote file. Slides with a NULL round
    ''' are read back as an empty string.
    ''' </summary>
    Dim QuerySelectCustomSlideRounds As String = "SELECT Round FROM CustomSlides WHERE VoteFileName = @input1 GROUP BY Round;"

    Dim QuerySelectCustomSlideGroups As String = "SELECT Name FROM CustomSlideGroups ORDER BY Name;"

    Dim QueryVoteFileNamesWithCustomSlides As String = "SELECT VoteFileName FROM CustomSlides WHERE VoteFileName != '' GROUP BY VoteFileName;"

    Dim QuerySelectCustomSlideGroupIDByGroupName As String = "SELECT ID FROM CustomSlideGroups WHERE Name = @input1;"
    Dim QuerySelectCustomSlideGroupNameByGroupID As String = "SELECT Name FROM CustomSlideGroups WHERE ID = @input1;"
    ''' <summary>
    ''' Each version change inserts a new row, so the row with the highest ID holds the current
    ''' version.
    ''' </summary>
    Dim QuerySelectDBVersion As String = "SELECT DBVersion FROM DBSettings ORDER BY ID DESC LIMIT 1;"

    ''' <summary>
    ''' MAX over zero matching rows still returns one row, holding NULL. The reader turns that NULL
    ''' into an empty string, and the caller maps it to -1.
    ''' </summary>
    Dim QuerySelectLastOrderNumberVoteFile As String = "SELECT MAX(OrderNumber) FROM CustomSlides WHERE VoteFileName = @input1 AND Round = @input2 AND RoundPosition = @input3;"

    ''' <summary>
    ''' The subquery resolves the group name to its ID. A name with no group gives NULL, so no slide
    ''' matches and MAX returns NULL.
    ''' </summary>
    Dim QuerySelectLastOrderNumberSlideGroup As String = "SELECT MAX(OrderNumber) FROM CustomSlides WHERE SlideGroupID = (SELECT ID FROM CustomSlideGroups WHERE Name = @input1);"

#End Region

#Region "Insert DB Query"
    Dim QueryInsertCustomSlideText As String = "INSERT INTO CustomSlideText (SlideID, SlideText) VALUES (@input1, @input2);"

    Dim QueryInsertCustomSlideImage As String = "INSERT INTO CustomSlideImage (SlideID, ImageName) VALUES (@input1, @input2);"

    Dim QueryInsertCustomSlide As String = "INSERT INTO CustomSlides (SlideTitle, HideTitle, Hidden, FullScreen, ImageFillType, VoteFileName, SlideGroupID, Round, RoundPosition, OrderNumber) VALUES (@input1,@input2,@input3,@input4,@input5,@input6,(SELECT ID FROM CustomSlideGroups WHERE Name = @input7),@input8,@input9,@input10);"

    Dim QueryInsertCustomSlideGroup As String = "INSERT INTO CustomSlideGroups (Name) VALUES (@input1);"
    Dim QueryInsertDBVersion As String = "INSERT INTO DBSettings (DBVersion) VALUES (@input1);"

#End Region

#Region "Delete DB Query"

    Dim QueryDeleteCustomSlide As String = "DELETE FROM CustomSlides WHERE ID = @input1;"

    Dim QueryDeleteCustomSlideGroup As String = "DELETE FROM CustomSlideGroups WHERE Name = @input1;"

    ''' <summary>
    ''' The extra SlideGroupID &gt; 0 condition keeps slides with an ID of zero out of the delete.
    ''' </summary>
    Dim QueryDeleteCustomSlidesBySlideGroup As String = "DELETE FROM CustomSlides WHERE SlideGroupID = (SELECT ID FROM CustomSlideGroups WHERE Name = @input1) AND SlideGroupID > 0;"

    Dim QueryDeleteCustomSlideTextBySlideID As String = "DELETE FROM CustomSlideText WHERE SlideID = @input1;"

    Dim QueryDeleteCustomSlideImagesBySlideID As String = "DELETE FROM CustomSlideImage WHERE SlideID = @input1;"

    Dim QueryDeleteCustomSlideImageByImageID As String = "DELETE FROM CustomSlideImage WHERE ID = @input1;"

#End Region


#Region "Update DB Query"

    Dim QueryUpdateCustomSlide As String = "UPDATE CustomSlides SET SlideTitle = @input1, HideTitle = @input2, Hidden = @input3, FullScreen = @input4, ImageFillType = @input5, VoteFileName = @input6, SlideGroupID = (SELECT ID FROM CustomSlideGroups WHERE Name = @input7), Round = @input8, RoundPosition = @input9 WHERE ID = @input10;"

    Dim QueryUpdateCustomSlideOrderNumber As String = "UPDATE CustomSlides SET OrderNumber = @input1 WHERE ID = @input2;"

    ''' <summary>
    ''' Renames the vote file on every slide that carries the old name, in one statement.
    ''' </summary>
    Dim QueryUpdateVoteFileName As String = "UPDATE CustomSlides SET VoteFileName = @input1 WHERE VoteFileName = @input2;"

    Dim QueryUpdateDBVersion As String = "UPDATE DBSettings SET DBVersion = @input1;"

#End Region

    ''' <summary>
    ''' Validation runs at construction, so the database file is created or upgraded as soon as the
    ''' controller exists, provided a project folder is set.
    ''' </summary>
    Public Sub New()
        ValidateAndSetupDB()
    End Sub


#Region "Public Methods"

    ''' <summary>
    ''' Does nothing unless a project folder is set and exists, and no outer validation is already
    ''' in progress. Every query helper calls this first.
    ''' </summary>
    Sub ValidateAndSetupDB()
        Try
            ' A missing file is created. A zero-byte file is deleted and created again, because
            ' SQLite would open it as an empty database with none of the tables. An existing
            ' non-empty file is left as it is.
            If Not String.IsNullOrWhiteSpace(Controller.Preferences.ProjectFolder) And Directory.Exists(Controller.Preferences.ProjectFolder) AndAlso SkipValidation = False Then
                'First, check if the Custom Slides.db file exists. If it doesn't, create it. If it is 0 bytes in size, delete it and re-create it)
                If File.Exists(Controller.Preferences.ProjectFolderConfig & "Custom Slides.db") = False Then
                    Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", "Creating Custom Slides.db")
                    CreateCustomSlidesDB()
                ElseIf FileLen(Controller.Preferences.ProjectFolderConfig & "Custom Slides.db") = 0 Then
                    'Delete file if it is 0 bytes and re-create it
                    Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", "Custom Slides.db is 0 bytes. Re-creating.")
                    File.Delete(Controller.Preferences.ProjectFolderConfig & "Custom Slides.db")
                    CreateCustomSlidesDB()
                End If

                ' Set before GetDBVersion, because that call goes through DBQuerySelect, which
                ' calls this method again. With the flag set, the inner call returns immediately
                ' instead of recursing.
                SkipValidation = True

                If GetDBVersion() = "1.0.0.0" Then
                    Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", "Updating Custom Slides.db to 1.1.0.0")
                    Dim Result As Integer = DBQueryNonReturn(QueryAlterTable11, New List(Of String))
                    If Result >= 0 Then
                        UpdateDBVersion()
                    End If
                End If

                ' Clears the guard so later queries validate again. UpdateDBVersion also resets it
                ' on its own exit.
                SkipValidation = False
            End If
        Catch ex As Exception
            Controller.LogEvent("DatabaseControllerCustomSlides - ValidateAndSetupDB", ex.Message)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' With ValidateSlides set, each row is rebuilt by ValidateCustomSlide and rows with no entries
    ''' are left out. Without it, the raw rows are returned as they are, keeping their column order.
    ''' </summary>
    Public Function GetAllCustomSlides(ValidateSlides As Boolean) As List(Of Dictionary(Of String, String))
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectAllCustomSlides)
        Dim Slides As New List(Of Dictionary(Of String, String))
        If ValidateSlides = True Then
            Dim ValidatedSlide As New Dictionary(Of String, String)
            For Each Slide In Result
                ValidatedSlide = ValidateCustomSlide(Slide)
                If ValidatedSlide.Count > 0 Then
                    Slides.Add(ValidatedSlide)
                End If
            Next
        Else
            Slides = Result
        End If
        Return Slides
    End Function

    ''' <summary>
    ''' Reads the first row without checking the count, so SlideID must name an existing slide.
    ''' </summary>
    Public Function GetCustomSlideBySlideID(SlideID As Integer, ValidateSlides As Boolean) As Dictionary(Of String, String)
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideBySlideID, SlideID)
        Dim Slide As New Dictionary(Of String, String)
        If ValidateSlides = True Then
            Slide = ValidateCustomSlide(Result(0))
        Else
            Slide = Result(0)
        End If
        Return Slide
    End Function

    ''' <summary>
    ''' Returns the slides of one vote file in round, position and order sequence, optionally
    ''' normalised row by row.
    ''' </summary>
    Public Function GetCustomSlidesByVoteFile(VoteFileName As String, ValidateSlides As Boolean) As List(Of Dictionary(Of String, String))
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlidesByVoteFile, VoteFileName)
        Dim Slides As New List(Of Dictionary(Of String, String))
        If ValidateSlides = True Then
            Dim ValidatedSlide As New Dictionary(Of String, String)
            For Each Slide In Result
                ValidatedSlide = ValidateCustomSlide(Slide)
                If ValidatedSlide.Count > 0 Then
                    Slides.Add(ValidatedSlide)
                End If
            Next
        Else
            Slides = Result
        End If
        Return Slides
    End Function

    ''' <summary>
    ''' Narrows the vote file's slides to one round and position value. RoundPosition is passed as
    ''' text and compared against the stored column.
    ''' </summary>
    Public Function GetCustomSlidesByVoteFileAndRoundPosition(VoteFileName As String, Round As String, RoundPosition As String, ValidateSlides As Boolean) As List(Of Dictionary(Of String, String))
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlidesByVoteFileAndRoundPosition, VoteFileName, Round, RoundPosition)
        Dim Slides As New List(Of Dictionary(Of String, String))
        If ValidateSlides = True Then
            Dim ValidatedSlide As New Dictionary(Of String, String)
            For Each Slide In Result
                ValidatedSlide = ValidateCustomSlide(Slide)
                If ValidatedSlide.Count > 0 Then
                    Slides.Add(ValidatedSlide)
                End If
            Next
        Else
            Slides = Result
        End If
        Return Slides
    End Function

    ''' <summary>
    ''' Goes through the group-name join, so slides with no group never appear here.
    ''' </summary>
    Public Function GetCustomSlidesBySlideGroup(SlideGroup As String, ValidateSlides As Boolean) As List(Of Dictionary(Of String, String))
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlidesBySlideGroup, SlideGroup)
        Dim Slides As New List(Of Dictionary(Of String, String))
        If ValidateSlides = True Then
            Dim ValidatedSlide As New Dictionary(Of String, String)
            For Each Slide In Result
                ValidatedSlide = ValidateCustomSlide(Slide)
                If ValidatedSlide.Count > 0 Then
                    Slides.Add(ValidatedSlide)
                End If
            Next
        Else
            Slides = Result
        End If
        Return Slides
    End Function

    Public Function GetSlideTextElements(SlideID As Integer) As List(Of Dictionary(Of String, String))
        Return DBQuerySelect(QuerySelectCustomSlideText, SlideID)
    End Function

    Public Function GetSlideImageElements(SlideID As Integer) As List(Of Dictionary(Of String, String))
        Return DBQuerySelect(QuerySelectCustomSlideImages, SlideID)
    End Function

    ''' <summary>
    ''' Returns an empty dictionary when no image row has this ID, rather than throwing. Callers
    ''' that index the result must allow for that.
    ''' </summary>
    Public Function GetSlideImageElementByImageID(ImageID As Integer) As Dictionary(Of String, String)
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideImageByImageID, ImageID)
        Dim Image As New Dictionary(Of String, String)
        If Result.Count > 0 Then
            Image = Result(0)
        End If
        Return Image
    End Function

    ''' <summary>
    ''' Gives the highest OrderNumber in one vote file, round and position. It returns -1 when no
    ''' slide matches, so that adding 1 gives 0 for the first slide. If the query throws, the
    ''' exception is logged and shown, and 0 is returned.
    ''' </summary>
    Public Function GetLastOrderNumberVoteFile(VoteFileName As String, Round As String, RoundPosition As Integer) As Integer
        Dim OrderNumber As Integer = 0
        Try
            Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectLastOrderNumberVoteFile, VoteFileName, Round, RoundPosition)
            ' The key is the column name SQLite reports for the aggregate, which is the expression
            ' text itself. IsNumeric rejects the empty string that stands for NULL.
            If IsNumeric(Result(0)("MAX(OrderNumber)")) Then
                ' The text value is converted to Integer implicitly. For example, "4" gives 4.
                OrderNumber = Result(0)("MAX(OrderNumber)")
            Else
                OrderNumber = -1
            End If
            Return OrderNumber
        Catch ex As Exception
            Controller.LogEvent("DatabaseController - GetLastOrderNumberVoteFile", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
            Return OrderNumber
        End Try
    End Function


    ''' <summary>
    ''' Despite its parameter name, the value passed is a slide group name. An empty group returns 0
    ''' here, not -1 as in GetLastOrderNumberVoteFile.
    ''' </summary>
    Public Function GetLastOrderNumberSlideGroup(VoteFileName As String) As Integer
        Dim OrderNumber As Integer = 0
        Try
            Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectLastOrderNumberSlideGroup, VoteFileName)
            If IsNumeric(Result(0)("MAX(OrderNumber)")) Then
                OrderNumber = Result(0)("MAX(OrderNumber)")
            Else
                OrderNumber = 0
            End If
            Return OrderNumber
        Catch ex As Exception
            Controller.LogEvent("DatabaseController - GetLastOrderNumberSlideGroup", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
            Return OrderNumber
        End Try
    End Function

    ''' <summary>
    ''' Flattens the distinct rounds of a vote file into a plain list of names.
    ''' </summary>
    Public Function GetCustomSlideRounds(VoteFileName As String) As List(Of String)
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideRounds, VoteFileName)
        Dim CustomSlideRounds As New List(Of String)
        For Each Round In Result
            CustomSlideRounds.Add(Round("Round"))
        Next
        Return CustomSlideRounds
    End Function

    Public Function GetCustomSlideGroups() As List(Of String)
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideGroups)
        Dim CustomSlideGroups As New List(Of String)
        For Each CustomSlideGroup In Result
            CustomSlideGroups.Add(CustomSlideGroup("Name"))
        Next
        Return CustomSlideGroups
    End Function

    ''' <summary>
    ''' The query already excludes empty and NULL names. The loop also drops slides assigned to
    ''' "Global", so only real vote file names remain.
    ''' </summary>
    Public Function GetVoteFileNamesWithCustomSlides() As List(Of String)
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QueryVoteFileNamesWithCustomSlides)
        Dim VoteFileNames As New List(Of String)
        For Each VoteFileName In Result
            If Not VoteFileName("VoteFileName") = "Global" Then
                VoteFileNames.Add(VoteFileName("VoteFileName"))
            End If
        Next
        Return VoteFileNames
    End Function

    ''' <summary>
    ''' Name is UNIQUE, so there is at most one row. -1 means no group has that name.
    ''' </summary>
    Public Function GetCustomSlideGroupIDByGroupName(CustomSlideGroupName As String) As Integer
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideGroupIDByGroupName, CustomSlideGroupName)
        Dim GroupID As Integer = -1
        If Result.Count = 1 Then
            GroupID = Result(0)("ID")
        End If
        Return GroupID
    End Function


    ''' <summary>
    ''' Returns an empty string when the ID matches no group.
    ''' </summary>
    Public Function GetCustomSlideGroupNameByGroupID(CustomSlideGroupID As Integer) As String
        Dim Result As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectCustomSlideGroupNameByGroupID, CustomSlideGroupID)
        Dim GroupName As String = ""
        If Result.Count = 1 Then
            GroupName = Result(0)("Name")
        End If
        Return GroupName
    End Function

    ''' <summary>
    ''' Returns an empty string when DBSettings has no rows. A blank version value is replaced by 0,
    ''' which becomes the text "0" on assignment.
    ''' </summary>
    Function GetDBVersion() As String
        Dim Results As List(Of Dictionary(Of String, String)) = DBQuerySelect(QuerySelectDBVersion)
        Dim DBVersion As String = ""
        If Results.Count > 0 Then
            If Not String.IsNullOrWhiteSpace(Results(0)("DBVersion")) Then
                DBVersion = Results(0)("DBVersion")
            Else
                DBVersion = 0
            End If
        End If
        Return DBVersion
    End Function

    ''' <summary>
    ''' Builds a new dictionary with the same eleven keys and does not change the input.
    ''' Boolean.TryParse accepts "True" or "False" in any letter case; for example "true" is stored
    ''' as "True" and "1" or "" as "False".
    ''' </summary>
    Function ValidateCustomSlide(Slide As Dictionary(Of String, String)) As Dictionary(Of String, String)
        'Check if data is good to use
        Dim ValidatedSlide As New Dictionary(Of String, String)

        Dim BoolValue As Boolean = False
        Dim Hidden As Boolean = False
        Dim FullScreen As Boolean = False
        ' The input must hold every selected column. A missing key throws KeyNotFoundException,
        ' which this method does not catch.
        ValidatedSlide.Add("ID", Slide("ID"))
        ValidatedSlide.Add("SlideTitle", Slide("SlideTitle"))

        If Boolean.TryParse(Slide("HideTitle"), BoolValue) Then
            ValidatedSlide.Add("HideTitle", BoolValue)
        Else
            ValidatedSlide.Add("HideTitle", "False")
        End If

        If Boolean.TryParse(Slide("Hidden"), Hidden) Then
            ValidatedSlide.Add("Hidden", Hidden)
        Else
            ValidatedSlide.Add("Hidden", "False")
        End If

        If Boolean.TryParse(Slide("FullScreen"), FullScreen) Then
            ValidatedSlide.Add("FullScreen", FullScreen)
        Else
            ValidatedSlide.Add("FullScreen", "False")
        End If

        ' Only the exact value UniformToFill is kept. Anything else, including the empty column
        ' default, becomes Fit.
        If Slide("ImageFillType") = "UniformToFill" Then
            ValidatedSlide.Add("ImageFillType", "UniformToFill")
        Else
            ValidatedSlide.Add("ImageFillType", "Fit")
        End If

        ValidatedSlide.Add("VoteFileName", Slide("VoteFileName"))
        ValidatedSlide.Add("SlideGroupID", Slide("SlideGroupID"))
        ValidatedSlide.Add("Round", Slide("Round"))
        ' Collapses the position to a flag: "2" gives 1 and "0" gives 0. The text is compared with
        ' 0 through implicit numeric conversion.
        If Slide("RoundPosition") > 0 Then
            ValidatedSlide.Add("RoundPosition", 1)
        Else
            ValidatedSlide.Add("RoundPosition", 0)
        End If
        ValidatedSlide.Add("OrderNumber", Slide("OrderNumber"))
        Return ValidatedSlide
    End Function

    ''' <summary>
    ''' Returns the new group's row ID from DBQueryInsert. A duplicate name breaks the UNIQUE rule,
    ''' the insert throws inside the helper, and -1 is returned.
    ''' </summary>
    Function AddCustomSlideGroup(GroupName As String) As Integer
        Dim Inputs As New List(Of String)
        Inputs.Add(GroupName)
        Return DBQueryInsert(QueryInsertCustomSlideGroup, Inputs)
    End Function

    ''' <summary>
    ''' Stores one text entry for a slide. The insert result is not checked.
    ''' </summary>
    Public Sub AddSlideContentText(SlideID As Integer, SlideText As String)
        Dim Inputs As New List(Of String)
        Inputs.Add(SlideID)
        Inputs.Add(SlideText)
        Dim QueryResults As Integer = DBQueryInsert(QueryInsertCustomSlideText, Inputs)
    End Sub

    ''' <summary>
    ''' Does nothing if the source file does not exist. Otherwise it makes sure both folders exist,
    ''' copies the file in under a name that is not yet taken, and records that name against the
    ''' slide.
    ''' </summary>
    Public Sub AddSlideContentImage(SlideID As Integer, SlideImageLocation As String)
        Try
            If File.Exists(SlideImageLocation) Then
                If Directory.Exists(Controller.Preferences.ProjectFolderConfig) = False Then
                    Directory.CreateDirectory(Controller.Preferences.ProjectFolderConfig)
                End If

                If Directory.Exists(Controller.Preferences.ProjectFolderImagesCustomSlides) = False Then
                    Directory.CreateDirectory(Controller.Preferences.ProjectFolderImagesCustomSlides)
                End If

                Dim FileName As String = Path.GetFileName(SlideImageLocation)

                ' Collision example: if photo.jpg and photo 2.jpg are already in the folder, the
                ' counter starts at 2, finds photo 2.jpg taken, moves to 3, and the copy is saved
                ' as photo 3.jpg.
                If File.Exists(Controller.Preferences.ProjectFolderImagesCustomSlides & FileName) Then
                    'File exists with same name. Rename file to Name x.Ext where x is as large as it needs to be so we don't overwrite other files.
                    Dim NameCounter As Integer = 2
                    While File.Exists(Controller.Preferences.ProjectFolderImagesCustomSlides & Path.GetFileNameWithoutExtension(SlideImageLocation) & " " & NameCounter & Path.GetExtension(SlideImageLocation))
                        NameCounter = NameCounter + 1
                    End While
                    FileName = Path.GetFileNameWithoutExtension(SlideImageLocation) & " " & NameCounter & Path.GetExtension(SlideImageLocation)
                End If

                ' The copy happens before the insert. If the copy throws, no row is written; if
                ' the insert fails afterwards, the copied file stays in the folder.
                File.Copy(SlideImageLocation, Controller.Preferences.ProjectFolderImagesCustomSlides & FileName)
                Dim Inputs As New List(Of String)
                Inputs.Add(SlideID)
                Inputs.Add(FileName)
                Dim QueryResults As Integer = DBQueryInsert(QueryInsertCustomSlideImage, Inputs)
            End If
        Catch ex As Exception
            Controller.LogEvent("DatabaseController - AddSlideContentImage", ex)
            MessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Boolean and Integer arguments become text when added to the string list, so flags are stored
    ''' as "True" or "False", which ValidateCustomSlide can parse back. Returns the new slide's ID,
    ''' or -1 on failure.
    ''' </summary>
    Function AddSlide(SlideTitle As String, HideTitle As Boolean, Hidden As Boolean, FullScreen As Boolean, ImageFillType As String, VoteFileName As String, SlideGroupName As String, Round As String, RoundPosition As String, OrderNumber As Integer) As Integer
        Dim Inputs As New List(Of String)
        Inputs.Add(SlideTitle)
        Inputs.Add(HideTitle)
        Inputs.Add(Hidden)
        Inputs.Add(FullScreen)
        Inputs.Add(ImageFillType)
        Inputs.Add(VoteFileName)
        Inputs.Add(SlideGroupName)
        Inputs.Add(Round)
        Inputs.Add(RoundPosition)
        Inputs.Add(OrderNumber)
        Return DBQueryInsert(QueryInsertCustomSlide, Inputs)
    End Function

    ''' <summary>
    ''' The slide row is removed first. Its text and image rows are then removed by SlideID, which
    ''' does not depend on the slide row still existing.
    ''' </summary>
    Sub DeleteSlide(SlideID As Integer)
        Dim Inputs As New List(Of String)
        Inputs.Add(SlideID)
        Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlide, Inputs)
        DeleteSlideTextBySlideID(SlideID)
        DeleteSlideImagesBySlideID(SlideID)
    End Sub

    ''' <summary>
    ''' Removes only the group row. Slides still pointing at its ID keep that value, and they stop
    ''' matching any group-name join.
    ''' </summary>
    Sub DeleteSlideGroup(GroupName As String)
        Dim Inputs As New List(Of String)
        Inputs.Add(GroupName)
        Dim QueryResult As Integer = DBQueryNonReturn(QueryDeleteCustomSlideGroup, Inputs)
    End Sub

    ''' <summary>
    ''' Deletes slide by slide through DeleteSlide rather than with one SQL statement, so each
    ''' slide's image files and content rows are removed too. The group itself stays.
    ''' </summary>
    Sub DeleteSlidesBySlideGroup(GroupName As String)
        Dim Inputs As New List(Of String)
        Inputs.Add(GroupName)
        'Lets delete those images from the Media Custom Slides folder
        Dim Slides As List(Of Dictionary(Of String, String)) = GetCustomSlidesBySlideGroup(GroupName, False)
        For Each Slide In Slides
            DeleteSlide(Slide("ID"))
        Next

    End Sub

    ''' <summary>
    ''' Fetches the raw rows for the vote file and deletes each slide, together with its text, image
    ''' rows and image files.
    ''' </summary>
    Sub DeleteSlidesByVoteFile(VoteFileName As String)
        Dim Inputs As New List(Of String)
        Inputs.Add(VoteFileName)
        'Lets delete those images from the Media Custom Slides folder
        Dim Slides As List(Of Dictionary(Of String, String)) = GetCustomSlidesByVoteFile(VoteFileName, False)
        For Each Slide In Slides
            DeleteSlide(Slide("ID"))
        Next
    End Sub


    Public Sub DeleteSlideTextBySlideID(SlideID As Integer)
        Dim Inputs As New List(Of String)
        Inputs.Add(SlideID)
        Dim QueryResults As Integer = DBQueryNonReturn(QueryDeleteCustomSlideTextBySlideID, Inputs)
    End Sub

    ''' <summary>
    ''' Files are deleted before the rows, because the file names are read from those rows. If a
    ''' file delete throws, the loop stops, the rows are kept, and the error is logged and shown.
    ''' </summary>
    Public Sub DeleteSlideImagesBySlideID(SlideID As Integer)
        Try
            'Delete Images...
            For Each SlideImage As Dictionary(Of String, String) In GetSlideImageElements(SlideID)
                If File.Exists(Controller.Preferences.ProjectFolderImagesCustomSlides & SlideImage("ImageName")) Then
                    File.Delete(Controller.Preferences.ProjectFolderImagesCustomSlides & SlideImage("ImageName"))
                End If
            Next

            Dim Inputs As New List(Of String)
            Inputs.Add(SlideID)
            Dim QueryResults As Integer = DBQueryNonReturn(QueryDeleteCustomSlideImagesBySlideID, Inputs)
        Catch ex As Exception
            Controller.LogEvent("DatabaseController - DeleteSlideImageBySlideID", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' An unknown ImageID gives an empty dictionary, so reading ImageName throws. The catch then
    ''' logs and shows the error, and the row delete is not reached.
    ''' </summary>
    Public Sub DeleteSlideImageByImageID(ImageID As Integer)
        Try
            'Delete Image...
            Dim SlideImage As Dictionary(Of String, String) = GetSlideImageElementByImageID(ImageID)
            If File.Exists(Controller.Preferences.ProjectFolderImagesCustomSlides & SlideImage("ImageName")) Then
                File.Delete(Controller.Preferences.ProjectFolderImagesCustomSlides & SlideImage("ImageName"))
            End If

            Dim Inputs As New List(Of String)
            Inputs.Add(ImageID)
            Dim QueryResults As Integer = DBQueryNonReturn(QueryDeleteCustomSlideImageByImageID, Inputs)
        Catch ex As Exception
            Controller.LogEvent("DatabaseController - DeleteSlideImageBySlideID", ex.Message)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    Sub EditSlide(SlideID As Integer, SlideTitle As String, HideTitle As Boolean, Hidden As Boolean, FullScreen As Boolean, ImageFillType As String, VoteFileName As String, SlideGroupName As String, Round As String, RoundPosition As String)
        If SlideID > -1 Then
            Dim Inputs As New List(Of String)
            Inputs.Add(SlideTitle)
            Inputs.Add(HideTitle)
            Inputs.Add(Hidden)
            Inputs.Add(FullScreen)
            Inputs.Add(ImageFillType)
            Inputs.Add(VoteFileName)
            Inputs.Add(SlideGroupName)
            Inputs.Add(Round)
            Inputs.Add(RoundPosition)
            Inputs.Add(SlideID)
            Dim QueryResult As Integer = DBQueryNonReturn(QueryUpdateCustomSlide, Inputs)
        End If
    End Sub

    Sub EditCustomSlideOrderNumber(SlideID As Integer, OrderNumber As Integer)
        Dim Inputs As New List(Of String)
        Inputs.Add(OrderNumber)
        Inputs.Add(SlideID)
        Dim QueryResult As Integer = DBQueryNonReturn(QueryUpdateCustomSlideOrderNumber, Inputs)
    End Sub

    Sub EditVoteFileName(OldVoteFileName As String, NewVoteFileName As String)
        Dim Inputs As New List(Of String)
        Inputs.Add(NewVoteFileName)
        Inputs.Add(OldVoteFileName)
        Dim QueryResult As Integer = DBQueryNonReturn(QueryUpdateVoteFileName, Inputs)
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Records the version by inserting a new row, so GetDBVersion, which reads the highest ID,
    ''' sees it. The flag is raised around the insert because DBQueryInsert would otherwise start
    ''' validation from inside CreateCustomSlidesDB or ValidateAndSetupDB.
    ''' </summary>
    Public Sub UpdateDBVersion()
        SkipValidation = True
        Dim NewVersion As String = "1.1.0.0"
        If Not String.IsNullOrWhiteSpace(NewVersion) Then
            Dim Inputs As New List(Of String)
            Inputs.Add(NewVersion)
            Dim QueryResult As Integer = DBQueryInsert(QueryInsertDBVersion, Inputs)
        End If
        SkipValidation = False
    End Sub

    ''' <summary>
    ''' Opens a new connection per call and reads every row into dictionaries. Each column value is
    ''' stored as text, and NULL becomes an empty string. On an exception it closes the connection,
    ''' logs and shows the message, and returns whatever rows were collected, possibly none.
    ''' </summary>
    Private Function DBQuerySelect(Query As String, Optional Input1 As String = "", Optional Input2 As String = "", Optional Input3 As String = "") As List(Of Dictionary(Of String, String))
        ValidateAndSetupDB()
        Dim ListResults As New List(Of Dictionary(Of String, String))
        Dim Connection As New System.Data.SQLite.SQLiteConnection()
        Try
            Connection.ParseViaFramework = True
            Connection.ConnectionString = "Data Source=" & Controller.Preferences.ProjectFolderConfig & "Custom Slides.db;"
            Dim Command As New System.Data.SQLite.SQLiteCommand(Connection)
            Connection.Open()

            Command.CommandText = Query

            ' Every parameter the query names is bound, an empty string included, so an empty
            ' value is searched for as it is. Numbers reach here already converted to text, so 0
            ' becomes "0".
            If Query.Contains("@input1") Then Command.Parameters.Add(New System.Data.SQLite.SQLiteParameter("@input1", Input1))
            If Query.Contains("@input2") Then Command.Parameters.Add(New System.Data.SQLite.SQLiteParameter("@input2", Input2))
            If Query.Contains("@input3") Then Command.Parameters.Add(New System.Data.SQLite.SQLiteParameter("@input3", Input3))

            Dim SQLReader As System.Data.SQLite.SQLiteDataReader = Command.ExecuteReader()

            'Start reading lines
            While (SQLReader.Read()) 'read each record/row in the database
                Dim ThisResult As New Dictionary(Of String, String)
                'Handles storing the values from ths row
                For Field As Integer = 0 To SQLReader.FieldCount - 1 'For each row grab the columns
                    If Not IsDBNull(SQLReader(Field)) Then
                        ' Keys are the column names the reader reports. Aliased or aggregate
                        ' columns therefore use their expression text, such as MAX(OrderNumber).
                        ThisResult.Add(SQLReader.GetName(Field), SQLReader(Field))
                    Else
                        ThisResult.Add(SQLReader.GetName(Field), "")
                    End If
                Next
                ListResults.Add(ThisResult)
            End While

            Connection.Close()
            Return ListResults
        Catch ex As Exception
            Connection.Close()
            Controller.LogEvent("DatabaseControllerCustomSlides - DBQuerySelect", ex)
            MessageBox.Show(ex.Message, "Error")
            Return ListResults
        End Try
    End Function

    Private Function DBQueryInsert(Query As String, InputList As List(Of String)) As Integer
        ValidateAndSetupDB()
        Dim Results As Integer = -1
        Dim Connection As New System.Data.SQLite.SQLiteConnection()
        Try
            Connection.ParseViaFramework = True
            Connection.ConnectionString = "Data Source=" & Controller.Preferences.ProjectFolderConfig & "Custom Slides.db;"
            Dim Command As New System.Data.SQLite.SQLiteCommand(Connection)
            Connection.Open()

            Command.CommandText = Query
            Dim Incrementor As Integer = 1
            For Each Item As String In InputList
                Command.Parameters.Add(New System.Data.SQLite.SQLiteParameter("@input" & Incrementor, Item))
                Incrementor = Incrementor + 1
            Next

            Results = Command.ExecuteNonQuery

            ' Zero affected rows leaves 0 as the result. Otherwise the connection's last inserted
            ' row ID replaces the count and is narrowed from Long to Integer.
            If Results > 0 Then
                Results = Connection.LastInsertRowId
            End If


            Connection.Close()
            Return Results
        Catch ex As Exception
            Controller.LogEvent("DatabaseControllerCustomSlides - DBQueryInsert", ex)
            MessageBox.Show(ex.Message, "Error")
            Connection.Close()
            Return Results
        End Try
    End Function

    ''' <summary>
    ''' Same positional binding as DBQueryInsert. Returns the affected-row count from
    ''' ExecuteNonQuery, or -1 after an exception, which is the value ValidateAndSetupDB checks
    ''' before recording an upgrade.
    ''' </summary>
    Private Function DBQueryNonReturn(Query As String, InputList As List(Of String)) As Integer
        ValidateAndSetupDB()
        Dim Results As Integer = -1
        Dim Connection As New System.Data.SQLite.SQLiteConnection()
        Try
            Connection.ParseViaFramework = True
            Connection.ConnectionString = "Data Source=" & Controller.Preferences.ProjectFolderConfig & "Custom Slides.db;"
            Dim Command As New System.Data.SQLite.SQLiteCommand(Connection)
            Connection.Open()

            Command.CommandText = Query
            Dim Incrementor As Integer = 1
            For Each Item As String In InputList
                Command.Parameters.Add(New System.Data.SQLite.SQLiteParameter("@input" & Incrementor, Item))
                Incrementor = Incrementor + 1
            Next
            Results = Command.ExecuteNonQuery
            Connection.Close()
            Return Results
        Catch ex As Exception
            Controller.LogEvent("DatabaseControllerCustomSlides - DBQueryNonReturn", ex)
            MessageBox.Show(ex.Message, "Error")
            Connection.Close()
            Return Results
        End Try
    End Function

    ''' <summary>
    ''' Acts only when the file is still absent and the project folder exists, creating the config
    ''' folder if needed. CreateFile writes an empty database file, and each CREATE TABLE then runs
    ''' as its own command on one open connection.
    ''' </summary>
    Private Sub CreateCustomSlidesDB()
        Dim Connection As New System.Data.SQLite.SQLiteConnection()
        Try
            If Not File.Exists(Controller.Preferences.ProjectFolderConfig & "Custom Slides.db") And Directory.Exists(Controller.Preferences.ProjectFolder) Then
                If Directory.Exists(Controller.Preferences.ProjectFolderConfig) = False Then
                    Directory.CreateDirectory(Controller.Preferences.ProjectFolderConfig)
                End If
                System.Data.SQLite.SQLiteConnection.CreateFile(Controller.Preferences.ProjectFolderConfig & "Custom Slides.db")

                Connection.ParseViaFramework = True
                Connection.ConnectionString = "Data Source=" & Controller.Preferences.ProjectFolderConfig & "Custom Slides.db;"

                Dim Command As New System.Data.SQLite.SQLiteCommand(Connection)
                Dim Result As Integer
                Connection.Open()
                Command.CommandText = QueryCreateTableCustomSlides
                Result = Command.ExecuteNonQuery
                Command.CommandText = QueryCreateTableCustomSlideText
                Result = Command.ExecuteNonQuery
                Command.CommandText = QueryCreateTableCustomSlideImage
                Result = Command.ExecuteNonQuery
                Command.CommandText = QueryCreateTableCustomSlideGroups
                Result = Command.ExecuteNonQuery
                Command.CommandText = QueryCreateTableDBSettings
                Result = Command.ExecuteNonQuery
                Connection.Close()

                UpdateDBVersion()
            End If
        Catch ex As Exception
            Controller.LogEvent("DatabaseControllerCustomSlides - CreateCustomSlidesDB", ex)
            MessageBox.Show(ex.Message, "Error")
            Connection.Close()
        End Try
    End Sub

#End Region

End Class
