' Defines a serializable name/value pair and an enumerator that steps through an array of them by
' index.
Imports System.Collections
Imports System.Windows.Forms
Namespace EntityManager
Public Class NameValuePairsEnumerator
    Implements IEnumerator

    Private _objects As NameValuePair()
    ''' <summary>
    ''' Starts before the first element, so the first MoveNext moves to index 0.
    ''' </summary>
    Private _position As Integer = -1

    Public Sub New(ByVal list As NameValuePair())
        _objects = list
    End Sub

#Region "IEnumerator Members"

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' Before the first MoveNext or after the end the index is out of range, and that
                ' error is rethrown as InvalidOperationException.
                Return _objects(_position)
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext

        _position += 1
        ' Keeps counting past the end, so later calls keep returning False until Reset; a Nothing
        ' array throws here.
        Return _position < _objects.Length

    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset

        _position = -1

    End Sub

#End Region

End Class


<Serializable()> _
Public Class NameValuePair

    Public Sub New()
    End Sub
    Public Sub New(ByVal Name As String, ByVal Value As String)

        Me.Name = Name
        Me.Value = Value

    End Sub

    Private _name As String
    Private _value As Object

    Property Name() As String
        Get
            Return _name
        End Get

        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Property Value() As String
        Get
            Return _value
        End Get

        Set(ByVal Value As String)
            _value = Value
        End Set
    End Property
End Class
End Namespace
