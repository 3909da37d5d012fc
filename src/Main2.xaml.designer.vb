'''<summary>
'''Main2
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class Main2
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\Main\Main2.xaml",1)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents WindowMain2 As PelveTec.Main2
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",27)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemFileImportLicence As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",28)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemFileOpenProjectFolder As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",29)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemFileOpenBackupsFolder As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",31)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemFileCopyData As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",32)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemFileBackupVotes As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",34)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemFileExit As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",41)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemHelpTutorial As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",42)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemHelpVisitWebsite As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",43)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemHelpDebugLog As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",44)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemHelpSendDataToSupport As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",45)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemHelpCheckForUpdates As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",46)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItemHelpAbout As System.Windows.Controls.MenuItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",49)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ButtonHome As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",50)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ButtonModifyVotes As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",51)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ButtonPresentations As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",52)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ButtonManageVoteFiles As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",53)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ButtonCreateFixture As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",56)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ImageSidebarLogo As System.Windows.Controls.Image
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",65)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockLicenceHeader As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",66)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockDateTampering As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",67)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents HyperlinkDateTampering As System.Windows.Documents.Hyperlink
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",68)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockLicencedToHeader As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",69)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockLicenceName As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",70)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockLicenceExpiryHeader As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",71)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockLicenceExpiry As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",72)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents HyperlinkRenewLicence As System.Windows.Documents.Hyperlink
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",73)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents HyperlinkRunRenewLicence As System.Windows.Documents.Run
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",75)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents HyperlinkImportLicenceFile As System.Windows.Documents.Hyperlink
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",76)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockExportLicenceFile As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",77)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents HyperlinkExportLicenceFile As System.Windows.Documents.Hyperlink
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",81)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents StackPanelStartPage As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",89)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents BorderUpdateAvailable As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",90)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockUpdateFound As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",100)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockDemoModeDesc As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",101)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBoxCurrentProjectFolder As System.Windows.Controls.TextBox
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",102)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ButtonSelectProjectFolder As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",104)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents WrapPanelVotes As System.Windows.Controls.WrapPanel
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",105)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockVotesFoundHeader As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",106)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBlockVotesFound As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",113)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents BorderNewsHeader As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",115)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents StackPanelNewsBlock As System.Windows.Controls.StackPanel
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",124)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ContentControlMainwindow As System.Windows.Controls.ContentControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",128)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents BorderOverlayWrapper As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",135)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents BorderOverlay As System.Windows.Controls.Border
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",137)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents DockPanelOverlay As System.Windows.Controls.DockPanel
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",139)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ImagePopOutOverlay As System.Windows.Controls.Image
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",140)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ImageCloseOverlay As System.Windows.Controls.Image
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Main\Main2.xaml",150)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents ContentControlOverlayContent As System.Windows.Controls.ContentControl
    
    #End ExternalSource
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/PelveTec;component/main2.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\Main\Main2.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.WindowMain2 = CType(target,PelveTec.Main2)
            Return
        End If
        If (connectionId = 2) Then
            Me.MenuItemFileImportLicence = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 3) Then
            Me.MenuItemFileOpenProjectFolder = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 4) Then
            Me.MenuItemFileOpenBackupsFolder = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 5) Then
            Me.MenuItemFileCopyData = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 6) Then
            Me.MenuItemFileBackupVotes = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 7) Then
            Me.MenuItemFileExit = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 8) Then
            Me.MenuItemHelpTutorial = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 9) Then
            Me.MenuItemHelpVisitWebsite = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 10) Then
            Me.MenuItemHelpDebugLog = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 11) Then
            Me.MenuItemHelpSendDataToSupport = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 12) Then
            Me.MenuItemHelpCheckForUpdates = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 13) Then
            Me.MenuItemHelpAbout = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 14) Then
            Me.ButtonHome = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 15) Then
            Me.ButtonModifyVotes = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 16) Then
            Me.ButtonPresentations = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 17) Then
            Me.ButtonManageVoteFiles = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 18) Then
            Me.ButtonCreateFixture = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 19) Then
            Me.ImageSidebarLogo = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 20) Then
            Me.TextBlockLicenceHeader = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 21) Then
            Me.TextBlockDateTampering = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 22) Then
            Me.HyperlinkDateTampering = CType(target,System.Windows.Documents.Hyperlink)
            Return
        End If
        If (connectionId = 23) Then
            Me.TextBlockLicencedToHeader = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 24) Then
            Me.TextBlockLicenceName = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 25) Then
            Me.TextBlockLicenceExpiryHeader = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 26) Then
            Me.TextBlockLicenceExpiry = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 27) Then
            Me.HyperlinkRenewLicence = CType(target,System.Windows.Documents.Hyperlink)
            Return
        End If
        If (connectionId = 28) Then
            Me.HyperlinkRunRenewLicence = CType(target,System.Windows.Documents.Run)
            Return
        End If
        If (connectionId = 29) Then
            Me.HyperlinkImportLicenceFile = CType(target,System.Windows.Documents.Hyperlink)
            Return
        End If
        If (connectionId = 30) Then
            Me.TextBlockExportLicenceFile = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 31) Then
            Me.HyperlinkExportLicenceFile = CType(target,System.Windows.Documents.Hyperlink)
            Return
        End If
        If (connectionId = 32) Then
            Me.StackPanelStartPage = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 33) Then
            Me.BorderUpdateAvailable = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 34) Then
            Me.TextBlockUpdateFound = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 35) Then
            Me.TextBlockDemoModeDesc = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 36) Then
            Me.TextBoxCurrentProjectFolder = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 37) Then
            Me.ButtonSelectProjectFolder = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 38) Then
            Me.WrapPanelVotes = CType(target,System.Windows.Controls.WrapPanel)
            Return
        End If
        If (connectionId = 39) Then
            Me.TextBlockVotesFoundHeader = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 40) Then
            Me.TextBlockVotesFound = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 41) Then
            Me.BorderNewsHeader = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 42) Then
            Me.StackPanelNewsBlock = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 43) Then
            Me.ContentControlMainwindow = CType(target,System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 44) Then
            Me.BorderOverlayWrapper = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 45) Then
            Me.BorderOverlay = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 46) Then
            Me.DockPanelOverlay = CType(target,System.Windows.Controls.DockPanel)
            Return
        End If
        If (connectionId = 47) Then
            Me.ImagePopOutOverlay = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 48) Then
            Me.ImageCloseOverlay = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 49) Then
            Me.ContentControlOverlayContent = CType(target,System.Windows.Controls.ContentControl)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
