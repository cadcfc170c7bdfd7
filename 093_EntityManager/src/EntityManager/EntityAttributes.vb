' Holds the quantity-takeoff attributes of one pay item on a drawing entity, and keeps a fixed
' array of name/value pairs in step with them: each setter writes both its field and the matching
' PayitemCol slot of Attributes. Values usually arrive from an entity's XData through
' LoadAttributesFromXData. That method picks out the "name=value" strings of one pay item and
' hands each to ImportAttribute, which routes it to a setter or, for "adhoc" lines, appends a
' nested Adhoc. When no compute method is set, one is derived on read from the unit found in the
' adhocs, and classDesignParms splits the Design string into its commands. Option Compare Text
' makes the = and Select Case string tests here case-insensitive.
Option Compare Text

Imports System.Xml
Imports System.Xml.Serialization
Imports PayitemNormalize
Imports Autodesk.AutoCAD.DatabaseServices
Imports moduleAdhocs
Imports moduleUtilities
Imports moduleDatabase
Imports moduleXData
Imports moduleBlocks
Imports moduleMain.EM


Namespace EntityManager
    ''' <summary>
    ''' Clone copies instances through XmlSerializer, so only public read/write members without
    ''' XmlIgnore survive a clone. CategoryPath, AlignmentName, the tree nodes and list items, and
    ''' the private buffer in _rb come back empty, so a clone's ToString returns an empty string.
    ''' </summary>
    <Serializable()>
    Public Class EntityAttributes


        ''' <summary>
        ''' Tree nodes and list items that show this pay item in the forms; this class only stores
        ''' and returns them.
        ''' </summary>
        Private _nodeOriginal As Windows.Forms.TreeNode
        Private _nodeAlternate As Windows.Forms.TreeNode
        Private _TextFilterListViewItem As Windows.Forms.ListViewItem
        Private _listViewItemAlt As Windows.Forms.ListViewItem
        Private _listViewItemOriginal As Windows.Forms.ListViewItem
        Private _payItem As String
        Private _description As String
        Private _computeMethod As String
        Private _layer As String
        ''' <summary>
        ''' Default quantity factor, which New(True) copies into the QuantityFactor slot.
        ''' </summary>
        Private _quantityFactor As String = "1.00000"
        Private _block As String
        Private _blockScale As String
        Private _blockLibrary As String
        Private _design As String
        Private _designParms As classDesignParms
        Private _computeMethodType As moduleDatabase.ComputeMethodEnum
        Private _categoryPath As String
        Private _alignmentName As String
        ''' <summary>
        ''' Upper bound 10 gives eleven slots indexed by PayitemCol values; any PayitemCol used here
        ''' outside 0 to 10 throws. Slots stay Nothing until New(True), LoadAttributes or a setter
        ''' fills them.
        ''' </summary>
        Private _attributes(10) As NameValuePair
        ''' <summary>
        ''' Grown one element at a time by AddAdhocs; Nothing means no adhocs, and Count and
        ''' getAdhocUnits treat it as empty.
        ''' </summary>
        Private _adhocs() As Adhoc
        Private _qTOParms As SortedList = New SortedList
        ''' <summary>
        ''' Keeps the last non-null ResultBuffer given to LoadAttributesFromXData; getProperties
        ''' re-reads it for ToString, so an instance never loaded from XData prints as an empty
        ''' string.
        ''' </summary>
        Private _rb As Object
        '===========================================

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Fills each slot from PayItem through AlignmentName with a pair named after its enum
        ''' member, empty except QuantityFactor, which gets the 1.00000 default. The parameterless
        ''' constructor skips this, so its slots stay Nothing until setters run.
        ''' </summary>
        Public Sub New(ByVal Initialize As Boolean)

            Try
                For P As PayitemCol = PayitemCol.PayItem To PayitemCol.AlignmentName
                    If P = PayitemCol.QuantityFactor Then
                        Attributes(P) = New NameValuePair(P.ToString, _quantityFactor)
                    Else
                        Attributes(P) = New NameValuePair(P.ToString, "")
                    End If

                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try


        End Sub
        ''' <summary>
        ''' XmlIgnore keeps CategoryPath out of the XML, so Clone does not copy it.
        ''' </summary>
        <XmlIgnore()>
        Public Property CategoryPath() As String
            Get
                Return _categoryPath
            End Get
            Set(ByVal value As String)
                _categoryPath = value
                Attributes(PayitemCol.CategoryPath) = New NameValuePair(PayitemCol.CategoryPath.ToString, _categoryPath)
            End Set
        End Property
        <XmlIgnore()>
        Public Property AlignmentName() As String
            Get
                Return _alignmentName
            End Get
            Set(ByVal value As String)
                If value = "<None>" Then
                    _alignmentName = ""
                Else
                    _alignmentName = value
                End If
                Attributes(PayitemCol.AlignmentName) = New NameValuePair(PayitemCol.AlignmentName.ToString, _alignmentName)
            End Set
        End Property
        ''' <summary>
        ''' Deep copy made by serializing to an in-memory XML stream, rewinding and deserializing;
        ''' any failure is swallowed and Nothing is returned, so callers must check for Nothing.
        ''' </summary>
        Public Function Clone() As EntityAttributes
            Try
                Using STREAM As New System.IO.MemoryStream()
                    Dim xserializer As New Xml.Serialization.XmlSerializer(GetType(EntityAttributes))
                    xserializer.Serialize(STREAM, Me)
                    ' Rewinds to the start; without it Deserialize would begin reading at the end
                    ' of what was just written.
                    STREAM.Seek(0, IO.SeekOrigin.Begin)
                    Clone = xserializer.Deserialize(STREAM)
                    Return Clone
                End Using
            Catch
            End Try
            Return Nothing

        End Function

        ''' <summary>
        ''' Reads one pay item's attributes out of an XData buffer into this instance and returns
        ''' Me. Group code 1001 is an application name, 1000 a string, 1040 a real, 1070 a 16-bit
        ''' integer and 1002 a control string. The optional _payItem parameter shadows the field of
        ''' that name, so assignments to it below change only the local selection, never the stored
        ''' pay item.
        ''' </summary>
        Public Function LoadAttributesFromXData(ByVal _resultBuffer As ResultBuffer, Optional ByVal _payItem As String = "") As EntityAttributes
            'This code will not work straight out of the Active or Open database...it's not in memory
            'So we first check if the entity is layed out...ok, let's check to see if you can't get xdata from the Block table as well.
            If _resultBuffer Is Nothing Then
                ' A null buffer returns at once, leaving _rb and all properties as they were.
                Return Me
            End If
            _rb = _resultBuffer
            Dim lst As New StringPairs
            ' add is True while the strings being read belong to the selected pay item;
            ' importsQTO, once set, stays set for the rest of the buffer.
            Dim add As Boolean = False
            Dim importsQTO As Boolean = False

            For Each typedValue As TypedValue In _resultBuffer
                Select Case typedValue.TypeCode
                    Case 1001
                        Select Case (typedValue.Value)
                            Case "ZalroRa"
                            ' Reaching this application name stops the scan at once; nothing after
                            ' it in the buffer is read.
                            Case "AeccUiQTOEntityPayItemData"
                                Return Me

                            Case "AeccUiQTOPayItemFormulaParameters"
                                '----------special case of double save to xdata--capture and do not save----------
                                importsQTO = True
                                lst.Add(New myStringPair(typedValue.TypeCode.ToString, typedValue.Value.ToString))

                            ' These application names, like ZalroRa, change no state: strings
                            ' after them are still handled according to add and importsQTO.
                            Case "AeccUiQTOPayItemFormulaExpression"
                            Case "AeccUiQTOPayItemFilePath"
                            Case "AeccUiQTOPayItemCatagoryFilePath"
                            Case "AeccUiQTOFreqUsedpayItemsList"
                            Case "AeccUiQTOPayItemFormulaFilePath"
                            Case "AeccUiQTOPayItemSpecBookVersionElraLor"
                            Case "AeccUiQTOTransportDesignerFileElraLor"
                        End Select

                    ' After the formula-parameters application name, integers, reals and strings
                    ' are captured as code/value text in the local list rather than imported.
                    Case 1070
                        If importsQTO Then
                            lst.Add(New myStringPair(typedValue.TypeCode.ToString, typedValue.Value.ToString))
                        End If
                    Case 1040
                        If importsQTO Then
                            lst.Add(New myStringPair(typedValue.TypeCode.ToString, typedValue.Value.ToString))
                        End If
                    Case 1000
                        If importsQTO Then
                            lst.Add(New myStringPair(typedValue.TypeCode.ToString, typedValue.Value.ToString))
                        Else
                            '---------------add attribute pair-----------------------
                            Dim line_values() As String = Strings.Split(typedValue.Value, "=", 2)
                            ' Only the first "=" splits: "ComputeMethod=LF=1*QF=2" gives the value
                            ' "LF=1*QF=2".
                            If add Then
                                '----- must check for overflow into another payitem----------------
                                If Trim(line_values(0)) = PayitemCol.PayItem.ToString Then
                                    ' A lower-case comparison: a different pay item stops
                                    ' importing, while a repeated header for the selected one is
                                    ' imported again. Example: selecting A over "PayItem=A",
                                    ' "Description=X", "PayItem=B", "Description=Y" imports X and
                                    ' ignores Y.
                                    If Trim(line_values(1)).ToLower <> _payItem.ToLower Then
                                        '---------this line is not of interest then-----------------
                                        add = False
                                    ElseIf line_values.Count > 1 Then
                                        Me.ImportAttribute(Trim(line_values(0)).ToLower, Trim(line_values(1)))
                                    End If
                                ElseIf line_values.Count > 1 Then
                                    ' Any other name while adding is imported only when it carried
                                    ' an "=", so a bare word is skipped.
                                    Me.ImportAttribute(Trim(line_values(0)).ToLower, Trim(line_values(1)))
                                End If
                            Else
                                ' Before the first match only PayItem lines matter; every other
                                ' string is skipped.
                                If Trim(line_values(0)) = PayitemCol.PayItem.ToString Then
                                    ' With no pay item requested, the first PayItem line in the
                                    ' buffer selects it.
                                    If _payItem = "" Then
                                        _payItem = Trim(line_values(1))
                                    End If
                                    If _payItem <> "" Then
                                        ' Text comparison, so case differences still match; the
                                        ' match turns importing on and records the pay item itself
                                        ' through ImportAttribute.
                                        If _payItem = Trim(line_values(1)) Then
                                            add = True
                                            Me.ImportAttribute(Trim(line_values(0)).ToLower, Trim(line_values(1)))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ' Control strings are ignored.
                    Case 1002

                End Select

            Next

            Return Me


        End Function

        ''' <summary>
        ''' Returns the array itself, not a copy, so callers writing into it change this instance's
        ''' slots.
        ''' </summary>
        Public ReadOnly Property Attributes() As NameValuePair()
            Get
                Return _attributes
            End Get
        End Property

        ''' <summary>
        ''' Rewrites the slots of the scalar properties from their current values. Reading
        ''' ComputeMethod here can derive and cache a compute method from the adhocs. The
        ''' CategoryPath and AlignmentName slots are not touched; only their own setters maintain
        ''' them.
        ''' </summary>
        Public Sub LoadAttributes()
            Try
                Attributes(PayitemCol.PayItem) = New NameValuePair(PayitemCol.PayItem.ToString, PayItem)
                Attributes(PayitemCol.Description) = New NameValuePair(PayitemCol.Description.ToString, Description)
                Attributes(PayitemCol.ComputeMethod) = New NameValuePair(PayitemCol.ComputeMethod.ToString, ComputeMethod)
                Attributes(PayitemCol.Layer) = New NameValuePair(PayitemCol.Layer.ToString, Layer)
                Attributes(PayitemCol.Block) = New NameValuePair(PayitemCol.Block.ToString, Block)
                Attributes(PayitemCol.ComputeMethodType) = New NameValuePair(PayitemCol.ComputeMethodType.ToString, Me.ComputeMethodType)
                Attributes(PayitemCol.QuantityFactor) = New NameValuePair(PayitemCol.QuantityFactor.ToString, QuantityFactor)
                Attributes(PayitemCol.BlockScale) = New NameValuePair(PayitemCol.BlockScale.ToString, BlockScale)
                Attributes(PayitemCol.BlockLibrary) = New NameValuePair(PayitemCol.BlockLibrary.ToString, BlockLibrary)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Routes one name/value pair to its property. The name is lower-cased and stripped of
        ''' spaces first, so "Compute Method" and "computemethod" both match. "cell", "cellscale"
        ''' and "placement" are aliases for Block, BlockScale and Layer. "unit" and unknown names
        ''' are dropped, and any exception, for example from a non-numeric type or a malformed
        ''' adhoc, is logged and swallowed.
        ''' </summary>
        Public Sub ImportAttribute(ByVal name As String, ByVal value As String)
            Try
                Select Case name.ToLower.Replace(" ", "")
                    Case "computemethodtype"
                        ' A blank type means Standard; otherwise Int converts the text and the
                        ' setter maps anything outside 0 to 3 to Standard, so "7" gives Standard.
                        If Trim(value) = "" Then

                            Me.ComputeMethodType = ComputeMethodEnum.Standard
                        Else
                            Me.ComputeMethodType = Int(value)
                        End If
                    Case PayitemCol.PayItem.ToString.ToLower
                        Me.PayItem = value
                    Case PayitemCol.Description.ToString.ToLower
                        Me.Description = value
                    Case PayitemCol.CategoryPath.ToString.ToLower
                        Me.CategoryPath = value
                    Case PayitemCol.AlignmentName.ToString.ToLower
                        Me.AlignmentName = value
                    Case PayitemCol.ComputeMethod.ToString.ToLower
                        Me.ComputeMethod = value
                    Case PayitemCol.QuantityFactor.ToString.ToLower
                        Me.QuantityFactor = value
                    Case "cell", PayitemCol.Block.ToString.ToLower
                        Me.Block = value
                        ' A non-blank block name also looks up and stores its library; a blank one
                        ' leaves BlockLibrary as it was.
                        If Me.Block.Trim <> "" Then
                            Me.BlockLibrary = GetBlockLibrary(Me.Block)
                        End If
                    Case "cellscale", PayitemCol.BlockScale.ToString.ToLower
                        Me.BlockScale = value
                    Case "design"
                        Me.Design = value
                    Case PayitemCol.Layer.ToString.ToLower, "placement"
                        Me.Layer = value
                    Case "adhoc"
                        ' Each adhoc line appends one more Adhoc; repeats are not merged.
                        AddAdhocs(New Adhoc(value))
                    Case "unit"

                End Select
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Empty when there is no pay item; otherwise the text is built from the stored XData
        ''' buffer, not from the current property values.
        ''' </summary>
        Public Overrides Function ToString() As String

            Dim ret As String = ""
            If Me.PayItem = "" Then
                Return ""
            End If
            ret &= getProperties()
            Return ret

        End Function

        ''' <summary>
        ''' Formats the buffer kept in _rb as text. Each string pair is split into a name and value
        ''' at "=". Names are padded or cut to 15 characters and followed by a tab, and long values
        ''' are shortened with "...". A PayItem row is continued by the description that follows it.
        ''' Exceptions are logged and whatever was built so far is returned.
        ''' </summary>
        Private Function getProperties() As String

            Dim s_out As String = ""
            Dim sp As New StringPairs
            Dim firstLine As Boolean = True
            Dim temp As String = ""
            Try
                If _rb Is Nothing Then
                    Return ""
                End If
                sp = moduleXData.XDataToStringPairs(_rb)
                If sp Is Nothing Then
                    Return ""
                End If

                For Each pair As myStringPair In sp
                    Dim s1 As String = moduleUtilities.getValueByIndex(pair.String2, 0, "=")
                    Dim s2 As String = moduleUtilities.getValueByIndex(pair.String2, 1, "=")
                    ' When name and value come back equal and non-empty, the pair's first string
                    ' is used as the name instead.
                    If s1 = s2 And s2 <> "" Then
                        s1 = pair.String1
                    End If
                    ' Declared with an initializer inside the loop, so it resets to 0 on every
                    ' pair; the description test below therefore always sees 0.
                    Dim spaces As Integer = 0
                    ' Val reads only a leading number, so text names give 0 and are printed, while
                    ' numeric names such as "1000" go to Case Else and are skipped.
                    Select Case CInt(Val(s1))

                        Case 0
                            If s1.ToLower.CompareTo("payitem") = 0 Then
                                If Trim(s2) <> "" Then
                                    ' Rows after the first start with a line feed; the value ends
                                    ' with a space and no line break, so the next description
                                    ' continues the same row.
                                    If firstLine Then
                                        s_out &= s1.PadRight(15, " "c).Substring(0, 15) & vbTab & s2 & " "
                                    Else
                                        s_out &= vbLf & s1.PadRight(15, " "c).Substring(0, 15) & vbTab & s2 & " "
                                    End If
                                    spaces = s2.Length
                                End If
                            ElseIf s1.ToLower.CompareTo("description") = 0 Then
                                If Trim(s2) <> "" Then
                                    temp = s2.PadRight(40, " "c)
                                    ' The first description is written unpadded and untruncated
                                    ' and clears firstLine; later ones are padded to 40
                                    ' characters.
                                    If firstLine Then
                                        temp = s2
                                        firstLine = False
                                    Else
                                        ' With spaces at 0, this is true only for descriptions
                                        ' over 40 characters, which are cut to 21 characters plus
                                        ' "..."; a 50-character description prints as 24
                                        ' characters.
                                        If temp.Length + spaces > 40 Then
                                            temp = s2.Substring(0, 21) & "..."
                                        End If
                                    End If
                                    s_out &= temp & vbLf
                                End If
                            ElseIf s1.ToLower.CompareTo("computemethodtype") = 0 Then
                            Else
                                ' Every other name except ComputeMethodType prints as its own row;
                                ' a value over 40 characters is cut to 36 plus "...", 39
                                ' characters in all.
                                If Trim(s2) <> "" Then
                                    s_out &= s1.PadRight(15, " "c).Substring(0, 15) & vbTab
                                    temp = s2.PadRight(40, " "c)
                                    If temp.Length > 40 Then
                                        temp = s2.Substring(0, 36) & "..."
                                    End If
                                    s_out &= temp & vbLf
                                End If
                            End If
                        Case Else

                    End Select
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
            Return s_out


        End Function

        ''' <summary>
        ''' These UI properties are XmlIgnore, so Clone returns an instance with no tree nodes or
        ''' list items.
        ''' </summary>
        <XmlIgnore()>
        Public Property TextFilterListViewItem As Windows.Forms.ListViewItem
            Get
                Return _TextFilterListViewItem
            End Get
            Set(ByVal value As Windows.Forms.ListViewItem)
                _TextFilterListViewItem = value
            End Set
        End Property
        <XmlIgnore()>
        Public Property ListViewItemOriginal As Windows.Forms.ListViewItem
            Get
                Return _listViewItemOriginal
            End Get
            Set(ByVal value As Windows.Forms.ListViewItem)
                _listViewItemOriginal = value
            End Set
        End Property
        <XmlIgnore()>
        Public Property ListViewItemAlternate As Windows.Forms.ListViewItem
            Get
                Return _listViewItemAlt
            End Get
            Set(ByVal value As Windows.Forms.ListViewItem)
                _listViewItemAlt = value
            End Set
        End Property
        <XmlIgnore()>
        Public Property NodeOriginal As Windows.Forms.TreeNode
            Get
                Return _nodeOriginal
            End Get
            Set(value As Windows.Forms.TreeNode)
                _nodeOriginal = value
            End Set
        End Property
        <XmlIgnore()>
        Public Property NodeAlternate As Windows.Forms.TreeNode
            Get
                Return _nodeAlternate
            End Get
            Set(value As Windows.Forms.TreeNode)
                _nodeAlternate = value
            End Set
        End Property
        ''' <summary>
        ''' Both directions pass through NormalizePayItem.Normalize, so the field, the slot and the
        ''' value read back share one normalized form; the XML element is named Id.
        ''' </summary>
        <XmlElementAttribute("Id")>
        Public Property PayItem() As String
            Get
                Return NormalizePayItem.Normalize(_payItem)
            End Get
            Set(value As String)
                _payItem = NormalizePayItem.Normalize(value)

                Attributes(PayitemCol.PayItem) = New NameValuePair(PayitemCol.PayItem.ToString, _payItem)
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _description
            End Get
            Set(value As String)
                _description = value
                Attributes(PayitemCol.Description) = New NameValuePair(PayitemCol.Description.ToString, value)
            End Set
        End Property
        Public Property Layer() As String
            Get
                Return _layer
            End Get
            Set(value As String)
                _layer = value
                Attributes(PayitemCol.Layer) = New NameValuePair(PayitemCol.Layer.ToString, value)
            End Set
        End Property
        Public Property Block() As String
            Get
                Return _block
            End Get
            Set(value As String)
                _block = value
                Attributes(PayitemCol.Block) = New NameValuePair(PayitemCol.Block.ToString, value)
            End Set
        End Property
        Public Property BlockScale() As String
            Get
                Return _blockScale
            End Get
            Set(value As String)
                ' Nothing or blank text clears the scale. Any value containing "active" in any
                ' case, such as "Active Scale", is replaced by the Annotative name from EM.
                If value IsNot Nothing AndAlso Trim(value) <> "" Then
                    If InStr(value, "active", vbTextCompare) > 0 Then
                        _blockScale = EM.Annotative.ToString
                    Else
                        _blockScale = value
                    End If
                    ' The exception table, keyed by the lower-case block name, overrides any scale
                    ' passed in. Block must be set before BlockScale for the table to apply; with
                    ' no block name the scale is kept as given.
                    If Me.Block IsNot Nothing AndAlso slBlockScaleExceptions.Contains(Me.Block.ToLower) Then
                        _blockScale = slBlockScaleExceptions(Me.Block.ToLower)
                    End If

                Else
                    _blockScale = ""
                End If

                Attributes(PayitemCol.BlockScale) = New NameValuePair(PayitemCol.BlockScale.ToString, _blockScale)
            End Set
        End Property
        Public Property BlockLibrary() As String
            Get
                Return _blockLibrary
            End Get
            Set(value As String)
                _blockLibrary = value
                Attributes(PayitemCol.BlockLibrary) = New NameValuePair(PayitemCol.BlockLibrary.ToString, value)
            End Set
        End Property
        Public Property ComputeMethod() As String
            Get
                ' Trim of Nothing is empty, so an unset method is derived from the adhocs and
                ' cached in the field and slot. When that derivation yields nothing, the method
                ' stays blank and is derived again on the next read.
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
        ''' Builds a conditional formula from the unit. udefs supplies a method for a known unit;
        ''' failing that, an adhoc named days gives unit ED with "ED=1*days". The text after the
        ''' first "=" is wrapped so the unit's own quantity is used when positive: for days the
        ''' result is "ED=IF(ED&gt;0,ED*QF,(1*days)*QF)". Returns "" when neither source gives a
        ''' method.
        ''' </summary>
        Private Function getComputeMethodFromAddhocs() As String
            Dim units As String
            Dim ret As String = ""
            ' Only reached while _computeMethod is blank, so Unit takes its value from the adhocs
            ' here.
            units = Me.Unit
            If units <> "" Then
                ret = udefs.getComputeMethod(units)
            End If
            If ret = "" Then
                If Not Adhocs Is Nothing Then
                    For Each ah As Adhoc In Adhocs
                        If Unquote(ah.Name).ToLower = "days" Then
                            units = "ED"
                            ret = "ED=1*days"
                            Exit For
                        End If
                    Next
                End If

            End If
            If ret <> "" Then
                ret = units & "=IF(" & units & ">0," & units & "*QF,(" & Split(ret, "=")(1) & ")*QF)"
            End If
            Return ret
        End Function
        Public Property QuantityFactor() As String
            Get
                Return _quantityFactor
            End Get
            Set(value As String)
                _quantityFactor = value
                Attributes(PayitemCol.QuantityFactor) = New NameValuePair(PayitemCol.QuantityFactor.ToString, value)

            End Set
        End Property

        ' this is the logical formula based unit
        <XML.Serialization.XmlIgnore>
        Public ReadOnly Property Unit() As String
            Get

                Dim u As String = ""

                ' Takes the unit from the compute method when one is set, else from the adhocs;
                ' e.g. "LF=1*QF" gives LF.
                If Trim(_computeMethod) <> "" Then
                    u = getComputeMethodUnits()

                Else
                    u = getAdhocUnits()
                End If

                Return u
            End Get

        End Property

        ''' <summary>
        ''' Returns the trimmed text before the first "="; a method starting with "=" falls back to
        ''' the adhoc units.
        ''' </summary>
        Private Function getComputeMethodUnits() As String
            Dim units As String
            units = Trim(Split(_computeMethod, "=")(0))
            If units = "" Then
                Return getAdhocUnits()
            Else
                Return units
            End If

        End Function
        ''' <summary>
        ''' Two passes. The first looks for an adhoc named after this pay item whose value, up to
        ''' the first ":", is a known unit; a value "LF:2" gives LF. The second returns the first
        ''' adhoc whose own name is a unit. Names are compared after Unquote. Returns "" when
        ''' neither pass finds one or there are no adhocs.
        ''' </summary>
        Private Function getAdhocUnits() As String
            Dim un As String = ""

            If _adhocs IsNot Nothing Then
                For Each ah In Adhocs
                    If Unquote(ah.Name) = PayItem Then

                        un = Strings.Split(Unquote(ah.Value), ":")(0)
                        If udefs.isUnit(un) Then
                            Return un
                        End If
                    End If
                Next
                For Each ah In Adhocs
                    un = Unquote(ah.Name)
                    If udefs.isUnit(un) Then
                        Return un
                    End If
                Next
            End If

            Return ""


        End Function
        ''' <summary>
        ''' Accepts 0 to 3 as Standard, Criteria, Equation and Adhoc; any other number is stored as
        ''' Standard, and the slot receives the stored value.
        ''' </summary>
        Public Property ComputeMethodType() As Integer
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
                        _computeMethodType = moduleDatabase.ComputeMethodEnum.Standard
                End Select

                Attributes(PayitemCol.ComputeMethodType) = New NameValuePair(PayitemCol.ComputeMethodType.ToString, Me.ComputeMethodType)
            End Set
        End Property
        ''' <summary>
        ''' Setting Design also parses it into _designParms.
        ''' </summary>
        Public Property Design() As String
            Get
                Return _design
            End Get
            Set(value As String)
                _design = value
                _designParms = New classDesignParms(value)

            End Set
        End Property
        ''' <summary>
        ''' Each read parses the current Design into a new classDesignParms.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property DesignParms() As classDesignParms

            Get
                Return New classDesignParms(Me.Design)
            End Get
        End Property
        ''' <summary>
        ''' Number of adhocs, 0 when the array is Nothing.
        ''' </summary>
        Private Function Count() As Integer
            If _adhocs Is Nothing Then
                Count = 0

            Else
                Count = _adhocs.Count
            End If

        End Function
        ''' <summary>
        ''' ReDim Preserve to upper bound Count() grows the array by one. Count() read again
        ''' afterwards is the new length, so the value lands in the last slot: with 2 adhocs, the
        ''' array becomes 3 long and index 2 is set.
        ''' </summary>
        Public Sub AddAdhocs(ByVal value As Adhoc)
            ReDim Preserve _adhocs(Count())
            _adhocs(Count() - 1) = value
        End Sub
        Public Property Adhocs As Adhoc()
            Get
                Return _adhocs
            End Get
            Set(value As Adhoc())
                _adhocs = value
            End Set
        End Property

        ''' <summary>
        ''' One named parameter of a pay item, holding a numeric type code, a locked flag kept as
        ''' text, a quoted value, and Tag and Hidden for the forms. The two value-taking
        ''' constructors go through the Name and Value setters, which normalize what they store.
        ''' </summary>
        <Serializable()>
        Public Class Adhoc

            Private _name As String
            Private _type As Integer
            Private _locked As String
            Private _value As String
            Private _tag As String
            Private _hidden As Boolean = False
            Public Sub New()

            End Sub
            Public Sub New(ByVal Name As String, ByVal Type As Integer, ByVal Locked As String, ByVal Value As String, ByVal Unit As Boolean)
                Me.Name = Name
                Me.Value = Value
                Me.Locked = Locked
                Me.Type = Type
                Hidden = Unit
            End Sub
            ''' <summary>
            ''' Parses "name,type,locked,value"; fields missing from the end stay unset, and a blank
            ''' locked flag becomes "0". Type is converted from text, so a non-numeric type throws
            ''' to the caller.
            ''' </summary>
            Public Sub New(ByVal AdhocsString As String)
                Dim values() As String = Split(AdhocsString, ",")
                Name = values(0).Trim
                ' "days" in any case or quoting is stored as the quoted lower-case name.
                If Unquote(Name).ToLower = "days" Then
                    Name = Quote("days")
                End If
                If values.Length > 1 Then
                    Type = values(1).Trim
                    If values.Length > 2 Then
                        Locked = values(2).Trim
                        If Locked = "" Then
                            Locked = "0"
                        End If
                        If values.Length = 4 Then
                            Value = Trim(values(3))
                        ElseIf values.Length > 4 Then
                            '----------handle (rare) case of a comma as part of value string-----
                            Dim strTemp As String = ""
                            ' More than four pieces means the value itself held commas. Pieces
                            ' from the fourth on are rejoined with ", " after stripping quotes, so
                            ' w,2,0,"a,b" splits into five pieces and gives the value a, b.
                            For i As Integer = 3 To values.Length - 1
                                strTemp &= Trim(values(i)).Replace("""", "") & ", "
                            Next
                            ' Drops the trailing ", " added after the last piece.
                            If strTemp.Length > 1 Then
                                strTemp = strTemp.Substring(0, strTemp.Length - 2)
                            End If
                            Value = strTemp
                        End If
                    End If
                End If
            End Sub
            Public Property Name() As String
                Get
                    Return _name
                End Get
                Set(value As String)
                    ' "lift" in any case becomes the quoted name thickness; any other name is
                    ' stored quoted and normalized.
                    If Unquote(value).ToLower = "lift" Then
                        _name = """thickness"""
                    Else
                        _name = FormatIfPayitem(value)
                    End If

                End Set
            End Property
            ''' <summary>
            ''' Strips every double quote, trims, normalizes with NormalizePayItem.Normalize and
            ''' wraps the result in quotes; if normalizing throws, the input is returned unchanged.
            ''' </summary>
            Private Function FormatIfPayitem(ByVal inText As String) As String
                '--------------This function quotes the value and normalizes it-------------------------
                Dim temp As String = inText
                Try
                    Return """" & NormalizePayItem.Normalize(Trim(Replace(temp, """", ""))) & """"
                Catch
                End Try
                Return inText
            End Function
            Public Property Type() As Integer
                Get
                    Return _type
                End Get
                Set(value As Integer)
                    _type = value

                End Set
            End Property
            ''' <summary>
            ''' Text view of Type through Type2String and String2Type.
            ''' </summary>
            Public Property sType() As String
                Get
                    Return Type2String()
                End Get
                Set(ByVal value As String)
                    _type = String2Type(value)
                End Set
            End Property
            ''' <summary>
            ''' Codes: 1 String, 2 Numeric, 3 Unit, 4 Remarks, 5 Quantity, 6 Unknown; any other code
            ''' also reads as Unknown.
            ''' </summary>
            Private Function Type2String() As String

                Select Case _type
                    Case 6
                        Return moduleMain.AdhocType.Unknown.ToString
                    Case 2
                        Return moduleMain.AdhocType.Numeric.ToString
                    Case 1
                        Return moduleMain.AdhocType.String.ToString
                    Case 5
                        Return moduleMain.AdhocType.Quantity.ToString
                    Case 4
                        Return moduleMain.AdhocType.Remarks.ToString
                    Case 3
                        Return moduleMain.AdhocType.Unit.ToString
                    Case Else
                        Return moduleMain.AdhocType.Unknown.ToString
                End Select
            End Function
            ''' <summary>
            ''' Prints name, type name, locked flag, value and hidden flag separated by commas.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return "Adhoc = " & Name & ", " & sType & ", " & Locked & ", " & Value & ", " & Hidden.ToString

            End Function
            ''' <summary>
            ''' Reverse of Type2String: names compare case-insensitively, and an unknown name gives
            ''' 6. The integer results are returned as text, which the sType setter converts back to
            ''' a number.
            ''' </summary>
            Public Shared Function String2Type(ByVal value As String) As String

                Select Case value
                    Case AdhocType.Unknown.ToString
                        Return 6
                    Case AdhocType.Numeric.ToString
                        Return 2
                    Case AdhocType.String.ToString
                        Return 1
                    Case AdhocType.Quantity.ToString
                        Return 5
                    Case AdhocType.Remarks.ToString
                        Return 4
                    Case AdhocType.Unit.ToString
                        Return 3
                    Case Else
                        Return 6
                End Select


            End Function
            ''' <summary>
            ''' Classifies a parameter name, with quotes removed and lower-cased, into a type code:
            ''' 1 for text options, 2 for numeric parameters, 5 for quantity units and 4 for
            ''' remarks. Select Case takes the first matching branch, so "days", listed twice, gives
            ''' 2. Unlisted names get 5 when udefs knows them as a unit and 2 when they are in
            ''' udefs.Parameters; otherwise a warning is logged and 6 is returned.
            ''' </summary>
            Public Shared Function getAHType(ByVal value As String) As Integer
                Dim temp As String = value.Replace("""", "").ToLower
                Try
                    Select Case Trim(temp)
                        Case "curb_type", "wall_type", "option", "chain name", "profile name"
                            Return 1
                        Case "days", "number of days", "number of signs", "thickness", "pounds", "lowsidefootwidth", "highsidefootwidth",
                            "increment", "w", "a", "p", "r", "l", "t", "v", "st", "sk", "psi", "skip", "stripe", "weight", "foot_width", "layers", "rate", "addqty", "volume"

                            Return 2

                        'adhoc	"mh" 5	 	"3"
                        'adhoc	"lu" 5	 	"mh/ea"
                        'adhoc	"ea" 5	 	"10\ea"
                        'adhoc	"mb" 5	 	"100\mb"
                        'adhoc	"ed" 5	 	"1\ed"
                        'adhoc	"lo" 5	 	"mh/ea"
                        'adhoc	"zz" 5	 	"0\da"
                        Case "mh", "ed", "da", "mb", "hr", "lu", "lo", "pw", "zz", "ls", "qf", "ea", "days", "options"
                            Return 5

                        Case "remarks"
                            Return 4
                        Case Else
                            If udefs.isUnit(temp) Then
                                Return 5
                            End If
                            If udefs.Parameters.Contains(temp) Then
                                Return 2
                            End If

                            Dim msg As String = "Unidentified parameter " & temp & " Unknown unit definition. Adhoc type not found."
                            Log.Warn("Warning in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & msg)

                    End Select

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try
                Return 6
            End Function
            Public Property Locked() As String
                Get
                    Return _locked
                End Get
                Set(value As String)
                    _locked = value
                End Set
            End Property
            ''' <summary>
            ''' The setter trims the value, strips every double quote and wraps it in one pair, so a
            ''' value of  "x"  with spaces around it is stored as "x".
            ''' </summary>
            Public Property Value() As String
                Get
                    Return _value
                End Get
                Set(value As String)
                    _value = """" & Trim(Replace(value, """", "")) & """"
                End Set
            End Property
            '============================ these items are used to the MasterDB in EM=========================
            <XML.Serialization.XmlIgnore>
            Public Property Tag() As String
                Get
                    Return _tag
                End Get
                Set(value As String)
                    _tag = value
                End Set
            End Property
            ''' <summary>
            ''' Set from the constructor's Unit argument; XmlIgnore, like Tag, so Clone does not
            ''' carry it over.
            ''' </summary>
            <XML.Serialization.XmlIgnore>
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
        ''' Splits a Design string into its ";"-separated commands and picks out a few of them by
        ''' substring; the properties are read-only views of that parse.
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
            Public Sub New()

            End Sub
            Public Sub New(ByVal value As String)
                ' Under VB rules this is true for both Nothing and the empty string, so either
                ' leaves every field Nothing, including Commands.
                If value = Nothing Then
                    Exit Sub
                End If

                Dim ary() As String = Strings.Split(value, ";")
                _commands = ary
                ' Each command is tested in order, and only the first matching test applies, so a
                ' command containing both "influ" and "place" is kept only as Influence. Each
                ' command has its own Try, so one bad command is logged and the rest are still
                ' read.
                For Each cmd As String In ary
                    Try
                        ' InStr returns the match position, and any non-zero position counts as
                        ' True.
                        If InStr(cmd, "influ", vbTextCompare) Then
                            _influence = cmd ' influ added to distinguish use of word influence in other commands
                        ElseIf InStr(cmd, "ac=", vbTextCompare) Then
                            Dim line_values() As String = Strings.Split(cmd, "=")
                            If line_values.Count > 1 Then
                                _activeBlock = Trim(line_values(1))
                            End If
                        ElseIf InStr(cmd, "active", vbTextCompare) Then
                            ' A command with "active" records a fixed label rather than a number:
                            ' "angle" gives Active Angle, otherwise "plot" gives Active Scale, and
                            ' anything else sets nothing.
                            If InStr(cmd, "angle", vbTextCompare) Then
                                _activeAngle = "Active Angle"
                            ElseIf InStr(cmd, "plot", vbTextCompare) Then
                                _activeScale = "Active Scale"
                            End If
                        ElseIf InStr(cmd, "as=", vbTextCompare) Then
                            ' "as=2" stores the number converted by CDbl and back to text as
                            ' ActiveScale; a non-numeric value throws and is logged.
                            Dim line_values() As String = Strings.Split(cmd, "=")
                            If line_values.Count > 1 Then
                                _activeScale = CDbl(line_values(1))
                            End If
                        ElseIf InStr(cmd, "place", vbTextCompare) Then
                            _placeCommand = cmd 'Place is to Distinguish beween placeangle and placename
                        ElseIf InStr(cmd, "rc=", vbTextCompare) Then  'this is there for expansion
                            Dim line_values() As String = Strings.Split(cmd, "=")
                            If line_values.Count > 1 Then
                                _blockLibrary = cmd
                            End If
                        ElseIf InStr(cmd, "dialog", vbTextCompare) Then
                            _dialog = cmd
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Log.Error("Exception: " & ex.Message)
                    Catch ex As Exception
                        Log.Error("Exception: " & ex.Message)
                    End Try
                Next
            End Sub
            Public ReadOnly Property Influence As String
                Get
                    Return _influence
                End Get
            End Property

            Public ReadOnly Property ActiveBlock As String
                Get
                    Return _activeBlock
                End Get
            End Property
            Public ReadOnly Property ActiveAngle As String
                Get
                    Return _activeAngle
                End Get
            End Property
            Public ReadOnly Property ActiveScale As String
                Get
                    Return _activeScale
                End Get
            End Property
            Public ReadOnly Property PlaceCommand As String
                Get
                    Return _placeCommand
                End Get
            End Property

            Public ReadOnly Property BlockLibrary As String
                Get
                    Return _blockLibrary
                End Get
            End Property
            Public ReadOnly Property Dialog As String
                Get
                    Return _dialog
                End Get
            End Property
            Public ReadOnly Property Commands As String()
                Get
                    Return _commands
                End Get
            End Property


        End Class
    End Class
End Namespace
