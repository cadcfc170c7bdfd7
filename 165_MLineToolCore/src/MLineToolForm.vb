''' <summary>
''' Declares the MLineToolForm class, whose body has no members.
''' </summary>
Public Class MLineToolForm

End Class
