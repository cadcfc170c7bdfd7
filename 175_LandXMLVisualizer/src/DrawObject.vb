Option Explicit On

''' <summary>
''' One thing the graphics planes draw (a point, a contour, a face, a chain, a pipe, ...): its
''' DrawingElements, a name, the style name GeomType that picks its pen, and whether it is shown.
''' </summary>
Public Class DrawObject

    Private _elements As New List(Of DrawingElement)
    Private _name As String = ""
    Private _geomType As String = ""
    ' Objects are drawn unless hidden: the loaders set Show only on some, and their tree nodes start
    ' checked and shown.
    Private _show As Boolean = True
    Private _centerPoint As DrawPoint

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property GeomType As String
        Get
            Return _geomType
        End Get
        Set(value As String)
            _geomType = value
        End Set
    End Property

    Public Property Show As Boolean
        Get
            Return _show
        End Get
        Set(value As Boolean)
            _show = value
        End Set
    End Property

    ''' <summary>
    ''' The point the object is centred on, where one was set; otherwise the middle of
    ''' ObjectRange is used.
    ''' </summary>
    Public Property CenterPoint As DrawPoint
        Get
            Return _centerPoint
        End Get
        Set(value As DrawPoint)
            _centerPoint = value
        End Set
    End Property

    Public ReadOnly Property Elements As List(Of DrawingElement)
        Get
            Return _elements
        End Get
    End Property

    Public ReadOnly Property hasElements As Boolean
        Get
            Return _elements.Count > 0
        End Get
    End Property

    Public Function AddDrawElement(ByVal de As DrawingElement) As Integer
        _elements.Add(de)
        Return _elements.Count - 1
    End Function

    Public Function GetElementEnumerator() As IEnumerator
        Return _elements.GetEnumerator()
    End Function

    ''' <summary>
    ''' The x and y range of all the object's elements.
    ''' </summary>
    Public Function ObjectRange() As CoordRange
        Dim cr As New CoordRange
        For Each de As DrawingElement In _elements
            If de IsNot Nothing Then cr.CheckRangeCoordinates(de.ElementRange())
        Next
        Return cr
    End Function

End Class
