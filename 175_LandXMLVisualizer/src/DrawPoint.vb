''' <summary>
''' Represents Drawing point with coordinates
''' </summary>
Public Class DrawPoint

    ''' <summary>
    ''' Represents possible values for Point Types
    ''' </summary>
    Public Enum PointType
        ''' <summary>
        ''' The explicit values keep NONE at 0, so a new DrawPoint has PType and PointGeometry set
        ''' to NONE until assigned.
        ''' </summary>
        COGO = 1
        NONE = 0
        P = 2
        PVI = 3
        POINT = 4
        CURVE = 5
    End Enum

    ''' <summary>
    ''' Represents possible values for DTM Point TYpe
    ''' </summary>
    Public Enum DTMType
        NONE = 0
        RANDOM = 1
    End Enum

#Region "Properties"
    Private _parentName As String
    ''' <summary>
    ''' The name of Object it belongs to
    ''' </summary>
    Property ParentName As String
        Get
            Return _parentName
        End Get
        Set(value As String)
            _parentName = value
        End Set
    End Property

    Private _pointName As String
    ''' <summary>
    ''' Name of Point
    ''' </summary>
    Property PointName As String
        Get
            Return _pointName
        End Get
        Set(value As String)
            _pointName = value
        End Set
    End Property

    ''' <summary>
    ''' PType and PointGeometry are separate fields that share the PointType enum. Setting one does
    ''' not change the other.
    ''' </summary>
    Private _pType As PointType
    ''' <summary>
    ''' Point Type
    ''' </summary>
    Property PType As PointType
        Get
            Return _pType
        End Get
        Set(value As PointType)
            _pType = value
        End Set
    End Property

    Private _xCoordiate As Double
    ''' <summary>
    ''' X Coordinate
    ''' </summary>
    Property XCoordinate As Double
        Get
            Return _xCoordiate
        End Get
        Set(value As Double)
            _xCoordiate = value
        End Set
    End Property

    Private _yCoordinate As Double
    ''' <summary>
    ''' Y Coordinate
    ''' </summary>
    Property YCoordinate As Double
        Get
            Return _yCoordinate
        End Get
        Set(value As Double)
            _yCoordinate = value
        End Set
    End Property

    Private _monument As String
    ''' <summary>
    ''' the Monument
    ''' </summary>
    Property Monument As String
        Get
            Return _monument
        End Get
        Set(value As String)
            _monument = value
        End Set
    End Property

    Private _pointGeometry As PointType
    ''' <summary>
    ''' The Point Geometry
    ''' </summary>
    Property PointGeometry As pointType
        Get
            Return _pointGeometry
        End Get
        Set(value As pointType)
            _pointGeometry = value
        End Set
    End Property

    ''' <summary>
    ''' The index defaults to 0 when it is never set.
    ''' </summary>
    Private _graphicIndex As Integer
    ''' <summary>
    ''' The Graphic Index
    ''' </summary>
    Property GraphicIndex As Integer
        Get
            Return _graphicIndex
        End Get
        Set(value As Integer)
            _graphicIndex = value
        End Set


    End Property
#End Region


    'Constructors
    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Public Sub New()
        ' Both names start as empty strings, not Nothing, so string operations on them do not
        ' fail. Monument is not set and stays Nothing.
        _pointName = ""
        _parentName = ""
    End Sub

    ''' <summary>
    ''' Constructor to set Coordinate X,Y
    ''' </summary>
    ''' <param name="x">X Coordinate</param>
    ''' <param name="y">Y Coordinate</param>
    Public Sub New(ByVal x As Double, ByVal y As Double)
        _pointName = ""
        _parentName = ""
        _xCoordiate = x
        _yCoordinate = y
    End Sub

    ''' <summary>
    ''' Constructor to set X,Y Coordinates and pointName
    ''' </summary>
    ''' <param name="sname">The point Name</param>
    ''' <param name="x">X Coordinate</param>
    ''' <param name="y">Y Coordinate</param>
    Public Sub New(ByVal sname As String, ByVal x As Double, ByVal y As Double)
        ' The empty default is overwritten at once by sname. Passing Nothing leaves PointName as
        ' Nothing.
        _pointName = ""
        _parentName = ""
        _pointName = sname
        _xCoordiate = x
        _yCoordinate = y


    End Sub

End Class
