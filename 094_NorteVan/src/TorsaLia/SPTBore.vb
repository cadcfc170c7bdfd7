Namespace TorsaLia
    ''' <summary>
    ''' One boring as GeotechClass.getProjectData hands it to the boring-log drawing: header values
    ''' as read from the GML (text, except the top-of-boring elevation), and the layers, blow
    ''' counts, soil labels and lab results with their plot depths (depth times the vertical scale).
    ''' </summary>
    Public Class SPTBore
        Public BoreNum As String
        Public BoreDate As String
        Public Station As String
        Public Offset As String
        Public CLReference As String
        Public Latitude As String
        Public Longitude As String
        Public Elevation As Double
        Public Driller As String
        Public Hammer As String
        Public Casing As String
        Public GroutQuantity As String
        Public Water24Hour As String
        Public WaterSeasonal As String
        ''' <summary>Elevation of the bottom of the boring, as text; unset when it can't be worked out.</summary>
        Public BoreTerminated As String
        Public Material As List(Of SPTMaterial)
        Public BlowData As List(Of SPTBlowData)
        Public Labels As List(Of SPTSoilDescription)
        Public LabRockData As List(Of LabRock)
        Public LabSoilData As List(Of LabSoil)
    End Class
End Namespace
