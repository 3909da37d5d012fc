''' <summary>
''' Declares the class with an empty body and defines no members.
''' </summary>
Public Class TutorialGettingStarted
End Class
