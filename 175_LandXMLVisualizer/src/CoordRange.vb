Option Explicit On

''' <summary>
''' The smallest and largest x and y seen so far: OriginX/OriginY are the minimum, ExtentsX/ExtentsY
''' the maximum. The first coordinate checked on an axis sets both ends of that axis; a range that
''' has seen nothing stays 0, 0, 0, 0.
''' </summary>
Public Class CoordRange

    Private _OriginX As Double = 0
    Private _OriginY As Double = 0
    Private _ExtentsX As Double = 0
    Private _ExtentsY As Double = 0
    Private _hasX As Boolean = False
    Private _hasY As Boolean = False

    Public ReadOnly Property OriginX() As Double
        Get
            Return _OriginX
        End Get
    End Property

    Public ReadOnly Property OriginY() As Double
        Get
            Return _OriginY
        End Get
    End Property

    Public ReadOnly Property ExtentsX() As Double
        Get
            Return _ExtentsX
        End Get
    End Property

    Public ReadOnly Property ExtentsY() As Double
        Get
            Return _ExtentsY
        End Get
    End Property

    Public Sub CheckXCoordinate(ByVal x As Double)
        If Not _hasX Then
            _OriginX = x
            _ExtentsX = x
            _hasX = True
        Else
            If x < _OriginX Then _OriginX = x
            If x > _ExtentsX Then _ExtentsX = x
        End If
    End Sub

    Public Sub CheckYCoordinate(ByVal y As Double)
        If Not _hasY Then
            _OriginY = y
            _ExtentsY = y
            _hasY = True
        Else
            If y < _OriginY Then _OriginY = y
            If y > _ExtentsY Then _ExtentsY = y
        End If
    End Sub

    ''' <summary>
    ''' Grows this range to hold cr; an empty cr adds nothing.
    ''' </summary>
    Public Sub CheckRangeCoordinates(ByVal cr As CoordRange)
        If cr Is Nothing Then Exit Sub
        If cr._hasX Then
            CheckXCoordinate(cr.OriginX)
            CheckXCoordinate(cr.ExtentsX)
        End If
        If cr._hasY Then
            CheckYCoordinate(cr.OriginY)
            CheckYCoordinate(cr.ExtentsY)
        End If
    End Sub

    ''' <summary>
    ''' Grows this range to hold the point; Nothing adds nothing.
    ''' </summary>
    Public Sub CheckPoint(ByVal pt As DrawPoint)
        If pt Is Nothing Then Exit Sub
        CheckXCoordinate(pt.XCoordinate)
        CheckYCoordinate(pt.YCoordinate)
    End Sub

End Class
