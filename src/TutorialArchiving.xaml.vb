''' <summary>
''' Declares the class with no members, so it adds no fields, methods or handlers.
''' </summary>
Public Class TutorialArchiving
End Class
