Namespace TorsaLia
    ''' <summary>A soil layer of a boring: its soil name and its top and bottom plot depths.</summary>
    Public Class SPTMaterial
        Public Soil As String
        Public TopOfStrata As Double
        Public BottomOfStrata As Double
    End Class
End Namespace
