Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for InsertVotesDialog.xaml
''' </summary>
Public Class InsertVotesDialog
    Dim MatchIDValue As Integer
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' The value is held as an Integer, so a non-numeric string throws when assigned.
    ''' </summary>
    Public Property MatchID() As String
        Get
            Return MatchIDValue
        End Get
        Set(ByVal value As String)
            MatchIDValue = value
        End Set
    End Property
End Class
