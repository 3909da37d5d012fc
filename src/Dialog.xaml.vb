' Keeps a message, a window title and a heading in private fields that callers set through the
' properties. When the window loads, it copies these values into the text box, the title bar and
' the heading block.
Option Explicit On
Option Strict On
Option Infer Off

Public Class Dialog

    Private DialogText As String = ""
    Private DialogTitle As String = "Message"
    Private DialogHeading As String = ""

    ''' <summary>
    ''' The values are copied only here, so the properties must be set before the window loads; a
    ''' later change does not update what is shown.
    ''' </summary>
    Private Sub Dialog_Load(sender As Object, e As EventArgs) Handles Me.Loaded

        TextBoxMessageText.Text = DialogText
        Me.Title = DialogTitle
        TextBlockMessageHeading.Text = DialogHeading

    End Sub

    'Public
    Property Message() As String
        Get
            Return DialogText
        End Get
        Set(ByVal value As String)
            DialogText = value
        End Set
    End Property

    Property DTitle() As String
        Get
            Return DialogTitle
        End Get
        Set(ByVal value As String)
            DialogTitle = value
        End Set
    End Property

    Property Heading() As String
        Get
            Return DialogHeading
        End Get
        Set(ByVal value As String)
            DialogHeading = value
        End Set
    End Property


End Class
