''' <summary>
''' Holds a name and a value for serializers, which use the parameterless constructor. _value is
''' declared without a type, so it is stored as Object and converted to String on read.
''' </summary>
<Serializable()>
Public Class NameValuePair
    Public Sub New()

    End Sub
    Public Sub New(ByVal Name As String, ByVal Value As String)
        Me.Name = Name
        Me.Value = Value
    End Sub
    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Private _value
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal Value As String)
            _value = Value
        End Set
    End Property
End Class
