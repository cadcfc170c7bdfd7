' Holds an origin X/Y pair and an extents X/Y pair as four Doubles, all zero by default, set one
' at a time through the properties or copied together from a CoordRange.
Option Explicit On

Public Class CoorExtents

    Private _OriginX As Double = 0
    Private _OriginY As Double = 0
    Private _ExtentsX As Double = 0
    Private _ExtentsY As Double = 0

    Sub New()
    End Sub

    ''' <summary>
    ''' Copies the range's four values; since Doubles are value types, later changes to either
    ''' object do not reach the other.
    ''' </summary>
    Sub New(ByVal cr As CoordRange)
        _OriginX = cr.OriginX
        _OriginY = cr.OriginY
        _ExtentsX = cr.ExtentsX
        _ExtentsY = cr.ExtentsY
    End Sub

    Public Property OriginX() As Double
        Get
            Return _OriginX
        End Get
        Set(ByVal value As Double)
            _OriginX = value
        End Set
    End Property

    Public Property OriginY() As Double
        Get
            Return _OriginY
        End Get
        Set(ByVal value As Double)
            _OriginY = value
        End Set
    End Property

    Public Property ExtentsX() As Double
        Get
            Return _ExtentsX
        End Get
        Set(ByVal value As Double)
            _ExtentsX = value
        End Set
    End Property

    Public Property ExtentsY() As Double
        Get
            Return _ExtentsY
        End Get
        Set(ByVal value As Double)
            _ExtentsY = value
        End Set
    End Property

End Class
