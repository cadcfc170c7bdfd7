''' <summary>
''' Represents a dataObject used by the LineDataViewerDialog
''' </summary>
Public Class classLineData

#Region "Properties"

    Private _beginStation As Double = 0
    Private _beginElevation As Double = 0
    Private _endStation As Double = 0
    Private _endElevation As Double = 0
    ''' <summary>
    ''' Every row value shows four decimals, so 12.5 reads "12.5000". ToString uses the current
    ''' culture's decimal separator.
    ''' </summary>
    Private Const _format As String = "0.0000"
    ''' <summary>
    ''' Defines Begin Station Property
    ''' </summary>
    Public Property BeginStation As Double
        Get
            Return _beginStation
        End Get
        Set(value As Double)
            _beginStation = value
        End Set
    End Property
    ''' <summary>
    ''' Get Begin Station as ListViewItem
    ''' </summary>
    Public ReadOnly Property BeginStationLVI As ListViewItem
        Get
            Return getFormatLVI("Begin Station", Me.BeginStation)
        End Get
    End Property

    ''' <summary>
    ''' Defines Begin Elevation Property
    ''' </summary>
    Public Property BeginElevation As Double
        Get
            Return _beginElevation
        End Get
        Set(value As Double)
            _beginElevation = value
        End Set
    End Property
    ''' <summary>
    ''' Get Begin Elevation as ListViewItem
    ''' </summary>
    Public ReadOnly Property BeginElevationLVI As ListViewItem
        Get
            Return getFormatLVI("Begin Elevation", Me.BeginElevation)
        End Get
    End Property
    ''' <summary>
    ''' Defines End Station Property
    ''' </summary>
    Public Property EndStation As Double
        Get
            Return _endStation
        End Get
        Set(value As Double)
            _endStation = value
        End Set
    End Property
    ''' <summary>
    ''' Get End Station as ListViewItem
    ''' </summary>
    Public ReadOnly Property EndStationLVI As ListViewItem
        Get
            Return getFormatLVI("End Station", Me.EndStation)
        End Get
    End Property

    ''' <summary>
    ''' Defines End Elevation Property
    ''' </summary>
    Public Property EndElevation As Double
        Get
            Return _endElevation
        End Get
        Set(value As Double)
            _endElevation = value
        End Set
    End Property
    ''' <summary>
    ''' Get End Elevation as ListViewItem
    ''' </summary>
    Public ReadOnly Property EndElevationLVI As ListViewItem
        Get
            Return getFormatLVI("End Elevation", Me.EndElevation)
        End Get
    End Property

    ''' <summary>
    ''' Get Distance as ListViewItem
    ''' </summary>
    Public ReadOnly Property DistanceLVI As ListViewItem
        Get
            ' This is the horizontal run only. It is negative when EndStation is less than
            ' BeginStation, and it differs from the Length row whenever the elevations differ.
            Return getFormatLVI("Distance", (Me.EndStation - Me.BeginStation))
        End Get
    End Property

    ''' <summary>
    ''' Get Length
    ''' </summary>
    Public ReadOnly Property Length As Double
        Get
            ' This gives the same signed station difference as DistanceLVI, not the sloped length
            ' shown by LengthLVI.
            Return (Me.EndStation - Me.BeginStation)
        End Get
    End Property

    ''' <summary>
    ''' Get Height or Vertical Rise
    ''' </summary>
    Public ReadOnly Property Height As Double
        Get
            Return (Me.EndElevation - Me.BeginElevation)
        End Get
    End Property

    ''' <summary>
    ''' Shows Length of LineSegment
    ''' </summary>
    Public ReadOnly Property LengthLVI As ListViewItem
        Get
            ' Unlike Distance, this row is the sloped length. A run of 3 and a rise of 4 shows
            ' "5.0000".
            Dim runRise As Double = getLenth()
            Return getFormatLVI("Length", runRise)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Defines a Blank Constructor
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Defines a Constructor with Begin And End Points
    ''' </summary>
    Public Sub New(BeginPoint As DrawPoint, EndPoint As DrawPoint)
        ' Station comes from X and elevation from Y, so the points are expected in profile
        ' coordinates, not plan coordinates.
        BeginStation = BeginPoint.XCoordinate
        BeginElevation = BeginPoint.YCoordinate
        EndStation = EndPoint.XCoordinate
        EndElevation = EndPoint.YCoordinate
    End Sub

    ''' <summary>
    ''' get Distance of LineSegment
    ''' </summary>
    Private Function getLenth() As Double
        Dim runRise As Double = Me.EndStation - Me.BeginStation
        Dim vrt As Double = Me.EndElevation - Me.BeginElevation
        ' The squares drop the signs, so the result is never negative, even when stations or
        ' elevations decrease.
        Return ((runRise ^ 2) + (vrt ^ 2)) ^ 0.5
    End Function

    ''' <summary>
    ''' Defines a General pattern to write Double ListViewItems
    ''' </summary>
    Private Function getFormatLVI(name As String, value As Double) As ListViewItem
        ' The first column holds the label and the second subitem holds the formatted value.
        Dim LVI As New ListViewItem(name)
        LVI.SubItems.Add(value.ToString(_format))
        Return LVI
    End Function

End Class
