''' <summary>
''' Declares the class and adds no members, fields or handlers.
''' </summary>
Public Class TutorialRunningPresentation
End Class
