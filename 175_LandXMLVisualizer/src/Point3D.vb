''' <summary>
''' Represents a Point3D with X, Y, and Z coordinates
''' </summary>
Public Class Point3D
    ''' <summary>
    ''' The fields start at 0, so the blank constructor gives a point at the origin.
    ''' </summary>
    Private m_X As Double
    Private m_Y As Double
    Private m_Z As Double

    ''' <summary>
    ''' Blank Constructor
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Constructor with X,Y,Z Values
    ''' </summary>
    ''' <param name="x">X Coordinate Value</param>
    ''' <param name="y">Y Coordinate Value</param>
    ''' <param name="z">Z Coordinate Value</param>
    Public Sub New(x As Double, y As Double, z As Double)
        Me.m_X = x
        Me.m_Y = y
        Me.m_Z = z
    End Sub

    ''' <summary>
    ''' Constructor with DrawPoint 
    ''' </summary>
    ''' <param name="pt">The DrawPoint to be used</param>
    ''' <param name="z">The Z coordinate</param>
    Public Sub New(pt As DrawPoint, z As Double)
        ' X and Y are copied once, so later changes to the DrawPoint do not move this point.
        ' Passing Nothing for pt throws a NullReferenceException.
        Me.m_X = pt.XCoordinate
        Me.m_Y = pt.YCoordinate
        Me.m_Z = z
    End Sub

    ''' <summary>
    ''' X Coordinate Value
    ''' </summary>
    Public Property X() As Double
        Get
            Return Me.m_X
        End Get
        Set(value As Double)
            Me.m_X = value
        End Set
    End Property

    ''' <summary> 
    ''' Y Coordinate Value
    ''' </summary>
    Public Property Y() As Double
        Get
            Return Me.m_Y
        End Get
        Set(value As Double)
            Me.m_Y = value
        End Set
    End Property

    ''' <summary>
    ''' Z Coordinate Value
    ''' </summary>
    Public Property Z() As Double
        Get
            Return Me.m_Z
        End Get
        Set(value As Double)
            Me.m_Z = value
        End Set
    End Property


End Class
