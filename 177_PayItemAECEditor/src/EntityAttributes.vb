' Keeps one pay item's attributes (pay item id, description, compute method, layer, block, scale,
' library, quantity factor and compute-method type) as typed properties, and mirrors each one into
' a nine-slot NameValuePair array indexed by PayitemCol so callers can read the values by column.
' Each setter writes both the field and its slot, while the ComputeMethod getter can derive and
' cache a formula from the unit and the adhoc parameters. The nested Adhoc class holds quoted,
' normalized name/value parameters, and classDesignParms splits a semicolon-separated design
' string into recognized commands. Option Compare Text makes every string = comparison and Select
' Case match in this file ignore case.
Option Compare Text
Imports Microsoft.VisualBasic
Imports System
Imports System.Enum
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports PayitemNormalize
Imports PayItemAECEditor.moduleMain

''' <summary>
''' One pay item record; Clone copies it through an XML round trip, so only XML-serialized public
''' properties carry over to the copy.
''' </summary>
<Serializable()> Public Class EntityAttributes
    ''' <summary>
    ''' Links to the tree nodes and list rows that show this entity; they are XmlIgnore'd below, so
    ''' clones and saved XML do not keep them.
    ''' </summary>
    Private _nodeOriginal As TreeNode
    Private _nodeAlternate As TreeNode
    Private _TextFilterListViewItem As ListViewItem
    Private _listViewItemAlt As ListViewItem
    Private _listViewItemOriginal As ListViewItem
    Public Sub New()

    End Sub

    Private _payItem As String
    Private _description As String
    Private _computeMethod As String
    Private _layer As String
    ''' <summary>
    ''' Default quantity factor, also put into the QuantityFactor slot by the initializing
    ''' constructor.
    ''' </summary>
    Private _quantityFactor As String = "1.00000"
    Private _block As String
    Private _blockScale As String
    Private _blockLibrary As String
    Private _design As String
    Private _designParms As classDesignParms
    Private _computeMethodType As moduleMain.ComputeMethodEnum
    ''' <summary>
    ''' An upper bound of 8 gives nine slots, indices 0 through 8, addressed by PayitemCol values.
    ''' </summary>
    Private _attributes(8) As NameValuePair
    Private _adhocs() As Adhoc
    ''' <summary>
    ''' Keyed by lower-cased, unquoted parameter name and filled by PostProcessQTOParms.
    ''' </summary>
    Private _qTOParms As New SortedList
    Private _rb As Object
    ''' <summary>
    ''' The Initialize value is not read; any call to this overload fills each slot from PayItem to
    ''' BlockLibrary with a pair named after its column and a blank value, except QuantityFactor,
    ''' which gets "1.00000". Exceptions are swallowed, so slots may be left partly filled.
    ''' </summary>
    Public Sub New(ByVal Initialize As Boolean)
        Try
            For ix As PayitemCol = PayitemCol.PayItem To PayitemCol.BlockLibrary
                If ix = PayitemCol.QuantityFactor Then
                    Attributes(ix) = New NameValuePair(ix.ToString, _quantityFactor)
                Else
                    Attributes(ix) = New NameValuePair(ix.ToString, "")
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Makes a deep copy by serializing to XML and deserializing. Deserialization calls the
    ''' property setters, which rebuild the attribute slots for the values present. Nothing is
    ''' returned on any failure. QTOParms, Tag, Hidden and the UI links are not copied.
    ''' </summary>
    Public Function Clone() As EntityAttributes
        Try
            Using stream As New MemoryStream()
                Dim serializer As New XmlSerializer(GetType(EntityAttributes))
                serializer.Serialize(stream, Me)
                ' Serialize leaves the stream positioned at its end, so it must be rewound before
                ' Deserialize can read it.
                stream.Seek(0, SeekOrigin.Begin)
                Return CType(serializer.Deserialize(stream), EntityAttributes)
            End Using
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans the pairs from index 3 for the first String2 whose normalized text equals this pay
    ''' item. The next pair holds a count N, and the N name/value pairs after it are loaded into
    ''' QTOParms. Example: a match at 5 whose count at 6 is "2" reads pairs 7/8 and 9/10.
    ''' </summary>
    Private Sub PostProcessQTOParms(ByVal SPs As StringPairs)
        Dim compareValue As String = ""
        Try
            For ix As Integer = 3 To SPs.Count - 1

                Dim thisValue As String = NormalizePayItem.Normalize(CType(SPs(ix), myStringPair).String2)
                compareValue = NormalizePayItem.Normalize(PayItem)
                If thisValue = compareValue Then
                    Dim count As Integer = CInt(CType(SPs(ix + 1), myStringPair).String2)
                    ' Earlier contents are discarded, so QTOParms reflects only the matched entry.
                    QTOParms.Clear()
                    Dim sp As myStringPair
                    Dim adhoc As Adhoc
                    For ixx As Integer = ix + 2 To ix + count * 2 Step 2
                        adhoc = New Adhoc
                        sp = CType(SPs(ixx), myStringPair)
                        adhoc.Name = Unquote(sp.String2.ToLower)
                        sp = CType(SPs(ixx + 1), myStringPair)
                        adhoc.Value = Unquote(sp.String2)
                        ' When a name repeats, the first occurrence wins.
                        If Not QTOParms.Contains(adhoc.Name) Then
                            QTOParms.Add(adhoc.Name, adhoc.Value)
                        End If
                    Next
                    Exit For
                End If
            Next
            If Adhocs IsNot Nothing Then
                For Each adhoc As Adhoc In Adhocs
                    Dim name As String = Unquote(adhoc.Name.ToLower)
                    Dim value As String = Unquote(adhoc.Value)
                    If QTOParms.Contains(name) Then
                        Dim adhocValue As Double = Val(QTOParms(name))
                        Dim tempValue As Double = Val(value)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the live list rather than a copy, so changes made by callers alter this entity's
    ''' parameters.
    ''' </summary>
    Public Function QTOParms() As SortedList
        Return _qTOParms
    End Function

    ''' <summary>
    ''' Exposes the internal array itself; writing a slot through it does not update the matching
    ''' typed field.
    ''' </summary>
    Public ReadOnly Property Attributes() As NameValuePair()
        Get
            Return _attributes
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds every slot from the current property getters. Reading ComputeMethod here may first
    ''' derive and cache a formula, and PayItem is returned normalized.
    ''' </summary>
    Public Sub LoadAttributes()
        Try
            Attributes(PayitemCol.PayItem) = New NameValuePair(PayitemCol.PayItem.ToString, PayItem)
            Attributes(PayitemCol.Description) = New NameValuePair(PayitemCol.Description.ToString, Description)
            Attributes(PayitemCol.ComputeMethod) = New NameValuePair(PayitemCol.ComputeMethod.ToString, ComputeMethod)
            Attributes(PayitemCol.Layer) = New NameValuePair(PayitemCol.Layer.ToString, Layer)
            Attributes(PayitemCol.Block) = New NameValuePair(PayitemCol.Block.ToString, Block)
            Attributes(PayitemCol.ComputeMethodType) = New NameValuePair(PayitemCol.ComputeMethodType.ToString, CStr(ComputeMethodType))
            Attributes(PayitemCol.QuantityFactor) = New NameValuePair(PayitemCol.QuantityFactor.ToString, QuantityFactor)
            Attributes(PayitemCol.BlockScale) = New NameValuePair(PayitemCol.BlockScale.ToString, BlockScale)
            Attributes(PayitemCol.BlockLibrary) = New NameValuePair(PayitemCol.BlockLibrary.ToString, BlockLibrary)
        Catch ex As Exception

        End Try
    End Sub


    <XmlIgnore()> Public Property TextFilterListViewItem() As ListViewItem
        Get
            Return _TextFilterListViewItem
        End Get
        Set(ByVal value As ListViewItem)
            _TextFilterListViewItem = value
        End Set
    End Property

    <XmlIgnore()> Public Property ListViewItemOriginal() As ListViewItem
        Get
            Return _listViewItemOriginal
        End Get
        Set(ByVal value As ListViewItem)
            _listViewItemOriginal = value
        End Set
    End Property

    <XmlIgnore()> Public Property ListViewItemAlternate() As ListViewItem
        Get
            Return _listViewItemAlt
        End Get
        Set(ByVal value As ListViewItem)
            _listViewItemAlt = value
        End Set
    End Property

    <XmlIgnore()> Public Property NodeOriginal() As TreeNode
        Get
            Return _nodeOriginal
        End Get
        Set(ByVal value As TreeNode)
            _nodeOriginal = value
        End Set
    End Property

    <XmlIgnore()> Public Property NodeAlternate() As TreeNode
        Get
            Return _nodeAlternate
        End Get
        Set(ByVal value As TreeNode)
            _nodeAlternate = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized under the element name "Id". The value is normalized on set and again on get.
    ''' </summary>
    <XmlElement("Id")> Public Property PayItem As String
        Get
            Return NormalizePayItem.Normalize(_payItem)
        End Get
        Set(ByVal value As String)
            _payItem = NormalizePayItem.Normalize(value)
            'this is not actually the name of the data column in xml doc.
            _attributes(PayitemCol.PayItem) = New NameValuePair(PayitemCol.PayItem.ToString, _payItem)
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
            _attributes(PayitemCol.Description) = New NameValuePair(PayitemCol.Description.ToString, value)
        End Set
    End Property

    Public Property Layer() As String
        Get
            Return _layer
        End Get
        Set(ByVal value As String)
            _layer = value
            _attributes(PayitemCol.Layer) = New NameValuePair(PayitemCol.Layer.ToString, value)
        End Set
    End Property

    Public Property Block() As String
        Get
            Return _block
        End Get
        Set(ByVal value As String)
            _block = value
            _attributes(PayitemCol.Block) = New NameValuePair(PayitemCol.Block.ToString, value)
        End Set
    End Property

    Public Property BlockScale() As String
        Get
            Return _blockScale
        End Get
        Set(ByVal value As String)
            ' Nothing or whitespace is stored as "". Any value containing "active" in any case,
            ' such as "Active Scale", is replaced by the name of EM.Annotative. Other values are
            ' kept unchanged.
            If Not value Is Nothing AndAlso Trim(value) <> "" Then
                If InStr(value, "active", CompareMethod.Text) > 0 Then
                    _blockScale = EM.Annotative.ToString
                Else
                    _blockScale = value
                End If
            Else
                _blockScale = ""
            End If
            _attributes(PayitemCol.BlockScale) = New NameValuePair(PayitemCol.BlockScale.ToString, _blockScale)
        End Set
    End Property

    Public Property BlockLibrary() As String
        Get
            Return _blockLibrary
        End Get
        Set(ByVal value As String)
            _blockLibrary = value
            _attributes(PayitemCol.BlockLibrary) = New NameValuePair(PayitemCol.BlockLibrary.ToString, value)
        End Set
    End Property

    Public Property ComputeMethod() As String
        Get
            ' Trim treats Nothing as "", so an unset method also triggers derivation. The derived
            ' result is cached in both the field and the slot. If it comes back "", derivation
            ' repeats on every read.
            If Trim(_computeMethod) = "" Then
                _computeMethod = Me.getComputeMethodFromAddhocs
                _attributes(PayitemCol.ComputeMethod) = New NameValuePair(PayitemCol.ComputeMethod.ToString, _computeMethod)
            End If
            Return _computeMethod
        End Get
        Set(ByVal value As String)
            _computeMethod = value
            _attributes(PayitemCol.ComputeMethod) = New NameValuePair(PayitemCol.ComputeMethod.ToString, value)
        End Set
    End Property

    ''' <summary>
    ''' Looks up the formula for this item's unit from udefs; if there is none, it falls back to
    ''' "ED=1*days" when a "days" adhoc exists. The part after the first "=" is then wrapped so a
    ''' positive unit value wins. Example for the days case: "ED=IF(ED&gt;0,ED*QF,(1*days)*QF)". A
    ''' formula from udefs is expected to contain "=".
    ''' </summary>
    Private Function getComputeMethodFromAddhocs() As String
        ' Reached from the getter only while _computeMethod is blank, so Unit resolves through the
        ' adhoc list here.
        Dim unit As String = Me.Unit
        Dim computeMethod As String = ""
        If unit <> "" Then
            computeMethod = udefs.getComputeMethod(unit)
        End If
        If computeMethod = "" Then
            If Not Adhocs Is Nothing Then
                For Each adhoc As Adhoc In Adhocs
                    If Unquote(adhoc.Name).ToLower = "days" Then
                        unit = "ED"
                        computeMethod = "ED=1*days"
                        Exit For
                    End If
                Next
            End If
        End If
        If computeMethod <> "" Then
            computeMethod = unit & "=IF(" & unit & ">0," & unit & "*QF,(" & Split(computeMethod, "=")(1) & ")*QF)"
        End If
        Return computeMethod
    End Function
    Public Property QuantityFactor() As String
        Get
            Return _quantityFactor
        End Get
        Set(ByVal value As String)
            _quantityFactor = value
            _attributes(PayitemCol.QuantityFactor) = New NameValuePair(PayitemCol.QuantityFactor.ToString, value)
        End Set
    End Property

    ''' <summary>
    ''' Takes the text before the first "=" of the compute method, so "ED=IF(...)" gives "ED". With
    ''' no compute method, it looks for a unit in the adhocs. Returns "" when neither source yields
    ''' one.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property Unit() As String
        Get
            Dim units As String = ""
            If Trim(_computeMethod) <> "" Then
                units = Me.getComputeMethodUnits
            Else
                units = Me.getAdhocUnits
            End If
            Return units
        End Get
    End Property

    Private Function getComputeMethodUnits() As String
        Dim units() As String = Split(_computeMethod, "=")
        'if there is no compute method then the following is for interpreting adhocs that are simple lists of unit values.
        Dim unit As String = Trim(units(0))
        ' A method such as "=5" has nothing before the "=", so the unit is taken from the adhocs
        ' instead.
        If unit = "" Then
            Return Me.getAdhocUnits
        Else
            Return unit
        End If
    End Function

    ''' <summary>
    ''' Runs two passes. The first looks for an adhoc named after this pay item whose value, before
    ''' any ":", is a known unit. The second returns the first adhoc whose name is itself a known
    ''' unit. Names are stored quoted and normalized, so they are unquoted before comparing with the
    ''' normalized PayItem.
    ''' </summary>
    Private Function getAdhocUnits() As String
        Dim unit As String = ""
        If Not Me._adhocs Is Nothing Then
            'first try to use the unit they assigned to this payitem, then try for a unit with a value
            For Each adhoc As Adhoc In Adhocs
                If Unquote(adhoc.Name) = PayItem Then
                    unit = Split(Unquote(adhoc.Value), ":")(0)
                    If moduleMain.udefs.isUnit(unit) Then
                        Return unit
                    End If
                End If
            Next
            'second try to find unit with a value
            For Each adhoc As Adhoc In Adhocs
                unit = Unquote(adhoc.Name)
                If udefs.isUnit(unit) Then
                    Return unit
                End If
            Next

        End If
        Return ""
    End Function

    Public Property ComputeMethodType() As Integer
        Get
            Return _computeMethodType
        End Get
        Set(ByVal value As Integer)
            ' Values 0 to 3 map to Standard, Criteria, Equation and Adhoc; any other number, such
            ' as 7, falls back to Standard.
            Select Case value
                Case 0
                    _computeMethodType = moduleMain.ComputeMethodEnum.Standard
                Case 1
                    _computeMethodType = moduleMain.ComputeMethodEnum.Criteria
                Case 2
                    _computeMethodType = moduleMain.ComputeMethodEnum.Equation
                Case 3
                    _computeMethodType = moduleMain.ComputeMethodEnum.Adhoc
                Case Else
                    _computeMethodType = moduleMain.ComputeMethodEnum.Standard
            End Select
            ' Reads back through the getter, so the slot holds the mapped enum's number as text,
            ' not the raw input.
            _attributes(PayitemCol.ComputeMethodType) = New NameValuePair(PayitemCol.ComputeMethodType.ToString, CStr(ComputeMethodType))
        End Set
    End Property

    Public Property Design() As String
        Get
            Return _design
        End Get
        Set(ByVal value As String)
            _design = value
            ' Parses the new design string at once. DesignParms below does not return this field;
            ' it reparses Design into a new object on every read.
            _designParms = New classDesignParms(value)
        End Set
    End Property

    <XmlIgnore()> Public ReadOnly Property DesignParms() As classDesignParms
        Get
            Return New classDesignParms(Me.Design)
        End Get
    End Property

    ''' <summary>
    ''' Number of stored adhocs, or 0 when the array has never been created.
    ''' </summary>
    Private Function Count() As Integer
        If _adhocs Is Nothing Then
            Return 0
        Else
            Return _adhocs.Count
        End If
    End Function
    Public Sub AddAdhocs(ByVal value As Adhoc)
        ' ReDim with upper bound Count grows the array by one, and Count then reports the new
        ' length. With 2 existing items, the array becomes 3 long and the value goes to index 2.
        ' With none, the value goes to index 0.
        ReDim Preserve _adhocs(Count)
        _adhocs(Count - 1) = value
    End Sub

    ''' <summary>
    ''' Gets and sets the array reference itself, so callers share it with this entity.
    ''' </summary>
    Public Property Adhocs() As Adhoc()
        Get
            Return _adhocs
        End Get
        Set(ByVal value As Adhoc())
            _adhocs = value
        End Set
    End Property

    ''' <summary>
    ''' One named parameter of a pay item. Both Name and Value are always stored in double quotes,
    ''' and the name passes through pay item normalization.
    ''' </summary>
    <Serializable()> Public Class Adhoc
        Public Enum AdhocCol
            Name
            Type
            Locked
            Value
        End Enum
        Private _name As String
        Private _type As Integer
        Private _locked As String
        Private _value As String
        Private _tag As String
        Private _hidden As Boolean = False
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The Unit argument is stored as Hidden. Name and Value go through their setters, so
        ''' quoting and renaming apply.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal Type As Integer, ByVal Locked As String, ByVal Value As String, ByVal Unit As Boolean)
            Me.Name = Name
            Me.Value = Value
            Me.Locked = Locked
            Me.Type = Type
            Me.Hidden = Unit
        End Sub
        'note that this controls the transformation of adhoc parms into name value pairs retained
        ' in the "Adhocs" database
        Public Sub New(ByVal AdhocsString As String)
            Dim adhoc() As String = Split(AdhocsString, ",")
            Me.Name = adhoc(0).Trim
            ' The name is reassigned to a quoted "days" whenever it reads as days in any case.
            If Unquote(Me.Name).ToLower = "days" Then
                Me.Name = Quote("days")
            End If
            If adhoc.Length > 1 Then
                Me.Type = CInt(adhoc(1).Trim)
                If adhoc.Length > 2 Then
                    Me.Locked = adhoc(2).Trim
                    If Me.Locked = "" Then
                        Me.Locked = "0"
                    End If
                    If adhoc.Length > 3 Then
                        Me.Value = adhoc(3).Trim
                    End If
                End If
            End If
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                ' "lift" in any case or quoting is stored as a quoted "thickness". Every other
                ' name is stripped of quotes, trimmed, normalized and requoted.
                If Unquote(value).ToLower = "lift" Then
                    _name = Chr(34) & "thickness" & Chr(34)
                Else
                    _name = FormatIfPayitem(value)
                End If

            End Set
        End Property

        ''' <summary>
        ''' Removes every double quote, trims, normalizes and wraps the result in quotes. If
        ''' normalization throws, the input is returned unchanged, with no added quotes.
        ''' </summary>
        Private Function FormatIfPayitem(ByVal inText As String) As String
            Dim outText As String = inText
            Try
                outText = Chr(34) & NormalizePayItem.Normalize(Trim(Replace(outText, Chr(34), ""))) & Chr(34)
            Catch
                outText = inText
            End Try
            Return outText
        End Function

        Public Property Type() As Integer
            Get
                Return _type
            End Get
            Set(ByVal value As Integer)
                _type = value
            End Set
        End Property

        ''' <summary>
        ''' Text form of Type. The setter goes through String2Type, so names match without regard to
        ''' case and an unrecognized name sets Unknown.
        ''' </summary>
        Public Property sType() As String
            Get
                Return Type2String()
            End Get
            Set(ByVal value As String)
                _type = CInt(String2Type(value))
            End Set
        End Property

        ''' <summary>
        ''' A number outside the AdhocType values reports as "Unknown".
        ''' </summary>
        Private Function Type2String() As String
            Select Case _type
                Case moduleMain.AdhocType.Unknown
                    Return moduleMain.AdhocType.Unknown.ToString
                Case moduleMain.AdhocType.Numeric
                    Return moduleMain.AdhocType.Numeric.ToString
                Case moduleMain.AdhocType.String
                    Return moduleMain.AdhocType.String.ToString
                Case moduleMain.AdhocType.Quantity
                    Return moduleMain.AdhocType.Quantity.ToString
                Case moduleMain.AdhocType.Remarks
                    Return moduleMain.AdhocType.Remarks.ToString
                Case moduleMain.AdhocType.Unit
                    Return moduleMain.AdhocType.Unit.ToString
                Case Else
                    Return moduleMain.AdhocType.Unknown.ToString
            End Select
        End Function

        Public Overrides Function ToString() As String
            Return "Adhoc = " & Me.Name & ", " & Me.sType & ", " + Me.Locked + ", " + Me.Value + ", " + Me.Hidden.ToString
        End Function

        ''' <summary>
        ''' Declared As String, so the matched enum comes back as its number in text form, which the
        ''' sType setter turns back into an integer with CInt.
        ''' </summary>
        Public Shared Function String2Type(ByVal value As String) As String
            Select Case value
                Case moduleMain.AdhocType.Unknown.ToString
                    Return moduleMain.AdhocType.Unknown
                Case moduleMain.AdhocType.Numeric.ToString
                    Return moduleMain.AdhocType.Numeric
                Case moduleMain.AdhocType.String.ToString
                    Return moduleMain.AdhocType.String
                Case moduleMain.AdhocType.Quantity.ToString
                    Return moduleMain.AdhocType.Quantity
                Case moduleMain.AdhocType.Remarks.ToString
                    Return moduleMain.AdhocType.Remarks
                Case moduleMain.AdhocType.Unit.ToString
                    Return moduleMain.AdhocType.Unit
                Case Else
                    Return moduleMain.AdhocType.Unknown
            End Select
        End Function

        ''' <summary>
        ''' Strips quotes and lowercases before classifying. Select Case takes the first matching
        ''' Case, so "days", listed under both Numeric and Quantity, is Numeric. Names not listed
        ''' are checked against the udefs units (Quantity) and parameters (Numeric), and anything
        ''' else, including a thrown exception, yields Unknown.
        ''' </summary>
        Public Shared Function getAHType(ByVal value As String) As Integer
            Dim Param As String = value.Replace(Chr(34), "").ToLower

            Try
                Select Case Param
                    Case "curb_type", "wall_type", "option", "chain name", "profile name"
                        Return moduleMain.AdhocType.String

                    Case "days", "number of days", "number of signs", "thickness", "pounds", _
                    "lowsidefootwidth", "highsidefootwidth", "increment", "w", "a", "p", "r", "l", _
                    "t", "v", "st", "sk", "psi", "skip", "stripe", "weight", "foot_width", "layers", _
                    "rate", "volume"
                        Return moduleMain.AdhocType.Numeric

                    Case "mh", "ed", "da", "mb", "hr", "lu", "lo", "pw", "zz", "ls", "qf", "ea", _
                    "days", "options"
                        Return moduleMain.AdhocType.Quantity

                    Case "remarks"
                        Return moduleMain.AdhocType.Remarks
                    Case Else
                        If udefs.isUnit(Param) Then
                            Return moduleMain.AdhocType.Quantity
                        End If
                        If udefs.Parameters.Contains(Param) Then
                            Return moduleMain.AdhocType.Numeric
                        Else
                            Dim id As String = "Unidentified parameter " & Param & " Unknown unit definition. Adhoc type not found."
                        End If
                End Select
            Catch ex As Exception

            End Try
            Return moduleMain.AdhocType.Unknown
        End Function

        Public Property Locked() As String
            Get
                Return _locked
            End Get
            Set(ByVal value As String)
                _locked = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                ' Removes every double quote, trims and requotes. For example, a"b becomes "ab"
                ' and  12  becomes "12".
                _value = Chr(34) & Trim(Replace(value, Chr(34), "")) & Chr(34)
            End Set
        End Property

        ''' <summary>
        ''' Tag and Hidden are XmlIgnore'd, so after Clone or deserialization Tag is Nothing and
        ''' Hidden is False.
        ''' </summary>
        <XmlIgnore()> Public Property Tag() As String
            Get
                Return _tag
            End Get
            Set(ByVal value As String)
                _tag = value
            End Set
        End Property

        <XmlIgnore()> Public Property Hidden() As Boolean
            Get
                Return _hidden
            End Get
            Set(ByVal value As Boolean)
                _hidden = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Recognized settings parsed from a design string made of commands separated by semicolons.
    ''' </summary>
    <Serializable()> Public Class classDesignParms
        Private _influence As String
        Private _activeBlock As String
        Private _activeAngle As String
        Private _activeScale As String
        Private _placeCommand As String
        Private _blockLibrary As String
        Private _dialog As String
        Private _commands() As String
        Public Sub New()

        End Sub

        Public Sub New(ByVal value As String)
            ' In VB, "" equals vbNullString, so an empty or Nothing design leaves every property,
            ' including Commands, as Nothing.
            If value <> vbNullString Then
                Dim commands() As String = Split(value, ";")
                ' Keeps every raw piece, empty ones included, in its original order.
                _commands = commands
                For Each command As String In commands
                    Try
                        ' The first true test wins, in the order written, so "ac=" is tested
                        ' before "active" and "active" before "as=". When several commands match
                        ' the same test, the last one overwrites the earlier ones.
                        Select Case True
                            Case InStr(command, "influ", CompareMethod.Text) <> 0
                                _influence = command
                            Case InStr(command, "ac=", CompareMethod.Text) <> 0
                                ' Keeps only the trimmed text between the first and second "=".
                                Dim acparms() As String = Split(command, "=")
                                If acparms.Count > 1 Then
                                    _activeBlock = Trim(acparms(1))
                                End If
                            Case InStr(command, "active", CompareMethod.Text) <> 0
                                If InStr(command, "angle", CompareMethod.Text) <> 0 Then
                                    ' Stores a fixed label, not the command text; a command with
                                    ' both "angle" and "plot" sets only the angle.
                                    _activeAngle = "Active Angle"
                                ElseIf InStr(command, "plot", CompareMethod.Text) <> 0 Then
                                    _activeScale = "Active Scale"
                                End If
                            Case InStr(command, "as=", CompareMethod.Text) <> 0
                                Dim asParms() As String = Split(command, "=")
                                If asParms.Count > 1 Then
                                    ' Round-trips through Double, so "as=2.50" is stored as "2.5".
                                    ' Text that CDbl cannot convert throws, and the catch below
                                    ' skips just that command.
                                    _activeScale = CStr(CDbl(asParms(1)))
                                End If
                            Case InStr(command, "place", CompareMethod.Text) <> 0
                                _placeCommand = command
                            Case InStr(command, "rc=", CompareMethod.Text) <> 0
                                Dim temp() As String = Split(command, "=")
                                If temp.Count > 1 Then
                                    ' Stores the whole command, such as "rc=..." itself, not just
                                    ' the text after "=".
                                    _blockLibrary = command
                                End If
                            Case InStr(command, "dialog", CompareMethod.Text) <> 0
                                _dialog = command
                        End Select
                    Catch ex As Exception

                    End Try

                Next

            End If

        End Sub

        ''' <summary>
        ''' Each of these properties stays Nothing when no command matched its test.
        ''' </summary>
        Public ReadOnly Property Influence() As String
            Get
                Return _influence
            End Get
        End Property

        Public ReadOnly Property ActiveBlock() As String
            Get
                Return _activeBlock
            End Get
        End Property

        Public ReadOnly Property ActiveAngle() As String
            Get
                Return _activeAngle
            End Get
        End Property

        Public ReadOnly Property ActiveScale() As String
            Get
                Return _activeScale
            End Get
        End Property

        Public ReadOnly Property PlaceCommand() As String
            Get
                Return _placeCommand
            End Get
        End Property

        Public ReadOnly Property BlockLibrary() As String
            Get
                Return _blockLibrary
            End Get
        End Property

        Public ReadOnly Property Dialog() As String
            Get
                Return _dialog
            End Get
        End Property

        ''' <summary>
        ''' Returns the internal array itself, not a copy.
        ''' </summary>
        Public ReadOnly Property Commands() As String()
            Get
                Return _commands
            End Get
        End Property

    End Class
End Class
