' Collects string pairs in a growable array and enumerates them with an enumerator that can also
' Peek at the next pair. UnitDefinitions reads its unit definitions from an embedded CSV resource
' when constructed. Each line is split with a quote-aware splitter, and the class answers lookups
' by unit name. Parameter names from every definition set in the process go into one shared list.
Imports System.IO

Public Class StringPairs
    Implements IEnumerable

    Dim _items As myStringPair()

    Public Sub New()

    End Sub
    Public Sub New(_StringPairs As StringPairs)
        ' Shares the source's array, not a copy, and shares the pair objects too. Editing a pair's
        ' strings shows in both collections. Each Add replaces the array through ReDim Preserve,
        ' so the two collections' arrays stop being shared after the first Add on either one.
        If _StringPairs IsNot Nothing Then _items = _StringPairs._items
    End Sub

    ''' <summary>
    ''' Has no declared type, so it returns Object. An out-of-range index, or an empty collection
    ''' whose array is Nothing, throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer)
        Get
            Return _items(index)
        End Get

    End Property

    Public ReadOnly Property Count() As Integer
        Get
            If _items Is Nothing Then Return 0
            Return _items.Length
        End Get
    End Property

    Public Sub Add(value As myStringPair)
        ReDim Preserve _items(Count)
        _items(Count - 1) = value
    End Sub

    ''' <summary>
    ''' Adds the pairs one at a time. An empty source adds nothing, because its enumerator returns
    ''' False at once. Adding a collection to itself doubles it, because the enumerator keeps the
    ''' array that existed when the loop began.
    ''' </summary>
    Public Sub Add(value As StringPairs)

        For Each sp As myStringPair In value
            ReDim Preserve _items(Count)
            _items(Count - 1) = sp
        Next

    End Sub

    Public Function GetEnumerator() As IEnumerator _
    Implements IEnumerable.GetEnumerator

        ' Hands over the current array, so an Add made during enumeration is not seen by that
        ' enumeration.
        Return New StringPairsEnumerator(_items)

    End Function

End Class

Public Class StringPairsEnumerator
    Implements IEnumerator

    Private _objects() As myStringPair
    Private _position As Integer = -1

    Public Sub New(ByVal list() As myStringPair)
        _objects = list
    End Sub

    ''' <summary>
    ''' Returns the next pair without moving forward, or a blank ("", "") pair past the end. It is
    ''' reachable only through the StringPairsEnumerator type, not through IEnumerator.
    ''' </summary>
    Public ReadOnly Property Peek() As Object
        Get
            Try
                If _position + 1 < _objects.Length Then Return _objects(_position + 1)
                Return New myStringPair("", "")
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try
        End Get
    End Property

    Public ReadOnly Property Current() As Object _
    Implements IEnumerator.Current

        Get
            Try
                Return _objects(_position)
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean _
    Implements IEnumerator.MoveNext
        ' An empty StringPairs has a Nothing array, and this check ends a For Each over it at
        ' once.
        If _objects Is Nothing Then Return False
        _position += 1

        Return (_position < _objects.Length)

    End Function

    Public Sub Reset() Implements IEnumerator.Reset

        _position = -1

    End Sub
End Class
Public Class myStringPair
    Private _string1 As String
    Private _string2 As String
    Public Property String1 As String
        Get
            Return _string1
        End Get
        Set(value As String)
            _string1 = value
        End Set
    End Property
    Public Property String2 As String
        Get
            Return _string2
        End Get
        Set(value As String)
            _string2 = value
        End Set
    End Property
    Public Sub New()

    End Sub
    Public Sub New(string1 As String, string2 As String)
        Me.String1 = string1
        Me.String2 = string2
    End Sub
    Public Overrides Function ToString() As String
        ' With "CY" and "L*W" this gives "CY : L*W".
        Return Me.String1 & " : " & Me.String2
    End Function
End Class

Public Class UnitDefinitions
    Private _UnitsDefinitions() As UnitDefinition
    ''' <summary>
    ''' This list is Shared, so every UnitDefinition set anywhere in the process adds to it. It is
    ''' never cleared, and Contains keeps out duplicates when a second instance reloads the CSV.
    ''' </summary>
    Private Shared _ParmsList As New List(Of String)
    Public Sub New()
        ' Each new instance reads the embedded CSV again.
        Initialize()
    End Sub
    Public Function Count() As Integer
        If UnitsDefinitions Is Nothing Then Return 0
        Return UnitsDefinitions.Count
    End Function

    Public Sub Add(value As UnitDefinition)
        ReDim Preserve UnitsDefinitions(Count)
        UnitsDefinitions(Count - 1) = value
    End Sub
    ''' <summary>
    ''' Unlike the other lookups, this one trims both sides. A Nothing definitions array is caught
    ''' and gives False.
    ''' </summary>
    Public Function isUnit(value As String) As Boolean
        Try
            For Each item In UnitsDefinitions
                If Trim(value).ToUpper = Trim(item.UnitName).ToUpper Then Return True
            Next
        Catch ex As Exception

        End Try
        Return False
    End Function
    Public Function getUnitDefinition(value As String) As UnitDefinition
        Try
            For Each item In UnitsDefinitions
                If value.ToUpper = item.UnitName.ToUpper Then Return item
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The first case-insensitive name match wins. A unit "cy" with expression "L*W" gives
    ''' "CY=L*W", and no match gives "".
    ''' </summary>
    Public Function getComputeMethod(value As String) As String
        Try
            For Each item In UnitsDefinitions
                If value.ToUpper = item.UnitName.ToUpper Then Return item.UnitName.ToUpper & "=" & item.EvaluationExpression
            Next
        Catch ex As Exception

        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Sets both fields from the first matching unit. p is left unchanged when nothing matches.
    ''' </summary>
    Public Sub getComputeMethodandDescription(ByRef p As AECPayItems.PayItem, value As String)
        Try
            For Each item In UnitsDefinitions
                If value.ToUpper = item.UnitName.ToUpper Then
                    p.ComputeMethod = item.UnitName.ToUpper & "=" & item.EvaluationExpression
                    p.ComputeMethodDescription = item.UnitDescription
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing when no unit matches, unlike getComputeMethod, which returns "".
    ''' </summary>
    Public Function getDescriptionByUnitName(value As String) As String
        Try
            For Each item In UnitsDefinitions
                If value.ToUpper = item.UnitName.ToUpper Then Return item.UnitDescription
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    Public Property UnitsDefinitions As UnitDefinition()
        Get
            Return _UnitsDefinitions
        End Get
        Set(value As UnitDefinition())
            _UnitsDefinitions = value
        End Set
    End Property
    Public Class UnitDefinition
        Private _UnitName As String
        Private _UnitLabel As String
        Private _UnitParameters As String
        Private _UnitDescription As String
        Private _EvaluationExpression As String
        Private _UnitMeasurement As String
        Private _unitType As String
        Public Sub New()

        End Sub
        Public Property UnitName As String
            Get
                Return _UnitName
            End Get
            Set(value As String)
                _UnitName = value
            End Set
        End Property
        Public Property UnitLabel As String
            Get
                Return _UnitLabel
            End Get
            Set(value As String)
                _UnitLabel = value
            End Set
        End Property
        Public Property UnitParameters As String
            Get
                Return _UnitParameters
            End Get
            Set(value As String)
                ' Registers each colon-separated part in the shared list before storing the value.
                ' "L:W::D" adds L, W and D, and the empty part is dropped.
                AddToParms(value)
                _UnitParameters = value
            End Set
        End Property
        Public Property UnitDescription As String
            Get
                Return _UnitDescription
            End Get
            Set(value As String)
                _UnitDescription = value
            End Set
        End Property
        Public Property EvaluationExpression As String
            Get
                Return _EvaluationExpression
            End Get
            Set(value As String)
                _EvaluationExpression = value
            End Set
        End Property
        Public Property UnitMeasurement As String
            Get
                Return _UnitMeasurement
            End Get
            Set(value As String)
                _UnitMeasurement = value
            End Set
        End Property

        Public Property UnitType As String
            Get
                Return _unitType
            End Get
            Set(value As String)
                _unitType = value
            End Set
        End Property
    End Class

    Private Shared Sub AddToParms(value)
        Dim ps As String() = value.Split({":"}, StringSplitOptions.RemoveEmptyEntries)
        For Each s In ps
            If Not _ParmsList.Contains(s) Then _ParmsList.Add(s)
        Next
    End Sub
    ''' <summary>
    ''' Returns the shared list itself, so a caller that changes it changes it for every instance.
    ''' </summary>
    Public ReadOnly Property Parameters() As List(Of String)
        Get
            Return _ParmsList
        End Get
    End Property
    Public Sub Initialize()
        Try
            Dim items() As String
            Dim input As String
            Dim udef As UnitDefinition
            Dim classinstance As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(Me.GetType)
            ' The outer Try catches a missing resource, leaving the definitions empty.
            Dim s As New StreamReader(classinstance.GetManifestResourceStream("PayItemDataBase.UnitDefinitions.csv"))
            Try
                ' Assigns columns in order. A line with fewer than seven columns throws at the
                ' first missing index, and that is caught. The definition keeps the columns read
                ' so far and is still added: with five columns, UnitMeasurement and UnitType stay
                ' Nothing.
                Do
                    input = s.ReadLine
                    items = mySplit(input)
                    udef = New UnitDefinition
                    Try
                        udef.UnitName = items(0)
                        udef.UnitLabel = items(1)
                        udef.UnitParameters = items(2)
                        udef.UnitDescription = items(3)
                        udef.EvaluationExpression = items(4)
                        udef.UnitMeasurement = items(5)
                        udef.UnitType = items(6)
                    Catch ex As Exception
                    End Try
                    Add(udef)
                Loop Until s.Peek = -1
            Catch ex As Exception
            End Try
            ' The inner Catch swallows read errors, so the reader is closed even when a line
            ' fails.
            s.Close()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Commas inside double quotes are swapped for a null character before splitting, then
    ''' turned back. Quotes are dropped, so
    ''' CY,"a,b",x gives CY | a,b | x.
    ''' </summary>
    Private Function mySplit(value As String) As String()
        Dim balance As Boolean = False
        Dim outString As String = ""
        Try
            For Each c As Char In value
                If c = ControlChars.Quote Then
                    balance = Not balance
                Else
                    If balance Then
                        ' The null character stands in for a quoted comma, so a real null
                        ' character in the input also comes back as a comma.
                        If CStr(c) = "," Then c = ControlChars.NullChar
                    End If
                End If
                outString += c
            Next

            ' VB Split keeps empty fields, so "a,,b" gives three parts.
            Dim parts() As String = Split(outString, ",")

            For i As Integer = 0 To parts.Count - 1
                parts(i) = parts(i).Replace(ControlChars.NullChar, ","c).Replace("""", "")
            Next
            Return parts
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
End Class
