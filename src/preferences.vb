' Keeps every slideshow setting in a private field with a default value, exposes each through a
' property, and moves the values between memory and key=value text files. The constructor loads in
' a fixed order: ReloadAppDataPreferences first restores the project folder, then
' ReloadLastOpenedDetails runs, and only if that folder exists is its Config folder created, an
' older pref.config in the folder root moved into it, and ReloadPreferences run. Each loader reads
' its file through Controller.ConvertPreferenceFile and replaces a field only when the key is
' present and the value passes a check, so absent or rejected entries keep the current value.
' Saving is explicit: SavePreferences rewrites the project file, SaveAppDataPreferences rewrites
' proj.config, and UpdateLastOpenedDetails rewrites the last-opened file. Only the ProjectFolder,
' AutoUpdateSkipVersion and PreviousNewsMessageID setters save at once; all other setters change
' memory only until SavePreferences is called.
Imports System.Windows

''' <summary>
''' Holds the slideshow settings in memory and saves them to three files. Config\pref.config in the
''' project folder holds the presentation settings. Under the user's application data
''' PelveTec folder, proj.config holds the project folder and optional values, and
''' pref.config holds the last-opened details. The two files named pref.config hold different keys
''' and are read by different methods.
''' </summary>
Public Class Preferences
    ''' <summary>
    ''' Each Preferences instance creates its own Controller. It is used to log errors and to turn a
    ''' config file into a Dictionary(Of String, Object) for the Reload methods. Field initializers
    ''' run before the body of New, so it is ready when the constructor starts loading.
    ''' </summary>
    Private Controller As New Controller

    ''' <summary>
    ''' Empty means not set. Every ProjectFolder* path property appends a part that begins with a
    ''' backslash, so a stored "C:\Show" gives "C:\Show\Images\". The value comes from proj.config
    ''' through ReloadAppDataPreferences, or from the ProjectFolder setter.
    ''' </summary>
    Private PrefProjectFolder As String = "" 'Location of project folder

    ''' <summary>
    ''' Starts as today and changes only in ReloadLastOpenedDetails and UpdateLastOpenedDetails.
    ''' Both assign a short date string, which VB converts back to a Date, so only the date part is
    ''' kept.
    ''' </summary>
    Private PrefLastOpenedDate As Date = Date.Today
    ''' <summary>
    ''' Stays empty unless the AppData pref.config has a LastOpenedVersion key.
    ''' UpdateLastOpenedDetails writes that key but does not change this field.
    ''' </summary>
    Private PrefLastOpenedVersion As String = ""
    ''' <summary>
    ''' Written to proj.config by every SaveAppDataPreferences call and read back only when
    ''' IsNumeric accepts the stored text.
    ''' </summary>
    Private PrefPreviousNewsMessageID As Integer = -1 'The ID of the latest news message checked
    ''' <summary>
    ''' Held as text and written to proj.config on every SaveAppDataPreferences call.
    ''' ReloadAppDataPreferences ignores a blank stored value, so the "-1" default then stays.
    ''' </summary>
    Private PrefAutoUpdateSkipVersion As String = "-1" 'The version number an auto-update is available for but the user has chosen not to update at that time

    ''' <summary>
    ''' The fields from here down are the presentation settings that SavePreferences writes to
    ''' Config\pref.config. ResetToDefaults repeats these initial values, except the six
    ''' ShowTutorial flags, so a changed default has to be edited in both places.
    ''' </summary>
    Private PrefFullScreen As Boolean = True
    Private PrefStartOnLeaderboardMidPresentation As Boolean = False
    Private PrefPlayerImagesMatchVotes As Boolean = True
    Private PrefPlayerImagesLeaderboards As Boolean = False
    Private PrefPlayerImagesFinalResults As Boolean = True
    ''' <summary>
    ''' ReloadPreferences accepts a stored colour only if it begins with "#" and the rest parses as
    ''' a hexadecimal Integer. The ThemeColour1 and ThemeColour2 setters store any text.
    ''' </summary>
    Private PrefThemeColour1 As String = "#0000B9"
    Private PrefThemeColour2 As String = "#CECEFF"
    Private PrefUseGradient As Boolean = True
    ''' <summary>
    ''' The BackgroundOpacity setter and ReloadPreferences both keep this between 0 and 1 by
    ''' ignoring any value outside that range.
    ''' </summary>
    Private PrefBackgroundOpacity As Double = 0.7 'A value between 0 and 1
    Private PrefOpacityOnSlideBackgrounds As Boolean = False
    Private PrefModifyVotesShowLeaderboard As Boolean = True
    Private PrefFinalResultsWhenHidden As Boolean = True
    ''' <summary>
    ''' No range is enforced. The setter stores any Integer, and the loader stores any value
    ''' Integer.TryParse accepts.
    ''' </summary>
    Private PrefAutoHideTotalsRound As Integer = -1
    ''' <summary>
    ''' The setter and the loader each accept only "Always", "WhenTotalsHidden" or "Never".
    ''' </summary>
    Private PrefHideLeaderboard As String = "Never"
    Private PrefShowGettingStartedWindow As Boolean = True
    Private PrefHideButtons As Boolean = False
    ''' <summary>
    ''' ReloadPreferences accepts only "Show", "Obscure" or "Hide" from the file, but the
    ''' VotesBeforeReveal setter stores any text.
    ''' </summary>
    Private PrefVotesBeforeReveal As String = "Show"
    Private PrefMaxPlayers As Integer = 10
    ''' <summary>
    ''' DisplayOrder and RevealOrder each take only "Asc" or "Desc"; the setters and the loader
    ''' ignore anything else.
    ''' </summary>
    Private PrefDisplayOrder As String = "Asc"
    Private PrefRevealOrder As String = "Asc"
    ''' <summary>
    ''' The setter and the loader each accept only -1, 0, 1, 3 or 5. The default is taken from the
    ''' Constants.FinalResultsHoistPlayers enumeration, as ResetToDefaults also does.
    ''' </summary>
    Private PrefFinalResultsPlayersToShow As Integer = Constants.FinalResultsHoistPlayers.TopThree
    Private PrefFinalResultsShowBackgroundImage As Boolean = False
    ''' <summary>
    ''' Both font names reject null, empty and whitespace-only values in the setter and the loader;
    ''' any other text is kept as given.
    ''' </summary>
    Private PrefFontHeadings As String = "Cambria"
    Private PrefFontVotes As String = "Cambria"

    ''' <summary>
    ''' ReloadPreferences normalises the stored text to "Logo", "Sponsor" or "None". The setter
    ''' stores any text.
    ''' </summary>
    Private PrefHeaderImage As String = "Logo"
    ''' <summary>
    ''' Besides "Logo", "Sponsor" and "None", the loader can leave this as the combined value
    ''' "Logo,Sponsor".
    ''' </summary>
    Private PrefBottomImage As String = "Sponsor"
    Private PrefImageGroupBackground As String = "Default"
    Private PrefImageGroupSponsor As String = "Default"
    Private PrefImageGroupPlayer As String = "Default"
    ''' <summary>
    ''' Only "Large" or "Small" is accepted, by the setter and by the loader.
    ''' </summary>
    Private PrefImageBarSize As String = "Large"
    ''' <summary>
    ''' Eight hex digits after "#". The loader's hex check parses "FF000000" into an Integer (a
    ''' negative one), so eight digits pass, while nine or more overflow and are rejected.
    ''' </summary>
    Private PrefTextColour As String = "#FF000000"

    ''' <summary>
    ''' In seconds as far as the setter's 0.5 to 3600 clamp shows. ReloadPreferences assigns the
    ''' parsed file value straight to this field without going through that setter.
    ''' </summary>
    Private PrefAutoRunInterval As Double = 2
    Private PrefAutoRunPauseOnFinalResults As Boolean = True
    Private PrefAutoRunPauseOnCustomSlide As Boolean = False
    Private PrefAutoRunStartOnLoad As Boolean = False

    ''' <summary>
    ''' ResetToDefaults does not assign these six tutorial flags, so they keep their current values
    ''' through a reset. SavePreferences and ReloadPreferences still write and read them.
    ''' </summary>
    Private PrefShowTutorialGettingStarted As Boolean = True
    Private PrefShowTutorialPresentationPreferences As Boolean = True
    Private PrefShowTutorialImages As Boolean = True
    Private PrefShowTutorialCustomSlides As Boolean = True
    Private PrefShowTutorialSchedule As Boolean = True
    Private PrefShowTutorialEnteringVotes As Boolean = True

#Region "Public Properties"
    ''' <summary>
    ''' Setting this rewrites proj.config at once. If the folder cannot be found, an error box is
    ''' shown, but the value stays in memory and is still written.
    ''' </summary>
    Public Property ProjectFolder() As String
        Get
            Return PrefProjectFolder
        End Get
        Set(value As String)
            ' Assigned before the save because SaveAppDataPreferences reads the field, not the
            ' incoming value.
            PrefProjectFolder = value
            SaveAppDataPreferences() 'PrefProjectFolder held in AppData
        End Set
    End Property

    ''' <summary>
    ''' Saving rewrites all of proj.config, so the current project folder and news ID are written
    ''' again with this value.
    ''' </summary>
    Public Property AutoUpdateSkipVersion() As String
        Get
            Return PrefAutoUpdateSkipVersion
        End Get
        Set(value As String) 'Only users can set this value directly, so save
            PrefAutoUpdateSkipVersion = value
            SaveAppDataPreferences() 'PrefAutoUpdateSkipVersion held in AppData
        End Set
    End Property

    ''' <summary>
    ''' Like AutoUpdateSkipVersion, each assignment rewrites the whole of proj.config.
    ''' </summary>
    Public Property PreviousNewsMessageID() As Integer
        Get
            Return PrefPreviousNewsMessageID
        End Get
        Set(value As Integer)
            PrefPreviousNewsMessageID = value
            SaveAppDataPreferences() 'PrefPreviousNewsMessageID held in AppData
        End Set
    End Property

    ''' <summary>
    ''' The String property wraps a Date field, so the getter converts the date to text in the
    ''' current culture. The field changes only through ReloadLastOpenedDetails and
    ''' UpdateLastOpenedDetails; values assigned here are not stored.
    ''' </summary>
    Public Property LastOpenedDate() As String
        Get
            Return PrefLastOpenedDate
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' The value comes only from ReloadLastOpenedDetails; values assigned here are not stored.
    ''' </summary>
    Public Property LastOpenedVersion() As String
        Get
            Return PrefLastOpenedVersion
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' No format check here. The "#"-plus-hex check is applied only when the value is loaded from
    ''' file.
    ''' </summary>
    Public Property ThemeColour1() As String
        Get
            Return PrefThemeColour1
        End Get
        Set(value As String)
            PrefThemeColour1 = value
        End Set
    End Property

    Public Property ThemeColour2() As String
        Get
            Return PrefThemeColour2
        End Get
        Set(value As String)
            PrefThemeColour2 = value
        End Set
    End Property

    ''' <summary>
    ''' The property is a String over a Boolean field, so the getter gives "True" or "False" and the
    ''' setter converts by VB rules. "True", "false" or numeric text such as "1" convert; other text
    ''' raises an InvalidCastException to the caller.
    ''' </summary>
    Public Property UseGradient() As String
        Get
            Return PrefUseGradient
        End Get
        Set(value As String)
            PrefUseGradient = value
        End Set
    End Property

    Public Property BackgroundOpacity() As Double
        Get
            Return PrefBackgroundOpacity
        End Get
        Set(value As Double)
            ' Out-of-range input is ignored, not clamped: 1.2 or -0.1 leaves the previous value.
            ' NaN fails both comparisons and is ignored too.
            If (value >= 0 And value <= 1) Then
                PrefBackgroundOpacity = value
            End If
        End Set
    End Property

    Public Property OpacityOnSlideBackgrounds() As Boolean
        Get
            Return PrefOpacityOnSlideBackgrounds
        End Get
        Set(value As Boolean)
            PrefOpacityOnSlideBackgrounds = value
        End Set
    End Property

    Public Property FullScreen() As Boolean
        Get
            Return PrefFullScreen
        End Get
        Set(value As Boolean)
            PrefFullScreen = value
        End Set
    End Property

    Public Property StartOnLeaderboardMidPresentation() As Boolean
        Get
            Return PrefStartOnLeaderboardMidPresentation
        End Get
        Set(value As Boolean)
            PrefStartOnLeaderboardMidPresentation = value
        End Set
    End Property

    Public Property PlayerImagesMatchVotes() As Boolean
        Get
            Return PrefPlayerImagesMatchVotes
        End Get
        Set(value As Boolean)
            PrefPlayerImagesMatchVotes = value
        End Set
    End Property

    Public Property PlayerImagesLeaderboards() As Boolean
        Get
            Return PrefPlayerImagesLeaderboards
        End Get
        Set(value As Boolean)
            PrefPlayerImagesLeaderboards = value
        End Set
    End Property

    Public Property PlayerImagesFinalResults() As Boolean
        Get
            Return PrefPlayerImagesFinalResults
        End Get
        Set(value As Boolean)
            PrefPlayerImagesFinalResults = value
        End Set
    End Property

    Public Property ModifyVotesShowLeaderboard() As Boolean
        Get
            Return PrefModifyVotesShowLeaderboard
        End Get
        Set(value As Boolean)
            PrefModifyVotesShowLeaderboard = value
        End Set
    End Property

    Public Property FinalResultsWhenHidden() As Boolean
        Get
            Return PrefFinalResultsWhenHidden
        End Get
        Set(value As Boolean)
            PrefFinalResultsWhenHidden = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is stored, including negatives other than the -1 default.
    ''' </summary>
    Public Property AutoHideTotalsRound() As Integer
        Get
            Return PrefAutoHideTotalsRound
        End Get
        Set(value As Integer)
            PrefAutoHideTotalsRound = value
        End Set
    End Property

    Public Property HideLeaderboard() As String
        Get
            Return PrefHideLeaderboard
        End Get
        Set(value As String)
            ' Any text other than the three listed values is ignored, and the previous value
            ' stays.
            If value = "Always" _
                Or value = "WhenTotalsHidden" _
                Or value = "Never" Then
                PrefHideLeaderboard = value
            End If
        End Set
    End Property

    Public Property ShowGettingStartedWindow() As Boolean
        Get
            Return PrefShowGettingStartedWindow
        End Get
        Set(value As Boolean)
            PrefShowGettingStartedWindow = value
        End Set
    End Property

    Public Property HideButtons() As Boolean
        Get
            Return PrefHideButtons
        End Get
        Set(value As Boolean)
            PrefHideButtons = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike ReloadPreferences, this setter does not restrict the value to "Show", "Obscure" or
    ''' "Hide".
    ''' </summary>
    Public Property VotesBeforeReveal() As String
        Get
            Return PrefVotesBeforeReveal
        End Get
        Set(value As String)
            PrefVotesBeforeReveal = value
        End Set
    End Property

    ''' <summary>
    ''' No bounds check: zero or negative counts are stored as given.
    ''' </summary>
    Public Property MaxPlayers() As Integer
        Get
            Return PrefMaxPlayers
        End Get
        Set(value As Integer)
            PrefMaxPlayers = value
        End Set
    End Property

    Public Property DisplayOrder() As String
        Get
            Return PrefDisplayOrder
        End Get
        Set(value As String)
            ' For example, "Ascending" is ignored and the current "Asc" or "Desc" stays.
            If value = "Asc" Or value = "Desc" Then
                PrefDisplayOrder = value
            End If
        End Set
    End Property

    Public Property RevealOrder() As String
        Get
            Return PrefRevealOrder
        End Get
        Set(value As String)
            If value = "Asc" Or value = "Desc" Then
                PrefRevealOrder = value
            End If
        End Set
    End Property

    Public Property FinalResultsPlayersToShow() As Integer
        Get
            Return PrefFinalResultsPlayersToShow
        End Get
        Set(value As Integer)
            ' Any other count is ignored, so assigning 2 or 10 leaves the previous value in place.
            If value = -1 Or value = 0 Or value = 1 Or value = 3 Or value = 5 Then
                PrefFinalResultsPlayersToShow = value
            End If
        End Set
    End Property

    Public Property FinalResultsShowBackgroundImage() As Boolean
        Get
            Return PrefFinalResultsShowBackgroundImage
        End Get
        Set(value As Boolean)
            PrefFinalResultsShowBackgroundImage = value
        End Set
    End Property

    Public Property FontHeadings() As String
        Get
            Return PrefFontHeadings
        End Get
        Set(value As String)
            ' A whitespace-only name such as "  " is rejected, so a blank font is never stored.
            If Not (String.IsNullOrWhiteSpace(value)) Then
                PrefFontHeadings = value
            End If
        End Set
    End Property

    Public Property FontVotes() As String
        Get
            Return PrefFontVotes
        End Get
        Set(value As String)
            If Not (String.IsNullOrWhiteSpace(value)) Then
                PrefFontVotes = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored without the Logo/Sponsor/None normalisation that ReloadPreferences applies.
    ''' </summary>
    Public Property HeaderImage() As String
        Get
            Return PrefHeaderImage
        End Get
        Set(value As String)
            PrefHeaderImage = value
        End Set
    End Property

    Public Property BottomImage() As String
        Get
            Return PrefBottomImage
        End Get
        Set(value As String)
            PrefBottomImage = value
        End Set
    End Property

    ''' <summary>
    ''' Any text is stored, including empty. Only the loader skips blank group names.
    ''' </summary>
    Public Property ImageGroupBackground() As String
        Get
            Return PrefImageGroupBackground
        End Get
        Set(value As String)
            PrefImageGroupBackground = value
        End Set
    End Property

    Public Property ImageGroupSponsor() As String
        Get
            Return PrefImageGroupSponsor
        End Get
        Set(value As String)
            PrefImageGroupSponsor = value
        End Set
    End Property

    Public Property ImageGroupPlayer() As String
        Get
            Return PrefImageGroupPlayer
        End Get
        Set(value As String)
            PrefImageGroupPlayer = value
        End Set
    End Property

    Public Property ImageBarSize() As String
        Get
            Return PrefImageBarSize
        End Get
        Set(value As String)
            ' Any value other than "Large" or "Small" is ignored.
            If value = "Large" Or value = "Small" Then
                PrefImageBarSize = value
            End If
        End Set
    End Property

    Public Property TextColour() As String
        Get
            Return PrefTextColour
        End Get
        Set(value As String)
            PrefTextColour = value
        End Set
    End Property

    Public Property AutoRunInterval() As Double
        Get
            Return PrefAutoRunInterval
        End Get
        Set(value As Double)
            ' Values are clamped into 0.5 to 3600: 0.2 becomes 0.5, 5000 becomes 3600, and 10
            ' stays 10. NaN matches none of the three branches, so the previous value stays.
            If (value >= 0.5 And value <= 3600) Then
                PrefAutoRunInterval = value
            ElseIf (value < 0.5) Then
                PrefAutoRunInterval = 0.5
            ElseIf (value > 3600) Then
                PrefAutoRunInterval = 3600
            End If
        End Set
    End Property

    Public Property AutoRunStartOnLoad() As Boolean
        Get
            Return PrefAutoRunStartOnLoad
        End Get
        Set(value As Boolean)
            PrefAutoRunStartOnLoad = value
        End Set
    End Property

    Public Property AutoRunPauseOnFinalResults() As Boolean
        Get
            Return PrefAutoRunPauseOnFinalResults
        End Get
        Set(value As Boolean)
            PrefAutoRunPauseOnFinalResults = value
        End Set
    End Property

    Public Property AutoRunPauseOnCustomSlide() As Boolean
        Get
            Return PrefAutoRunPauseOnCustomSlide
        End Get
        Set(value As Boolean)
            PrefAutoRunPauseOnCustomSlide = value
        End Set
    End Property

    Public Property ShowTutorialGettingStarted() As Boolean
        Get
            Return PrefShowTutorialGettingStarted
        End Get
        Set(value As Boolean)
            PrefShowTutorialGettingStarted = value
        End Set
    End Property

    Public Property ShowTutorialPresentationPreferences() As Boolean
        Get
            Return PrefShowTutorialPresentationPreferences
        End Get
        Set(value As Boolean)
            PrefShowTutorialPresentationPreferences = value
        End Set
    End Property

    Public Property ShowTutorialImages() As Boolean
        Get
            Return PrefShowTutorialImages
        End Get
        Set(value As Boolean)
            PrefShowTutorialImages = value
        End Set
    End Property

    Public Property ShowTutorialCustomSlides() As Boolean
        Get
            Return PrefShowTutorialCustomSlides
        End Get
        Set(value As Boolean)
            PrefShowTutorialCustomSlides = value
        End Set
    End Property

    Public Property ShowTutorialSchedule() As Boolean
        Get
            Return PrefShowTutorialSchedule
        End Get
        Set(value As Boolean)
            PrefShowTutorialSchedule = value
        End Set
    End Property

    Public Property ShowTutorialEnteringVotes() As Boolean
        Get
            Return PrefShowTutorialEnteringVotes
        End Get
        Set(value As Boolean)
            PrefShowTutorialEnteringVotes = value
        End Set
    End Property

    ''' <summary>
    ''' This and the ProjectFolder* properties below are computed from PrefProjectFolder; their
    ''' setters store nothing. With no folder set, this returns "\Images\", a path rooted at the
    ''' current drive.
    ''' </summary>
    Public Property ProjectFolderImages() As String
        Get
            Return PrefProjectFolder + "\Images\"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property ProjectFolderImagesBackground() As String
        Get
            Return PrefProjectFolder + "\Images\Background\"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property ProjectFolderImagesSponsor() As String
        Get
            Return PrefProjectFolder + "\Images\Sponsor\"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property ProjectFolderImagesPlayer() As String
        Get
            Return PrefProjectFolder + "\Images\Player\"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property ProjectFolderImagesLogo() As String
        Get
            Return PrefProjectFolder + "\Images\Logo\"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property ProjectFolderVotes() As String
        Get
            Return PrefProjectFolder + "\Votes\"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property ProjectFolderVoteArchives() As String
        Get
            Return PrefProjectFolder + "\Votes\Archives\"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Ends with a backslash. Callers append both "pref.config" and "\pref.config"; Windows path
    ''' handling treats the doubled separator as one, so both name the same file.
    ''' </summary>
    Public Property ProjectFolderConfig() As String
        Get
            Return PrefProjectFolder + "\Config\"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' The custom slide images folder sits inside Config, not under Images like the other image
    ''' folders.
    ''' </summary>
    Public Property ProjectFolderImagesCustomSlides() As String
        Get
            Return PrefProjectFolder + "\Config\Custom Slide Images\"
        End Get
        Set(value As String)

        End Set
    End Property

#End Region

#Region "Save/Load Functions"
    ''' <summary>
    ''' Writes one Key=Value line per presentation setting. The keys must match the ones
    ''' ReloadPreferences looks up, or a value will save but never load back. The project folder and
    ''' last-opened values are not written here.
    ''' </summary>
    Public Sub SavePreferences()
        '''<summary>Saves the preferences into a .config file in the project folder</summary>
        '''

        Dim TempPrefs As String = ""

        ' Booleans are written with ToString, giving "True" or "False", which Boolean.TryParse
        ' accepts when the file is read back.
        TempPrefs = "FullScreen=" & PrefFullScreen.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "HideButtons=" & PrefHideButtons.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "VotesBeforeReveal=" & PrefVotesBeforeReveal.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "StartOnLeaderboardMidPresentation=" & PrefStartOnLeaderboardMidPresentation.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "PlayerImagesMatchVotes=" & PrefPlayerImagesMatchVotes.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "PlayerImagesLeaderboards=" & PrefPlayerImagesLeaderboards.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "PlayerImagesFinalResults=" & PrefPlayerImagesFinalResults.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ThemeColour1=" & PrefThemeColour1.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ThemeColour2=" & PrefThemeColour2.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "UseGradient=" & PrefUseGradient.ToString() & Environment.NewLine
        ' Double.ToString uses the current culture, so 0.7 may be written as "0,7".
        ' ReloadPreferences parses with the current culture too, so the value reads back on the
        ' same machine settings.
        TempPrefs = TempPrefs & "BackgroundOpacity=" & PrefBackgroundOpacity.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "OpacityOnSlideBackgrounds=" & PrefOpacityOnSlideBackgrounds.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ModifyVotesShowLeaderboard=" & PrefModifyVotesShowLeaderboard.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "FinalResultsWhenHidden=" & PrefFinalResultsWhenHidden.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "FinalResultsShowBackgroundImage=" & PrefFinalResultsShowBackgroundImage.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "AutoHideTotalsRound=" & PrefAutoHideTotalsRound.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "HideLeaderboard=" & PrefHideLeaderboard.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ShowGettingStartedWindow=" & PrefShowGettingStartedWindow.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "MaxPlayers=" & PrefMaxPlayers.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "DisplayOrder=" & PrefDisplayOrder.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "RevealOrder=" & PrefRevealOrder.ToString() & Environment.NewLine
        ' Written as the plain Integer, for example "-1" or "3", matching the set of values the
        ' loader accepts.
        TempPrefs = TempPrefs & "FinalResultsPlayersToShow=" & PrefFinalResultsPlayersToShow.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "FontHeadings=" & PrefFontHeadings.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "FontVotes=" & PrefFontVotes.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "HeaderImage=" & PrefHeaderImage.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "BottomImage=" & PrefBottomImage.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ImageGroupBackground=" & PrefImageGroupBackground.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ImageGroupSponsor=" & PrefImageGroupSponsor.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ImageGroupPlayer=" & PrefImageGroupPlayer.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ImageBarSize=" & PrefImageBarSize.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "TextColour=" & PrefTextColour.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "AutoRunInterval=" & PrefAutoRunInterval.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "AutoRunStartOnLoad=" & PrefAutoRunStartOnLoad.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "AutoRunPauseOnFinalResults=" & PrefAutoRunPauseOnFinalResults.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "AutoRunPauseOnCustomSlide=" & PrefAutoRunPauseOnCustomSlide.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ShowTutorialGettingStarted=" & PrefShowTutorialGettingStarted.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ShowTutorialPresentationPreferences=" & PrefShowTutorialPresentationPreferences.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ShowTutorialImages=" & PrefShowTutorialImages.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ShowTutorialCustomSlides=" & PrefShowTutorialCustomSlides.ToString() & Environment.NewLine
        TempPrefs = TempPrefs & "ShowTutorialSchedule=" & PrefShowTutorialSchedule.ToString() & Environment.NewLine
        ' The last line has no trailing newline, so the file ends straight after the final value.
        TempPrefs = TempPrefs & "ShowTutorialEnteringVotes=" & PrefShowTutorialEnteringVotes.ToString()


        Try
            ' Directory.Exists returns False for an empty path, so an unset folder fails here too.
            ' And evaluates both sides.
            If (IO.Directory.Exists(ProjectFolder) And Not (String.IsNullOrWhiteSpace(PrefProjectFolder))) Then
                'Create Config folder if needed
                If (Not (IO.Directory.Exists(ProjectFolderConfig))) Then
                    ' CreateDirectory also creates any missing parent folders and does nothing if
                    ' the folder already exists.
                    IO.Directory.CreateDirectory(ProjectFolderConfig)
                End If
                ' Overwrites the whole file, so any key not in TempPrefs is dropped from it.
                IO.File.WriteAllText(ProjectFolderConfig & "\pref.config", TempPrefs)
            Else
                ' On this path nothing is written and the in-memory values stay as they are, so
                ' the user can set a folder and save again.
                Controller.LogEvent("Preferences - SavePreferences", "Preferences cannot be saved as Project Folder is either not set or doesn't exist.")
                MessageBox.Show("Preferences cannot be saved as Project Folder is either not set or doesn't exist.", "Error")
            End If

        Catch ex As Exception
            ' Errors are logged and shown, not rethrown, so callers cannot tell whether the save
            ' succeeded.
            Controller.LogEvent("Preferences - SavePreferences", ex.Message)
            MessageBox.Show(ex.Message, "Error")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites proj.config in full with the project folder and the two optional values. The
    ''' ProjectFolder line is written whenever a folder is set, even one that cannot be found for
    ''' now, such as on a detached drive, so the stored folder is not forgotten.
    ''' </summary>
    Public Sub SaveAppDataPreferences()
        '''<summary>Saves the project folder preference</summary>
        '''

        Dim TempString As String = ""
        ' The PelveTec folder is created only on this branch. The write at the end is outside any
        ' Try, so an IO failure there is raised to the caller, such as one of the three property
        ' setters.
        If Not (String.IsNullOrEmpty(PrefProjectFolder)) And IO.Directory.Exists(PrefProjectFolder) Then
            Try
                ' For example, with the folder "C:\Show" this line is "ProjectFolder=C:\Show".
                TempString = "ProjectFolder=" & PrefProjectFolder
                If (Not (IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec"))) Then
                    IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec")
                End If
            Catch ex As Exception
                Controller.LogEvent("Preferences - SaveAppDataPreferences", ex.Message)
                MessageBox.Show(ex.Message, "Error")
            End Try
        Else
            ' When no folder is set, TempString stays empty and the file begins with a newline
            ' followed by the optional lines. The message box is shown both when no folder is set
            ' and when the folder is missing.
            If Not String.IsNullOrEmpty(PrefProjectFolder) Then TempString = "ProjectFolder=" & PrefProjectFolder
            MessageBox.Show("Project Folder could not be set as it could not be found", "Error")
        End If

        'Write any optional preferences that have been set
        TempString = TempString & Environment.NewLine & "AutoUpdateSkipVersion=" & PrefAutoUpdateSkipVersion
        ' The Integer is joined as text with &, so the default is written as
        ' "PreviousNewsMessageID=-1".
        TempString = TempString & Environment.NewLine & "PreviousNewsMessageID=" & PrefPreviousNewsMessageID
        ' Overwrites proj.config in full, so all three keys are written together each time and
        ' none of them can be saved on its own.
        IO.File.WriteAllText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\proj.config", TempString)
    End Sub

    ''' <summary>
    ''' Writes today's date and the running application version to the AppData pref.config,
    ''' replacing its contents.
    ''' </summary>
    Public Sub UpdateLastOpenedDetails()
        '''<summary>Updates the file holding the Last Opened Date</summary>
        '''   
        Dim TempString As String
        Try
            ' Uses the fixed yyyy-MM-dd format so the stored text does not depend on the user's
            ' regional date settings.
            TempString = "LastOpenedDate=" & Date.Today.ToString("yyyy-MM-dd") & Environment.NewLine
            ' My.Application.Info.Version.ToString gives the four-part major.minor.build.revision
            ' text of the running assembly.
            TempString = TempString & "LastOpenedVersion=" & My.Application.Info.Version.ToString()
            If (Not (IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec"))) Then
                IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec")
            End If
            IO.File.WriteAllText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\pref.config", TempString)
            ' Updated only after the write succeeds; if the write throws, the field keeps its
            ' previous date. LastOpenedVersion is not updated here.
            PrefLastOpenedDate = Date.Today.ToShortDateString() 'Update variable too
        Catch ex As Exception
            ' The error is shown but not logged, unlike the other save methods.
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Needs the project folder to exist. If Config\pref.config is missing, ResetToDefaults runs
    ''' and its SavePreferences call creates the file. Otherwise each key replaces its field only
    ''' when present and valid, so fields keep any earlier values rather than returning to defaults.
    ''' </summary>
    Public Sub ReloadPreferences()
        '''<summary>Loads the preferences from the project .config file</summary>
        '''
        Dim sPref As Dictionary(Of String, Object)
        Try
            ' Both conditions are evaluated because And does not short-circuit; an empty folder
            ' fails the Directory.Exists test either way.
            If (IO.Directory.Exists(PrefProjectFolder) And Not (String.IsNullOrWhiteSpace(PrefProjectFolder))) Then
                'Check the project folder for config files
                If (Not (IO.File.Exists(ProjectFolderConfig & "\pref.config"))) Then
                    'No pref file (will only happen once per project)
                    ResetToDefaults()
                Else
                    ' The dictionary values are Objects, so the assignments below depend on VB's
                    ' late-bound conversions from the stored text to each field's type.
                    sPref = Controller.ConvertPreferenceFile(ProjectFolderConfig & "\pref.config")
                    ' Pattern for Boolean keys: TryParse checks the text, "test" is thrown away,
                    ' and the assignment converts the text again. For example, "True" or "false"
                    ' is stored, while "yes" is skipped and the field stays as it was.
                    If (sPref.ContainsKey("FullScreen")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("FullScreen"), test)) Then
                            PrefFullScreen = sPref("FullScreen")
                        End If
                    End If
                    If (sPref.ContainsKey("StartOnLeaderboardMidPresentation")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("StartOnLeaderboardMidPresentation"), test)) Then
                            PrefStartOnLeaderboardMidPresentation = sPref("StartOnLeaderboardMidPresentation")
                        End If
                    End If
                    If (sPref.ContainsKey("PlayerImagesMatchVotes")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("PlayerImagesMatchVotes"), test)) Then
                            PrefPlayerImagesMatchVotes = sPref("PlayerImagesMatchVotes")
                        End If
                    End If
                    If (sPref.ContainsKey("PlayerImagesLeaderboards")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("PlayerImagesLeaderboards"), test)) Then
                            PrefPlayerImagesLeaderboards = sPref("PlayerImagesLeaderboards")
                        End If
                    End If
                    If (sPref.ContainsKey("PlayerImagesFinalResults")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("PlayerImagesFinalResults"), test)) Then
                            PrefPlayerImagesFinalResults = sPref("PlayerImagesFinalResults")
                        End If
                    End If
                    If (sPref.ContainsKey("ThemeColour1")) Then
                        Dim Temp As Integer
                        ' For example, "#CECEFF" passes. "CECEFF" also parses after dropping its
                        ' first character, but fails the "#" test below, so it is rejected. An
                        ' empty value makes Substring(1) throw, and the Catch below then ends the
                        ' whole load.
                        If (Integer.TryParse(sPref("ThemeColour1").Substring(1), System.Globalization.NumberStyles.HexNumber, Nothing, Temp)) Then
                            If (sPref("ThemeColour1").Substring(0, 1) = "#") Then
                                PrefThemeColour1 = sPref("ThemeColour1")
                            End If
                        End If
                    End If
                    If (sPref.ContainsKey("ThemeColour2")) Then
                        Dim Temp As Integer
                        If (Integer.TryParse(sPref("ThemeColour2").Substring(1), System.Globalization.NumberStyles.HexNumber, Nothing, Temp)) Then
                            If (sPref("ThemeColour2").Substring(0, 1) = "#") Then
                                PrefThemeColour2 = sPref("ThemeColour2")
                            End If
                        End If
                    End If
                    If (sPref.ContainsKey("TextColour")) Then
                        Dim Temp As Integer
                        If (Integer.TryParse(sPref("TextColour").Substring(1), System.Globalization.NumberStyles.HexNumber, Nothing, Temp)) Then
                            If (sPref("TextColour").Substring(0, 1) = "#") Then
                                PrefTextColour = sPref("TextColour")
                            End If
                        End If
                    End If
                    If (sPref.ContainsKey("UseGradient")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("UseGradient"), test)) Then
                            PrefUseGradient = sPref("UseGradient")
                        End If
                    End If
                    If (sPref.ContainsKey("BackgroundOpacity")) Then
                        Dim test As Double
                        If (Double.TryParse(sPref("BackgroundOpacity"), test)) Then
                            ' The stored text is compared as a number, so "1.5" parses but is
                            ' rejected by the range test, and the field keeps its value.
                            If (sPref("BackgroundOpacity") >= 0 And sPref("BackgroundOpacity") <= 1) Then
                                PrefBackgroundOpacity = sPref("BackgroundOpacity")
                            End If
                        End If
                    End If
                    If (sPref.ContainsKey("OpacityOnSlideBackgrounds")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("OpacityOnSlideBackgrounds"), test)) Then
                            PrefOpacityOnSlideBackgrounds = sPref("OpacityOnSlideBackgrounds")
                        End If
                    End If
                    If (sPref.ContainsKey("ModifyVotesShowLeaderboard")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("ModifyVotesShowLeaderboard"), test)) Then
                            PrefModifyVotesShowLeaderboard = sPref("ModifyVotesShowLeaderboard")
                        End If
                    End If
                    If (sPref.ContainsKey("FinalResultsWhenHidden")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("FinalResultsWhenHidden"), test)) Then
                            PrefFinalResultsWhenHidden = sPref("FinalResultsWhenHidden")
                        End If
                    End If
                    If (sPref.ContainsKey("FinalResultsShowBackgroundImage")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("FinalResultsShowBackgroundImage"), test)) Then
                            PrefFinalResultsShowBackgroundImage = sPref("FinalResultsShowBackgroundImage")
                        End If
                    End If
                    ' Any Integer text is accepted with no range check, the same as the setter.
                    If (sPref.ContainsKey("AutoHideTotalsRound")) Then
                        Dim test As Integer
                        If (Integer.TryParse(sPref("AutoHideTotalsRound"), test)) Then
                            PrefAutoHideTotalsRound = sPref("AutoHideTotalsRound")
                        End If
                    End If
                    If (sPref.ContainsKey("HideLeaderboard")) Then
                        ' The same three values the HideLeaderboard setter allows; other text
                        ' leaves the field unchanged.
                        If (Not (String.IsNullOrWhiteSpace(sPref("HideLeaderboard")))) Then
                            Dim Temp As String = sPref("HideLeaderboard")
                            If Temp = "Always" _
                                Or Temp = "WhenTotalsHidden" _
                                Or Temp = "Never" Then
                                PrefHideLeaderboard = Temp
                            End If
                        End If
                    End If
                    If (sPref.ContainsKey("ShowGettingStartedWindow")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("ShowGettingStartedWindow"), test)) Then
                            PrefShowGettingStartedWindow = sPref("ShowGettingStartedWindow")
                        End If
                    End If
                    If (sPref.ContainsKey("HideButtons")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("HideButtons"), test)) Then
                            PrefHideButtons = sPref("HideButtons")
                        End If
                    End If
                    If (sPref.ContainsKey("VotesBeforeReveal")) Then
                        If (Not (String.IsNullOrWhiteSpace(sPref("VotesBeforeReveal")))) Then
                            Dim Temp As String = sPref("VotesBeforeReveal")
                            ' This allowed set is stricter than the VotesBeforeReveal setter,
                            ' which stores any text.
                            If Temp = "Show" _
                                Or Temp = "Obscure" _
                                Or Temp = "Hide" Then
                                PrefVotesBeforeReveal = Temp
                            End If
                        End If
                    End If
                    If (sPref.ContainsKey("MaxPlayers")) Then
                        Dim test As Integer
                        ' Any Integer is accepted, including zero or negative player counts.
                        If (Integer.TryParse(sPref("MaxPlayers"), test)) Then
                            PrefMaxPlayers = sPref("MaxPlayers")
                        End If
                    End If
                    If (sPref.ContainsKey("DisplayOrder")) Then
                        ' For example, a stored "Desc" is kept, while "desc" or "Descending" is
                        ' skipped.
                        If (sPref("DisplayOrder") = "Asc" Or sPref("DisplayOrder") = "Desc") Then
                            PrefDisplayOrder = sPref("DisplayOrder")
                        End If
                    End If
                    If (sPref.ContainsKey("RevealOrder")) Then
                        If (sPref("RevealOrder") = "Asc" Or sPref("RevealOrder") = "Desc") Then
                            PrefRevealOrder = sPref("RevealOrder")
                        End If
                    End If
                    If (sPref.ContainsKey("FinalResultsPlayersToShow")) Then
                        ' And binds tighter than Or, so this reads (IsNumeric And value = -1) Or
                        ' value = 0 Or value = 1 Or value = 3 Or value = 5. For example, "3"
                        ' passes through the = 3 test.
                        If (IsNumeric(sPref("FinalResultsPlayersToShow")) And sPref("FinalResultsPlayersToShow") = -1 Or _
                            sPref("FinalResultsPlayersToShow") = 0 Or sPref("FinalResultsPlayersToShow") = 1 Or _
                            sPref("FinalResultsPlayersToShow") = 3 Or sPref("FinalResultsPlayersToShow") = 5) Then
                            PrefFinalResultsPlayersToShow = sPref("FinalResultsPlayersToShow")
                        End If
                    End If
                    If (sPref.ContainsKey("FontHeadings")) Then
                        If (Not (String.IsNullOrWhiteSpace(sPref("FontHeadings")))) Then
                            PrefFontHeadings = sPref("FontHeadings")
                        End If
                    End If
                    If (sPref.ContainsKey("FontVotes")) Then
                        If (Not (String.IsNullOrWhiteSpace(sPref("FontVotes")))) Then
                            PrefFontVotes = sPref("FontVotes")
                        End If
                    End If
                    If (sPref.ContainsKey("HeaderImage")) Then
                        ' Checked by substring in the order Logo, Sponsor, None. A stored
                        ' "Logo,Sponsor" becomes "Logo", and text containing none of the three
                        ' leaves the field unchanged.
                        If (sPref("HeaderImage").Contains("Logo")) Then
                            PrefHeaderImage = "Logo"
                        ElseIf (sPref("HeaderImage").Contains("Sponsor")) Then
                            PrefHeaderImage = "Sponsor"
                        ElseIf (sPref("HeaderImage").Contains("None")) Then
                            PrefHeaderImage = "None"
                        End If
                    End If
                    If (sPref.ContainsKey("BottomImage")) Then
                        ' Exact matches come first, and any text containing both names is
                        ' normalised. For example, "Sponsor,Logo" is stored as "Logo,Sponsor".
                        If (sPref("BottomImage") = "Logo") Then
                            PrefBottomImage = "Logo"
                        ElseIf (sPref("BottomImage") = "Sponsor") Then
                            PrefBottomImage = "Sponsor"
                        ElseIf (sPref("BottomImage").Contains("Logo") And sPref("BottomImage").Contains("Sponsor")) Then
                            PrefBottomImage = "Logo,Sponsor"
                        ElseIf (sPref("BottomImage") = "None") Then
                            PrefBottomImage = "None"
                        End If
                    End If
                    If (sPref.ContainsKey("ImageGroupBackground")) Then
                        ' Any non-blank group name is accepted without checking that a matching
                        ' image folder exists.
                        If (Not (String.IsNullOrWhiteSpace(sPref("ImageGroupBackground")))) Then
                            PrefImageGroupBackground = sPref("ImageGroupBackground")
                        End If
                    End If
                    If (sPref.ContainsKey("ImageGroupSponsor")) Then
                        If (Not (String.IsNullOrWhiteSpace(sPref("ImageGroupSponsor")))) Then
                            PrefImageGroupSponsor = sPref("ImageGroupSponsor")
                        End If
                    End If
                    If (sPref.ContainsKey("ImageGroupPlayer")) Then
                        If (Not (String.IsNullOrWhiteSpace(sPref("ImageGroupPlayer")))) Then
                            PrefImageGroupPlayer = sPref("ImageGroupPlayer")
                        End If
                    End If
                    If (sPref.ContainsKey("ImageBarSize")) Then
                        If (sPref("ImageBarSize") = "Large" Or sPref("ImageBarSize") = "Small") Then
                            PrefImageBarSize = sPref("ImageBarSize")
                        End If
                    End If
                    If (sPref.ContainsKey("AutoRunInterval")) Then
                        Dim test As Double
                        ' Any parsed Double is stored here, with no clamp to the setter's 0.5 to
                        ' 3600 range.
                        If (Double.TryParse(sPref("AutoRunInterval"), test)) Then
                            PrefAutoRunInterval = sPref("AutoRunInterval")
                        End If
                    End If
                    If (sPref.ContainsKey("AutoRunStartOnLoad")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("AutoRunStartOnLoad"), test)) Then
                            PrefAutoRunStartOnLoad = sPref("AutoRunStartOnLoad")
                        End If
                    End If
                    If (sPref.ContainsKey("AutoRunPauseOnFinalResults")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("AutoRunPauseOnFinalResults"), test)) Then
                            PrefAutoRunPauseOnFinalResults = sPref("AutoRunPauseOnFinalResults")
                        End If
                    End If
                    If (sPref.ContainsKey("AutoRunPauseOnCustomSlide")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("AutoRunPauseOnCustomSlide"), test)) Then
                            PrefAutoRunPauseOnCustomSlide = sPref("AutoRunPauseOnCustomSlide")
                        End If
                    End If
                    ' The six tutorial flags use the same Boolean pattern as above, so a missing
                    ' key keeps the flag's current value.
                    If (sPref.ContainsKey("ShowTutorialGettingStarted")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("ShowTutorialGettingStarted"), test)) Then
                            PrefShowTutorialGettingStarted = sPref("ShowTutorialGettingStarted")
                        End If
                    End If
                    If (sPref.ContainsKey("ShowTutorialPresentationPreferences")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("ShowTutorialPresentationPreferences"), test)) Then
                            PrefShowTutorialPresentationPreferences = sPref("ShowTutorialPresentationPreferences")
                        End If
                    End If
                    If (sPref.ContainsKey("ShowTutorialImages")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("ShowTutorialImages"), test)) Then
                            PrefShowTutorialImages = sPref("ShowTutorialImages")
                        End If
                    End If
                    If (sPref.ContainsKey("ShowTutorialCustomSlides")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("ShowTutorialCustomSlides"), test)) Then
                            PrefShowTutorialCustomSlides = sPref("ShowTutorialCustomSlides")
                        End If
                    End If
                    If (sPref.ContainsKey("ShowTutorialSchedule")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("ShowTutorialSchedule"), test)) Then
                            PrefShowTutorialSchedule = sPref("ShowTutorialSchedule")
                        End If
                    End If
                    If (sPref.ContainsKey("ShowTutorialEnteringVotes")) Then
                        Dim test As Boolean
                        If (Boolean.TryParse(sPref("ShowTutorialEnteringVotes"), test)) Then
                            PrefShowTutorialEnteringVotes = sPref("ShowTutorialEnteringVotes")
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' The error is shown but not logged. Fields assigned before the failure keep their new
            ' values, and the keys after it are not read.
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Restores the project folder and the two optional values from proj.config. With no file, the
    ''' field defaults stay. The folder is not checked for existence here; the constructor does that
    ''' before using it.
    ''' </summary>
    Public Sub ReloadAppDataPreferences()
        '''<summary>Load the project folder preference</summary>
        '''
        Dim sPref As Dictionary(Of String, Object)
        Try
            If (IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\proj.config")) Then
                sPref = Controller.ConvertPreferenceFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\proj.config")
                If (sPref.ContainsKey("ProjectFolder")) Then
                    If (Not (String.IsNullOrWhiteSpace(sPref("ProjectFolder")))) Then
                        ' A blank stored folder is skipped, so PrefProjectFolder stays empty and
                        ' the constructor loads no project settings.
                        PrefProjectFolder = sPref("ProjectFolder")
                    End If
                End If
                If (sPref.ContainsKey("AutoUpdateSkipVersion")) Then
                    If (Not (String.IsNullOrWhiteSpace(sPref("AutoUpdateSkipVersion")))) Then
                        PrefAutoUpdateSkipVersion = sPref("AutoUpdateSkipVersion")
                    End If
                End If
                If (sPref.ContainsKey("PreviousNewsMessageID")) Then
                    ' IsNumeric accepts decimals, and assigning to the Integer field rounds by VB
                    ' rules, so "3.7" is stored as 4.
                    If (IsNumeric(sPref("PreviousNewsMessageID"))) Then
                        PrefPreviousNewsMessageID = sPref("PreviousNewsMessageID")
                    End If
                End If
            End If
        Catch ex As Exception
            ' Values read before the failure stay set, and the constructor then continues to
            ' ReloadLastOpenedDetails.
            Controller.LogEvent("Preferences - ReloadAppDataPreferences", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' This method has no Try, so an error reading the file goes to the caller; in the constructor,
    ''' its Catch logs the error and stops the rest of the load.
    ''' </summary>
    Public Sub ReloadLastOpenedDetails()
        '''<summary>Load the last opened preference</summary>
        '''
        Dim sPref As Dictionary(Of String, Object)
        If (IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\pref.config")) Then
            sPref = Controller.ConvertPreferenceFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\pref.config")

            If (sPref.ContainsKey("LastOpenedDate")) Then
                Dim Temp As Date = Nothing
                ' Date.TryParse reads the text written by UpdateLastOpenedDetails; text that does
                ' not parse leaves the field at its current value.
                If (Date.TryParse(sPref("LastOpenedDate"), Temp)) Then
                    ' The date goes back through a short date string, so any time part is dropped
                    ' before it is stored as a Date again.
                    PrefLastOpenedDate = (Temp.ToShortDateString())
                End If
            End If
            If (sPref.ContainsKey("LastOpenedVersion")) Then
                ' Taken as-is with no check, so an empty stored value clears the field.
                PrefLastOpenedVersion = sPref("LastOpenedVersion")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores every presentation field to the same values as the field initializers, except the
    ''' six ShowTutorial flags, and then saves. The project folder and the AppData values are left
    ''' as they are.
    ''' </summary>
    Public Sub ResetToDefaults()
        '''<summary>Sets the preferences to their default values and saves it</summary>
        '''
        PrefFullScreen = True
        PrefStartOnLeaderboardMidPresentation = False
        PrefPlayerImagesMatchVotes = True
        PrefPlayerImagesLeaderboards = False
        PrefPlayerImagesFinalResults = True
        PrefThemeColour1 = "#0000B9"
        PrefThemeColour2 = "#CECEFF"
        PrefUseGradient = True
        PrefBackgroundOpacity = 0.7
        PrefOpacityOnSlideBackgrounds = False
        PrefModifyVotesShowLeaderboard = True
        PrefFinalResultsWhenHidden = True
        PrefFinalResultsShowBackgroundImage = False
        PrefAutoHideTotalsRound = -1
        PrefHideLeaderboard = "Never"
        PrefShowGettingStartedWindow = True
        PrefHideButtons = False
        PrefVotesBeforeReveal = "Show"
        PrefMaxPlayers = 10
        PrefDisplayOrder = "Asc"
        PrefRevealOrder = "Asc"
        PrefFinalResultsPlayersToShow = Constants.FinalResultsHoistPlayers.TopThree
        PrefFontHeadings = "Cambria"
        PrefFontVotes = "Cambria"
        PrefHeaderImage = "Logo"
        PrefBottomImage = "Sponsor"
        PrefImageGroupBackground = "Default"
        PrefImageGroupSponsor = "Default"
        PrefImageGroupPlayer = "Default"
        PrefImageBarSize = "Large"
        PrefTextColour = "#FF000000"
        PrefAutoRunInterval = 2
        PrefAutoRunStartOnLoad = False
        PrefAutoRunPauseOnFinalResults = True
        PrefAutoRunPauseOnCustomSlide = False
        ' Needs an existing project folder. Without one, SavePreferences shows its error box and
        ' only the in-memory values are reset.
        SavePreferences()
    End Sub
#End Region

    ''' <summary>
    ''' A Preferences object is fully loaded once New returns; callers need no separate load call
    ''' unless the files change later.
    ''' </summary>
    Public Sub New()
        'Load local app preferences
        Try
            ' Must run first, because it sets PrefProjectFolder, which every project path below
            ' depends on.
            ReloadAppDataPreferences()
            ReloadLastOpenedDetails()

            'Load project preferences
            If (Not (String.IsNullOrWhiteSpace(ProjectFolder)) And IO.Directory.Exists(ProjectFolder)) Then
                'First set up config folder if it doesn't already exist
                If (Not (IO.Directory.Exists(ProjectFolderConfig))) Then
                    ' Created before the move below, because File.Move needs the destination
                    ' folder to exist.
                    IO.Directory.CreateDirectory(ProjectFolderConfig)
                End If
                'Move config file if necessary (the config file previously sat in the main project folder)
                If IO.File.Exists(ProjectFolder & "\pref.config") Then
                    ' A file already in Config takes priority; the old root copy is then left
                    ' where it is and not read.
                    If (Not IO.File.Exists(ProjectFolderConfig & "pref.config")) Then
                        ' ProjectFolderConfig already ends with a backslash, so "pref.config" is
                        ' appended with no separator.
                        IO.File.Move(ProjectFolder & "\pref.config", ProjectFolderConfig & "pref.config")
                    End If
                End If
                ' The same existence test ReloadPreferences makes itself; the project settings
                ' load only when the folder is present.
                If (IO.Directory.Exists(PrefProjectFolder) And Not (String.IsNullOrWhiteSpace(PrefProjectFolder))) Then
                    ReloadPreferences()
                End If
            End If

        Catch ex As Exception
            ' Any failure while loading is logged and shown, and the object is still created with
            ' whatever values were loaded before the error.
            Controller.LogEvent("Preferences - New", ex.Message)
            MessageBox.Show("Error: " & ex.Message, "Error")
            Exit Sub
        End Try
    End Sub
End Class
