''' <summary>
''' Holds a private X and Y pair of doubles, with no members to read or set them.
''' </summary>
Public Class Point2d

    Private X As Double
    Private Y As Double


End Class
