' Defines data types built for XML serialization: favorites with an array enumerator, a list of
' pay items that each carry named ad hoc name/value pairs, and a list of group assignments keyed
' by pay item. Each list is a plain array that its Add-style method grows by one slot per call
' with ReDim Preserve, so an unset list is Nothing until the first add and every add copies the
' whole array. XmlSerializer relies on the parameterless constructors and public properties, while
' XmlIgnore properties such as Rounding, RoundUp, Row and Key are never written. Lookups are
' linear scans over string keys with spaces removed.
Imports system
Imports system.xml
Imports system.xml.serialization

''' <summary>
''' Walks a Favorite array for For Each. Position starts at -1, so MoveNext must be called once
''' before Current returns the first element.
''' </summary>
Public Class FavoritesEnum
    Implements IEnumerator

    Public _favorites As Favorite()
    Dim position As Integer = -1

    Sub New(ByVal list As Favorite())
        _favorites = list
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            ' Any failure reading the slot is reported as InvalidOperationException, as the
            ' IEnumerator contract expects. That includes reading before the first MoveNext, past
            ' the last element, or from a Nothing array.
            Try
                Return (_favorites(position))
            Catch
                Throw New InvalidOperationException
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        position += 1
        ' Returns False once position passes the last index, and an empty array gives False on the
        ' first call. Position keeps growing on later calls, so Current keeps failing until Reset.
        Return (position < _favorites.Length)
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        position = -1
    End Sub

End Class
<Serializable()> Public Class Favorite
    Dim _path As String = ""
    Dim _description As String = ""
    Dim _image As Integer = 0
    Dim _layer As String = ""
    Dim _block As String = ""

    Sub New()
    End Sub
    Sub New(ByVal sPath As String)
        Me.Path = sPath
    End Sub
    ''' <summary>
    ''' Copies every field from the entry's Value, which must be a Favorite. Any other type fails
    ''' the CType with InvalidCastException, and a Nothing value fails on the first property read.
    ''' </summary>
    Sub New(ByVal de As DictionaryEntry)
        Dim f As Favorite = CType(de.Value, Favorite)
        With Me
            .Path = f.Path
            .Description = f.Description
            .Image = f.Image
            .Layer = f.Layer
            .Block = f.Block
        End With
    End Sub
    ''' <summary>
    ''' Column positions used by Row. They must match the order of the array built in the Row
    ''' getter.
    ''' </summary>
    Private Enum FavCols
        Path = 0
        Description = 1
        Icon = 2
        Layer = 3
        Block = 4
    End Enum
    Public Property Path() As String
        Get
            Return _path
        End Get
        Set(ByVal Value As String)
            _path = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property Image() As Integer
        Get
            Return _image
        End Get
        Set(ByVal Value As Integer)
            _image = Value
        End Set
    End Property
    Public Property Layer() As String
        Get
            Return _layer
        End Get
        Set(ByVal Value As String)
            _layer = Value
        End Set
    End Property
    Public Property Block() As String
        Get
            Return _block
        End Get
        Set(ByVal Value As String)
            _block = Value
        End Set
    End Property
    <XmlIgnore()> Public Property Row() As String()
        Get
            ' Example: Path "a", Description "b", Image 3, Layer "L" and Block "B" give {"a", "b",
            ' "3", "L", "B"}.
            Return New String() {Me.Path, Me.Description, Me.Image.ToString, Me.Layer, Me.Block}
        End Get
        Set(ByVal value As String())
            ' The array needs at least five elements, and its Icon column must convert with CInt.
            ' If either fails, an exception is thrown after Path and Description have already been
            ' changed.
            Me.Path = value(FavCols.Path)
            Me.Description = value(FavCols.Description)
            Me.Image = CInt(value(FavCols.Icon))
            Me.Layer = value(FavCols.Layer)
            Me.Block = value(FavCols.Block)
        End Set
    End Property
    <XmlIgnore()> Public ReadOnly Property Key() As String
        Get
            ' Image is left out, so two favorites that differ only in icon share a key.
            Return Path & Description & Layer & Block
        End Get
    End Property
End Class

''' <summary>
''' With XmlElement, each pay item is written as a repeated Items element with no wrapping array
''' element.
''' </summary>
Public Class GEOPayItems
    Private _PayItems() As PayItem
    <XmlElement(IsNullable:=False)> Public Property Items() As PayItem()
        Get
            Return _PayItems
        End Get
        Set(ByVal Value As PayItem())
            _PayItems = Value
        End Set
    End Property

    Private Function Count() As Integer
        If Items Is Nothing Then
            Return 0
        End If
        Return Items.Count
    End Function

    ''' <summary>
    ''' ReDim Preserve on the property reads the array, allocates one more slot and writes it back
    ''' through the setter. Count then includes the new slot, so Count() - 1 is its index. Example:
    ''' with two items, Items becomes length 3 and the value lands at index 2.
    ''' </summary>
    Public Sub Add(ByVal value As PayItem)
        ReDim Preserve Items(Me.Count)
        Items(Count() - 1) = value
    End Sub
    ''' <summary>
    ''' A two-character formula goes straight to udefs.getComputeMethod. A longer one is cut at its
    ''' first ':' or '=', and the trimmed head is matched without regard to case. Example: "LF_INCR
    ''' := x" gives the head "LF_INCR", which is looked up as "LF".
    ''' </summary>
    Public Shared Function TranslateComputeMethod(ByVal formula As String) As String
        Dim sep As Char() = ":=".ToCharArray
        Dim rest As String = ""
        Try
            If formula.Length = 2 Then
                Return udefs.getComputeMethod(formula)
            Else
                rest = formula.Split(sep)(0).Trim()
            End If
            Select Case rest.ToUpper
                Case "CY", "EA", "LF", "CYE", "LB", "GM"
                    ' The head is passed in its original case, so "cy: x" looks up "cy".
                    Return udefs.getComputeMethod(rest)
                Case "LF_INCR"
                    Return udefs.getComputeMethod("LF")
                Case "TN"
                    Return udefs.getComputeMethod(rest)
                ' An unrecognised head returns the whole formula unchanged, and a blank formula
                ' returns an empty string.
                Case Else
                    If formula.Trim = "" Then
                        Return ""
                    Else
                        Return formula
                    End If
            End Select
        Catch ex As Exception
        End Try
        ' Reached when an exception was swallowed, such as a Nothing formula failing on Length.
        Return ""
    End Function

    Public Class PayItem

        Private _Name As String = ""

        Private _Description As String
        Private _ComputeMethod As String
        Private _Rounding As String
        Private _RoundUp As Boolean = False
        Private _QuantityFactor As String
        Private _Adhocs() As AdhocClass

        ''' <summary>
        ''' Rounding and QuantityFactor are held as text, starting at "0.10000" and "1.00000".
        ''' </summary>
        Sub New()
            _Description = ""
            _ComputeMethod = ""
            _Rounding = "0.10000"
            _QuantityFactor = "1.00000"
        End Sub
        <XmlAttribute("Name")> Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                ' The stored name is the normalized form of whatever is assigned, so Key and the
                ' XML attribute both use that form.
                _Name = PayitemNormalize.NormalizePayItem.Normalize(Value)
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property
        Public Property ComputeMethod() As String
            Get
                Return _ComputeMethod
            End Get
            Set(ByVal Value As String)
                _ComputeMethod = Value
            End Set
        End Property

        Public Property QuantityFactor() As String
            Get
                Return _QuantityFactor
            End Get
            Set(ByVal Value As String)
                _QuantityFactor = Value
            End Set
        End Property

        ''' <summary>
        ''' Rounding and RoundUp are not written to XML. A deserialized pay item therefore comes
        ''' back with "0.10000" and False.
        ''' </summary>
        <XmlIgnore()>
        Public Property Rounding() As String
            Get
                Return _Rounding
            End Get
            Set(ByVal Value As String)
                _Rounding = Value
            End Set
        End Property

        ''' <summary>
        ''' Each entry is written as an Adhoc element directly inside the pay item, with no wrapping
        ''' element.
        ''' </summary>
        <XmlElement("Adhoc", IsNullable:=False)>
        Public Property Adhocs() As AdhocClass()
            Get
                Return _Adhocs
            End Get
            Set(ByVal Value As AdhocClass())
                _Adhocs = Value
            End Set
        End Property

        Private Function Count() As Integer
            If Adhocs Is Nothing Then
                Return 0
            End If
            Return Adhocs.Count
        End Function
        <XmlIgnore()>
        Public Property RoundUp() As Boolean
            Get
                Return _RoundUp
            End Get
            Set(ByVal Value As Boolean)
                _RoundUp = Value
            End Set
        End Property

        ''' <summary>
        ''' Grows Adhocs by one slot per call, the same way GEOPayItems.Add grows Items.
        ''' </summary>
        Public Sub AddAdhoc(ByVal value As AdhocClass)
            ReDim Preserve Adhocs(Me.Count)
            Adhocs(Count() - 1) = value
        End Sub

        ''' <summary>
        ''' XmlSerializer uses the parameterless constructor, and both values are written as
        ''' attributes.
        ''' </summary>
        Public Class AdhocClass
            Private _name As String
            Private _value As String
            Sub New(ByVal name As String, ByVal value As String)
                Me.Name = name
                Me.Value = value
            End Sub
            Sub New()
                _value = ""
                _name = ""
            End Sub
            <XmlAttribute("Name")>
            Property Name() As String
                Get
                    Return _name
                End Get
                Set(ByVal value As String)
                    _name = value
                End Set
            End Property

            <XmlAttribute("Value")>
            Property Value() As String
                Get
                    Return _value
                End Get
                Set(ByVal value As String)
                    _value = value
                End Set
            End Property
        End Class

        Public ReadOnly Property Key() As String
            Get
                ' Example: a stored name "ab 12" gives the key "AB12", so comparisons by key
                ' ignore spaces and case.
                Return Name.Replace(" ", "").ToUpper()
            End Get
        End Property
    End Class
End Class

Public Class GroupCodes
    Public Const DefaultGroup As String = "Roadway"
    Public Const DefaultCode As String = "0200"
    Private _groupCodes() As GroupItem
    Private CodesSortedList As New SortedList
    Property GroupItems() As GroupItem()
        Get
            Return _groupCodes
        End Get
        Set(ByVal Value As GroupItem())
            _groupCodes = Value
        End Set
    End Property


    Function Count() As Integer
        If GroupItems Is Nothing Then
            Return 0
        End If
        Return GroupItems.Count
    End Function

    ''' <summary>
    ''' Grows GroupItems by one slot per call, with the same index arithmetic as GEOPayItems.Add.
    ''' </summary>
    Public Sub Add(ByVal value As GroupItem)
        ReDim Preserve GroupItems(Me.Count)
        GroupItems(Count() - 1) = value
    End Sub

    ''' <summary>
    ''' Scans in array order and returns the first item whose Key equals the key, or equals it with
    ''' one leading zero removed. Example: "01234" finds an item keyed "1234". Matching is
    ''' case-sensitive. Any exception ends the scan and returns Nothing, such as a Nothing array or
    ''' an item whose PayItem was never set.
    ''' </summary>
    Function getItem(ByVal key As String) As GroupItem
        Try
            For Each g In GroupItems

                If key = g.Key Then
                    Return g
                ElseIf key = "0" & g.Key Then
                    Return g
                End If
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Class Source
        Public Const byPayitem As String = "BOE Payitem"
        Public Const byGroupDesc As String = "BOE Group"
        Public Const byAddedGroup As String = "Added"
        Public Const [Default] As String = "Default"
    End Class
    ''' <summary>
    ''' Comments starts as an empty pair, but PayItem, Description and ObsDate start as Nothing
    ''' until they are set.
    ''' </summary>
    Public Class GroupItem

        Private groupCodeField As New GroupCodeItem

        Private payItemField As String

        Private _Comments As New GroupComments
        Private _Obsolete As Boolean = False
        Private _ObsDate As String
        Private _Description As String


        ''' <summary>
        ''' Chains to the parameterless constructor, then assigns PayItem through its setter so the
        ''' name is converted.
        ''' </summary>
        Public Sub New(ByVal PayitemName As String)
            MyClass.New()
            PayItem = PayitemName
        End Sub
        Public Sub New()

        End Sub
        Public Property GroupCode() As GroupCodeItem
            Get
                Return Me.groupCodeField
            End Get
            Set(ByVal Value As GroupCodeItem)
                Me.groupCodeField = Value
            End Set
        End Property

        Enum Fields

            PayItem = 0

            GroupNumber = 1

            GroupDescription = 2

            MasterUnit = 3

            MasterDescription = 4

            Obsolete = 5

            ObsDate = 6

        End Enum

        Public Class GroupComments
            Private _c1 As String = ""
            Private _c2 As String = ""
            Public Property C1() As String
                Get
                    Return _c1
                End Get
                Set(ByVal Value As String)
                    _c1 = Value
                End Set
            End Property
            Public Property C2() As String
                Get
                    Return _c2
                End Get
                Set(ByVal Value As String)
                    _c2 = Value
                End Set
            End Property
        End Class

        Public Property Comments() As GroupComments
            Get
                Return _Comments
            End Get
            Set(ByVal Value As GroupComments)
                _Comments = Value
            End Set
        End Property
        Public Property Obsolete() As Boolean
            Get
                Return _Obsolete
            End Get
            Set(ByVal Value As Boolean)
                _Obsolete = Value
            End Set
        End Property
        Public Property ObsDate() As String
            Get
                Return _ObsDate
            End Get
            Set(ByVal Value As String)
                _ObsDate = Value
            End Set
        End Property

        Public Property PayItem() As String
            Get
                Return Me.payItemField
            End Get
            Set(ByVal Value As String)
                ' Hyphens become spaces before moduleUtilities.Compress is applied. A Nothing
                ' value throws on Replace.
                Me.payItemField = moduleUtilities.Compress(Value.Replace("-", " "))
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property

        Public ReadOnly Property Key() As String
            Get
                ' Removes every space. Key throws while PayItem is still Nothing.
                Return MyClass.PayItem.Replace(" ", "")
            End Get
        End Property
        ''' <summary>
        ''' Each field takes the incoming item's value when that value is non-blank or the current
        ''' one is blank; otherwise the current value stays. Example: a current Description "Old"
        ''' with incoming "" stays "Old", while incoming "New" replaces it.
        ''' </summary>
        Public Function Merge(ByVal gc As GroupItem) As GroupItem
            Try
                ' Fields are merged in order and any exception is swallowed, so a failure part
                ' way, such as a Nothing comment, leaves the fields above it already
                ' merged and the rest unchanged.
                If MyClass.GroupCode.Code.Trim = "" Or gc.GroupCode.Code.Trim <> "" Then MyClass.GroupCode = gc.GroupCode
                If String.IsNullOrWhiteSpace(MyClass.Description) Or Not String.IsNullOrWhiteSpace(gc.Description) Then MyClass.Description = gc.Description

                ' Only the comment strings are copied, so this item keeps its own GroupComments
                ' object.
                If MyClass.Comments.C1.Trim = "" Or gc.Comments.C1.Trim <> "" Then MyClass.Comments.C1 = gc.Comments.C1
                If MyClass.Comments.C2.Trim = "" Or gc.Comments.C2.Trim <> "" Then MyClass.Comments.C2 = gc.Comments.C2

            Catch ex As Exception

            End Try
            ' Returns this item, not gc, so further calls can be chained on the merged result.
            Return Me
        End Function

    End Class
End Class
