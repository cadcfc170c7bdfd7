''' <summary>
''' Declares an empty type, which GetAllLineTypes uses as its list element.
''' </summary>
Public Class classLineType
End Class
