''' <summary>
''' Walks a NameValuePair array by index, starting before the first element. MoveNext advances and
''' reports whether the index is in range, Current turns an out-of-range read into
''' InvalidOperationException, and Reset starts over.
''' </summary>
Public Class NameValuePairsEnumerator
    Implements System.Collections.IEnumerator

    Private _objects() As NameValuePair
    Private _position As Integer = -1

    Public Sub New(ByVal list() As NameValuePair)
        _objects = list
    End Sub

    Public ReadOnly Property Current() As Object _
    Implements System.Collections.IEnumerator.Current

        Get
            Try
                Return _objects(_position)
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean _
    Implements System.Collections.IEnumerator.MoveNext

        _position += 1

        Return (_position < _objects.Length)

    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset

        _position = -1

    End Sub

End Class
