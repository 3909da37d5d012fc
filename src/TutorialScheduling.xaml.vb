''' <summary>
''' Declares the class with no members, so it defines no behavior.
''' </summary>
Public Class TutorialScheduling
End Class
