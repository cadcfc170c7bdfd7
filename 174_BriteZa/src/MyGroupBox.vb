''' <summary>
''' Declares this class; its body here adds no members of its own.
''' </summary>
Public Class MyGroupBox

End Class
