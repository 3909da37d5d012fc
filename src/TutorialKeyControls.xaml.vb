''' <summary>
''' Declares the class with no members, so it contributes no behavior.
''' </summary>
Public Class TutorialKeyControls
End Class
