' Holds the values of one curve (grades, lengths, radius, and VPC, VPI and VPT station/elevation
' pairs) and presents each quantity as a ListViewItem whose text is a label and whose one subitem
' is the value at four decimals. Several getters fill gaps from other fields. A zero total length
' is rebuilt from the in and out lengths, and a zero in or out length falls back to half the
' total. Tangent and chord lengths are computed from point pairs while unset and then stored in
' their fields, so a later change to those points is not reflected until the field is set back to
' zero.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Public Class classCurveData
    Public Enum CurveType
        Circular = 0
        SymParabolic = 1
        UnsymParabolic = 2
    End Enum
    Private _type As CurveType

    Private _radius As Double = 0
    Private _length As Double = 0
    Private _lengthIn As Double = 0
    Private _lengthOut As Double = 0
    Private _cCSta As double
    Private _cCEle As double
    Private _gradeIn As Double = 0
    Private _gradeOut As Double = 0
    Private _tangent As Double = 0
    Private _vPISta As double = 0
    Private _vPIEle As double = 0
    Private _vPCSta As double = 0
    Private _vPCEle As double = 0
    Private _vPTSta As Double = 0
    Private _vPTEle As Double = 0

    ''' <summary>
    ''' Zero means not yet computed; the ChordLength getter fills it from the VPC and VPT points.
    ''' </summary>
    Private _chordLength As Double

    ''' <summary>
    ''' Fixed four-decimal pattern used by getFormatLVI, so 12.5 is shown as 12.5000.
    ''' </summary>
    Private Const _format As String = "0.0000"

    Public Property Type As CurveType
        Get
            Return _type
        End Get
        Set(value As CurveType)
            _type = value
        End Set
    End Property

    Public Property Radius() As Double
        Get
            Return _radius
        End Get
        Set(ByVal value As Double)
            _radius = value
        End Set
    End Property

    Public ReadOnly Property RadiusLVI() As ListViewItem
        Get
            Return getFormatLVI("Radius", Me.Radius)
        End Get
    End Property

    Public Property Length() As Double
        Get
            ' Sums the raw fields rather than the LengthIn/LengthOut getters, which themselves
            ' call Length, so there is no mutual recursion.
            If (_length = 0) Then
                Return _lengthIn + _lengthOut
            End If
            Return _length
        End Get
        Set(ByVal value As Double)
            _length = value
        End Set
    End Property

    Public ReadOnly Property LengthLVI() As ListViewItem
        Get
            Return getFormatLVI("Length", Me.Length)
        End Get
    End Property

    Public Property LengthIn() As Double
        Get
            ' With _length 0, _lengthIn 0 and _lengthOut 300, Length is 300 and this returns 150,
            ' while LengthOut returns 300.
            If (_lengthIn = 0) Then
                Return Me.Length / 2
            End If
            Return _lengthIn
        End Get
        Set(ByVal value As Double)
            _lengthIn = value
        End Set
    End Property

    Public ReadOnly Property LengthInLVI() As ListViewItem
        Get
            Return getFormatLVI("Length In", Me.LengthIn)
        End Get
    End Property

    Public Property LengthOut() As Double
        Get
            If (_lengthOut = 0) Then
                Return Me.Length / 2
            End If
            Return _lengthOut
        End Get
        Set(ByVal value As Double)
            _lengthOut = value
        End Set
    End Property

    Public ReadOnly Property LengthOutLVI() As ListViewItem
        Get
            Return getFormatLVI("Length Out", Me.LengthOut)
        End Get
    End Property

    Public ReadOnly Property Angle() As Double
        Get
            ' Treated as radians by AngleLVI and CurveLengthLVI; for example, grades 0.02 and
            ' -0.03 give 0.05.
            Return Math.Abs(_gradeIn - _gradeOut)
        End Get
    End Property

    Public ReadOnly Property AngleLVI() As ListViewItem
        Get
            Dim dAngle As Double
            ' Converts radians to degrees: 0.05 is shown as 2.8648.
            dAngle = Me.Angle * 180 / Math.PI
            Return getFormatLVI("Angle", dAngle)
        End Get
    End Property

    Public Property CCSta() As Double
        Get
            Return _cCSta
        End Get
        Set(ByVal value As Double)
            _cCSta = value
        End Set
    End Property

    Public Property CCEle() As Double
        Get
            Return _cCEle
        End Get
        Set(ByVal value As Double)
            _cCEle = value
        End Set
    End Property

    Public Property GradeIn() As Double
        Get
            Return _gradeIn
        End Get
        Set(ByVal value As Double)
            _gradeIn = value
        End Set
    End Property

    Public ReadOnly Property GradeInLVI() As ListViewItem
        Get
            ' Grades are stored as fractions, so 0.025 is shown as 2.5000.
            Return getFormatLVI("% Grade In", Me.GradeIn * 100)
        End Get
    End Property

    Public Property GradeOut() As Double
        Get
            Return _gradeOut
        End Get
        Set(ByVal value As Double)
            _gradeOut = value
        End Set
    End Property

    Public ReadOnly Property GradeOutLVI() As ListViewItem
        Get
            Return getFormatLVI("% Grade Out", Me.GradeOut * 100)
        End Get
    End Property

    Public Property Tangent() As Double
        Get
            Return _tangent
        End Get
        Set(ByVal value As Double)
            _tangent = value
        End Set
    End Property

    Public ReadOnly Property TangentLVI() As ListViewItem
        Get
            ' When unset, takes the straight-line distance from VPC to VPI and stores it, so
            ' reading this property changes state; for example, VPC (100, 50) and VPI (200, 52)
            ' give 100.0200.
            If Tangent = 0 Then
                _tangent = ((VPISta - VPCSta) ^ 2 + (VPIEle - VPCEle) ^ 2) ^ 0.5
            End If
            Return getFormatLVI("Tangent", Me.Tangent)
        End Get
    End Property

    Public Property VPISta() As Double
        Get
            Return _vPISta
        End Get
        Set(ByVal value As Double)
            _vPISta = value
        End Set
    End Property

    Public ReadOnly Property VPIStaLVI() As ListViewItem
        Get
            Return getFormatLVI("VPI Station", Me.VPISta)
        End Get
    End Property

    Public Property VPIEle() As Double
        Get
            Return _vPIEle
        End Get
        Set(ByVal value As Double)
            _vPIEle = value
        End Set
    End Property

    Public ReadOnly Property VPIEleLVI() As ListViewItem
        Get
            Return getFormatLVI("VPI Ele.", Me.VPIEle)
        End Get
    End Property

    Public Property VPCSta() As Double
        Get
            Return _vPCSta
        End Get
        Set(ByVal value As Double)
            _vPCSta = value
        End Set
    End Property

    Public ReadOnly Property VPCStaLVI() As ListViewItem
        Get
            Return getFormatLVI("VPC Station", Me.VPCSta)
        End Get
    End Property

    Public Property VPCEle() As Double
        Get
            Return _vPCEle
        End Get
        Set(ByVal value As Double)
            _vPCEle = value
        End Set
    End Property

    Public ReadOnly Property VPCEleLVI() As ListViewItem
        Get
            Return getFormatLVI("VPC Elevation", Me.VPCEle)
        End Get
    End Property

    Public Property VPTSta() As Double
        Get
            Return _vPTSta
        End Get
        Set(ByVal value As Double)
            _vPTSta = value
        End Set
    End Property

    Public ReadOnly Property VPTStaLVI() As ListViewItem
        Get
            Return getFormatLVI("VPT Station", Me.VPTSta)
        End Get
    End Property

    Public Property VPTEle() As Double
        Get
            Return _vPTEle
        End Get
        Set(ByVal value As Double)
            _vPTEle = value
        End Set
    End Property

    Public ReadOnly Property VPTEleLVI() As ListViewItem
        Get
            Return getFormatLVI("VPT Elevation", Me.VPTEle)
        End Get
    End Property

    Public ReadOnly Property CurveLengthLVI() As ListViewItem
        Get
            Dim curveLength As Double
            curveLength = Me.Radius * Me.Angle
            Return getFormatLVI("Curve Length", curveLength)
        End Get
    End Property

    Public Property ChordLength() As Double
        Get
            If (_chordLength = 0) Then
                ' Computed once from VPC to VPT while the field is zero, then reused until the
                ' setter changes it.
                _chordLength = ((Me.VPTSta - Me.VPCSta) ^ 2 + (Me.VPTEle - Me.VPCEle) ^ 2) ^ 0.5
            End If
            Return _chordLength
        End Get
        Set(ByVal value As Double)
            _chordLength = value
        End Set
    End Property

    Public ReadOnly Property ChordLengthLVI() As ListViewItem
        Get
            Return getFormatLVI("Chord Length", Me.ChordLength)
        End Get
    End Property

    Public ReadOnly Property DegreeLVI() As ListViewItem
        Get
            Dim degree As Double
            ' Computes 100 * 180 / (π R); for example, a radius of 1000 gives 5.7296, and a zero
            ' radius yields an infinite Double rather than an exception.
            degree = 18000 / (Me.Radius * Math.PI)
            Return getFormatLVI("Curve Degree", degree)
        End Get
    End Property

    Public ReadOnly Property VPIVertCurveDist() As ListViewItem
        Get
            ' Returns Nothing when the resolved in and out lengths sum to zero (for example, when
            ' all three length fields are zero), so callers must allow for a missing item.
            If (Me.LengthIn + Me.LengthOut = 0) Then Return Nothing
            Dim dist As Double
            ' Lin·Lout / (2(Lin + Lout)) times the change in grade; for example, 100 and 100 with
            ' grades 0.02 then -0.03 give 25 × -0.05 = -1.2500.
            dist = (Me.LengthIn * Me.LengthOut) / (2 * (Me.LengthIn + Me.LengthOut)) * (Me.GradeOut - Me.GradeIn)
            Return getFormatLVI("VPI Vert Dist.", dist)
        End Get
    End Property

    ''' <summary>
    ''' Double.ToString with a format string uses the current culture, so the decimal separator
    ''' follows the user's locale.
    ''' </summary>
    Private Function getFormatLVI(ByVal name As String, ByVal value As Double) As ListViewItem
        Dim l As New ListViewItem(name)
        l.SubItems.Add(value.ToString(_format))
        Return l
    End Function

End Class
