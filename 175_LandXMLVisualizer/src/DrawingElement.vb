Option Explicit On

''' <summary>
''' One drawn piece of a DrawObject. DrawElementType tells GraphicsPlane which points it reads:
''' LINE and LINECONTOUR start and end; FACE start, center and end with their elevations; ARC
''' start, center, end, Radius and IsCW; SPIRAL start, the two added points and end; CURVE start,
''' center and end; CURVES the Points list; POINT, STRUCT, XPOINT and MONUMENT the center and ID.
''' </summary>
Public Class DrawingElement

    Public Enum ElementType
        NONE = 0
        LINE
        LINESTRING
        LINECONTOUR
        FACE
        ARC
        SPIRAL
        CURVE
        CURVES
        POINT
        STRUCT
        XPOINT
        MONUMENT
    End Enum

    ''' <summary>
    ''' A high and a low value, such as the elevation or slope range of a surface, that colours are
    ''' scaled between.
    ''' </summary>
    Public Class Extents
        Private _high As Double
        Private _low As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal high As Double, ByVal low As Double)
            _high = high
            _low = low
        End Sub

        Public Property High As Double
            Get
                Return _high
            End Get
            Set(value As Double)
                _high = value
            End Set
        End Property

        Public Property Low As Double
            Get
                Return _low
            End Get
            Set(value As Double)
                _low = value
            End Set
        End Property
    End Class

    Private _type As ElementType = ElementType.NONE
    Private _startPoint As DrawPoint
    Private _endPoint As DrawPoint
    Private _centerPoint As DrawPoint
    Private _startZ As Double
    Private _endZ As Double
    Private _centerZ As Double
    Private _elevation As Double
    Private _radius As Double
    Private _isCW As Boolean
    Private _id As String = ""
    Private _show As Boolean = True
    Private _verticalExtents As New Extents
    Private _slopeExtents As New Extents
    Private _drawPoints As New List(Of DrawPoint)
    Private _points() As PointF

    Public Property DrawElementType As ElementType
        Get
            Return _type
        End Get
        Set(value As ElementType)
            _type = value
        End Set
    End Property

    Public Property StartPoint As DrawPoint
        Get
            Return _startPoint
        End Get
        Set(value As DrawPoint)
            _startPoint = value
        End Set
    End Property

    Public Property EndPoint As DrawPoint
        Get
            Return _endPoint
        End Get
        Set(value As DrawPoint)
            _endPoint = value
        End Set
    End Property

    Public Property CenterPoint As DrawPoint
        Get
            Return _centerPoint
        End Get
        Set(value As DrawPoint)
            _centerPoint = value
        End Set
    End Property

    Public Property StartPointZ As Double
        Get
            Return _startZ
        End Get
        Set(value As Double)
            _startZ = value
        End Set
    End Property

    Public Property EndPointZ As Double
        Get
            Return _endZ
        End Get
        Set(value As Double)
            _endZ = value
        End Set
    End Property

    Public Property CenterPointZ As Double
        Get
            Return _centerZ
        End Get
        Set(value As Double)
            _centerZ = value
        End Set
    End Property

    ''' <summary>
    ''' The elevation of a contour line.
    ''' </summary>
    Public Property Elevation As Double
        Get
            Return _elevation
        End Get
        Set(value As Double)
            _elevation = value
        End Set
    End Property

    Public Property Radius As Double
        Get
            Return _radius
        End Get
        Set(value As Double)
            _radius = value
        End Set
    End Property

    Public Property IsCW As Boolean
        Get
            Return _isCW
        End Get
        Set(value As Boolean)
            _isCW = value
        End Set
    End Property

    ''' <summary>
    ''' The label of a point, or a structure's type number as text.
    ''' </summary>
    Public Property ID As String
        Get
            Return _id
        End Get
        Set(value As String)
            _id = value
        End Set
    End Property

    Public Property ShowElement As Boolean
        Get
            Return _show
        End Get
        Set(value As Boolean)
            _show = value
        End Set
    End Property

    Public Property VerticalExtents As Extents
        Get
            Return _verticalExtents
        End Get
        Set(value As Extents)
            _verticalExtents = value
        End Set
    End Property

    Public Property SlopeExtents As Extents
        Get
            Return _slopeExtents
        End Get
        Set(value As Extents)
            _slopeExtents = value
        End Set
    End Property

    Public Property Points As PointF()
        Get
            Return _points
        End Get
        Set(value As PointF())
            _points = value
        End Set
    End Property

    ''' <summary>
    ''' Adds an intermediate point (a spiral's two control points).
    ''' </summary>
    Public Sub AddDrawPoint(ByVal pt As DrawPoint)
        _drawPoints.Add(pt)
    End Sub

    Public Function GetPointAt(ByVal index As Integer) As DrawPoint
        Return _drawPoints(index)
    End Function

    ''' <summary>
    ''' The steepest slope of a face in percent, from the plane through its three points with their
    ''' elevations; a vertical face or a face with no area gives 0.
    ''' </summary>
    Public ReadOnly Property Slope As Double
        Get
            If _startPoint Is Nothing OrElse _centerPoint Is Nothing OrElse _endPoint Is Nothing Then Return 0
            Dim ux As Double = _centerPoint.XCoordinate - _startPoint.XCoordinate
            Dim uy As Double = _centerPoint.YCoordinate - _startPoint.YCoordinate
            Dim uz As Double = _centerZ - _startZ
            Dim vx As Double = _endPoint.XCoordinate - _startPoint.XCoordinate
            Dim vy As Double = _endPoint.YCoordinate - _startPoint.YCoordinate
            Dim vz As Double = _endZ - _startZ
            Dim nx As Double = uy * vz - uz * vy
            Dim ny As Double = uz * vx - ux * vz
            Dim nz As Double = ux * vy - uy * vx
            If nz = 0 Then Return 0
            Return 100 * Math.Sqrt(nx * nx + ny * ny) / Math.Abs(nz)
        End Get
    End Property

    ''' <summary>
    ''' The x and y range of every point the element holds.
    ''' </summary>
    Public Function ElementRange() As CoordRange
        Dim cr As New CoordRange
        cr.CheckPoint(_startPoint)
        cr.CheckPoint(_endPoint)
        cr.CheckPoint(_centerPoint)
        For Each dp As DrawPoint In _drawPoints
            cr.CheckPoint(dp)
        Next
        If _points IsNot Nothing Then
            For Each pf As PointF In _points
                cr.CheckXCoordinate(pf.X)
                cr.CheckYCoordinate(pf.Y)
            Next
        End If
        ' An arc reaches out to its radius around the center.
        If _type = ElementType.ARC AndAlso _centerPoint IsNot Nothing AndAlso _radius > 0 Then
            cr.CheckXCoordinate(_centerPoint.XCoordinate - _radius)
            cr.CheckXCoordinate(_centerPoint.XCoordinate + _radius)
            cr.CheckYCoordinate(_centerPoint.YCoordinate - _radius)
            cr.CheckYCoordinate(_centerPoint.YCoordinate + _radius)
        End If
        Return cr
    End Function

End Class
