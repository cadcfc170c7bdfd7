''' <summary>
''' Defines an empty public class that holds no state of its own.
''' </summary>
Public Class classPayItem

End Class
