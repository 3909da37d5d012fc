Imports Microsoft.Win32
Imports System.IO
Imports System.Windows
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Xml
Imports System.Security.Cryptography


''' <summary>
''' Controller keeps nearly all of its state in Shared fields, so every Controller instance reads
''' and writes the same preferences, licence flags and database helpers; creating several instances
''' does not give separate settings.
''' </summary>
Public Class Controller

    'PREFERENCES
    Private Shared VotesFileLocation As String = ""
    Private Shared SponsorImagesLocation As New List(Of String)()
    Private Shared BackgroundImagesLocation As New List(Of String)()
    Private Shared LogoImagesLocation As New List(Of String)()
    Private Shared PlayerImagesLocation As New List(Of String)()
    Private Shared PlayerImagesFolderLocation As String = ""
    Private Shared PresentationTitle As String = Nothing
    Private Shared PresentationDivisionName As String = Nothing
    Private Shared FullScreen As Boolean = False
    Private Shared VoteSystem As Integer = 0
    Private Shared FullVotes As Array = {}
    Private Shared StartRound As Integer = 1
    'END OF PREFERENCES
    Private Shared TrialLicence As Boolean = False
    ''' <summary>
    ''' DemoMode is changed only through SetDemoMode. While it is on, VoteFileList returns the three
    ''' built-in sample names, and GetSampleVoteFileText maps those names back to embedded text.
    ''' </summary>
    Private Shared DemoMode As Boolean = False
    Private bgwLoadImageIntoCache As New System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' These three objects are created once for the whole process, so the accessors below always
    ''' return the same shared instances and a change made through one Controller is visible through
    ''' every other.
    ''' </summary>
    Private Shared SavedPreferences As New Preferences
    Private Shared DatabaseControllerCustomSlidesObject As New DatabaseControllerCustomSlides
    Private Shared DatabaseControllerScheduleObject As New DatabaseControllerSchedule

    'Properties
    ''' <summary>
    ''' Returns a list of all user settings
    ''' </summary>
    Public Function Preferences() As Preferences
        ' The same Shared Preferences object is returned each time, so the caller changes live
        ' settings directly rather than working on a copy.
        Return SavedPreferences
    End Function

    ''' <summary>
    ''' Returns a class with methods to handle the Custom Slides database
    ''' </summary>
    Public Function DatabaseCustomSlides() As DatabaseControllerCustomSlides
        Return DatabaseControllerCustomSlidesObject
    End Function

    ''' <summary>
    ''' Returns a class with methods to handle the Schedule database
    ''' </summary>
    Public Function DatabaseSchedule() As DatabaseControllerSchedule
        Return DatabaseControllerScheduleObject
    End Function

    ''' <summary>
    ''' Sends an email
    ''' </summary>
    ''' <param name="FromAddr">From Email Address.</param>
    ''' <param name="ToAddr">To Email Address.</param>
    ''' <param name="Subject">Email Subject. Do not add \t or \n here.</param>
    ''' <param name="Body">Email Body. Do not add \t or \n here.</param>
    ''' <param name="AttachmentLocation">Full path to attachment if applicable</param>
    Public Function SendEmail(ByVal FromAddr As String, ByVal ToAddr As String, ByVal Subject As String, ByVal Body As String, ByVal AttachmentLocation As String, Optional SuppressError As Boolean = False) As Boolean
        ' The client and message are created before the Try so the Catch block can dispose them
        ' whatever step fails.
        Dim mySmtpClient As New System.Net.Mail.SmtpClient
        Dim MyMailMessage As New System.Net.Mail.MailMessage
        Dim HasAttachment As Boolean = False
        Try
            ' The timeout is 20000 ms, or 20 seconds. The client always signs in with the fixed
            ' account and host set below, so FromAddr only sets the visible From header and is not
            ' used to authenticate.
            mySmtpClient.Timeout = 20000
            mySmtpClient.UseDefaultCredentials = False
            mySmtpClient.Credentials = New System.Net.NetworkCredential("application@tallyapp.example", "YOUR_SMTP_PASSWORD")
            mySmtpClient.Port = 587
            mySmtpClient.EnableSsl = True
            mySmtpClient.Host = "mail.tallyapp.example"
            MyMailMessage = New System.Net.Mail.MailMessage

            MyMailMessage.From = New System.Net.Mail.MailAddress(FromAddr)
            MyMailMessage.To.Add(ToAddr)
            MyMailMessage.Subject = Subject
            MyMailMessage.IsBodyHtml = False
            MyMailMessage.Body = Body

            Dim attachment As Net.Mail.Attachment = Nothing

            ' An attachment is added only when the path is non-blank and the file exists; any
            ' other path sends the mail without one and raises no error.
            If Not String.IsNullOrWhiteSpace(AttachmentLocation) And System.IO.File.Exists(AttachmentLocation) Then
                attachment = New Net.Mail.Attachment(AttachmentLocation)
                MyMailMessage.Attachments.Add(attachment)
                HasAttachment = True
            End If

            ' Send blocks the calling thread until the server answers or the 20-second timeout
            ' passes.
            mySmtpClient.Send(MyMailMessage)

            ' The attachment is disposed after sending so the file it opened is released.
            If HasAttachment Then
                attachment.Dispose()
            End If

            MyMailMessage.Dispose()
            mySmtpClient.Dispose()

            Return True

        Catch ex As Exception

            MyMailMessage.Dispose()
            mySmtpClient.Dispose()
            ' Any failure, such as a malformed address, a refused login or no network, is logged
            ' and returns False. A dialog is shown only when SuppressError is False.
            LogEvent("Controller - SendEmail", ex.Message)
            If Not SuppressError Then
                System.Windows.MessageBox.Show("An error occured. Ensure you are connected to the internet.", "Error")
            End If
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Gets the Start Theme Colour from options
    ''' </summary>
    Public Function GetThemeColourStart() As Windows.Media.Color
        ' ConvertFromString accepts colour names or hex strings such as "#FF0000" from
        ' ThemeColour1. A string it cannot parse throws from the converter and does not reach the
        ' Nothing branch. Returning Nothing from a Color function gives the default Color, with
        ' all channels zero.
        Dim newColor As Object = System.Windows.Media.ColorConverter.ConvertFromString(Preferences.ThemeColour1)
        If newColor Is Nothing Then
            Return Nothing
        Else
            Return DirectCast(newColor, System.Windows.Media.Color)
        End If
    End Function

    ''' <summary>
    ''' Gets the End Theme Colour from options
    ''' </summary>
    Public Function GetThemeColourEnd() As Windows.Media.Color
        ' Same conversion as GetThemeColourStart, applied to ThemeColour2.
        Dim newColor As Object = System.Windows.Media.ColorConverter.ConvertFromString(Preferences.ThemeColour2)
        If newColor Is Nothing Then
            Return Nothing
        Else
            Return DirectCast(newColor, System.Windows.Media.Color)
        End If
    End Function

    ''' <summary>
    ''' Returns True if licence is a trial licence
    ''' </summary>
    Public Function IsTrialLicence() As Boolean
        Return TrialLicence
    End Function

    ''' <summary>
    ''' Returns True if Demo Mode is On
    ''' </summary>
    Public Function IsDemoMode() As Boolean
        Return DemoMode
    End Function

    ''' <summary>
    ''' Animates a Control
    ''' </summary>
    Public Sub AnimateControl(ControltoAnimate As Object, ControlProperty As DependencyProperty, ByVal Milliseconds As Integer, ByVal FromValue As Integer, ByVal ToValue As Integer)

        ' ControltoAnimate is typed as Object, so BeginAnimation is bound late at run time. The
        ' target must be a WPF element or animatable object, or the call fails when it runs. The
        ' Integer values widen to Double. For example, 0 to 1 on OpacityProperty over 500 ms fades
        ' an element in and, by default, holds at 1 afterwards.
        Dim newAnimation As System.Windows.Media.Animation.DoubleAnimation = New System.Windows.Media.Animation.DoubleAnimation()
        newAnimation.From = FromValue
        newAnimation.To = ToValue
        newAnimation.Duration = New Duration(TimeSpan.FromMilliseconds(Milliseconds))
        ControltoAnimate.BeginAnimation(ControlProperty, newAnimation)

    End Sub

    ''' <summary>
    ''' Sets whether Demo Mode is True
    ''' </summary>
    Public Sub SetDemoMode(ByVal Demo As Boolean)
        DemoMode = Demo
    End Sub

    ''' <summary>
    ''' Adds an entry to the log file
    ''' </summary>
    Public Sub LogEvent(ByVal CurrentWindow As String, ByVal EventDetails As String)
        ' Each call appends one comma-separated line with these fields in order: timestamp, app
        ' version, 64-bit OS flag, 64-bit process flag, OS name, OS version, runtime version,
        ' working-set bytes, the caller label and the details.
        Dim Details As String

        Try

            Details = "SVC " & My.Application.Info.Version.ToString & ","
            Details &= Environment.Is64BitOperatingSystem & ","
            Details &= Environment.Is64BitProcess & ","
            Details &= My.Computer.Info.OSFullName & ","
            Details &= My.Computer.Info.OSVersion & ","
            Details &= Environment.Version.ToString & ","
            Details &= Environment.WorkingSet.ToString

            ' The folder must exist before the log file can be created or appended to inside it.
            If Not Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\") Then
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\")
            End If

            If Not File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\debug.log") Then
                Dim EmptySW As StreamWriter = File.CreateText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\debug.log")
                EmptySW.Close()
            End If

            ' The writer is closed after a single line, so the log file is not held open between
            ' calls.
            Dim Sw As StreamWriter = File.AppendText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\debug.log")
            Sw.WriteLine(DateTime.Now.ToString & "," & Details & "," & CurrentWindow & "," & EventDetails)
            Sw.Close()

        Catch ex As Exception

            ' If logging itself fails, both the original message and the logging error are shown,
            ' so the original event is not lost silently.
            MessageBox.Show("Error: " & EventDetails & Environment.NewLine & Environment.NewLine & "Error logging error. Error: " & ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Adds an entry to the log file when given exception
    ''' </summary>
    Public Sub LogEvent(ByVal CurrentWindow As String, ByVal ExceptionDetails As Exception)

        ' This overload writes the same environment fields, but it records only the exception's
        ' Message, prefixed with "EXCEPTION:". Stack traces are not written.
        Dim Details As String

        Try

            Details = "SVC " & My.Application.Info.Version.ToString & ","
            Details &= Environment.Is64BitOperatingSystem & ","
            Details &= Environment.Is64BitProcess & ","
            Details &= My.Computer.Info.OSFullName & ","
            Details &= My.Computer.Info.OSVersion & ","
            Details &= Environment.Version.ToString & ","
            Details &= Environment.WorkingSet.ToString

            If Not Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\") Then
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\")
            End If

            If Not File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\debug.log") Then
                Dim EmptySW As StreamWriter = File.CreateText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\debug.log")
                EmptySW.Close()
            End If

            Dim Sw As StreamWriter = File.AppendText(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\debug.log")
            Sw.WriteLine(DateTime.Now.ToString & "," & Details & "," & CurrentWindow & ",EXCEPTION: " & ExceptionDetails.Message)
            Sw.Close()

        Catch ex As Exception

            MessageBox.Show("Error: " & ExceptionDetails.Message & Environment.NewLine & Environment.NewLine & "Error logging error. Error: " & ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Reads key=value lines into a dictionary, with each value typed by its text. For example,
    ''' "FullScreen=True" becomes Boolean True, "VoteSystem=2" becomes Double 2.0, and "Title=My
    ''' Club" stays a String. Lines with nothing after the first "=" are skipped. A repeated key
    ''' makes Dictionary.Add throw, and that exception reaches the caller.
    ''' </summary>
    Public Function ConvertPreferenceFile(ByVal PreferenceFileLocation As String) As Dictionary(Of String, Object)

        'Reads an old parameter file and returns a Dictionary of preferences

        Dim PreferenceDictionary As New Dictionary(Of String, Object)
        Dim FileLines As List(Of String) = File.ReadAllLines(PreferenceFileLocation).ToList
        For Each Line As String In FileLines
            If Not String.IsNullOrWhiteSpace(Line.Substring(Line.IndexOf("=") + 1)) Then ' Only get those that are not empty

                ' Split cuts at every "=", so only the text between the first and second "="
                ' becomes the value.
                Dim SplitLine = Line.Split("=")

                If SplitLine(1) = "True" Then
                    PreferenceDictionary.Add(SplitLine(0), True)
                ElseIf SplitLine(1) = "False" Then
                    PreferenceDictionary.Add(SplitLine(0), False)
                ElseIf IsNumeric(SplitLine(1)) Then
                    PreferenceDictionary.Add(SplitLine(0), Double.Parse(SplitLine(1)))
                Else
                    PreferenceDictionary.Add(SplitLine(0), SplitLine(1))
                End If

            End If

        Next

        Return PreferenceDictionary

    End Function

    ''' <summary>
    ''' Returns a list of files (excluding extension) in Votes folder
    ''' </summary>
    Public Function VoteFileList() As List(Of String)

        ' Only .csv files directly inside the Votes folder are listed, without subfolders and with
        ' the extension removed. A missing folder gives an empty list, not an error.
        Dim FinalList As New List(Of String)

        If Not IsDemoMode() Then

            'Get all votes in Votes folder and put them in a list
            If Directory.Exists(Preferences.ProjectFolderVotes) Then
                For Each file As String In Directory.GetFiles(Preferences.ProjectFolderVotes, "*.csv")
                    FinalList.Add(Path.GetFileNameWithoutExtension(file))
                Next
            End If

        Else

            ' These three names must match the Case labels in GetSampleVoteFileText exactly, or
            ' the sample text comes back empty.
            FinalList.Add("Sample Club with Multiple Vote Cards")
            FinalList.Add("Sample Club")
            FinalList.Add("Sample League")

        End If

        Return FinalList

    End Function

    ''' <summary>
    ''' Returns if the file name provided is valid
    ''' </summary>
    Public Function IsValidFileName(ByVal FileName As String) As Boolean

        ' Whitespace, Nothing and the exact name "Global" are rejected. The check is
        ' case-sensitive, so "global" passes.
        Dim ValidFile As Boolean = True
        Dim InvalidChars As Char

        ' And does not short-circuit, but this is harmless here: for Nothing, IsNullOrWhiteSpace
        ' is True, so the condition is False and the Else branch rejects the name.
        If Not String.IsNullOrWhiteSpace(FileName) And (FileName) <> "Global" Then
            Dim InvalidCharsList As New List(Of Char)
            InvalidCharsList.AddRange(Path.GetInvalidFileNameChars)
            InvalidCharsList.AddRange(Path.GetInvalidPathChars)

            ' The lists of invalid file-name and invalid path characters are merged, and one hit
            ' is enough. For example, "Club:A" fails on ':' while "Club A" passes.
            For Each InvalidChars In InvalidCharsList
                If FileName.Contains(InvalidChars) Then
                    ValidFile = False
                End If
            Next
        Else
            ValidFile = False
        End If

        Return ValidFile

    End Function

    ''' <summary>
    ''' Backs up the Votes folder. Returns 1 if a backup was made, 0 if not and -1 on error
    ''' </summary>
    Public Function BackupVotes(Optional ByVal Validation As Boolean = False) As Integer

        ' Returns 1 after copying the Votes folder into Backups, 0 when nothing was copied, and -1
        ' when copying threw. Validation = True marks an automatic backup: it is limited to 2 MB
        ' and is skipped when a backup for today already exists. Validation = False always copies,
        ' whatever the size.
        Dim FoundError As Boolean = False
        Dim BackupMade As Integer = 0


        'Read in Data
        If System.IO.Directory.Exists(Preferences.ProjectFolderVotes) Then

            Try

                ' 2097152 bytes is 2 MB. Because of Or Not Validation, the size limit applies only
                ' when Validation is True; the folder size is still measured in both cases.
                If GetFolderSize(Preferences.ProjectFolderVotes) < 2097152 Or Not Validation Then 'only backup if it's under 2MB

                    If System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & DateTime.Today.ToString("yyyy-MM-dd")) Then 'directory already exists, add (1), (2) depending if it exists

                        ' An automatic backup that finds today's folder already present makes no
                        ' second copy and returns 0.
                        If Not Validation Then

                            Dim i As Integer = 1
                            ' The suffix counter starts at 1 and moves up until it finds an unused
                            ' name. On a given day, the second manual backup becomes "yyyy-MM-dd
                            ' 1" and the third "yyyy-MM-dd 2".
                            Do While System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & DateTime.Today.ToString("yyyy-MM-dd") & " " & i)
                                i += 1
                            Loop

                            FileIO.FileSystem.CopyDirectory(Preferences.ProjectFolderVotes, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & DateTime.Today.ToString("yyyy-MM-dd") & " " & i)
                            BackupMade = 1

                        End If

                    Else

                        FileIO.FileSystem.CopyDirectory(Preferences.ProjectFolderVotes, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups\" & DateTime.Today.ToString("yyyy-MM-dd"))
                        BackupMade = 1

                    End If

                Else
                    ' A folder that is too large shows this message and returns 0, not -1.
                    MessageBox.Show("Auto-Backup could not be complete as Votes folder is too large." & Environment.NewLine & "You can do a manual backup in the File menu.", "Backup Failed")
                End If

            Catch ex As Exception
                LogEvent("BackupVotes", ex)
                BackupMade = -1
            End Try

        Else
            ' A missing Votes folder is logged and returns 0.
            LogEvent("BackupVotes", "Invalid Project Folder")
        End If

        Return BackupMade

    End Function

    Function GetFullBackupSize() As Long
        ' Totals the bytes under the Backups folder. If that folder does not exist, GetFolderSize
        ' catches the exception and returns 0.
        Return GetFolderSize(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelveTec\Backups")
    End Function

    ''' <summary>
    ''' Adds up file lengths recursively, using the function name as the running total. An exception
    ''' at any depth ends the walk, and the sum counted so far is returned.
    ''' </summary>
    Private Function GetFolderSize(ByVal DirPath As String) As Long
        GetFolderSize = 0
        Dim di As New IO.DirectoryInfo(DirPath)

        Try
            For Each fi As IO.FileInfo In di.GetFiles()
                GetFolderSize += fi.Length
            Next

            For Each diSubDir As IO.DirectoryInfo In di.GetDirectories()
                GetFolderSize += GetFolderSize(diSubDir.FullName)
            Next
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Maps the three demo names from VoteFileList to embedded resource text. Any other name
    ''' returns an empty string. VoteFileName is passed ByRef but is never changed.
    ''' </summary>
    Public Function GetSampleVoteFileText(ByRef VoteFileName As String)

        Dim SampleFileText As String = ""

        Select Case VoteFileName
            Case "Sample Club with Multiple Vote Cards"
                SampleFileText = My.Resources.VoteSampleClubMultipleVoteCards
            Case "Sample Club"
                SampleFileText = My.Resources.VoteSampleClub
            Case "Sample League"
                SampleFileText = My.Resources.VoteSampleLeague
        End Select

        Return SampleFileText

    End Function

    ''' <summary>
    ''' Downloads the news XML and returns up to NumToReturn messages, each a dictionary of five
    ''' trimmed fields. On any failure it returns an empty list rather than Nothing, so callers can
    ''' always iterate the result.
    ''' </summary>
    Public Function GetNewsMessages(ByVal ManuallyRun As Boolean, NumToReturn As Integer) As List(Of Dictionary(Of String, String))

        Try

            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create("https://tallyapp.example/news.xml")

            ' Both branches set the same 5-second limits, so ManuallyRun only changes how errors
            ' are reported below.
            If ManuallyRun Then
                request.Timeout = 5000
                request.ReadWriteTimeout = 5000
            Else
                request.Timeout = 5000    '5 seconds
                request.ReadWriteTimeout = 5000 '5seconds
            End If

            ' GetResponse throws a WebException for network failures and error status codes; the
            ' first Catch handles these.
            Dim response As System.Net.HttpWebResponse = request.GetResponse()

            Dim sr As New StreamReader(response.GetResponseStream())

            Dim xmldoc As New XmlDocument

            Using sr
                xmldoc.LoadXml(sr.ReadToEnd())
            End Using

            Dim XMLNodes As XmlNodeList = xmldoc.GetElementsByTagName("Message")

            Dim FinalMessage As New List(Of Dictionary(Of String, String))

            Dim NumMessagesProcessed As Integer = 0

            For Each MessageNode As XmlNode In XMLNodes

                ' Only messages that pass the checks count toward the limit. For example, with
                ' NumToReturn = 2 and messages [valid, MessageID "abc", valid, valid], the first
                ' and third are returned.
                If NumMessagesProcessed < NumToReturn Then

                    ' A Message element without one of these child elements gives Nothing from
                    ' SelectSingleNode, and reading InnerText on it throws. The general Catch then
                    ' returns an empty list. LinkText and LinkAddress are not validated, but they
                    ' must exist for the same reason.
                    If Not String.IsNullOrWhiteSpace(MessageNode.SelectSingleNode("MessageText").InnerText) And IsNumeric(MessageNode.SelectSingleNode("MessageID").InnerText) And Not String.IsNullOrWhiteSpace(MessageNode.SelectSingleNode("MessageDate").InnerText) Then

                        Dim NewItem As New Dictionary(Of String, String)
                        NewItem.Add("MessageText", MessageNode.SelectSingleNode("MessageText").InnerText.Trim)
                        NewItem.Add("MessageID", MessageNode.SelectSingleNode("MessageID").InnerText.Trim)
                        NewItem.Add("MessageDate", MessageNode.SelectSingleNode("MessageDate").InnerText.Trim)
                        NewItem.Add("LinkText", MessageNode.SelectSingleNode("LinkText").InnerText.Trim)
                        NewItem.Add("LinkAddress", MessageNode.SelectSingleNode("LinkAddress").InnerText.Trim)

                        FinalMessage.Add(NewItem)
                        NumMessagesProcessed += 1

                    End If

                End If

            Next

            Return FinalMessage

        Catch ex As System.Net.WebException

            ' For a WebException, both logging and the dialog happen only on a manual run, so
            ' background checks fail silently.
            If ManuallyRun Then
                LogEvent("Server Message - Manually Run (WebException)", ex.Message)
                MessageBox.Show("Could not check for message. Please ensure you are connected to the internet.", "Server Message")
            End If

            Return New List(Of Dictionary(Of String, String))

        Catch ex As Exception
            ' Other exceptions, such as malformed XML, are always logged; the dialog still appears
            ' only on a manual run.
            LogEvent("Server Message", ex.Message)

            If ManuallyRun Then
                MessageBox.Show("Could not check for messages. Please ensure you are connected to the internet.", "Server Message")
            End If

            Return New List(Of Dictionary(Of String, String))

        End Try

    End Function

    ''' <summary>
    ''' Turns the pixels upright according to the EXIF orientation tag and writes the result back
    ''' over the same file.
    ''' </summary>
    Public Sub RotateImageBasedOnEXIF(ByVal ImagePath As String)

        Dim RotateFlipVal As RotateFlipType = RotateFlipType.RotateNoneFlipNone

        ' The file is read fully into memory before decoding, so it is not locked and Save can
        ' overwrite the same path later.
        Dim currentImage As Bitmap = System.Drawing.Bitmap.FromStream(New MemoryStream(File.ReadAllBytes(ImagePath)))
        ' RawFormat is kept so the file is saved back in its original format, such as JPEG, rather
        ' than a default.
        Dim OriginalFormat As ImageFormat = currentImage.RawFormat

        Dim propertyItems As PropertyItem() = currentImage.PropertyItems
        For Each item As PropertyItem In propertyItems
            ' Find IFD0 called "Orientation". 
            ' We're only interested in the orientation.
            If item.Id = 274 Then
                ' Only the plain rotation values 1, 3, 6 and 8 are handled. For example, value 6
                ' rotates the image 90 degrees clockwise. Mirrored values match no Case and leave
                ' RotateFlipVal at none.
                Select Case BitConverter.ToInt16(item.Value, 0)
                    Case 1 ' No rotation required.
                        RotateFlipVal = RotateFlipType.RotateNoneFlipNone
                    Case 3
                        RotateFlipVal = RotateFlipType.Rotate180FlipNone
                    Case 6
                        RotateFlipVal = RotateFlipType.Rotate90FlipNone
                    Case 8
                        RotateFlipVal = RotateFlipType.Rotate270FlipNone
                End Select
                currentImage.RotateFlip(RotateFlipVal)
                ' The pixels are now upright, so the tag says so and the file is written back.
                item.Value = BitConverter.GetBytes(CShort(1))
                currentImage.SetPropertyItem(item)
            End If
        Next
        ' The file is rewritten only when a rotation was applied. Images with orientation 1, an
        ' unhandled value or no tag are left untouched on disk.
        If RotateFlipVal <> RotateFlipType.RotateNoneFlipNone Then
            currentImage.Save(ImagePath, OriginalFormat)
        End If
        currentImage.Dispose()

    End Sub

    Public Function LoadImageIntoCache(ByVal ImageURL As String, Optional ByVal NewHeight As Integer = 0) As Windows.Media.Imaging.BitmapImage

        Dim OriginalHeight As Integer
        ' The file is opened once only to read its height. validateImageData is False, so the
        ' pixel data is not checked and this stays cheap.
        Using ImageStream As New FileStream(ImageURL, FileMode.Open), OriginalImage As System.Drawing.Image = System.Drawing.Image.FromStream(ImageStream, False, False)
            OriginalHeight = OriginalImage.Height
        End Using

        Dim NewImage As New Windows.Media.Imaging.BitmapImage
        NewImage.BeginInit()
        ' OnLoad makes WPF read the whole file during EndInit, so the file is not held open after
        ' this method returns.
        NewImage.CacheOption = Windows.Media.Imaging.BitmapCacheOption.OnLoad
        ' ImageURL must be an absolute path; a relative path fails when the Uri is built.
        NewImage.UriSource = New Uri(ImageURL, UriKind.Absolute)
        ' Decoding is scaled down only when it helps, and images are never enlarged; WPF scales
        ' the width to match. For example, a 2000 px image with NewHeight 400 is decoded at 400
        ' px, while a 300 px image stays at 300 px.
        If NewHeight > 0 And OriginalHeight > NewHeight Then
            NewImage.DecodePixelHeight = NewHeight
        End If
        NewImage.EndInit()

        Return NewImage

    End Function

    ''' <summary>
    ''' When no code is passed, the serial and install date are read from the registry; a passed
    ''' code leaves ImportedDate as today's date. The result is -1 unless all four licence details
    ''' decode, 0 when they decode but a date check fails, and 1 only when every check passes.
    ''' </summary>
    Public Function ValidateLicence(Optional ByVal LicenceCode As String = Nothing) As Integer

        'Returns 1 if Valid
        'Returns 0 if Invalid
        'Returns -1 if errors encountered

        Dim ImportedDate As String = Date.Today

        Try
            ' AndAlso means the registry is read only when no code was supplied.
            If String.IsNullOrEmpty(LicenceCode) AndAlso My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") Then
                Dim Serial As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadSubTree)
                LicenceCode = Serial.GetValue("Serial")
                ImportedDate = Serial.GetValue("ImportDate")
                Serial.Close()

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Dim ReturnValue = -1

        ' GetLicenceDetails returns an empty dictionary on any decoding problem, so a count of 4
        ' is the success signal.
        Dim LicenceDetails As Dictionary(Of String, String) = GetLicenceDetails(LicenceCode)

        If LicenceDetails.Count = 4 Then

            ReturnValue = 0

            If LicenceDetails("Other").Contains("Trial") Then
                ' TrialLicence is updated as soon as the details decode, even if the date checks
                ' below later return 0.
                TrialLicence = True
            Else
                TrialLicence = False
            End If

            Dim CheckLastOpened As Integer = DateTime.Compare(DateTime.Today, CDate(Preferences.LastOpenedDate))

            Try
                If (IsDate(ImportedDate)) Then
                    Dim CheckInstallDate As Integer = DateTime.Compare(DateTime.Today, CDate(ImportedDate))

                    ' Both checks need today to be on or after the last-opened date and the
                    ' install date.
                    If CheckLastOpened >= 0 And CheckInstallDate >= 0 Then

                        'Checks the Licence Hasn't Expired
                        If DateAndTime.DateDiff(DateInterval.Day, DateTime.Parse(LicenceDetails("Expiry")), DateAndTime.Now, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) <= 0 Then
                            ' DateDiff counts whole days from expiry to now. A result of zero or
                            ' less means the expiry day has not yet passed; for example, an expiry
                            ' one day ahead gives -1, which is accepted.
                            ReturnValue = 1
                        End If

                    End If
                End If

            Catch e As Exception
                MessageBox.Show(e.Message)
            End Try

        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Decodes a licence code, or the registry serial when none is given, into Name, Expiry, Other
    ''' and Serial. Any failure returns an empty dictionary, which callers read as invalid.
    ''' </summary>
    Public Function GetLicenceDetails(Optional ByVal LicenceCode As String = Nothing) As Dictionary(Of String, String)

        Dim LicenceDictionary As New Dictionary(Of String, String)

        Try

            If String.IsNullOrEmpty(LicenceCode) Then

                Try 'get licence

                    If My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE", RegistryKeyPermissionCheck.ReadSubTree).GetSubKeyNames.Contains("PelveTec") Then
                        Dim Serial As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\PelveTec", RegistryKeyPermissionCheck.ReadSubTree)
                        LicenceCode = Serial.GetValue("Serial")
                        Serial.Close()
                    End If

                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try

            End If

            If Not String.IsNullOrEmpty(LicenceCode) Then

                Try

                    ' The first character selects the code format; only "0" is decoded, from the
                    ' rest of the string. Any other prefix leaves the dictionary empty, so the
                    ' Expiry lookup that follows throws and the inner Catch returns an empty
                    ' dictionary.
                    Select Case LicenceCode.Substring(0, 1)
                        Case "0"
                            LicenceDictionary = DeserializeLicenceCode(LicenceCode.Substring(1))
                    End Select

                    'Change Expiry Date to String
                    LicenceDictionary("Expiry") = DateTime.FromBinary(LicenceDictionary("Expiry")).ToString("yyyy-MM-dd")

                    'Add Serial Number to Licence Details
                    LicenceDictionary("Serial") = LicenceCode

                    'Check Dictionary is complete
                    If Not LicenceDictionary.Count = 4 Or String.IsNullOrEmpty(LicenceDictionary("Name")) Or Not IsDate(LicenceDictionary("Expiry")) Then
                        ' Serial is always added here, so the decoded payload must hold exactly
                        ' three other keys. ValidateLicence also reads "Other", so that key is
                        ' expected alongside Name and Expiry.
                        LicenceDictionary = New Dictionary(Of String, String)
                    End If

                Catch
                    LicenceDictionary = New Dictionary(Of String, String)
                End Try

            End If

        Catch ex As Exception
            LogEvent("Controller - GetLicenceDetails", ex)
            MessageBox.Show("Error: " & ex.Message, "Error")
        End Try

        Return LicenceDictionary

    End Function

    ''' <summary>
    ''' Takes an encrypted licence data dictionary and decrypts it
    ''' </summary>
    ''' <param name="LicenceCode">Encrypted licence code</param>
    ''' <returns>A dictionary of Licence Data</returns>
    Private Function DeserializeLicenceCode(ByVal LicenceCode As String) As Dictionary(Of String, String)

        'Unencrypt
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        'Read the licence data from the decrypted code
        Dim ms As New MemoryStream(Convert.FromBase64String(Decrypt(LicenceCode)))

        'Deserialise the licence dictionary
        Return CType(formatter.Deserialize(ms), Dictionary(Of String, String))

    End Function

    ''' <summary>
    ''' Decrypts a string
    ''' </summary>
    ''' <param name="cipherText">Ciphertext to decrypt</param>
    ''' <returns>Plaintext string</returns>
    Public Function Decrypt(ByVal cipherText As String) As String
        ' The key and IV are fixed in code, so decryption here gives the right text only for codes
        ' encrypted with these same settings.
        Dim Passphrase As String = "YOUR_LICENCE_PASSPHRASE"
        Dim SaltValue As String = "salt"

        Dim HashAlgorithm As String = "SHA1"
        Dim PasswordIterations As Integer = 2
        Dim InitVector As String = "@1B2c3D4e5F6g7H8"
        Dim KeySize As Integer = 256

        ' Rijndael uses a 128-bit block by default, which needs a 16-byte IV; each ASCII character
        ' gives one byte.
        Dim InitVectorBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(InitVector)
        Dim SaltValueBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(SaltValue)
        ' cipherText must be valid Base64, otherwise FromBase64String throws before any decryption
        ' happens.
        Dim CipherTextBytes As Byte() = Convert.FromBase64String(cipherText)
        Dim Password As New System.Security.Cryptography.PasswordDeriveBytes(Passphrase, SaltValueBytes, HashAlgorithm, PasswordIterations)

        ' KeySize \ 8 gives 256 \ 8 = 32 key bytes, derived from the passphrase and salt with SHA1
        ' over 2 iterations.
        Dim KeyBytes As Byte() = Password.GetBytes(KeySize \ 8)
        Dim SymmetricKey As New System.Security.Cryptography.RijndaelManaged()

        ' Padding stays at the default PKCS7, so a wrong key or damaged data usually throws a
        ' CryptographicException while reading.
        SymmetricKey.Mode = System.Security.Cryptography.CipherMode.CBC

        Dim Decryptor As ICryptoTransform = SymmetricKey.CreateDecryptor(KeyBytes, InitVectorBytes)

        Dim MemoryStream As New System.IO.MemoryStream(CipherTextBytes)
        Dim CryptoStream As New System.Security.Cryptography.CryptoStream(MemoryStream, Decryptor, System.Security.Cryptography.CryptoStreamMode.Read)

        ' After padding is removed the plaintext is never longer than the ciphertext, so a buffer
        ' of that size is large enough.
        Dim PlainTextBytes As Byte() = New Byte(CipherTextBytes.Length - 1) {}

        Dim DecryptedByteCount As Integer = CryptoStream.Read(PlainTextBytes, 0, PlainTextBytes.Length)
        MemoryStream.Close()
        CryptoStream.Close()

        ' Only the DecryptedByteCount bytes are decoded, so the unused zero tail of the buffer is
        ' not included in the string.
        Dim PlainText As String = System.Text.Encoding.UTF8.GetString(PlainTextBytes, 0, DecryptedByteCount)

        ' DeserializeLicenceCode treats this plaintext as Base64 again and decodes it into the
        ' bytes of a serialized dictionary.
        Return PlainText

    End Function

End Class
