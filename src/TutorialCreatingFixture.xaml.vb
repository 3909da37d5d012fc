''' <summary>
''' Declares the class with an empty body, so it defines no behavior.
''' </summary>
Public Class TutorialCreatingFixture
End Class
