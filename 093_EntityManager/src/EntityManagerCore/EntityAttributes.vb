' Holds the quantity-takeoff attributes of one drawing entity's pay item and moves them between
' AutoCAD extended data, a fixed array of name/value slots, and XML. LoadAttributesFromXData walks
' an entity's result buffer, picks the entries of one pay item and passes each name=value string
' to ImportAttribute, which routes it to a property. Every property setter also rewrites its own
' slot in Attributes, so the array tracks the fields. ComputeMethod, Unit and the adhoc lookups
' derive from one another when fields are blank, and ToString re-reads the saved buffer for
' display. With Option Compare Text, every string = and string Select Case here ignores case.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Math
Imports System.IO
Imports PayitemNormalizeCore
Imports System.Xml.Serialization

Namespace EntityManagerCore
''' <summary>
''' Serializable for binary formatters; Clone instead uses XmlSerializer, which writes only the
''' public read/write members not marked XmlIgnore.
''' </summary>
<Serializable()>
Public Class EntityAttributes
    ''' <summary>
    ''' Tree and list view links to the UI rows showing this entity; all are XmlIgnore, so Clone
    ''' does not carry them.
    ''' </summary>
    Private _nodeOriginal As TreeNode
    Private _nodeAlternate As TreeNode
    Private _TextFilterListViewItem As ListViewItem


    Private _listViewItemAlt As ListViewItem
    Private _listViewItemOriginal As ListViewItem

    Private _payItem As String
    Private _description As String

    Private _computeMethod As String
    Private _layer As String
    ''' <summary>
    ''' Default factor, also written into the QuantityFactor slot by the New(True) constructor.
    ''' </summary>
    Private _quantityFactor As String = "1.00000"
    Private _block As String
    Private _blockScale As String
    Private _blockLibrary As String
    Private _design As String

    ''' <summary>
    ''' Filled by the Design setter; DesignParms re-parses Design on each read and does not return
    ''' this field.
    ''' </summary>
    Private _designParms As classDesignParms
    Private _computeMethodType As ComputeMethodEnum
    Private _categoryPath As String
    Private _alignmentName As String

    Private _attributes(10) As NameValuePair  'remember to increase this when adding new atttributes
    Private _adhocs() As Adhoc

    Private _qTOParms As New SortedList

    ''' <summary>
    ''' Result buffer kept from the last LoadAttributesFromXData call; getProperties reads it, so
    ''' ToString reflects the loaded xdata and not later property edits.
    ''' </summary>
    Private _rb As Object
    ''' <summary>
    ''' Parameterless constructor needed by XmlSerializer; it leaves every Attributes slot Nothing
    ''' until a setter fills it.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Pre-fills each slot from PayItem through AlignmentName with its enum name and an empty
    ''' value, except QuantityFactor, which gets "1.00000". Those enum values are used as indexes,
    ''' so they must lie within the array bounds 0 to 10.
    ''' </summary>
    Public Sub New(Initialize As Boolean)
        Try
            For fld As PayitemCol = PayitemCol.PayItem To PayitemCol.AlignmentName
                If fld = PayitemCol.QuantityFactor Then
                    Attributes(fld) = New NameValuePair(fld.ToString, _quantityFactor)
                Else
                    Attributes(fld) = New NameValuePair(fld.ToString, "")
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' XmlIgnore, so a Clone has this value empty and its slot unfilled.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property CategoryPath As String
        Get
            Return _categoryPath
        End Get
        Set(value As String)
            _categoryPath = value
            Attributes(PayitemCol.CategoryPath) = New NameValuePair(PayitemCol.CategoryPath.ToString, _categoryPath)
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property AlignmentName As String
        Get
            Return _alignmentName
        End Get
        Set(value As String)
            If value = "<None>" Then
                _alignmentName = ""
            Else
                _alignmentName = value
            End If
            Attributes(PayitemCol.AlignmentName) = New NameValuePair(PayitemCol.AlignmentName.ToString, _alignmentName)
        End Set
    End Property
    ''' <summary>
    ''' Deep copy by XML round trip: serialize into memory, rewind, deserialize. Deserializing runs
    ''' the public setters, so the copy's slots are refilled for each written property. XmlIgnore
    ''' members and private-only state such as the saved buffer are not copied, and any failure
    ''' returns Nothing.
    ''' </summary>
    Public Function Clone() As EntityAttributes
        Try
            Using memoryStream As New MemoryStream()
                Dim xmlSerializer As New Xml.Serialization.XmlSerializer(GetType(EntityAttributes))
                xmlSerializer.Serialize(memoryStream, Me)
                memoryStream.Seek(0, SeekOrigin.Begin)
                Return DirectCast(xmlSerializer.Deserialize(memoryStream), EntityAttributes)
            End Using
        Catch ex As Exception

        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Scans xdata in DXF group codes: 1001 application name, 1000 string, 1070 short integer, 1040
    ''' real, 1002 control string. The parameter _payItem hides the field of the same name, so
    ''' inside this method it is the requested pay item, and a blank one adopts the first PayItem
    ''' met. Returns Me so calls can be chained.
    ''' </summary>
    Public Function LoadAttributesFromXData(_resultBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer, Optional _payItem As String = "") As EntityAttributes

        If _resultBuffer IsNot Nothing Then
            ' Kept for getProperties, which rebuilds the display text from this buffer.
            _rb = _resultBuffer
            Dim xd As New StringPairs
            Dim FoundPayItem As Boolean = False
            Dim FoundQTOItem As Boolean = False
            For Each _tv As Autodesk.AutoCAD.DatabaseServices.TypedValue In _resultBuffer
                Select Case _tv.TypeCode
                    Case 1001
                        Select Case _tv.Value
                            Case "ZalroRa"
                            Case "AeccUiQTOEntityPayItemData"
                                ' Reaching this application name ends the scan, so nothing after
                                ' it is read.
                                Exit For
                            Case "AeccUiQTOPayItemFormulaParameters"
                                ' From here on, 1000, 1070 and 1040 values are gathered as raw
                                ' pairs and are no longer parsed as name=value attributes.
                                FoundQTOItem = True
                                xd.Add(New myStringPair(_tv.TypeCode.ToString, _tv.Value.ToString))
                            Case "AeccUiQTOPayItemFormulaExpression"
                            Case "AeccUiQTOPayItemFilePath"
                            Case "AeccUiQTOPayItemCatagoryFilePath"
                            Case "AeccUiQTOFreqUsedpayItemsList"
                            Case "AeccUiQTOPayItemFormulaFilePath"
                            Case "AeccUiQTOPayItemSpecBookVersionFloridaDOT"
                            Case "AeccUiQTOTransportDesignerFileFloridaDOT"
                            Case Else
                        End Select

                    Case 1002
                    Case 1070
                        If FoundQTOItem Then xd.Add(New myStringPair(_tv.TypeCode.ToString, _tv.Value.ToString))
                    Case 1040
                        If FoundQTOItem Then xd.Add(New myStringPair(_tv.TypeCode.ToString, _tv.Value.ToString))
                    Case 1000 'list and value pairs
                        If FoundQTOItem Then
                            xd.Add(New myStringPair(_tv.TypeCode.ToString, _tv.Value.ToString))
                        Else
                            Dim nvpd As String() = Split(_tv.Value, "=", 2)
                            ' Only the first "=" splits: "A=B=C=D" gives value "B=C=D".
                            If FoundPayItem Then
                                If Trim(nvpd(0)) = PayitemCol.PayItem.ToString Then
                                    If Trim(nvpd(1)).ToLower <> _payItem.ToLower Then
                                        FoundPayItem = False
                                        Exit Select
                                    End If
                                End If
                                If nvpd.Count > 1 Then
                                    ImportAttribute(Trim(nvpd(0)).ToLower, Trim(nvpd(1)))
                                End If
                            Else
                                ' Before a match, only a PayItem entry is considered; all other
                                ' pairs are skipped.
                                If Trim(nvpd(0)) = PayitemCol.PayItem.ToString Then
                                    If _payItem = "" Then _payItem = Trim(nvpd(1))
                                    If _payItem <> "" Then
                                        ' Case-insensitive under Option Compare Text, so a
                                        ' requested "a" matches a stored "A".
                                        If _payItem = Trim(nvpd(1)) Then
                                            FoundPayItem = True
                                            ImportAttribute(Trim(nvpd(0)).ToLower, Trim(nvpd(1)))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Case Else
                End Select
            Next

        End If
        Return Me
    End Function

    ''' <summary>
    ''' Fixed array indexed by PayitemCol; each setter replaces its slot with a new NameValuePair
    ''' rather than editing one.
    ''' </summary>
    ReadOnly Property Attributes As NameValuePair()
        Get
            Return _attributes
        End Get
    End Property

    ''' <summary>
    ''' Rewrites nine slots from the current property values. Reading ComputeMethod here may derive
    ''' and cache a compute method from the adhocs. CategoryPath and AlignmentName slots are left as
    ''' they are.
    ''' </summary>
    Public Sub LoadAttributes()
        Try
            Attributes(PayitemCol.PayItem) = New NameValuePair(PayitemCol.PayItem.ToString, PayItem)
            Attributes(PayitemCol.Description) = New NameValuePair(PayitemCol.Description.ToString, Description)
            Attributes(PayitemCol.ComputeMethod) = New NameValuePair(PayitemCol.ComputeMethod.ToString, ComputeMethod)
            Attributes(PayitemCol.Layer) = New NameValuePair(PayitemCol.Layer.ToString, Layer)
            Attributes(PayitemCol.Block) = New NameValuePair(PayitemCol.Block.ToString, Block)
            Attributes(PayitemCol.ComputeMethodType) = New NameValuePair(PayitemCol.ComputeMethodType.ToString, Me.ComputeMethodType)
            Attributes(PayitemCol.QuantityFactor) = New NameValuePair(PayitemCol.QuantityFactor.ToString, Me.QuantityFactor)
            Attributes(PayitemCol.BlockScale) = New NameValuePair(PayitemCol.BlockScale.ToString, Me.BlockScale)
            Attributes(PayitemCol.BlockLibrary) = New NameValuePair(PayitemCol.BlockLibrary.ToString, Me.BlockLibrary)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Names are lower-cased and stripped of spaces before matching, so "Compute Method Type" and
    ''' "computemethodtype" both hit the first case. Unknown names and "unit" are ignored, and any
    ''' exception is only logged.
    ''' </summary>
    Public Sub ImportAttribute(name As String, value As String)
        Try
            Select Case name.ToLower.Replace(" ", "")
                Case "computemethodtype"
                    If Trim(value) = "" Then
                        ComputeMethodType = ComputeMethodEnum.Standard
                    Else
                        ' Int truncates a numeric string, and the ComputeMethodType setter maps
                        ' anything outside 0 to 3 to Standard.
                        ComputeMethodType = Int(value)
                    End If


                Case PayitemCol.PayItem.ToString.ToLower
                    PayItem = value
                Case PayitemCol.Description.ToString.ToLower
                    Description = value
                Case PayitemCol.CategoryPath.ToString.ToLower
                    CategoryPath = value
                Case PayitemCol.AlignmentName.ToString.ToLower
                    AlignmentName = value

                Case PayitemCol.ComputeMethod.ToString.ToLower
                    ComputeMethod = value

                Case PayitemCol.QuantityFactor.ToString.ToLower
                    QuantityFactor = value
                ' "cell" is an alias for Block. A non-blank block also sets BlockLibrary from
                ' GetBlockLibrary.
                Case "cell", PayitemCol.Block.ToString.ToLower
                    Block = value
                    If Block.Trim <> "" Then
                        BlockLibrary = GetBlockLibrary(Block)
                    End If
                ' "cellscale" is an alias for BlockScale; the setter applies the per-block
                ' exception list, which needs Block already set.
                Case "cellscale", PayitemCol.BlockScale.ToString.ToLower
                    BlockScale = value
                Case "design"
                    Design = value
                ' "placement" is an alias for Layer.
                Case PayitemCol.Layer.ToString.ToLower, "placement"
                    Layer = value
                Case "adhoc"
                    ' Each "adhoc" entry appends one Adhoc parsed from the comma-separated value.
                    Me.AddAdhocs(New Adhoc(value))
                Case "unit"

            End Select

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when no pay item is set; otherwise it returns the text built from
    ''' the saved xdata.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim _properties As String = ""

        If PayItem = "" Then Return ""

        _properties &= getProperties()

        Return _properties
    End Function
    ''' <summary>
    ''' Builds display text from the saved result buffer. Each pair's String2 is split at "=" into
    ''' name and value, and when the two pieces come out equal and non-empty the name is replaced by
    ''' String1. The local Description hides the property of that name. On an exception, the text
    ''' built so far is returned.
    ''' </summary>
    Private Function getProperties() As String
        Dim props As String = ""
        Dim xd As New StringPairs
        Dim firstline As Boolean = True
        Dim Description As String = ""
        Try
            If _rb Is Nothing Then Return ""
            xd = XDataToStringPairs(_rb)
            If xd Is Nothing Then Return ""
            For Each sp As myStringPair In xd
                Dim name As String = getValueByIndex(sp.String2, 0, "=")
                Dim value As String = getValueByIndex(sp.String2, 1, "=")
                If name = value And value <> "" Then
                    name = sp.String1
                End If
                Dim wdth As Integer = 0
                ' Val of a name that starts with digits is non-zero, so entries such as group-code
                ' names like "1000" are left out. Val("payitem") is 0, so word names go on to be
                ' formatted.
                Select Case CInt(Val(name))
                    Case 0
                        Select Case name.ToLower
                            Case "payitem"
                                If Trim(value) <> "" Then
                                    If firstline Then
                                        ' Names are padded or cut to exactly 15 characters, then a
                                        ' tab. "PayItem" becomes "PayItem" plus 8 spaces. The pay
                                        ' item and the following description share one line.
                                        props &= name.PadRight(15, " ").Substring(0, 15) & vbTab & value & " "
                                    Else
                                        props &= vbLf & name.PadRight(15, " ").Substring(0, 15) & vbTab & value & " "
                                    End If
                                    ' wdth is declared inside the loop, so it is back to 0 by the
                                    ' time a later description is processed.
                                    wdth = value.Length
                                End If
                            Case "description"
                                If Trim(value) <> "" Then
                                    Description = value.PadRight(40, " ")
                                    ' The first description is written in full and ends first-line
                                    ' mode. A later description longer than 40 characters is cut
                                    ' to its first 21 plus "...".
                                    If firstline Then
                                        Description = value
                                        firstline = False
                                    Else
                                        If Description.Length + wdth > 40 Then
                                            Description = value.Substring(0, 21) & "..."
                                        End If

                                    End If
                                    props &= Description & vbLf
                                End If
                            ' Compute method type entries are not shown.
                            Case "computemethodtype"

                            Case Else
                                If Trim(value) <> "" Then
                                    props &= name.PadRight(15, " ").Substring(0, 15) & vbTab
                                    ' Other values are padded to 40; a value longer than 40 keeps
                                    ' its first 36 characters plus "...".
                                    Description = value.PadRight(40, " ")
                                    If Description.Length > 40 Then
                                        Description = value.Substring(0, 36) & "..."
                                    End If
                                    props &= Description & vbLf
                                End If


                        End Select
                End Select
            Next


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

        End Try
        Return props
    End Function


    <Xml.Serialization.XmlIgnore()>
    Public Property TextFilterListViewItem As ListViewItem
        Get
            Return _TextFilterListViewItem
        End Get
        Set(value As ListViewItem)
            _TextFilterListViewItem = value
        End Set
    End Property


    <Xml.Serialization.XmlIgnore()>
    Public Property ListViewItemOriginal() As ListViewItem
        Get
            Return _listViewItemOriginal
        End Get
        Set(value As ListViewItem)
            _listViewItemOriginal = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property ListViewItemAlternate() As ListViewItem
        Get
            Return _listViewItemAlt
        End Get
        Set(value As ListViewItem)
            _listViewItemAlt = value
        End Set
    End Property


    <Xml.Serialization.XmlIgnore()>
    Public Property NodeOriginal As TreeNode
        Get
            Return _nodeOriginal
        End Get
        Set(value As TreeNode)
            _nodeOriginal = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property NodeAlternate As TreeNode
        Get
            Return _nodeAlternate
        End Get
        Set(value As TreeNode)
            _nodeAlternate = value
        End Set
    End Property


    ''' <summary>
    ''' Serialized as element "Id". Both getter and setter pass the value through NormalizePayItem,
    ''' so the field and its slot always hold the normalized form.
    ''' </summary>
    <Xml.Serialization.XmlElement("Id")>
    Public Property PayItem As String
        Get
            Return NormalizePayItem.Normalize(_payItem)
        End Get
        Set(value As String)
            _payItem = NormalizePayItem.Normalize(value)
            Attributes(PayitemCol.PayItem) = New NameValuePair(PayitemCol.PayItem.ToString, _payItem)

        End Set
    End Property

    Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
            Attributes(PayitemCol.Description) = New NameValuePair(PayitemCol.Description.ToString, value)
        End Set
    End Property


    Property Layer As String
        Get
            Return _layer
        End Get
        Set(value As String)
            _layer = value
            Attributes(PayitemCol.Layer) = New NameValuePair(PayitemCol.Layer.ToString, value)
        End Set
    End Property


    Public Property Block As String
        Get
            Return _block
        End Get
        Set(value As String)
            _block = value
            Attributes(PayitemCol.Block) = New NameValuePair(PayitemCol.Block.ToString, value)
        End Set
    End Property

    Public Property BlockScale As String
        Get
            Return _blockScale
        End Get
        Set(value As String)
            If Not value Is Nothing Then
                If Trim(value) <> "" Then
                    ' Any value containing "active" in any case, such as "Active Scale", becomes
                    ' the EM.Annotative name instead of a number.
                    If InStr(value, "active", CompareMethod.Text) > 0 Then
                        _blockScale = EM.Annotative.ToString
                    Else
                        _blockScale = value
                    End If
                    ' The exception list is keyed by the lower-cased Block, so Block must be set
                    ' before BlockScale for it to apply; with no block the scale is kept as given.
                    If Block IsNot Nothing AndAlso slBlockScaleExceptions.Contains(Block.ToLower) Then
                        _blockScale = slBlockScaleExceptions(Block.ToLower)
                    End If
                Else
                    ' Nothing and blank both store an empty scale and an empty slot value.
                    _blockScale = ""
                End If


            Else
                _blockScale = ""
            End If
            Attributes(PayitemCol.BlockScale) = New NameValuePair(PayitemCol.BlockScale.ToString, _blockScale)
        End Set
    End Property

    Public Property BlockLibrary As String
        Get
            Return _blockLibrary
        End Get
        Set(value As String)
            _blockLibrary = value
            Attributes(PayitemCol.BlockLibrary) = New NameValuePair(PayitemCol.BlockLibrary.ToString, value)
        End Set
    End Property


    ''' <summary>
    ''' Reading has a side effect: a blank compute method is derived from the unit and adhocs, then
    ''' cached in the field and its slot. If derivation yields "", it is tried again on every read.
    ''' </summary>
    Public Property ComputeMethod As String
        Get
            If Trim(_computeMethod) = "" Then
                _computeMethod = getComputeMethodFromAddhocs()
                Attributes(PayitemCol.ComputeMethod) = New NameValuePair(PayitemCol.ComputeMethod.ToString, _computeMethod)
            End If
            Return _computeMethod
        End Get
        Set(value As String)
            _computeMethod = value
            Attributes(PayitemCol.ComputeMethod) = New NameValuePair(PayitemCol.ComputeMethod.ToString, value)
        End Set
    End Property
    ''' <summary>
    ''' Asks udefs for the compute method of the current unit. Failing that, an adhoc named days
    ''' gives unit ED with "ED=1*days". The result is wrapped so a positive unit value wins over the
    ''' formula. Example: "ED=1*days" becomes "ED=IF(ED&gt;0,ED*QF,(1*days)*QF)".
    ''' </summary>
    Private Function getComputeMethodFromAddhocs() As String

        ' Unit falls back to the adhoc units here, because this runs only while _computeMethod is
        ' blank.
        Dim unitName As String = Me.Unit
        Dim cm As String = ""
        If unitName <> "" Then cm = udefs.getComputeMethod(unitName)

        If cm = "" Then
            If Not Adhocs Is Nothing Then
                For Each item As Adhoc In Adhocs
                    Select Case Unquote(item.Name).ToLower
                        Case "days"
                            unitName = "ED"
                            cm = "ED=1*days"
                            Exit For
                    End Select

                Next
            End If
        End If
        If cm <> "" Then
            ' Split(cm, "=")(1) takes the text after the first "=" up to any second "=".
            cm = unitName & "=IF(" & unitName & ">0," & unitName & "*QF,(" & Split(cm, "=")(1) & ")*QF)"
        End If
        Return cm
    End Function

    Public Property QuantityFactor As String
        Get
            Return _quantityFactor
        End Get
        Set(value As String)
            _quantityFactor = value
            Attributes(PayitemCol.QuantityFactor) = New NameValuePair(PayitemCol.QuantityFactor.ToString, value)
        End Set
    End Property
    ''' <summary>
    ''' Derived on each read and not stored; XmlIgnore keeps it out of the XML.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property Unit As String
        Get
            Dim result As String = ""
            If Trim(_computeMethod) <> "" Then
                result = getComputeMethodUnits()
            Else
                result = getAdhocUnits()
            End If
            Return result
        End Get

    End Property
    ''' <summary>
    ''' Takes the text left of the first "=" of the compute method: "LF=..." gives "LF". A blank
    ''' left side falls back to the adhoc units.
    ''' </summary>
    Private Function getComputeMethodUnits() As String
        Dim _unit As String = Trim(Split(_computeMethod, "=")(0))
        If _unit = "" Then
            _unit = getAdhocUnits()
        End If
        Return _unit
    End Function


    ''' <summary>
    ''' Two passes. First, adhocs named after this pay item (the name comparison ignores case): the
    ''' part of the value before ":" is accepted if udefs knows it as a unit, so "LS:1" offers "LS".
    ''' Second, the first adhoc whose name is itself a unit. Otherwise the result is "".
    ''' </summary>
    Private Function getAdhocUnits() As String
        Dim _unit As String = ""
        If _adhocs Is Nothing Then
            Return ""
        End If
        For Each Adhoc As Adhoc In Adhocs
            If Unquote(Adhoc.Name) = PayItem Then
                _unit = Split(Unquote(Adhoc.Value), ":")(0)
                If udefs.isUnit(_unit) Then Return _unit
            End If
        Next
        For Each Adhoc As Adhoc In Adhocs
            _unit = Unquote(Adhoc.Name)
            If udefs.isUnit(_unit) Then Return _unit
        Next

        Return ""
    End Function
    ''' <summary>
    ''' Stored as a ComputeMethodEnum but exposed as Integer. 0 to 3 map to Standard, Criteria,
    ''' Equation and Adhoc, and any other value falls to Standard, so 7 is stored as Standard.
    ''' </summary>
    Public Property ComputeMethodType As Integer
        Get
            Return _computeMethodType
        End Get
        Set(value As Integer)
            Select Case value
                Case 0
                    _computeMethodType = ComputeMethodEnum.Standard
                Case 1
                    _computeMethodType = ComputeMethodEnum.Criteria
                Case 2
                    _computeMethodType = ComputeMethodEnum.Equation
                Case 3
                    _computeMethodType = ComputeMethodEnum.Adhoc
                Case Else
                    _computeMethodType = ComputeMethodEnum.Standard
            End Select
            Attributes(PayitemCol.ComputeMethodType) = New NameValuePair(PayitemCol.ComputeMethodType.ToString, Me.ComputeMethodType)
        End Set
    End Property


    Public Property Design As String
        Get
            Return _design
        End Get
        Set(value As String)
            _design = value
            _designParms = New classDesignParms(value)
        End Set
    End Property

    ''' <summary>
    ''' Each read parses Design again and returns a new object.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property DesignParms As classDesignParms
        Get
            Return New classDesignParms(Design)
        End Get
    End Property

    ''' <summary>
    ''' Zero for a null array, so the first AddAdhocs starts a new one.
    ''' </summary>
    Private Function Count() As Integer
        If _adhocs Is Nothing Then Return 0
        Return _adhocs.Count
    End Function

    ''' <summary>
    ''' Grows the array by one and writes into the new last slot. Example: empty array, Count 0,
    ''' ReDim to upper bound 0 gives one element, Count becomes 1, and the value goes to index 0.
    ''' </summary>
    Public Sub AddAdhocs(value As Adhoc)
        ReDim Preserve _adhocs(Count)
        _adhocs(Count - 1) = value
    End Sub
    ''' <summary>
    ''' The setter replaces the array reference outright; no copy is made.
    ''' </summary>
    Public Property Adhocs As Adhoc()
        Get
            Return _adhocs
        End Get
        Set(value As Adhoc())
            _adhocs = value
        End Set
    End Property

    ''' <summary>The adhoc types that are parameters a user sets: markups (text) and ad hoc values (numbers).</summary>
    Public Class AttributeTypes
        Public Enum types As Integer
            Markup = 1
            Adhoc = 2
        End Enum
    End Class

    ''' <summary>
    ''' One named parameter of a pay item. Name and Value are stored wrapped in double quotes; Type
    ''' holds the numeric code that sType shows by name.
    ''' </summary>
    <Serializable()>
    Public Class Adhoc
        ''' <summary>What an adhoc of a pay item holds, by its stored type code (String 1 ... Unknown 6).</summary>
        Public Enum AttributeType As Integer
            blockname = 1
            length = 2
            unit = 3
            label = 4
            formula = 5
            unknown = 6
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
        ''' Each argument goes through its property setter, so the name is normalized and the value
        ''' re-quoted. The Unit flag sets Hidden.
        ''' </summary>
        Public Sub New(Name As String, Type As Integer, ByVal Locked As String, Value As String, Unit As Boolean)

            Me.Name = Name
            Me.Value = Value
            Me.Locked = Locked
            Me.Type = Type
            Hidden = Unit


        End Sub

        ''' <summary>
        ''' Parses "name,type,locked,value[,more...]". Example: "days",2,,"5" gives Name "days" in
        ''' quotes, Type 2, Locked "0" (blank becomes "0") and Value "5" in quotes. Missing trailing
        ''' parts leave their fields unset.
        ''' </summary>
        Public Sub New(AdhocsString As String)
            Dim parts() As String = Split(AdhocsString, ",")
            Me.Name = parts(0).Trim
            ' Any casing or quoting of days is replaced by Quote("days") before the setter's
            ' normalization runs again.
            If Unquote(Me.Name).ToLower = "days" Then
                Me.Name = Quote("days")
            End If

            If parts.Length > 1 Then
                Me.Type = parts(1).Trim
                If parts.Length > 2 Then
                    Me.Locked = parts(2).Trim
                    If Locked = "" Then Locked = "0"
                    If parts.Length = 4 Then
                        Me.Value = Trim(parts(3))

                    ElseIf parts.Length > 4 Then
                        Dim temp As String = ""

                        For indx = 3 To parts.Length - 1
                            temp &= Trim(parts(indx)).Replace("""", "") & ", "
                        Next
                        If temp.Length > 1 Then
                            temp = temp.Substring(0, temp.Length - 2)
                        End If
                        Me.Value = temp
                    End If

                End If


            End If

        End Sub

        Public Property Name As String
            Get
                Return _name

            End Get
            Set(value As String)
                ' "lift" in any casing is renamed to a quoted "thickness"; every other name goes
                ' through FormatIfPayitem.
                Select Case Unquote(value).ToLower
                    Case "lift"
                        _name = """thickness"""
                    Case Else
                        _name = FormatIfPayitem(value)
                End Select

            End Set
        End Property

        ''' <summary>
        ''' Strips all double quotes, trims, normalizes through NormalizePayItem and rewraps in one
        ''' pair of quotes. If normalizing throws, the raw input is kept as given.
        ''' </summary>
        Private Function FormatIfPayitem(inText As String) As String
            Dim temp As String = inText
            Try
                Return """" & NormalizePayItem.Normalize(Trim(Replace(temp, """", ""))) & """"
            Catch

            End Try
            Return inText

        End Function

        Public Property Type As Integer
            Get
                Return _type
            End Get
            Set(value As Integer)
                _type = value
            End Set
        End Property
        ''' <summary>
        ''' Text form of Type. Setting it maps a name back through String2Type, and the string
        ''' result is converted to the integer field.
        ''' </summary>
        Public Property sType As String
            Get
                Return Type2String()
            End Get
            Set(value As String)
                _type = String2Type(value)
            End Set
        End Property
        ''' <summary>
        ''' Codes 1 to 5 map to String, Numeric, Unit, Remarks and Quantity; 6 and any other code
        ''' give Unknown.
        ''' </summary>
        Private Function Type2String() As String
            Select Case _type
                Case 6
                    Return AdhocType.Unknown.ToString
                Case 2
                    Return AdhocType.Numeric.ToString
                Case 1
                    Return AdhocType.String.ToString
                Case 5
                    Return AdhocType.Quantity.ToString
                Case 4
                    Return AdhocType.Remarks.ToString
                Case 3
                    Return AdhocType.Unit.ToString
                Case Else
                    Return AdhocType.Unknown.ToString
            End Select
        End Function
        ''' <summary>
        ''' Example: name "w", type 2, locked "0", value "3" gives Adhoc = "w", Numeric, 0, "3",
        ''' False.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "Adhoc = " & Name & ", " & sType & ", " & Locked & ", " & Value & ", " & Hidden.ToString
        End Function
        ''' <summary>
        ''' Inverse of Type2String, returned as digits in text. "Numeric" gives "2", and an
        ''' unrecognized name gives "6".
        ''' </summary>
        Public Shared Function String2Type(value As String) As String

            Select Case value
                Case AdhocType.Unknown.ToString
                    Return CStr(CInt(6))
                Case AdhocType.Numeric.ToString
                    Return CInt(2)
                Case AdhocType.String.ToString
                    Return CInt(1)
                Case AdhocType.Quantity.ToString
                    Return CInt(5)
                Case AdhocType.Remarks.ToString
                    Return CInt(4)
                Case AdhocType.Unit.ToString
                    Return CInt(3)
                Case Else
                    Return CInt(6)
            End Select

        End Function
        ''' <summary>
        ''' Classifies a parameter name after removing quotes and lower-casing it. The first
        ''' matching Case wins, so "days", which is in both the numeric and quantity lists, is
        ''' Numeric. Names not listed fall back to udefs: a unit returns 5, a known parameter
        ''' returns 2. Anything else logs a warning and returns Unknown.
        ''' </summary>
        Public Shared Function getAHType(value As String) As Integer
            Dim s As String = value.Replace("""", "").ToLower
            Try
                Select Case Trim(s)
                'contains a string value
                    Case "curb_type", "wall_type", "option", "chain name", "profile name"
                        Return AdhocType.String
                    Case "days", "number of days", "number of signs", "thickness", "pounds", "lowsidefootwidth", "highsidefootwidth", "increment", "w", "a", "p", "r", "l", "t", "v", "st", "sk", "psi", "skip", "stripe", "weight", "foot_width", "layers", "rate", "addqty", "volume"
                        Return AdhocType.Numeric
                    Case "mh", "ed", "da", "mb", "hr", "lu", "lo", "pw", "zz", "ls", "qf", "ea", "days", "options"
                        Return AdhocType.Quantity
                    Case "remarks"
                        Return AdhocType.Remarks
                End Select
                If udefs.isUnit(s) Then Return 5
                If udefs.Parameters.Contains(s) Then Return 2
                Dim msg As String = "Unidentified parameter " & s & " Unknown unit definition. Adhoc type not found."
                Log.Warn("Warning in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & msg)

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

            Catch ex As Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)

            End Try
            Return AdhocType.Unknown
        End Function

        Public Property Locked As String
            Get
                Return _locked
            End Get
            Set(value As String)
                _locked = value
            End Set
        End Property


        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                ' Every quote is removed, the text is trimmed and one pair of quotes is added, so
                ' "  ""12"" " is stored as "12" in quotes. Repeated assignment does not stack
                ' quotes.
                _value = """" & Trim(Replace(value, """", "")) & """"

            End Set
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public Property Tag As String
            Get
                Return _tag
            End Get
            Set(value As String)
                _tag = value
            End Set
        End Property

        ''' <summary>
        ''' Not serialized; set from the constructor's Unit argument.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property Hidden As Boolean
            Get
                Return _hidden
            End Get
            Set(value As Boolean)
                _hidden = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Parsed form of a design string: semicolon-separated commands, each sorted into at most one
    ''' property.
    ''' </summary>
    <Serializable()>
    Public Class classDesignParms
        Private _influence As String
        Private _activeBlock As String
        Private _activeAngle As String
        Private _activeScale As String
        Private _placeCommand As String
        Private _blockLibrary As String
        Private _dialog As String

        Private _commands() As String

        Sub New()


        End Sub

        Sub New(value As String)


            ' A string compared with Nothing is also equal to "", so an empty or null design
            ' leaves every field Nothing.
            If value = Nothing Then Exit Sub

            Dim arr As String() = Split(value, ";")
            _commands = arr
            ' Tests run in a fixed order and the first match wins, ignoring case. For example,
            ' "place active" goes to the active branch, not place. Example: "AC=Sign;AS=2;Place"
            ' gives ActiveBlock "Sign", ActiveScale "2" and PlaceCommand "Place". A failing
            ' command is logged and the loop continues.
            For Each command As String In arr
                Try


                    If InStr(command, "influ", CompareMethod.Text) <> 0 Then
                        _influence = command


                    ElseIf InStr(command, "ac=", CompareMethod.Text) <> 0 Then
                        ' Only the text between the first and any second "=" is kept, trimmed.
                        Dim st As String() = Split(command, "=")
                        If st.Count > 1 Then _activeBlock = Trim(st(1))

                    ElseIf InStr(command, "active", CompareMethod.Text) <> 0 Then
                        ' These branches store fixed labels rather than values from the command.
                        If InStr(command, "angle", CompareMethod.Text) <> 0 Then

                            _activeAngle = "Active Angle"
                        ElseIf InStr(command, "plot", CompareMethod.Text) <> 0 Then


                            _activeScale = "Active Scale"
                        End If
                    ElseIf InStr(command, "as=", CompareMethod.Text) <> 0 Then
                        Dim st As String() = Split(command, "=")
                        ' CDbl requires a number; the double is stored back as text. A non-numeric
                        ' scale throws, and that command is skipped after logging.
                        If st.Count > 1 Then _activeScale = CDbl(st(1))

                    ElseIf InStr(command, "place", CompareMethod.Text) <> 0 Then


                        _placeCommand = command

                    ElseIf InStr(command, "rc=", CompareMethod.Text) <> 0 Then


                        Dim st As String() = Split(command, "=")
                        ' The whole command, including "rc=", is kept as the library.
                        If st.Count > 1 Then _blockLibrary = command

                    ElseIf InStr(command, "dialog", CompareMethod.Text) <> 0 Then
                        _dialog = command

                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception: " & ex.Message)

                Catch ex As Exception
                    Log.Error("Exception: " & ex.Message)

                End Try
            Next
        End Sub
        ReadOnly Property Influence As String
            Get
                Return _influence
            End Get
        End Property
        ReadOnly Property ActiveBlock As String
            Get
                Return _activeBlock
            End Get
        End Property
        ReadOnly Property ActiveAngle As String
            Get
                Return _activeAngle
            End Get
        End Property
        ReadOnly Property ActiveScale As String
            Get
                Return _activeScale
            End Get
        End Property
        ReadOnly Property PlaceCommand As String
            Get
                Return _placeCommand
            End Get
        End Property
        ReadOnly Property BlockLibrary As String
            Get
                Return _blockLibrary
            End Get
        End Property
        ReadOnly Property Dialog As String
            Get
                Return _dialog
            End Get
        End Property

        ReadOnly Property Commands() As String()
            Get
                Return _commands
            End Get
        End Property

    End Class


End Class
End Namespace
