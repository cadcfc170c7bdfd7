''' <summary>
''' A segment of the section's 2D geometry from (X, Y) to (X2, Y2), as LinesCross intersects them.
''' </summary>
Public Class cLine
    Public X As Double
    Public Y As Double
    Public X2 As Double
    Public Y2 As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal startPoint As cPoint2D, ByVal endPoint As cPoint2D)
        X = startPoint.X
        Y = startPoint.Y
        X2 = endPoint.X
        Y2 = endPoint.Y
    End Sub
End Class
