''' <summary>
''' Declares the class and adds no constructor, fields, methods or handlers.
''' </summary>
Public Class TutorialCustomSlides
End Class
