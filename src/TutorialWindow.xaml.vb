''' <summary>
''' Window that shows one Tutorial section; its name must match x:Class.
''' </summary>
Public Class TutorialWindow
    ''' <summary>
    ''' The section name is passed on to Tutorial unchanged; nothing here checks it.
    ''' </summary>
    Public Sub New(ByVal TutorialSectionName As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Must come after InitializeComponent, which creates the named ContentControl; before it,
        ' Nothing.
        ContentControlOverlayContent.Content = New Tutorial(TutorialSectionName, False)
    End Sub
End Class
