''' <summary>
''' Turns an entity's ad hoc parameters into keyed name/value lists and then into a flat sequence of
''' coded string pairs. getAdhocParms builds a SortedList keyed by the entity Id plus the numeric
''' names of Unit-kind adhocs, expanding Unit values that name a compute method through udefs.
''' LoadAdhocStringPairs writes two sections from that list in sorted key order and updates the
''' entity's QuantityFactor on the way. Exceptions are swallowed, leaving partial results or
''' Nothing.
''' </summary>
Module moduleLoadAdhocs
    Private Parms As SortedList
    Public udefs As New UnitDefinitions

    Public Function getAdhocParms(_ea As EntityAttributes) As SortedList


        Parms = New SortedList
        Try
            ' If Id is Nothing this Add throws and the empty list is returned.
            Parms.Add(_ea.Id, New List(Of NameValuePair))
            If _ea.Adhocs Is Nothing Then
                Exit Try
            End If
            'default our parms if numeric
            For Each _adhoc As Adhoc In _ea.Adhocs
                ' A Unit-kind adhoc with a numeric name, such as "1", becomes its own key, added
                ' once even if repeated; CDbl throws on non-numeric Type text, which ends the
                ' method with what was built so far.
                If isNumber(Unquote(_adhoc.Name)) Then
                    If CDbl(_adhoc.Type) = Adhoc.AdhocType.Unit Then
                        If Not Parms.Contains(Unquote(_adhoc.Name)) Then
                            Parms.Add(Unquote(_adhoc.Name), New List(Of NameValuePair))
                        End If
                    End If
                End If
            Next
            For Each _adhoc As Adhoc In _ea.Adhocs
                ' Numeric and Quantity adhocs with non-numeric names go straight onto the Id key
                ' under their own names.
                If isNotNumber(Unquote(_adhoc.Name)) Then
                    If CDbl(_adhoc.Type) = Adhoc.AdhocType.Numeric Or CDbl(_adhoc.Type) = Adhoc.AdhocType.Quantity Then
                        CType(Parms.Item(_ea.Id), List(Of NameValuePair)).Add(New NameValuePair(Unquote(_adhoc.Name), Unquote(_adhoc.Value)))
                    End If
                End If
            Next
            ' For each key, adhocs named like the key give a value (Numeric, Quantity) or a name
            ' (Unit), and a pair is added once both are set, so key "1" with Unit "Length" and
            ' Numeric "12" gives ("Length","12") in either order.
            For Each aParm As DictionaryEntry In Parms
                Dim aName, aValue As String
                aName = ""
                aValue = ""
                For Each _adhoc As Adhoc In _ea.Adhocs
                    If Unquote(_adhoc.Name) = aParm.Key Then
                        Select Case _adhoc.Type
                            Case Adhoc.AdhocType.Numeric, Adhoc.AdhocType.Quantity
                                aValue = Trim(Unquote(_adhoc.Value))
                            Case Adhoc.AdhocType.Unit
                                aName = Trim(Unquote(_adhoc.Value))
                                ' The first token names a compute method and the remaining tokens
                                ' fill its variables in order. For example, "AREA:10:5" with
                                ' "Q=L*W" gives ("l","10") and ("w","5"). If there are fewer
                                ' values than variables, the extra variables get no pair.
                                If InStr(aName, ":") > 0 Or InStr(aName, "=") > 0 Then
                                    Dim sep As Char() = ":=*+-/{}[]()".ToCharArray
                                    Dim sepObjs As String() = aName.Split(sep, StringSplitOptions.RemoveEmptyEntries)
                                    If sepObjs.Length > 1 Then
                                        ' The first token is the method name; its formula's
                                        ' variables come back lower-cased in formula order.
                                        Dim g = getComputeMethodVariables(udefs.getComputeMethod(sepObjs(0)))
                                        Dim n = 1
                                        For Each gName In g
                                            If n >= sepObjs.Length Then Exit For
                                            CType(Parms.Item(aParm.Key), List(Of NameValuePair)).Add(New NameValuePair(gName, sepObjs(n)))
                                            n = n + 1
                                        Next
                                    End If
                                    aName = ""
                                    aValue = ""
                                End If
                        End Select
                    End If
                    'now add this adhoc to the master list
                    If aName <> "" And aValue <> "" Then
                        CType(Parms.Item(aParm.Key), List(Of NameValuePair)).Add(New NameValuePair(aName, aValue))
                        aValue = ""
                        aName = ""
                    End If
                Next
                If aName <> "" Then

                    CType(Parms.Item(aParm.Key), List(Of NameValuePair)).Add(New NameValuePair(aName, "0"))

                End If

            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As Exception
        End Try
        Return Parms
    End Function
    ''' <summary>
    ''' Takes the text after the first "=" up to any second one, splits it on operators and
    ''' brackets, and drops numbers and tokens containing "element_": "Q=2*(L+element_w)" gives
    ''' ["l"], "Q=L*L" gives ["l","l"]; with no "=" the list stays empty.
    ''' </summary>
    Private Function getComputeMethodVariables(ComputeMethod As String) As List(Of String)
        Dim qVars = New List(Of String)
        Try
            Dim lValue As String

            Dim chars() As Char = "*/-+()[]".ToCharArray()
            lValue = ComputeMethod.Split("="c)(1)
            For Each s As String In lValue.Split(chars, StringSplitOptions.RemoveEmptyEntries)
                s = s.ToLower
                If InStr(s, "element_") < 1 Then
                    If Not IsNumeric(s) Then
                        qVars.Add(s)
                    End If
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As Exception
        End Try
        Return qVars
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing entity or when a step throws, such as a value that will not
    ''' convert to Double.
    ''' </summary>
    Public Function LoadAdhocStringPairs(_ea As EntityAttributes) As StringPairs
        Dim sp As New StringPairs
        If _ea Is Nothing Then
            Return Nothing
        End If
        Dim Parms As SortedList = getAdhocParms(_ea)
        Try
            Dim pairCount As Integer = 0
            For Each _parm As DictionaryEntry In Parms
                pairCount = pairCount + CType(_parm.Value, List(Of NameValuePair)).Count
            Next
            ' The formula-parameter section is written only when some key has at least one pair.
            If pairCount > 0 Then
                sp.Add(New myStringPair(1001, "AeccUiQTOPayItemFormulaParameters"))
                sp.Add(New myStringPair(1070, "1"))
                sp.Add(New myStringPair(1070, Parms.Count))
                For Each _parm As DictionaryEntry In Parms
                    sp.Add(New myStringPair(1000, _parm.Key))
                    Dim uName As String
                    uName = "0"
                    Dim qp As NameValuePair = Nothing
                    For Each _v As NameValuePair In CType(_parm.Value, List(Of NameValuePair))
                        ' If several qf pairs exist the last one wins, and it is copied into the
                        ' entity's QuantityFactor, which later keys lacking a qf then fall back
                        ' on.
                        If _v.Name.ToLower = "qf" Then
                            uName = _v.Value
                            _ea.QuantityFactor = _v.Value
                            qp = _v
                        End If

                    Next
                    'now remove that item.
                    If qp IsNot Nothing Then CType(_parm.Value, List(Of NameValuePair)).Remove(qp)
                    ' The qf pair is removed above and one is added for the QF entry always
                    ' written last, so three pairs including qf give 3.
                    sp.Add(New myStringPair(1070, CType(_parm.Value, List(Of NameValuePair)).Count + 1))
                    For Each _v As NameValuePair In CType(_parm.Value, List(Of NameValuePair))
                        'now add it.
                        sp.Add(New myStringPair(1000, _v.Name))
                        sp.Add(New myStringPair(1040, CType(_v.Value, Double)))
                    Next

                    ' A missing or zero qf falls back to QuantityFactor, and anything not above 1
                    ' is written as 1: "2.5" gives 2.5, "0.5" gives 1.
                    If Val(uName) = 0 Then uName = Val(_ea.QuantityFactor)
                    If Val(uName) > 1 Then
                        sp.Add(New myStringPair(1000, "QF"))
                        sp.Add(New myStringPair(1040, Val(uName)))
                    Else
                        sp.Add(New myStringPair(1000, "QF"))
                        sp.Add(New myStringPair(1040, CType(1, Double)))
                    End If
                Next

            End If

            ' Written even when there are no parameters, listing each key after a "2" marker.
            sp.Add(New myStringPair(1001, "AeccUiQTOEntityPayItemData"))
            For Each _parm As DictionaryEntry In Parms
                sp.Add(New myStringPair(1070, "2"))
                sp.Add(New myStringPair(1000, _parm.Key))
            Next
            Return sp
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
End Module
