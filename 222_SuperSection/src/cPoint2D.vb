''' <summary>
''' A point of the section's 2D geometry (the deck and beam outlines): X and Y in master units.
''' </summary>
Public Class cPoint2D
    Public X As Double
    Public Y As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double)
        Me.X = x
        Me.Y = y
    End Sub
End Class
