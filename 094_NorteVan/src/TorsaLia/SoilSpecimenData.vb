Namespace TorsaLia
    ''' <summary>
    ''' A soil specimen's results (LL, PL, PI, percent passing the #200 sieve, as text) with its
    ''' top and bottom depths and plot depths.
    ''' </summary>
    Public Class SoilSpecimenData
        Public LL As String
        Public PL As String
        Public PI As String
        Public Percent200 As String
        Public topElev As Double
        Public bottomElev As Double
        Public topOfPlot As Double
        Public bottomOfPlot As Double
    End Class
End Namespace
