''' <summary>
''' Length constants of the subassemblies (imported by the parts as Units).
''' </summary>
Public Class GlobalVariables
    ''' <summary>
    ''' A quarter inch is 1/(12×4) = 1/48 foot, about 0.0208.
    ''' </summary>
    Public Shared QuarterInch As Double = 1.0 / 48.0
    Public Shared HalfInch As Double = 1.0 / 24.0
    Public Shared ThreeQuarterInch As Double = 1.0 / 16.0
    Public Shared Inch1 As Double = 1.0 / 12.0
    Public Shared Inch2 As Double = 1.0 / 6.0
    Public Shared Inch3 As Double = 1.0 / 4.0
    Public Shared Inch4 As Double = 1.0 / 3.0
    Public Shared Inch5 As Double = 5.0 / 12.0
    Public Shared Inch6 As Double = 1.0 / 2.0
    Public Shared Inch7 As Double = 7.0 / 12.0
    ''' <summary>
    ''' Fractions are reduced, so eight inches, 8/12, appears as 2/3.
    ''' </summary>
    Public Shared Inch8 As Double = 2.0 / 3.0
    Public Shared Inch9 As Double = 3.0 / 4.0
    Public Shared Inch10 As Double = 5.0 / 6.0
    Public Shared Inch11 As Double = 11.0 / 12.0
    Public Shared Feet1 As Double = 1.0
    Public Shared Feet2 As Double = 2.0
    Public Shared Feet3 As Double = 3.0
    Public Shared Feet4 As Double = 4.0
    Public Shared Feet5 As Double = 5.0
    Public Shared Feet6 As Double = 6.0
    Public Shared Feet7 As Double = 7.0
    Public Shared Feet8 As Double = 8.0
    Public Shared Feet9 As Double = 9.0
    Public Shared Feet10 As Double = 10.0

End Class
