''' <summary>
''' Holds a name paired with a numeric value, set together by the two-argument constructor or one at
''' a time through the properties.
''' </summary>
Public Class Scale
    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, value As Double)
        Me.ScaleName = name
        Me.ScaleValue = value
    End Sub

    Private _scaleName As String
    Public Property ScaleName() As String
        Get
            Return _scaleName
        End Get
        Set(v As String)
            _scaleName = v
        End Set
    End Property

    Private _scaleValue As Double
    Public Property ScaleValue() As Double
        Get
            Return _scaleValue
        End Get
        Set(v As Double)
            _scaleValue = v
        End Set
    End Property
End Class
