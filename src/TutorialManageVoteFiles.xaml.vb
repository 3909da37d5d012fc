''' <summary>
''' Declares the class but defines no constructor, fields or methods.
''' </summary>
Public Class TutorialManageVoteFiles
End Class
