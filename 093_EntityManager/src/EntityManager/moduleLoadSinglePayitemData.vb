#Region "Imports"

Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Civil3dCmdLib
Imports PELTELINDataObjects

#End Region

Namespace EntityManager
Module moduleLoadSinglePayitemData


    Private Class NestedPayitem
        Public Sub New()
            PiID = ""
        End Sub

        Public Property PiID As String
        Public Property VAR As NameValuePair()

        Private Function Count() As Integer
            If VAR Is Nothing Then Return 0
            Return VAR.Count
        End Function

        Public Sub AddVar(value As NameValuePair)
            ' ReDim takes an upper bound, so Count becomes the new length and Count - 1 is the new
            ' last index.
            ReDim Preserve _vAR(Me.Count)

            _vAR(Me.Count - 1) = value
        End Sub

    End Class

    Private Parms As SortedList

    ''' <summary>
    ''' builds list of unique varibales that need to be added.
    ''' variables containing the following characters will be required execution of a computemethod. (* / - + {} () [] "": '=')
    ''' </summary>
    ''' <param name="_ea"></param>
    ''' <returns>sortedlist of parameter to be used in crerating new instance of payitem with attribute replacement values</returns>
    ''' <remarks></remarks>
    Private Function getAdhocParms(_ea As EntityAttributes) As SortedList
        Parms = New SortedList
        Try

            ' The pay item is always the first key. SortedList rejects a Nothing key, which would
            ' be logged and leave Parms empty.
            Parms.Add(_ea.PayItem, New List(Of NameValuePair))
            If _ea.Adhocs Is Nothing Then Return Parms

            ' First Gather All Variables and Values that need to be added.
            ' these adhocs need to be added for all new variables.  they will be used in the newly added computemethod
            ' parameters of an adhoc only instance of a payitem
            For Each parm As EntityAttributes.Adhoc In _ea.Adhocs
                ' Only numeric-named type 3 adhocs get their own key. The Contains check is needed
                ' because SortedList.Add throws on a duplicate key.
                If isNumber(Unquote(parm.Name)) AndAlso (parm.Type = 3) AndAlso Not Parms.Contains(Unquote(parm.Name)) Then
                    Parms.Add(Unquote(parm.Name), New List(Of NameValuePair))
                End If
            Next

            ' This is all the variables and values to be added to the new instance of the payitem
            ' adhocs in which the payitem already has
            ' also add regular attributes that are part of the original and that are not part of an adhoc
            For Each parm As EntityAttributes.Adhoc In _ea.Adhocs
                If isNotNumber(Unquote(parm.Name)) AndAlso (parm.Type = 2 Or parm.Type = 5) Then
                    CType(Parms.Item(_ea.PayItem), List(Of NameValuePair)).Add(
                        New NameValuePair(Unquote(parm.Name), Unquote(parm.Value)))
                End If
            Next

            ' next look for all adhoc only parameters and add values into original parameters
            Dim myEnumerator As IDictionaryEnumerator = Parms.GetEnumerator
            Do While myEnumerator.MoveNext()
                Dim de As DictionaryEntry = myEnumerator.Current

                ' Check and make sure tehre is an adhoc only parameter for the one in the normal paramters
                ' those that are currently existing
                Dim pName As String = ""
                Dim piAdhocValue As String = ""

                For Each adhocpi As EntityAttributes.Adhoc In _ea.Adhocs
                    If Unquote(adhocpi.Name) = de.Key Then

                        Select Case adhocpi.Type
                            Case 2, 5
                                pName = Trim(Unquote(adhocpi.Value))

                                Exit Select
                            Case 3

                                piAdhocValue = Trim(Unquote(adhocpi.Value))
                                ' if values from the selectioad are being used to compute values(compute line) then break up informtion
                                If InStr(piAdhocValue, ":") > 0 Or InStr(piAdhocValue, "=") > 0 Then
                                    Dim seperators As Char() = {CChar(":"), CChar("="), CChar("*"), CChar("+"), CChar("-"), CChar("/"), CChar("{"), CChar("}"), CChar("["), CChar("]"), CChar("("), CChar(")")}
                                    Dim values As String() = piAdhocValue.Split(seperators, StringSplitOptions.RemoveEmptyEntries)
                                    If values.Length > 1 Then
                                        ' values(0) is the compute method key, and the remaining
                                        ' values are assigned by position to the method's
                                        ' variables. For example, "cm1:5:3" with method text
                                        ' "a=L*W" gives l=5 and w=3.
                                        Dim varNames As List(Of String) = getComputeMethodVariables(moduleMain.udefs.getComputeMethod(values(0)))
                                        Dim i As Integer = 1
                                        For Each varName As String In varNames
                                            If i >= values.Length Then Exit For
                                            CType(Parms.Item(de.Key), List(Of NameValuePair)).Add(New NameValuePair(varName, values(i)))
                                            ' correct the increment for values to aling up correctly with new vairibles name
                                            i = i + 1
                                        Next

                                    End If
                                    ' Both are cleared so the compute text is not also added as a
                                    ' plain pair below or given the zero default.
                                    piAdhocValue = ""
                                    pName = ""
                                End If


                        End Select
                    End If

                    ' A pair is emitted once both the type 3 name and the type 2/5 value are seen,
                    ' in either order. The type 3 value becomes the pair's name.
                    If Not piAdhocValue = "" AndAlso Not pName = "" Then
                        CType(Parms.Item(de.Key), List(Of NameValuePair)).Add(New NameValuePair(piAdhocValue, pName))
                        pName = ""
                        piAdhocValue = ""
                    End If
                Next

                ' in case there is only a varibale without a value
                If Not piAdhocValue = "" Then
                    ' this variable has no value associated with it.  this could generate an error.  if it is missing then put in a zero
                    CType(Parms.Item(de.Key), List(Of NameValuePair)).Add(New NameValuePair(piAdhocValue, "0"))
                End If
            Loop

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " + MethodBase.GetCurrentMethod.Name + " " + "Reason: " + ex.Message)
            Return Nothing
        Catch ex As System.Exception
            Log.Error("Exception in: " + MethodBase.GetCurrentMethod.Name + " " + "Reason: " + ex.Message)
            Return Nothing
        End Try
        Return Parms
    End Function

    Public Function LoadSinglePayitemDataX(_ea As EntityAttributes) As StringPairs
        Dim result As StringPairs
        Dim pData As New StringPairs
        If _ea Is Nothing Then Return Nothing

        ' Errors inside are logged and give Nothing, so no partial list is written.
        Dim Parms As SortedList = getAdhocParms(_ea)
        If Parms Is Nothing Then Return Nothing


        Try
            Dim _QF As myStringPair = Nothing
            ' The group codes follow AutoCAD xdata: 1001 application name, 1000 string, 1070
            ' integer, 1040 real.
            pData.Add(New myStringPair(CStr(1001), "ZalroRa"))
            '   add all of the varibables into one list
            ' With all attributes count include all processes/subprocess/adhomc varaibles left under payitem itself 
            ' for adhoc only process and subprocess vars a loop later in this fucntion after attribute process is completed
            Dim payCnt As Integer = 0
            If _ea.Attributes IsNot Nothing Then payCnt += _ea.Attributes.Count

            If _ea.Adhocs IsNot Nothing Then payCnt += _ea.Adhocs.Count
            ' The count is written before the attribute and adhoc entries it covers.
            pData.Add(New myStringPair(CStr(1070), payCnt))


            If Not _ea.NodeOriginal Is Nothing Then
                _ea.CategoryPath = _ea.NodeOriginal.FullPath
                ' Mutates _ea, taking the alignment name from the main form's current selection.
                _ea.AlignmentName = frmMain.ComboBoxAlignmentSelection.Text
            End If

            If _ea.Attributes IsNot Nothing Then
                For Each nvp As NameValuePair In _ea.Attributes
                    If Not nvp Is Nothing Then

                        pData.Add(New myStringPair(CStr(1000), nvp.Name + "=" + nvp.Value))
                        If nvp.Name = PayitemCol.QuantityFactor.ToString Then
                            ' Holds the QuantityFactor attribute entry, whose String2 is
                            ' overwritten below when a qf parameter exists.
                            _QF = pData.Item(pData.Count - 1)
                        End If
                    End If
                Next
            End If




            ' process adhoc only parameters, those process, subprocess and payement that are only used in the adhoc processing.
            If _ea.Adhocs IsNot Nothing Then
                For Each adhoc As EntityAttributes.Adhoc In _ea.Adhocs

                    ' Name and value are written as stored, without unquoting.
                    pData.Add(New myStringPair(CStr(1000), "adhoc=" + adhoc.Name + "," + adhoc.Type.ToString + "," + adhoc.Locked + "," + adhoc.Value))
                Next
            End If


            ' payCnt is the count of the total number of parameters in the previous list.
            ' now it needs to have the count of the adhoc paramters added to it also

            payCnt = 0

            For Each kvp As DictionaryEntry In Parms
                payCnt += CType(kvp.Value, List(Of NameValuePair)).Count
            Next
            ' Counted before qf entries are removed, so a key holding only qf still writes a
            ' formula section.
            If payCnt > 0 Then
                pData.Add(New myStringPair(CStr(1001), "AeccUiQTOPayItemFormulaParameters"))
                pData.Add(New myStringPair(CStr(1070), "1"))
                pData.Add(New myStringPair(CStr(1070), Parms.Count))

                For Each kvp As DictionaryEntry In Parms

                    pData.Add(New myStringPair(CStr(1000), kvp.Key))

                    ' Find the QF to compute the adhoc value

                    Dim qf As String = "0"

                    Dim remPar As NameValuePair = Nothing

                    For Each nvp As NameValuePair In CType(kvp.Value, List(Of NameValuePair))

                        If nvp.Name.ToLower = "qf" Then
                            qf = nvp.Value
                            _ea.QuantityFactor = nvp.Value
                            If Not _QF Is Nothing Then _QF.String2 = PayitemCol.QuantityFactor.ToString + "=" + nvp.Value

                            remPar = nvp
                        End If
                    Next
                    If Not remPar Is Nothing Then
                        CType(kvp.Value, List(Of NameValuePair)).Remove(remPar)
                    End If


                    ' QF is always written after the variables, so the count is the list size plus
                    ' one; qf was removed above so it is not written twice.
                    pData.Add(New myStringPair(CStr(1070), CType(kvp.Value, List(Of NameValuePair)).Count + 1))


                    For Each nvp As NameValuePair In CType(kvp.Value, List(Of NameValuePair))
                        pData.Add(New myStringPair(CStr(1000), nvp.Name))

                        ' Any value that CDbl cannot convert throws here, and the whole method
                        ' then returns Nothing rather than partial data.
                        pData.Add(New myStringPair(CStr(1040), CDbl(CType(nvp, NameValuePair).Value())))

                    Next

                    ' after variable values are entered add the QF
                    If Val(qf) = 0 Then
                        ' use value from UiQTOEntity Type
                        qf = CStr(Val(_ea.QuantityFactor()))
                    End If

                    ' Factors at or below 1 are written as 1. For example, qf "2.5" writes 2.5, qf
                    ' "0.5" writes 1, and qf "0" falls back to the entity's QuantityFactor, so "3"
                    ' writes 3.
                    If Val(qf) > 1 Then
                        pData.Add(New myStringPair(CStr(1000), "QF"))
                        pData.Add(New myStringPair(CStr(1040), CDbl(Val(qf))))
                    Else
                        pData.Add(New myStringPair(CStr(1000), "QF"))
                        pData.Add(New myStringPair(CStr(1040), CDbl(1)))
                    End If
                Next

            End If

            pData.Add(New myStringPair(CStr(1001), "AeccUiQTOEntityPayItemData"))
            ' Every key is listed here, whether or not a formula section was written.
            For Each kvp As DictionaryEntry In Parms
                pData.Add(New myStringPair(CStr(1070), "2"))
                pData.Add(New myStringPair(CStr(1000), kvp.Key))
            Next
            result = pData

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " + MethodBase.GetCurrentMethod.Name + " " + "Reason: " + ex.Message)
            result = Nothing
        Catch ex As System.Exception
            Log.Error("Exception in: " + MethodBase.GetCurrentMethod.Name + " " + "Reason: " + ex.Message)
            result = Nothing
        End Try

        Return result
    End Function

    Private Function getComputeMethodVariables(ComputeMethod As String) As List(Of String)
        Dim result As New List(Of String)
        Try
            Dim Parms As Char() = CType("*/-+()[] ", Char())

            ' Only the text after the first "=" is scanned. Without an "=", indexing throws and an
            ' empty list is returned. For example, "a=L*W+2" gives l and w, because numbers and
            ' element_ tokens are skipped. Duplicates are kept.
            Dim pars As String() = ComputeMethod.Split(CChar("="))(1) _
                .Split(Parms,
                            StringSplitOptions.RemoveEmptyEntries)

            For Each parm As String In pars
                parm = parm.ToLower
                If InStr(parm, "element_") < 1 AndAlso Not IsNumeric(parm) Then
                    result.Add(parm)
                End If
            Next

            Return result
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            Log.Error("Exception in: " + MethodBase.GetCurrentMethod.Name + " " + "Reason: " + ex.Message)
        Catch ex As System.Exception

            Log.Error("Exception in: " + MethodBase.GetCurrentMethod.Name + " " + "Reason: " + ex.Message)
        End Try
        Return result
    End Function

End Module
End Namespace
