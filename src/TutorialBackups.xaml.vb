''' <summary>
''' Declares the class but defines no members, fields, methods or event handlers.
''' </summary>
Public Class TutorialBackups
End Class
