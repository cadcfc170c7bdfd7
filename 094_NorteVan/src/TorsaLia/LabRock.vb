Namespace TorsaLia
    ''' <summary>
    ''' A rock core run's lab results: run name, recovery and RQD (percent, as text), the run's top
    ''' and bottom elevations and plot depths, and its qu and qt values.
    ''' </summary>
    Public Class LabRock
        Public core_run As String
        Public rec As String
        Public rqd As String
        Public topElev As Double
        Public bottomElev As Double
        Public topOfPlot As Double
        Public bottomOfPlot As Double
        Public quData As List(Of String)
        Public qtData As List(Of String)
    End Class
End Namespace
