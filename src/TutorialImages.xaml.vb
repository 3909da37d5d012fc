''' <summary>
''' Declares the class and adds no state, methods or event handlers.
''' </summary>
Public Class TutorialImages
End Class
