Namespace TorsaLia
    ''' <summary>A soil description label of a boring and the plot depth it belongs at.</summary>
    Public Class SPTSoilDescription
        Public Depth As Double
        Public Label As String
    End Class
End Namespace
