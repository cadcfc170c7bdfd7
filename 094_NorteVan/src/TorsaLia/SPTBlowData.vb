Namespace TorsaLia
    ''' <summary>A blow count as shown on the log (e.g. 25/3") and its plot depth.</summary>
    Public Class SPTBlowData
        Public Depth As Double
        Public Count As String
    End Class
End Namespace
