' Converts pay item XData held as group-code/value string pairs, merges it, and writes it back.
' MergePayitemData passes the original and the new pair lists to AddPayitems and
' AddPELTELINPayitems. These parsers fill dictionaries keyed by pay item, and a later entry for
' the same key replaces an earlier one. The dictionaries are then written out again as ordered
' pairs. Each parser walks a single enumerator and moves it forward by counts read from the data
' itself, so the writer and the parsers must agree on the layout line by line.
' PayitemDataToResultBuffer turns the finished pairs into a ResultBuffer. EditPayItem opens the
' modeless pay item form.
Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManagerCore
Module moduleEditPayItem


    ''' <summary>
    ''' A form is created only when none exists or the previous one was disposed. If a form is
    ''' already open, this call does nothing and the given item is not loaded into it.
    ''' </summary>
    Public Sub EditPayItem(ByRef lvi As ListViewItem)

        If frmEditPayItem Is Nothing OrElse frmEditPayItem.IsDisposed Then
            frmEditPayItem = New formEditPayItem(lvi)
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmEditPayItem)
        End If

    End Sub

    ''' <summary>
    ''' Each pair becomes a TypedValue, with String1 as the type code, so String1 must convert to a
    ''' number such as 1000. After an exception the pairs added so far are still returned.
    ''' </summary>
    Function PayitemDataToResultBuffer(SPs As StringPairs) As ResultBuffer

        Dim rb As New ResultBuffer

        Try
            For Each SP As myStringPair In SPs
                rb.Add(New TypedValue(SP.String1, SP.String2))
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        Return rb
    End Function

    ''' <summary>
    ''' Rebuilds XData from original and new pay item data. For a repeated pay item, formula
    ''' parameters from _spNew replace the original ones because _spNew is applied last. An
    ''' entity-only entry never clears existing parameters. Output order is the PELTELIN block, then
    ''' formula parameters, then the entity pay item list.
    ''' </summary>
    Function MergePayitemData(_spOrg As StringPairs, _spNew As StringPairs, Optional _removePayitem As String = "", Optional _primary As Boolean = False) As StringPairs

        Dim SPs As New StringPairs()
        Dim dicPayitems As New Dictionary(Of String, StringPairs)
        Dim dicPELTELINPayitems As New Dictionary(Of String, StringPairs)

        ' _primary changes only which keys are inserted first. Values from _spNew still win,
        ' because _spNew is parsed again after _spOrg below.
        If _primary Then
            '           Add new payitem data first
            AddPayitems(_spNew, dicPayitems)
            AddPELTELINPayitems(_spNew, dicPELTELINPayitems)
        End If

        '           Then add original payitem data
        AddPayitems(_spOrg, dicPayitems)
        AddPayitems(_spNew, dicPayitems)
        AddPELTELINPayitems(_spOrg, dicPELTELINPayitems)
        AddPELTELINPayitems(_spNew, dicPELTELINPayitems)

        ' PELTELIN keys are the PayitemCol.PayItem text, "=" and the pay item, so the same name is
        ' removed from both dictionaries.
        If _removePayitem <> "" Then
            ' Dictionary.Remove does nothing when the key is absent, so a name that is not present
            ' is ignored.
            dicPayitems.Remove(_removePayitem)
            dicPELTELINPayitems.Remove(PayitemCol.PayItem.ToString & "=" & _removePayitem)
        End If

        Try

            '           Add PELTELIN payitems
            If dicPELTELINPayitems.Count > 0 Then
                SPs.Add(New myStringPair(1001, "ZalroRa"))
                ' c counts one line per key plus every pair under it. For example, two keys
                ' holding 3 and 1 pairs give 2 + 3 + 1 = 6, which AddPELTELINPayitems reads back
                ' as its loop count.
                Dim c As Integer = 0
                For Each kvp As KeyValuePair(Of String, StringPairs) In dicPELTELINPayitems
                    c += 1
                    Dim SPPayitem As StringPairs = kvp.Value
                    c += SPPayitem.Count
                Next
                SPs.Add(New myStringPair(1070, c))

                For Each kvp As KeyValuePair(Of String, StringPairs) In dicPELTELINPayitems
                    SPs.Add(New myStringPair(1000, kvp.Key))
                    Dim SPPayitem As StringPairs = kvp.Value
                    For Each SP As myStringPair In SPPayitem
                        SPs.Add(SP)
                    Next
                Next
            End If

            '           Add payitem Formula Paramters
            Dim NumberOfPayitemFormulaParameters As Integer = 0
            ' Only pay items that have at least one parameter are counted. For example, A with 2
            ' parameters and B with none give a count of 1, so entries that come only from the
            ' entity list do not add to it.
            For Each kvp As KeyValuePair(Of String, StringPairs) In dicPayitems
                If kvp.Value IsNot Nothing AndAlso kvp.Value.Count > 0 Then
                    NumberOfPayitemFormulaParameters += 1
                End If
            Next


            If NumberOfPayitemFormulaParameters > 0 Then
                SPs.Add(New myStringPair(1001, "AeccUiQTOPayItemFormulaParameters"))  '   Payitem Formula Parameter
                ' This fixed "1" line comes before the count. AddPayitems steps over it with its
                ' second MoveNext.
                SPs.Add(New myStringPair(1070, "1"))
                SPs.Add(New myStringPair(1070, NumberOfPayitemFormulaParameters.ToString))

                For Each kvp As KeyValuePair(Of String, StringPairs) In dicPayitems
                    If kvp.Value IsNot Nothing Then
                        '           Verify only adding payitem entries if there is an payitem entry
                        Dim SPs1 As StringPairs = kvp.Value
                        If SPs1.Count > 0 Then
                            ' Each entry is written as the key, its parameter count, and then
                            ' name/value line pairs. For example, A with p1=v1 and p2=v2 gives
                            ' 1000 A, 1070 2, 1000 p1, 1040 v1, 1000 p2, 1040 v2.
                            SPs.Add(New myStringPair(1000, kvp.Key))
                            SPs.Add(New myStringPair(1070, SPs1.Count.ToString))
                            For Each sp As myStringPair In SPs1
                                SPs.Add(New myStringPair(1000, sp.String1))
                                SPs.Add(New myStringPair(1040, sp.String2))
                            Next
                        End If
                    End If
                Next
            End If

            ' Every key is listed here, with or without parameters, as a 1070 "2" line followed by
            ' a 1000 key line. This is the layout that the AeccUiQTOEntityPayItemData branch of
            ' AddPayitems reads back.
            If dicPayitems.Count > 0 Then
                SPs.Add(New myStringPair(1001, "AeccUiQTOEntityPayItemData")) '   Payitem Entity Info

                For Each kvp As KeyValuePair(Of String, StringPairs) In dicPayitems
                    SPs.Add(New myStringPair(1070, "2")) '   Payitem Entity Info
                    SPs.Add(New myStringPair(1000, kvp.Key))
                Next
            End If

            Return SPs

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        ' This line is reached only after an exception, so the caller gets an empty list instead
        ' of a partly built one.
        Return New StringPairs

    End Function

    ''' <summary>
    ''' Blocks are found by the value "ZalroRa", whatever its group code. The count after it covers
    ''' key lines and their pairs together.
    ''' </summary>
    Private Sub AddPELTELINPayitems(SPsIn As StringPairs, ByRef dicPELTELINPayitems As Dictionary(Of String, StringPairs))

        Dim SPp As StringPairs = Nothing

        Try

            Dim myEnum As StringPairsEnumerator = SPsIn.GetEnumerator()
            Dim currentPair As myStringPair

            ' Every pair is scanned, but only a pair whose value is "ZalroRa" starts a block. All
            ' other pairs are passed over.
            While myEnum.MoveNext
                currentPair = myEnum.Current
                Dim s As String = currentPair.String2
                If s = "ZalroRa" Then
                    Try
                        myEnum.MoveNext()
                        currentPair = myEnum.Current
                        ' The count is converted from text. If it is not numeric, the inner Catch
                        ' abandons this block, and the outer loop goes on with the next pair.
                        Dim NumberOfPELTELINPayitemPairs As Integer = currentPair.String2
                        Dim payitemKey As String   'PELTELINPayitem

                        For i As Integer = 1 To NumberOfPELTELINPayitemPairs
                            myEnum.MoveNext()
                            currentPair = myEnum.Current
                            ' A line counts as a key when its text contains the PayitemCol.PayItem
                            ' name. Each following line is added to that key's list until the next
                            ' key line.
                            If InStr(currentPair.String2, PayitemCol.PayItem.ToString) > 0 Then
                                payitemKey = currentPair.String2
                                SPp = New StringPairs
                                ' A repeated key gets a new empty list, so its pairs from the
                                ' later input replace the earlier ones instead of being appended.
                                If dicPELTELINPayitems.ContainsKey(payitemKey) Then
                                    dicPELTELINPayitems(payitemKey) = SPp
                                Else
                                    dicPELTELINPayitems.Add(payitemKey, SPp)
                                End If
                            Else
                                SPp.Add(currentPair)
                            End If
                        Next
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Catch ex As Exception
                        Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    End Try
                End If

            End While

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub


    Private Sub AddPayitems(SPsIn As StringPairs, ByRef dicPayitems As Dictionary(Of String, StringPairs))


        Try

            Dim myEnum As StringPairsEnumerator = SPsIn.GetEnumerator()
            Dim currentPair As myStringPair

            ' Only the two header values below do anything. Every other pair is stepped over by
            ' this loop.
            While myEnum.MoveNext
                currentPair = myEnum.Current
                Dim s As String = currentPair.String2

                Select Case s
                    Case "AeccUiQTOPayItemFormulaParameters"
                        Try
                            ' The first MoveNext lands on the fixed "1" line that MergePayitemData
                            ' writes, and the second lands on the count of pay items.
                            myEnum.MoveNext()
                            myEnum.MoveNext()
                            currentPair = myEnum.Current
                            Dim NumberOfPayitemFormulaPairs As Integer = currentPair.String2
                            Dim payitemKey As String    'Payitem

                            ' For each pay item, the key line and its parameter count are read,
                            ' and then each parameter's name line and value line are read into
                            ' String1 and String2 of a new pair.
                            For i As Integer = 1 To NumberOfPayitemFormulaPairs
                                myEnum.MoveNext()
                                currentPair = myEnum.Current
                                payitemKey = currentPair.String2

                                myEnum.MoveNext()
                                currentPair = myEnum.Current
                                Dim NumberOfFormulaParameters As Integer = currentPair.String2
                                Dim sp As myStringPair
                                Dim SPp As StringPairs = New StringPairs

                                For k As Integer = 1 To NumberOfFormulaParameters
                                    sp = New myStringPair
                                    myEnum.MoveNext()
                                    currentPair = myEnum.Current
                                    sp.String1 = currentPair.String2
                                    myEnum.MoveNext()
                                    currentPair = myEnum.Current
                                    sp.String2 = currentPair.String2
                                    SPp.Add(sp)
                                Next

                                ' A repeated pay item gets this new parameter list in place of its
                                ' old one, so the list parsed last wins.
                                If dicPayitems.ContainsKey(payitemKey) Then
                                    dicPayitems(payitemKey) = SPp
                                Else
                                    dicPayitems.Add(payitemKey, SPp)
                                End If

                            Next

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                        Catch ex As Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                        End Try


                    Case "AeccUiQTOEntityPayItemData"
                        Try
                            While myEnum.MoveNext
                                currentPair = myEnum.Current
                                ' The group code is compared as text. A 1070 line is expected to
                                ' be followed by the key line, which is added with an empty list
                                ' only when the key is not already present.
                                If currentPair.String1 = "1070" Then
                                    myEnum.MoveNext()
                                    currentPair = myEnum.Current
                                    If Not dicPayitems.ContainsKey(currentPair.String2) Then
                                        dicPayitems.Add(currentPair.String2, New StringPairs)
                                    End If
                                End If
                                ' Peek looks at the next pair without moving the enumerator. The
                                ' loop stops when that pair is not a 1070 line, so the outer loop
                                ' resumes right there.
                                currentPair = myEnum.Peek
                                If currentPair.String1 <> "1070" Then
                                    Exit While
                                End If

                            End While
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                        Catch ex As Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                        End Try


                End Select

            End While

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub

End Module
End Namespace
