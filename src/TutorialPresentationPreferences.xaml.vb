''' <summary>
''' Declares the class with an empty body and holds no state.
''' </summary>
Public Class TutorialPresentationPreferences
End Class
