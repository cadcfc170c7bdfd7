''' <summary>
''' Holds a county's name, district, coordinate system and number as public fields set once at
''' construction. Both constructors route through setProperties, so District is always stored as
''' text.
''' </summary>
Public Class County ' does not read from xml 
    Public CountyName As String
    Public District As String
    Public CoordinateSystem As String
    Public CountyNumber As Integer

    Sub New(inCountyName As String, inDistrict As String, inCoordinateSystem As String, inCountyNumber As Integer)
        setProperties(inCountyName, inDistrict, inCoordinateSystem, inCountyNumber)
    End Sub

    Sub New(inCountyName As String, inDistrict As Integer, inCoordinateSystem As String, inCountyNumber As Integer)
        ' An integer district is converted to its string form first, so passing 7 stores "7".
        setProperties(inCountyName, inDistrict.ToString, inCoordinateSystem, inCountyNumber)
    End Sub

    Private Sub setProperties(inCountyName As String, inDistrict As String, inCoordinateSystem As String, inCountyNumber As Integer)
        CountyName = inCountyName
        District = inDistrict
        CoordinateSystem = inCoordinateSystem
        CountyNumber = inCountyNumber
    End Sub
End Class
