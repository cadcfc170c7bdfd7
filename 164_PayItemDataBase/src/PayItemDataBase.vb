' Defines the data holders for an estimating pay-item database: pay items with ad hoc name/value
' pairs, group codes keyed by pay item, and unit definitions loaded from a CSV resource embedded
' in the assembly. Each array-backed container starts as Nothing and grows by one slot per Add
' through ReDim Preserve. TranslateComputeMethod reads the unit prefix of a formula and looks it
' up through udefs.getComputeMethod, while UnitDefinitions builds its list in its constructor and
' gathers every parameter token into one list shared by all instances. Helper XML reader and
' writer classes drop namespaces and the XML declaration, and the enumerators walk a fixed array
' from position -1.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports PayitemNormalize

''' <summary>
''' a wrapper/container class to define an array of PayItems
''' </summary>
''' <remarks></remarks>
Public Class GEOPayItems
    ''' <summary>
    ''' Stays Nothing until the first Add or until the serializer assigns it.
    ''' </summary>
    Private _PayItems() As PayItem
    ''' <summary>
    ''' Each PayItem is written as its own element directly under the container, with no wrapping
    ''' array element. Nothing entries are left out rather than written as nil elements.
    ''' </summary>
    <XmlElement(IsNullable:=False)>
    Public Property Items() As PayItem()
        Get
            Return _PayItems
        End Get
        Set(ByVal value As PayItem())
            _PayItems = value
        End Set
    End Property
    ''' <summary>
    ''' Returns 0 for a Nothing array, so Add can start from empty.
    ''' </summary>
    Private Function Count() As Integer
        If Items Is Nothing Then
            Return 0
        End If
        Return Items.Count
    End Function
    Public Sub Add(value As PayItem)
        ' Growing to upper bound Count() gives Count()+1 slots, and the next Count() call sees the
        ' new length. Example: with 2 items, ReDim makes 3 slots, Count() is then 3, and the value
        ' goes to index 2. Every Add copies the whole array.
        ReDim Preserve Items(Count())
        Items(Count() - 1) = value
    End Sub

    ''' <summary>
    ''' A single pay item. Rounding and QuantityFactor are held as text and start as "0.10000" and
    ''' "1.00000".
    ''' </summary>
    Public Class PayItem
        Private _Name As String = ""
        Private _Description As String = ""
        Private _ComputeMethod As String = ""
        ''' <summary>
        ''' Rounding and RoundUp are marked XmlIgnore, so a deserialized item always keeps these
        ''' defaults.
        ''' </summary>
        Private _Rounding As String = "0.10000"
        Private _RoundUp As Boolean = False
        Private _QuantityFactor As String = "1.00000"

        <XmlAttribute("Name")>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                ' Every assignment runs through NormalizePayItem.Normalize, including assignments
                ' the XmlSerializer makes while reading. Key is then built from the normalized
                ' value.
                _Name = NormalizePayItem.Normalize(value)
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property
        Public Property ComputeMethod() As String
            Get
                Return _ComputeMethod
            End Get
            Set(ByVal value As String)
                _ComputeMethod = value
            End Set
        End Property
        Public Property QuantityFactor() As String
            Get
                Return _QuantityFactor
            End Get
            Set(ByVal value As String)
                _QuantityFactor = value
            End Set
        End Property
        ''' <summary>
        ''' Neither written nor read by XmlSerializer.
        ''' </summary>
        <XmlIgnore>
        Public Property Rounding() As String
            Get
                Return _Rounding
            End Get
            Set(ByVal value As String)
                _Rounding = value
            End Set
        End Property
        <XmlIgnore>
        Public Property RoundUp() As Boolean
            Get
                Return _RoundUp
            End Get
            Set(ByVal value As Boolean)
                _RoundUp = value
            End Set
        End Property
        ''' <summary>
        ''' Each pair becomes an "Adhoc" element directly under the pay item, and Nothing entries
        ''' are skipped.
        ''' </summary>
        <XmlElement("Adhoc", IsNullable:=False)>
        Public Property Adhocs() As AdhocClass()
            Get
                Return _Adhocs
            End Get
            Set(ByVal value As AdhocClass())
                _Adhocs = value
            End Set
        End Property
        ''' <summary>
        ''' An extra name/value pair on a pay item, serialized as two attributes.
        ''' </summary>
        Public Class AdhocClass
            Private _name As String
            Private _value As String
            Public Sub New(ByVal name As String, ByVal value As String)
                Me.Name = name
                Me.Value = value
            End Sub
            ''' <summary>
            ''' XmlSerializer needs a parameterless constructor. This one starts both fields as
            ''' empty strings rather than Nothing.
            ''' </summary>
            Public Sub New()
                _value = ""
                _name = ""
            End Sub
            <XmlAttribute("Name")>
            Public Property Name() As String
                Get
                    Return _name
                End Get
                Set(ByVal value As String)
                    _name = value
                End Set
            End Property
            <XmlAttribute("Value")>
            Public Property Value() As String
                Get
                    Return _value
                End Get
                Set(ByVal value As String)
                    _value = value
                End Set
            End Property
        End Class
        Private _Adhocs() As AdhocClass
        Public ReadOnly Property Key() As String
            Get
                ' Spaces are removed and the result is upper-cased, so "ab 12" and "AB12" give the
                ' same key "AB12".
                Return Name.Replace(" ", "").ToUpper
            End Get
        End Property
        Private Function Count() As Integer
            If Me.Adhocs Is Nothing Then
                Return 0
            End If
            Return Me.Adhocs.Count
        End Function
        Public Sub AddAdhoc(value As AdhocClass)
            ' Grows the array the same way as GEOPayItems.Add: one slot per call, with the value
            ' placed in the new last index.
            ReDim Preserve Adhocs(Count())
            Adhocs(Count() - 1) = value
        End Sub
    End Class

    ''' <summary>
    ''' f(fml) : input 'fml' is a formula i.e. 'unit : accpt' ; extract the unit 'unit'
    ''' apply policy to unit - normalize form and translate if necessary
    ''' expect unit = [cy,lf, ton,ea,ls,  tn,ls  lf_incr]
    ''' </summary>
    ''' <param name="formula"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TranslateComputeMethod(formula As String) As String
        ' Both ':' and '=' split the text, so "cy := x" and "cy : x" both yield "cy " as the first
        ' piece.
        Dim sep() As Char = ":=".ToCharArray()
        Dim unit As String = ""
        Try
            ' A formula of exactly two characters, such as "LF", is looked up whole as a unit name
            ' with no splitting. A two-character string that is not a unit gets whatever
            ' udefs.getComputeMethod returns.
            If formula.Length = 2 Then
                'one word no separator default ls=1, lf=1, ea=1, tn=1, ton=2000,...
                Return udefs.getComputeMethod(formula)
            Else
                'split at separator ':' or assignment operator ':='
                unit = formula.Split(sep)(0).Trim()
                ' The unit is the text before the first ':' or '=', trimmed, and is
                ' compared upper-cased against the cases below.
                Select Case unit.ToUpper
                    'units to check/translate
                    Case "CY", "EA", "LF", "CYE", "LB", "LB", "GM"
                        'there is more than one 'one word' definition of these units
                        'translate them from "unit : cal " to "unit := cal"
                        Return udefs.getComputeMethod(unit)
                    ' "LF_INCR" resolves to the LF definition, not to a definition of its own.
                    Case "LF_INCR"
                        '"unit : cal + var" ==> "lf := cal + lf"
                        Return udefs.getComputeMethod("LF")
                    Case "TN"
                        'used to be _DELETE_ ; considered 'lf'
                        Return udefs.getComputeMethod(unit)
                    ' Unrecognised units return the formula as it was given, untrimmed. A formula
                    ' that is blank after trimming returns "".
                    Case Else
                        'leave alone
                        If formula.Trim = "" Then
                            Return ""
                        Else
                            Return formula
                        End If
                End Select
            End If
        Catch ex As Exception
        End Try
        ' Reached only when an exception is swallowed, for example when formula is Nothing and
        ' .Length throws.
        Return ""
    End Function

End Class

''' <summary>
''' A list of GroupItem entries, each pairing a pay item with a group code, plus the default group
''' name and code.
''' </summary>
Public Class GroupCodes
    ''' <summary>
    ''' These equal the initial Name and Code of a new GroupCodeItem.
    ''' </summary>
    Public Const DefaultGroup = "Roadway"
    Public Const DefaultCode = "0200"
    Private _groupCodes() As GroupItem
    Private CodesSortedList As SortedList
    Public Sub New()
        CodesSortedList = New SortedList
    End Sub
    Public Property GroupItems() As GroupItem()
        Get
            Return _groupCodes
        End Get
        Set(ByVal value As GroupItem())
            _groupCodes = value
        End Set
    End Property
    Public Function Count() As Integer
        If GroupItems Is Nothing Then
            Return 0
        End If
        Return GroupItems.Count
    End Function
    Public Sub Add(value As GroupItem)
        ' Same growth pattern as the other containers: one array copy per Add.
        ReDim Preserve GroupItems(Count())
        GroupItems(Count() - 1) = value
    End Sub
    ''' <summary>
    ''' A linear scan that returns the first item in array order. It matches when key equals
    ''' item.Key, or equals item.Key with one leading "0" added, so item.Key "1234" also matches
    ''' "01234". The comparison is case-sensitive. A Nothing array or a Nothing entry throws, which
    ''' is caught, so the result is Nothing.
    ''' </summary>
    Public Function getItem(key As String) As GroupItem
        Try
            For Each item In GroupItems
                If key = item.Key Then Return item
                If key = "0" + item.Key Then Return item
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Labels recording where a GroupCodeItem's values came from. "Default" equals the initial
    ''' Source of GroupCodeItem.
    ''' </summary>
    Public Class Source
        Public Const byPayitem As String = "BOE Payitem"
        Public Const byGroupDesc As String = "BOE Group"
        Public Const byAddedGroup As String = "Added"
        Public Const [Default] As String = "Default"
    End Class
    Public Class GroupItem
        ''' <summary>
        ''' Members number from 0 in the order shown, from PayItem = 0 to ObsDate = 6.
        ''' </summary>
        Enum Fields
            PayItem
            GroupNumber
            GroupDescription
            MasterUnit
            MasterDescription
            Obsolete
            ObsDate
        End Enum
        Private payItemField As String
        ''' <summary>
        ''' Each GroupItem gets its own GroupCodeItem, which starts as Roadway / 0200 / Default.
        ''' </summary>
        Private groupCodeField As GroupCodeItem = New GroupCodeItem
        Public Sub New(ByVal PayitemName As String)
            ' Assigning through the property runs the hyphen replacement and Compress on the name.
            PayItem = PayitemName
        End Sub
        ''' <summary>
        ''' Leaves PayItem as Nothing, so Key throws until PayItem is assigned.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        '''  GroupCodeItem is Name + Code + Source + Maches
        '''  Properties: Name, Code, Source, Matches
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property GroupCode() As GroupCodeItem
            Get
                Return groupCodeField
            End Get
            Set(ByVal value As GroupCodeItem)
                groupCodeField = value
            End Set
        End Property
        Public Class GroupComments
            Public Sub New()
            End Sub
            Private _c1 As String = ""
            Private _c2 As String = ""
            Public Property C1 As String
                Get
                    Return _c1
                End Get
                Set(value As String)
                    _c1 = value
                End Set
            End Property
            Public Property C2 As String
                Get
                    Return _c2
                End Get
                Set(value As String)
                    _c2 = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' C1 and C2 start as "", so Merge's Trim calls succeed unless Comments or a comment is
        ''' later set to Nothing.
        ''' </summary>
        Private _Comments As New GroupComments
        Private _Obsolete As Boolean = False
        Private _ObsDate As String
        Public Property Comments As GroupComments
            Get
                Return _Comments
            End Get
            Set(value As GroupComments)
                _Comments = value
            End Set
        End Property
        Public Property Obsolete As Boolean
            Get
                Return _Obsolete
            End Get
            Set(value As Boolean)
                _Obsolete = value
            End Set
        End Property
        Public Property ObsDate As String
            Get
                Return _ObsDate
            End Get
            Set(value As String)
                _ObsDate = value
            End Set
        End Property
        Public Property PayItem() As String
            Get
                Return payItemField
            End Get
            Set(value As String)
                ' Hyphens become spaces before Compress runs. A Nothing value throws here, because
                ' Replace is called on it.
                payItemField = Compress(value.Replace("-", " "))
            End Set
        End Property
        Public Property Description() As String
        ''' <summary>
        ''' PayItem with its spaces removed. Unlike PayItem.Key in GEOPayItems, the case is not
        ''' changed.
        ''' </summary>
        ReadOnly Property Key() As String
            Get
                Return PayItem.Replace(" ", "")
            End Get
        End Property
        ''' <summary>
        ''' For each field, the incoming value wins whenever it is not blank. The own value is
        ''' kept only when the incoming one is blank; a Nothing Description counts as blank. Fields
        ''' run in the order shown, and the first exception, such as a Nothing comment on either
        ''' side, skips the remaining fields. Me is returned in either case.
        ''' </summary>
        Public Function Merge(gc As GroupItem) As GroupItem
            Try
                ' Or evaluates both sides, so gc.GroupCode is read even when the own code is
                ' blank. After the assignment both items hold the same GroupCodeItem instance, so
                ' later edits to one show in the other.
                If GroupCode.Code.Trim = "" Or gc.GroupCode.Code.Trim <> "" Then
                    GroupCode = gc.GroupCode
                End If
                If String.IsNullOrWhiteSpace(Description) Or Not String.IsNullOrWhiteSpace(gc.Description) Then
                    Description = gc.Description
                End If
                If Comments.C1.Trim = "" Or gc.Comments.C1.Trim <> "" Then
                    ' Only the string is copied, so each item keeps its own GroupComments object.
                    Comments.C1 = gc.Comments.C1
                End If
                If Comments.C2.Trim = "" Or gc.Comments.C2.Trim <> "" Then
                    Comments.C2 = gc.Comments.C2
                End If
            Catch ex As Exception

            End Try
            Return Me
        End Function
    End Class
End Class

''' <summary>
''' A group name, a four-character code, the source label and a matches string, starting as Roadway
''' / 0200 / Default / "".
''' </summary>
Public Class GroupCodeItem
    Private _Name As String = "Roadway"
    Private _Code As String = "0200"
    Private _Source As String = "Default"
    Private _Matches As String = ""
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            ' Left-pads with zeros to four characters by length, whatever the characters are. "7"
            ' becomes "0007", "45" becomes "0045", "" becomes the default "0200", and "12345" is
            ' stored as is. A Nothing value throws on Length.
            Select Case value.Length
                Case 0
                    _Code = "0200"
                Case 1
                    _Code = "000" + value
                Case 2
                    _Code = "00" + value
                Case 3
                    _Code = "0" + value
                Case Else
                    _Code = value
            End Select
        End Set
    End Property
    Public Property Source() As String
        Get
            Return _Source
        End Get
        Set(ByVal value As String)
            _Source = value
        End Set
    End Property
    Public Property Matches() As String
        Get
            Return _Matches
        End Get
        Set(ByVal value As String)
            _Matches = value
        End Set
    End Property
End Class

''' <summary>
''' Reports an empty namespace for every node read, so element and attribute names are matched as if
''' the input declared no namespaces.
''' </summary>
Public Class NamespaceIgnore
    Inherits XmlTextReader

    Public Sub New(ByVal reader As IO.TextReader)
        MyBase.New(reader)
    End Sub

    Public Overrides ReadOnly Property NamespaceURI() As String
        Get
            Return ""
        End Get
    End Property
End Class

''' <summary>
''' Writes indented XML. Because WriteStartDocument is overridden to do nothing, no XML declaration
''' is emitted when it is called.
''' </summary>
Public Class XTWFND
    Inherits XmlTextWriter

    Sub New(ByVal w As IO.TextWriter)
        MyBase.New(w)
        Me.Formatting = Formatting.Indented
    End Sub

    Public Overrides Sub WriteStartDocument()

    End Sub

End Class

''' <summary>
''' Walks a NameValuePair array. Position -1 means before the first element, and Reset returns
''' there.
''' </summary>
Public Class NameValuePairsEnumerator
    Implements IEnumerator

    Private _objects() As NameValuePair
    Private _position As Integer = -1

    Sub New(ByVal list() As NameValuePair)
        _objects = list
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' Reading before the first MoveNext or past the end raises an index error, which
                ' is turned into InvalidOperationException as IEnumerator expects.
                Return _objects(_position)
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        _position += 1
        ' A Nothing array throws here, unlike StringPairsEnumerator, which returns False.
        Return _position < _objects.Length
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        _position = -1
    End Sub
End Class

<Serializable()>
Public Class NameValuePair
    Private _name As String
    ''' <summary>
    ''' Declared without a type, so the value is stored as Object and converted back with CStr in
    ''' the getter.
    ''' </summary>
    Private _value

    Public Sub New()

    End Sub
    Public Sub New(ByVal Name As String, ByVal Value As String)
        Me.Name = Name
        Me.Value = Value
    End Sub
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return CStr(_value)
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property
End Class

'this is outdated
Public Class StringPairs
    Implements IEnumerable

    Private _items() As myStringPair

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Shares the source's array instead of copying it. A later Add on either object makes a new
    ''' array for that object only, but the pair objects themselves stay shared.
    ''' </summary>
    Public Sub New(ByVal _StringPairs As StringPairs)
        If _StringPairs Is Nothing = False Then
            _items = _StringPairs._items
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            ' Throws on an empty collection or an out-of-range index.
            Return _items(index)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            If _items Is Nothing Then Return 0
            Return _items.Length
        End Get
    End Property

    Public Sub Add(ByVal value As myStringPair)
        ' Grows by one slot per pair, using Count before and after the ReDim, as in the other
        ' containers.
        ReDim Preserve _items(Count)
        _items(Count - 1) = value
    End Sub

    Public Sub Add(ByVal value As StringPairs)
        ' Appends in enumeration order. Adding a collection to itself doubles it, because the
        ' enumerator keeps the old array: 2 items become 4. A Nothing argument throws.
        Dim e As IEnumerator = value.GetEnumerator
        While e.MoveNext
            Dim item As myStringPair = e.Current
            ReDim Preserve _items(Count)
            _items(Count - 1) = item
        End While
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Each call starts a fresh enumerator over the current array.
        Return New StringPairsEnumerator(_items)
    End Function

End Class

'this is outdated
Public Class StringPairsEnumerator
    Implements IEnumerator

    Private _objects() As myStringPair
    Private _position As Integer = -1

    Sub New(ByVal list() As myStringPair)
        _objects = list
    End Sub

    ''' <summary>
    ''' Looks at the next element without moving. Past the end it returns an empty pair ("", ""), so
    ''' a caller can test for blank strings instead of bounds. A Nothing array raises
    ''' InvalidOperationException.
    ''' </summary>
    Public ReadOnly Property Peek()
        Get
            Try
                If _position + 1 < _objects.Length Then
                    Return _objects(_position + 1)
                Else
                    Return New myStringPair("", "")
                End If
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try
        End Get
    End Property


    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                Return _objects(_position)
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' A Nothing array ends enumeration at once, so an empty StringPairs yields no items.
        If _objects Is Nothing Then Return False
        _position += 1
        Return _position < _objects.Length
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        _position = -1
    End Sub

End Class

'this is outdated
Public Class myStringPair
    Private _string1 As String
    Private _string2 As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal string1 As String, ByVal string2 As String)
        Me.String1 = string1
        Me.String2 = string2
    End Sub
    Public Property String1() As String
        Get
            Return _string1
        End Get
        Set(ByVal value As String)
            _string1 = value
        End Set
    End Property
    Public Property String2() As String
        Get
            Return _string2
        End Get
        Set(ByVal value As String)
            _string2 = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' For example, "cy" and "x" give "cy : x".
        Return Me.String1 & " : " & Me.String2
    End Function
End Class

''' <summary>
''' class that has a list of all compute method units; before getting too far into this
''' there should be a single source of this list because it upsets legacy if changed.
''' The compute methods 'spines' are stored in here but the individual estimator departments
''' have expanded their use from the spines to the point of being different implementations 
''' of the same thing.
''' The department is preserving legacy to the point that explicit estimate spines( hard codes for unit conversions
''' are no longer used to muliply by 5280 for miles, for example) are replaced with the parameterized
''' formulas ie. 'miles' in this case requires a length unit parameter and a conversion to miles. The
''' same value is achieved but a single point of implementation doesn't permit individual department
''' implementation styles.
''' 
''' Individual departments can keep track of 'units' and 'parameters' based on how they want to see
''' them in their own estimating software.
''' </summary>
''' <remarks></remarks>
Public Class UnitDefinitions
    ''' <summary>
    ''' Shared by all instances and never cleared. Every UnitParameters assignment, from any
    ''' instance, adds its tokens here, and the Contains check keeps repeated loads from adding
    ''' duplicates.
    ''' </summary>
    Private Shared _ParmsList As New List(Of String)
    Private _UnitsDefinitions() As UnitDefinition
    Public Sub New()
        ' Each new instance rereads the embedded resource.
        Initialize()
    End Sub
    Public Function Count() As Integer
        If UnitsDefinitions Is Nothing Then
            Return 0
        End If
        Return UnitsDefinitions.Length
    End Function
    Public Sub Add(value As UnitDefinition)
        ReDim Preserve UnitsDefinitions(Count())
        UnitsDefinitions(Count() - 1) = value
    End Sub
    ''' <summary>
    ''' Case-insensitive and trims both sides, unlike getUnitDefinition, which does not trim.
    ''' </summary>
    Public Function isUnit(value As String) As Boolean
        Try
            For Each item In UnitsDefinitions
                If Trim(value).ToUpper = Trim(item.UnitName).ToUpper Then
                    Return True
                End If
            Next
        Catch ex As Exception

        End Try
        Return False
    End Function
    Public Function getUnitDefinition(value As String) As UnitDefinition
        Try
            For Each item In UnitsDefinitions
                ' Case-insensitive with no trimming, and the first match wins. A Nothing array or
                ' name throws, which is caught, and the result is Nothing.
                If value.ToUpper = item.UnitName.ToUpper Then
                    Return item
                End If
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function getComputeMethod(value As String) As String
        Try
            For Each item In UnitsDefinitions
                If value.ToUpper = item.UnitName.ToUpper Then
                    ' The upper-cased unit name, "=", then the expression, so a row named "cy"
                    ' with expression "E" gives "CY=E". The result is "" when nothing matches.
                    Return item.UnitName.ToUpper + "=" + item.EvaluationExpression
                End If
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function
    Public Sub getComputeMethodandDescription(ByRef p As AECPayItems.PayItem, value As String)
        Try
            For Each item In UnitsDefinitions
                If value.ToUpper = item.UnitName.ToUpper Then
                    ' Sets both values on the first match. When no unit matches, p is left
                    ' unchanged.
                    p.ComputeMethod = item.UnitName.ToUpper + "=" + item.EvaluationExpression
                    p.ComputeMethodDescription = item.UnitDescription
                    Return
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Function getDescriptionByUnitName(value As String) As String
        Try
            For Each item In UnitsDefinitions
                If value.ToUpper = item.UnitName.ToUpper Then
                    Return item.UnitDescription
                End If
            Next
        Catch ex As Exception
        End Try
        ' Returns Nothing on a miss, while getComputeMethod returns "".
        Return Nothing
    End Function
    Public Property UnitsDefinitions() As UnitDefinition()
        Get
            Return _UnitsDefinitions
        End Get
        Set(ByVal value As UnitDefinition())
            _UnitsDefinitions = value
        End Set
    End Property
    Private Shared Sub AddToParms(value As Object)
        Dim SeparatorCharArray() As String = {":"}
        ' Splits on ':' and drops empty pieces, without trimming. "sc: data : rc" therefore adds
        ' "sc", " data " and " rc" as separate entries.
        For Each j As String In CType(value.Split(SeparatorCharArray, System.StringSplitOptions.RemoveEmptyEntries), String())
            If Not _ParmsList.Contains(j) Then _ParmsList.Add(j)
        Next
    End Sub
    Public ReadOnly Property Parameters As List(Of String)
        Get
            ' Returns the shared list itself, so changes a caller makes are seen by every
            ' instance.
            Return _ParmsList
        End Get
    End Property
    Public Sub Initialize()
        'List of all compute method units / methods 
        Try
            Dim strline As String
            ' GetType gives the runtime type, so the resource is looked up in that type's
            ' assembly. If the resource is missing, the stream is Nothing and the StreamReader
            ' constructor throws; the outer Catch handles this and the list stays empty.
            Dim sr As New StreamReader(System.Reflection.Assembly.GetAssembly(MyBase.GetType()).GetManifestResourceStream("PayItemDataBase.UnitDefinitions.csv"))

            Try
                ' The body runs before the Peek test, so the first line is always read. Every line
                ' becomes an entry, including any header line.
                Do
                    strline = sr.ReadLine()
                    Dim unit() As String = mySplit(strline)
                    Dim ud As New UnitDefinition
                    Try
                        ' Columns are taken in fixed order: name, label, parameters, description,
                        ' expression, measurement, type. A short row stops at the first missing
                        ' column, leaves the remaining fields Nothing, and is still added.
                        ud.UnitName = unit(0)
                        ud.UnitLabel = unit(1)
                        ud.UnitParameters = unit(2)
                        ud.UnitDescription = unit(3)
                        ud.EvaluationExpression = unit(4)
                        ud.UnitMeasurement = unit(5)
                        ud.UnitType = unit(6)
                    Catch ex As Exception
                    End Try
                    ' Entries are appended, so calling Initialize again on the same instance
                    ' duplicates every unit.
                    Add(ud)
                Loop While sr.Peek() <> -1
            Catch ex As Exception
            End Try
            sr.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Commas inside double quotes are swapped for a null character before splitting and restored
    ''' after. a,"b,c",d gives "a", "b,c", "d", and all quote characters are removed.
    ''' </summary>
    Private Function mySplit(value As String) As String()
        Dim inQuotes As Boolean = False
        Dim ns As String = ""
        Try
            ' A Nothing line throws inside the Try, and the function returns Nothing. An escaped
            ' "" toggles inQuotes twice, so a""b gives ab.
            For Each ch In value
                If ch = """"c Then
                    inQuotes = Not inQuotes
                ElseIf inQuotes AndAlso ch = "," Then
                    ch = ControlChars.NullChar
                End If
                ns += ch
            Next
            ' Splits only at commas that were outside quotes, because quoted commas are NullChar
            ' at this point.
            Dim a() As String = Split(ns, ",")
            For ii = 0 To a.Count - 1
                a(ii) = a(ii).Replace(ControlChars.NullChar, ","c).Replace("""", "")
            Next
            Return a
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' One row of the unit CSV, with every column held as text.
    ''' </summary>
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
        Public Property UnitName() As String
            Get
                Return _UnitName
            End Get
            Set(ByVal value As String)
                _UnitName = value
            End Set
        End Property
        Public Property UnitLabel() As String
            Get
                Return _UnitLabel
            End Get
            Set(ByVal value As String)
                _UnitLabel = value
            End Set
        End Property
        'Units parameters are generally stated as "unit"  
        'however numeric constants in the compute method is valid too.
        'Other compute methods have more parameters e.g. "sc: data : rc"
        'each parameter and constant is separated by ":"
        Public Property UnitParameters() As String
            Get
                Return _UnitParameters
            End Get
            Set(ByVal value As String)
                ' Records the parameter tokens in the shared list before storing the value. A
                ' Nothing value throws before anything is stored.
                UnitDefinitions.AddToParms(value)
                _UnitParameters = value
            End Set
        End Property
        Public Property UnitDescription() As String
            Get
                Return _UnitDescription
            End Get
            Set(ByVal value As String)
                _UnitDescription = value
            End Set
        End Property

        Public Property EvaluationExpression() As String
            Get
                Return _EvaluationExpression
            End Get
            Set(ByVal value As String)
                _EvaluationExpression = value
            End Set
        End Property
        Public Property UnitMeasurement() As String
            Get
                Return _UnitMeasurement
            End Get
            Set(ByVal value As String)
                _UnitMeasurement = value
            End Set
        End Property
        Public Property UnitType() As String
            Get
                Return _unitType
            End Get
            Set(ByVal value As String)
                _unitType = value
            End Set
        End Property
    End Class
End Class
