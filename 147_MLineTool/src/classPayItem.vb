''' <summary>
''' Declares an empty class with no fields or methods.
''' </summary>
Public Class classPayItem

End Class
