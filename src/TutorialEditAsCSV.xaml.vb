''' <summary>
''' Declares the class with no members, so it holds no state.
''' </summary>
Public Class TutorialEditAsCSV
End Class
