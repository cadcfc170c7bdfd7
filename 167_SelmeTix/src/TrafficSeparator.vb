''' <summary>
''' Defaults of the traffic-separator subassemblies (Type5, Type4Option2): the parameters they register start
''' at these values. Depths in feet, as the other subassemblies of the family (a 1/2 foot pavement, an 8 inch
''' base); no marked point until one is named; links and shape coded as the family codes them.
''' </summary>
Public Class TrafficSeparator
    Public Shared ReadOnly SeparatorSize As Integer = 0
    Public Shared ReadOnly FrictionCourseDepth As Double = Units.ThreeQuarterInch
    Public Shared ReadOnly PavementDepth As Double = Units.Inch6
    Public Shared ReadOnly BaseDepth As Double = Units.Inch8
    Public Shared ReadOnly MarkedPointName As String = ""
    Public Shared ReadOnly LinkCodeTop As String = CodesSpecific.Codes.Top.Code
    Public Shared ReadOnly LinkCodeDatum As String = CodesSpecific.Codes.Datum.Code
    Public Shared ReadOnly ShapeCodeBarrier As String = CodesSpecific.Codes.Barrier.Code
End Class
