Namespace TorsaLia
    ''' <summary>A soil lab tube and the specimens tested from it.</summary>
    Public Class LabSoil
        Public tubeName As String
        Public tube As List(Of SoilSpecimenData)
    End Class
End Namespace
