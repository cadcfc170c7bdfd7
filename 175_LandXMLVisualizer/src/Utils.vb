Option Explicit On

Imports System.Globalization

''' <summary>
''' Reads the coordinate text of LandXML elements. A point's text is "northing easting
''' [elevation]"; the plan view's x is the easting and y the northing. A section or profile point
''' is "station elevation" (or "offset elevation"). Values may be separated by any white space;
''' text that is no number reads as 0.
''' </summary>
Public Module Utils

    Private Function Values(ByVal text As String) As String()
        If text Is Nothing Then Return New String() {}
        Return text.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Public Function ConvertStringToDouble(ByVal s As String) As Double
        Dim d As Double = 0
        If s Is Nothing Then Return 0
        If Double.TryParse(s.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        Return 0
    End Function

    Public Function GetDrawPoint(ByVal text As String) As DrawPoint
        Dim v() As String = Values(text)
        Dim northing As Double = If(v.Length > 0, ConvertStringToDouble(v(0)), 0)
        Dim easting As Double = If(v.Length > 1, ConvertStringToDouble(v(1)), 0)
        Return New DrawPoint(easting, northing)
    End Function

    ''' <summary>
    ''' The elevation, the third value; 0 when the point has none.
    ''' </summary>
    Public Function GetDrawPointZ(ByVal text As String) As Double
        Dim v() As String = Values(text)
        Return If(v.Length > 2, ConvertStringToDouble(v(2)), 0)
    End Function

    Public Function GetSectionPoint(ByVal text As String) As DrawPoint
        Dim v() As String = Values(text)
        Dim x As Double = If(v.Length > 0, ConvertStringToDouble(v(0)), 0)
        Dim y As Double = If(v.Length > 1, ConvertStringToDouble(v(1)), 0)
        Return New DrawPoint(x, y)
    End Function

End Module
