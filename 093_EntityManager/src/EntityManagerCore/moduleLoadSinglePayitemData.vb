' Turns an entity's attribute and adhoc data into a flat list of group-code and value pairs, in
' the layout of extended entity data grouped under three registered application names.
' getAdhocParms first builds a sorted table keyed by the pay item and by each numeric-named
' formula adhoc; each key holds name/value parameters parsed from the adhocs.
' getComputeMethodVariables supplies the variable names that label the values in a colon- or
' equals-separated formula. LoadSinglePayitemDataX then writes the raw attributes and adhocs, then
' the parameter table with its quantity factor moved to the end of each group, then a closing list
' of keys. The table lives in a module-level field, so each call rebuilds it, and the output pass
' removes quantity-factor entries from it.
Namespace EntityManagerCore
Module moduleLoadSinglePayitemData
    ''' <summary>
    ''' Shared by every call: getAdhocParms replaces it with a new list each time and returns that
    ''' same instance (or Nothing if building it fails), and LoadSinglePayitemDataX later removes
    ''' qf entries from its lists.
    ''' </summary>
    Private Parms As SortedList

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Builds the parameter table from _ea in three passes over Adhocs and returns it, or logs and
    ''' returns Nothing if any step throws. The pay item key is added first, so it is present even
    ''' when there are no adhocs.
    ''' </summary>
    Private Function getAdhocParms(_ea As EntityAttributes) As SortedList
        Parms = New SortedList
        Try
            Parms.Add(_ea.PayItem, New List(Of NameValuePair))
            If _ea.Adhocs Is Nothing Then Return Parms

            ' First pass adds one key for each distinct numeric name among formula adhocs (type
            ' 3). The Contains check stops a repeated name from throwing on Add.
            For Each myAdhoc As EntityAttributes.Adhoc In _ea.Adhocs
                If isNumber(Unquote(myAdhoc.Name)) Then
                    If myAdhoc.Type = 3 Then 'Formula
                        If Not Parms.Contains(Unquote(myAdhoc.Name)) Then
                            Parms.Add(Unquote(myAdhoc.Name), New List(Of NameValuePair))
                        End If
                    End If
                End If
            Next

            ' Second pass turns string and table adhocs with non-numeric names into plain
            ' name/value parameters of the pay item.
            For Each myAdhoc As EntityAttributes.Adhoc In _ea.Adhocs
                If isNotNumber(Unquote(myAdhoc.Name)) Then
                    If myAdhoc.Type = 2 Or myAdhoc.Type = 5 Then 'string or table
                        CType(Parms(_ea.PayItem), List(Of NameValuePair)).Add(New NameValuePair(Unquote(myAdhoc.Name), Unquote(myAdhoc.Value)))
                    End If
                End If
            Next

            ' Third pass scans, for each key, the adhocs whose unquoted name equals that key. It
            ' pairs a type 3 value (the variable) with a type 2 or 5 value (the formula) in the
            ' order they appear.
            For Each myParms As DictionaryEntry In Parms
                Dim myFormula As String = ""
                Dim myVariable As String = ""
                For Each myAdhoc As EntityAttributes.Adhoc In _ea.Adhocs
                    If Unquote(myAdhoc.Name) = myParms.Key Then
                        Select Case myAdhoc.Type
                            Case 2, 5 ' string, tables
                                myFormula = Trim(Unquote(myAdhoc.Value))
                            Case 3 'formula
                                myVariable = Trim(Unquote(myAdhoc.Value))
                                ' A type 3 value holding ":" or "=" is a call to a compute method
                                ' rather than a variable name. It is split into tokens: the first
                                ' token names the method and the rest are argument values.
                                If InStr(myVariable, ":") > 0 Or
                                InStr(myVariable, "=") > 0 Then
                                    'remove paren {}
                                    Dim delimiterChars As Char() = {":",
                                                                    "=",
                                                                    "*",
                                                                    "+",
                                                                    "-",
                                                                    "/",
                                                                    "{",
                                                                    "}",
                                                                    "[",
                                                                    "]",
                                                                    "(",
                                                                    ")"}
                                    Dim myArray As String() = myVariable.Split(delimiterChars, StringSplitOptions.RemoveEmptyEntries)
                                    If myArray.Length > 1 Then
                                        ' Example: "M1:2.5:3" splits into M1, 2.5 and 3. If the
                                        ' method text for M1 were "Q=L*W", the variables are l and
                                        ' w, giving pairs (l, 2.5) and (w, 3). Tokens or variables
                                        ' beyond the shorter of the two lists are dropped.
                                        Dim myNameCollection As List(Of String) = getComputeMethodVariables(udefs.getComputeMethod(myArray(0)))
                                        Dim i As Integer = 1
                                        For Each sNameCollection As String In myNameCollection
                                            If i >= myArray.Length Then Exit For
                                            CType(Parms(myParms.Key), List(Of NameValuePair)).Add(New NameValuePair(sNameCollection, myArray(i)))
                                            i += 1
                                        Next
                                    End If
                                    ' Both are cleared so the call's text is not also paired later
                                    ' as a plain variable.
                                    myVariable = ""
                                    myFormula = ""
                                End If
                        End Select
                    End If
                    ' A pair is emitted as soon as both halves have been seen, and both are then
                    ' reset so the next pair starts fresh.
                    If myVariable <> "" AndAlso
                        myFormula <> "" Then
                        CType(Parms(myParms.Key), List(Of NameValuePair)).Add(New NameValuePair(myVariable, myFormula))
                        myFormula = ""
                        myVariable = ""
                    End If
                Next
                ' A variable with no matching formula by the end of the scan is still kept, with
                ' "0" as its value.
                If myVariable <> "" Then
                    CType(Parms(myParms.Key), List(Of NameValuePair)).Add(New NameValuePair(myVariable, "0"))
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Return Nothing
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Return Nothing
        End Try
        Return Parms
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Returns the pair list ready to attach to the entity. It returns Nothing when _ea is Nothing,
    ''' when the table cannot be built, or when any step throws, for example CDbl on a non-numeric
    ''' parameter value. It also updates _ea: CategoryPath and AlignmentName when NodeOriginal is
    ''' set, and QuantityFactor when a qf parameter is found.
    ''' </summary>
    Public Function LoadSinglePayitemDataX(_ea As EntityAttributes) As StringPairs
        Dim myEntityStringPairs As StringPairs = New StringPairs
        If _ea Is Nothing Then Return Nothing

        Dim myOtherParms As SortedList = getAdhocParms(_ea)
        If myOtherParms Is Nothing Then Return Nothing
        Try
            Dim myQFStringPair As myStringPair = Nothing
            myEntityStringPairs.Add(New myStringPair(1001, "ZalroRa")) 'Application name
            Dim myXDataCount As Integer = 0
            ' The 1070 count covers attributes and adhocs together.
            If _ea.Attributes IsNot Nothing Then myXDataCount += _ea.Attributes.Count
            If _ea.Adhocs IsNot Nothing Then myXDataCount += _ea.Adhocs.Count
            myEntityStringPairs.Add(New myStringPair(1070, myXDataCount)) 'Addhoc count in ZalroRa application
            If _ea.NodeOriginal IsNot Nothing Then
                _ea.CategoryPath = _ea.NodeOriginal.FullPath()
                _ea.AlignmentName = frmMain.ComboBoxAlignmentSelection.Text
            End If
            If _ea.Attributes IsNot Nothing Then
            For Each myattr As NameValuePair In _ea.Attributes 'Basic items are prefixed with "Attribute="
                If myattr IsNot Nothing Then
                    myEntityStringPairs.Add(New myStringPair(1000, myattr.Name & "=" & myattr.Value))
                    If myattr.Name = PayitemCol.QuantityFactor.ToString Then
                        ' Keeps a reference to the quantity factor's pair so its text can be
                        ' overwritten later with the qf value found in the parameter table.
                        myQFStringPair = myEntityStringPairs(myEntityStringPairs.Count - 1)
                    End If
                End If
            Next
            End If
            If _ea.Adhocs IsNot Nothing Then
                For Each myAdhoc As EntityAttributes.Adhoc In _ea.Adhocs 'Adhoc items are prefixed with "Adhoc="
                    myEntityStringPairs.Add(New myStringPair(1000, "adhoc=" & myAdhoc.Name & "," & myAdhoc.Type.ToString & "," & myAdhoc.Locked & "," & myAdhoc.Value))
                Next
            End If

            ' Counts parameters across all keys; the formula section is written only when at least
            ' one exists.
            myXDataCount = 0
            For Each myParms As DictionaryEntry In myOtherParms
                myXDataCount += CType(myParms.Value, List(Of NameValuePair)).Count
            Next
            If myXDataCount > 0 Then
                'Formula and adhoc data
                myEntityStringPairs.Add(New myStringPair(1001, "AeccUiQTOPayItemFormulaParameters"))
                myEntityStringPairs.Add(New myStringPair(1070, "1"))
                myEntityStringPairs.Add(New myStringPair(1070, myOtherParms.Count))
                ' Each key is written as its name, then a 1070 count, then name (1000) and value
                ' (1040) pairs, with QF always written last.
                For Each myParms As DictionaryEntry In myOtherParms
                    myEntityStringPairs.Add(New myStringPair(1000, myParms.Key))
                    'Find QF and move it back to LSTR1 item
                    Dim myQF As String = "0"
                    Dim mydata As NameValuePair = Nothing
                    For Each dataItem As NameValuePair In CType(myParms.Value, List(Of NameValuePair))
                        ' Matching is case-insensitive. If several qf entries exist, the last one
                        ' sets the values and only that one is removed.
                        If dataItem.Name.ToLower = "qf" Then
                            myQF = dataItem.Value
                            _ea.QuantityFactor = dataItem.Value
                            If myQFStringPair IsNot Nothing Then
                                myQFStringPair.String2 = PayitemCol.QuantityFactor.ToString & "=" & dataItem.Value
                            End If
                            mydata = dataItem
                        End If
                    Next
                    'find QF in STRPs list and remove it from the list
                    If mydata IsNot Nothing Then
                        CType(myParms.Value, List(Of NameValuePair)).Remove(mydata)
                    End If
                    ' The +1 counts the QF pair appended after the loop. Example: [(l, 2.5), (qf,
                    ' 3)] loses qf, so the count is 2 and the output is l/2.5 then QF/3.
                    myEntityStringPairs.Add(New myStringPair(1070, CType(myParms.Value, List(Of NameValuePair)).Count + 1))
                    For Each dataItem As NameValuePair In CType(myParms.Value, List(Of NameValuePair))
                        myEntityStringPairs.Add(New myStringPair(1000, dataItem.Name))
                        myEntityStringPairs.Add(New myStringPair(1040, CDbl(dataItem.Value)))
                    Next
                    ' A missing or zero qf falls back to the entity's QuantityFactor. Any result
                    ' of 1 or less, including a negative value, is written as 1.0.
                    If Val(myQF) = 0 Then
                        myQF = Val(_ea.QuantityFactor)
                    End If
                    If Val(myQF) > 1 Then
                        myEntityStringPairs.Add(New myStringPair(1000, "QF"))
                        myEntityStringPairs.Add(New myStringPair(1040, Val(myQF)))
                    Else
                        myEntityStringPairs.Add(New myStringPair(1000, "QF"))
                        myEntityStringPairs.Add(New myStringPair(1040, 1.0))
                    End If

                Next
            End If

            ' The closing section lists every key, each preceded by a 1070 value of "2", whether
            ' or not the formula section was written.
            myEntityStringPairs.Add(New myStringPair(1001, "AeccUiQTOEntityPayItemData"))
            For Each myParms As DictionaryEntry In myOtherParms
                myEntityStringPairs.Add(New myStringPair(1070, "2"))
                myEntityStringPairs.Add(New myStringPair(1000, CStr(myParms.Key)))
            Next
            Return myEntityStringPairs
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the lower-cased variable names from the right side of a method text, such as "Q=L*W"
    ''' giving l and w. Tokens containing "element_" and numeric tokens are skipped. With no "=" in
    ''' the text, indexing the split result throws; the error is logged and the list built so far,
    ''' here empty, is returned through the function name.
    ''' </summary>
    Private Function getComputeMethodVariables(ByVal ComputeMethod As String) As List(Of String)
        getComputeMethodVariables = New List(Of String)
        Try
            Dim TokenArray As String()
            Dim DelimterCharacters As Char()
            DelimterCharacters = "*/-+()[] "

            TokenArray = ComputeMethod.Split("=")
            TokenArray = TokenArray(1).Split(DelimterCharacters, StringSplitOptions.RemoveEmptyEntries)

            For Each Item As String In TokenArray
                Item = Item.ToLower
                If InStr(Item, "element_") >= 1 Then
                Else
                    If IsNumeric(Item) Then
                    Else
                        getComputeMethodVariables.Add(Item)
                    End If
                End If
            Next
            Return getComputeMethodVariables
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holds an id and a growable array of name/value pairs.
    ''' </summary>
    Private Class NestedPayitem
        Private _piID As String = ""

        Public Property PiID() As String
            Get
                Return _piID
            End Get
            Set(ByVal value As String)
                _piID = value
            End Set
        End Property

        Private _vAR() As NameValuePair
        Public Property VAR() As NameValuePair()
            Get
                Return _vAR
            End Get
            Set(ByVal Value As NameValuePair())
                _vAR = Value
            End Set
        End Property

        Private Function Count() As Integer
            If VAR Is Nothing Then Return 0
            Return VAR.Count
        End Function

        Public Sub AddVar(ByVal value As NameValuePair)
            ' ReDim to upper bound Count, the old length, grows the array by one. Count() then
            ' returns the new length, so the value lands in the last slot. Example: from empty,
            ' the array becomes length 1 and the value goes to index 0.
            ReDim Preserve _vAR(Count)
            _vAR(Count() - 1) = value
        End Sub

    End Class
End Module
End Namespace
