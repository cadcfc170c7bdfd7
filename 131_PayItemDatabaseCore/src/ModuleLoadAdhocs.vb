' Builds, from an entity's adhoc entries, an ordered list of (group code, value) pairs that
' describe its pay-item formula parameters and pay-item data. getAdhocParms groups name/value
' pairs under sorted keys, which are the entity id plus every numeric adhoc name of Unit type. It
' also expands compute-method references into variable/value pairs through
' getComputeMethodVariables. LoadAdhocStringPairs walks those groups in key order and pulls out
' each group's QF factor. It then writes counts, names and real values, followed by a second
' record that lists every key. If an exception occurs, getAdhocParms returns what it has built so
' far, while LoadAdhocStringPairs returns Nothing.
Imports Autodesk.AutoCAD.DatabaseServices

Module moduleLoadAdhocs

    ''' <summary>
    ''' Rebuilt by every getAdhocParms call and handed to the caller, so the caller holds the same
    ''' list object this field points at until the next call.
    ''' </summary>
    Private Parms As SortedList

    ''' <summary>
    ''' Shared instance whose getComputeMethod supplies the formula text for compute-method
    ''' references.
    ''' </summary>
    Public udefs As New UnitDefinitions

    ''' <summary>
    ''' The entity id key is added first, and if the id is Nothing, Add throws and an empty list is
    ''' returned. Keys are iterated in SortedList's sorted order, not in input order.
    ''' </summary>
    Public Function getAdhocParms(ByVal _ea As EntityAttributes) As SortedList
        Parms = New SortedList

        Try
            Parms.Add(_ea.Id, New List(Of NameValuePair))
            If _ea.Adhocs Is Nothing Then Exit Try

            ' First pass: an adhoc whose unquoted name is a number and whose code is 3 becomes a
            ' key. The key is added once even if several entries share that name.
            For Each AdHocUnits As Adhoc In _ea.Adhocs
                If isNumber(Unquote(AdHocUnits.Name)) Then
                    If AdHocUnits.Type = 3 Then
                        If Not Parms.Contains(Unquote(AdHocUnits.Name)) Then ' Parm Not defined yet
                            Parms.Add(Unquote(AdHocUnits.Name), New List(Of NameValuePair))
                        End If
                    End If
                End If
            Next

            ' Second pass: Numeric or Quantity entries with non-numeric names go straight into the
            ' entity id's list as (name, value). For example, qf with "2.5" becomes ("qf", "2.5").
            For Each AdHocName As Adhoc In _ea.Adhocs
                If isNotNumber(Unquote(AdHocName.Name)) Then
                    If AdHocName.Type = 2 Or AdHocName.Type = 5 Then
                        CType(Parms.Item(_ea.Id), List(Of NameValuePair)).Add(New NameValuePair(Unquote(AdHocName.Name), Unquote(AdHocName.Value)))
                    End If
                End If
            Next

            ' Third pass: for each key, entries with the same unquoted name are paired in input
            ' order. A code 2 or 5 value supplies the number, and a code 3 value supplies the text
            ' stored as the pair's name. For example, key "100" with Unit "LF" followed by Numeric
            ' "25" yields ("LF", "25").
            Dim en = Parms.GetEnumerator()
            While en.MoveNext()
                Dim de As DictionaryEntry = CType(en.Current(), DictionaryEntry)

                Dim strName As String = ""
                Dim strValue As String = ""
                For Each ah As Adhoc In _ea.Adhocs
                    If Unquote(ah.Name) = de.Key Then
                        Select Case ah.Type
                            Case 2, 5    '// numeric or quantity values
                                ' create or update adhoc params
                                strName = Trim(Unquote(ah.Value))
                            Case 3
                                strValue = Trim(Unquote(ah.Value))

                                ' check for compute method
                                ' CM looks like this:
                                ' 1037.37*((E_DB_CURBLENGTH+2.5)/20)*E_QF = E_DB_SIDE_AREA
                                If InStr(strValue, ":") > 0 Or InStr(strValue, "=") > 0 Then
                                    ' The first token names the compute method, and the remaining
                                    ' tokens are paired in order with its variables. "CM:3:4" with
                                    ' variables a and b adds (a, "3") and (b, "4"). '-' is a
                                    ' delimiter, so "CM:-2" yields "2". With fewer values than
                                    ' variables, the extra variables get no pair.
                                    Dim delim() As Char = {":"c, "="c, "*"c, "+"c, "-"c, "/"c, "{"c, "}"c, "["c, "]"c, "("c, ")"c}
                                    Dim CMSplit() As String = strValue.Split(delim, StringSplitOptions.RemoveEmptyEntries)
                                    If CMSplit.Length > 1 Then
                                        Dim vars As List(Of String) = getComputeMethodVariables(udefs.getComputeMethod(CMSplit(0)))

                                        Dim valueIndex As Integer = 1
                                        For Each v As String In vars
                                            If valueIndex >= CMSplit.Length Then Exit For
                                            CType(Parms.Item(de.Key), List(Of NameValuePair)).Add(
                                                New NameValuePair(v, CMSplit(valueIndex))
                                            )
                                            valueIndex += 1
                                        Next
                                    End If
                                    ' Clearing both prevents the compute-method text itself from
                                    ' being paired, or from being added with "0" after the loop.
                                    strValue = ""
                                    strName = ""
                                End If
                        End Select
                    End If

                    ' A pair is emitted as soon as both halves are present, and then both are
                    ' reset. A later unit and number for the same key therefore start a new pair.
                    If strValue <> "" AndAlso
                            strName <> "" Then
                        CType(Parms.Item(de.Key), List(Of NameValuePair)).Add(
                            New NameValuePair(strValue, strName)
                        )
                        strName = ""
                        strValue = ""

                    End If
                Next
                ' Unit text left without a number after the last entry is still kept, with "0" as
                ' its value.
                If strValue <> "" Then
                    CType(Parms.Item(de.Key), List(Of NameValuePair)).Add(
                        New NameValuePair(strValue, "0")
                    )

                End If
            End While

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Catch ex As Exception

        End Try
        Return Parms
    End Function

    ''' <summary>
    ''' Returns the lower-cased operands found between the first "=" and the next "=" (or the end),
    ''' dropping numeric tokens and any token containing "element_". Tokens are not trimmed, so
    ''' surrounding spaces stay in the names. For example, "x=a*(b+2)" gives a and b. A formula with
    ''' no "=" throws inside the Try and yields an empty list.
    ''' </summary>
    Private Function getComputeMethodVariables(ByVal ComputeMethod As String) As List(Of String)
        Dim vars As New List(Of String)
        Try
            Dim tokens As String()
            Dim delim() As Char = "*/-+()[]".ToCharArray
            tokens = ComputeMethod.Split({"="}, StringSplitOptions.None)

            tokens = tokens(1).Split(delim, StringSplitOptions.RemoveEmptyEntries)

            For Each v As String In tokens
                v = v.ToLower
                If InStr(v, "element_") < 1 Then
                    If Not IsNumeric(v) Then
                        vars.Add(v)
                    End If
                End If
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Catch ex As Exception

        End Try
        Return vars
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing entity or when any step throws, such as CDbl on a value that
    ''' is not a number. The caller gets either the full sequence or nothing.
    ''' </summary>
    Public Function LoadAdhocStringPairs(ByVal _ea As EntityAttributes) As StringPairs
        Dim sp As New StringPairs
        If _ea Is Nothing Then Return Nothing

        Dim adhocParms As SortedList = getAdhocParms(_ea)
        Try
            Dim icount As Integer = 0

            Dim en = adhocParms.GetEnumerator()
            While en.MoveNext()
                Dim de As DictionaryEntry = CType(en.Current(), DictionaryEntry)
                icount += CType(de.Value, List(Of NameValuePair)).Count
            End While

            ' The parameter record is written only when at least one group holds a pair. The
            ' pay-item data record below is written either way.
            If icount > 0 Then

                sp.Add(New myStringPair(CInt(DxfCode.Start), "AeccUiQTOPayItemFormulaParameters"))
                sp.Add(New myStringPair(CInt(DxfCode.Int16), "1"))
                ' The group count follows the "1" marker. Each group then writes its key, its pair
                ' count, its pairs and a closing QF entry.
                sp.Add(New myStringPair(CInt(DxfCode.Int16), adhocParms.Count))

                Dim parmEntry As DictionaryEntry
                For Each parmEntry In adhocParms
                    sp.Add(New myStringPair(CInt(DxfCode.ExtendedDataAsciiString), parmEntry.Key))
                    Dim QF As String = "0"
                    Dim qfPair As NameValuePair = Nothing
                    For Each nvp As NameValuePair In CType(parmEntry.Value, List(Of NameValuePair))
                        ' Matched case-insensitively, and if several qf pairs exist, the last one
                        ' wins. Its value is also written to the entity's QuantityFactor, which
                        ' keeps it after the call and uses it as the fallback for later groups
                        ' without their own qf.
                        If nvp.Name.ToLower = "qf" Then
                            QF = nvp.Value
                            _ea.QuantityFactor = nvp.Value
                            qfPair = nvp ' must keep it like this because I can not lose the fact that it is looking for the qf
                        End If

                    Next
                    ' Removed so the QF is not written twice, once as an ordinary pair and again
                    ' as the closing QF entry.
                    If qfPair IsNot Nothing Then
                        CType(parmEntry.Value, List(Of NameValuePair)).Remove(qfPair)
                    End If

                    ' The +1 counts the QF entry that is always appended after the pairs.
                    sp.Add(New myStringPair(CInt(DxfCode.Int16), CType(parmEntry.Value, List(Of NameValuePair)).Count + 1))

                    For Each nvp As NameValuePair In CType(parmEntry.Value, List(Of NameValuePair))
                        sp.Add(New myStringPair(CInt(DxfCode.ExtendedDataAsciiString), nvp.Name))
                        sp.Add(New myStringPair(CInt(DxfCode.ExtendedDataReal), CDbl(nvp.Value)))
                    Next

                    ' QF text that Val reads as 0, such as absent or non-numeric text, falls back
                    ' to the entity's factor. Only values above 1 are written as given. Anything
                    ' else, for example "0.5" or "1", is written as 1.0.
                    If Val(QF) = 0 Then QF = CStr(Val(_ea.QuantityFactor))
                    If Val(QF) > 1 Then
                        sp.Add(New myStringPair(CInt(DxfCode.ExtendedDataAsciiString), "QF"))
                        sp.Add(New myStringPair(CInt(DxfCode.ExtendedDataReal), Val(QF)))
                    Else
                        sp.Add(New myStringPair(CInt(DxfCode.ExtendedDataAsciiString), "QF"))
                        sp.Add(New myStringPair(CInt(DxfCode.ExtendedDataReal), 1.0))
                    End If

                Next

            End If
            ' For each key in sorted order, a 2 marker is written, followed by the key.
            sp.Add(New myStringPair(CInt(DxfCode.Start), "AeccUiQTOEntityPayItemData"))

            Dim en2 = adhocParms.GetEnumerator()
            While en2.MoveNext()
                Dim de As DictionaryEntry = CType(en2.Current(), DictionaryEntry)
                sp.Add(New myStringPair(CInt(DxfCode.Int16), "2"))
                sp.Add(New myStringPair(CInt(DxfCode.ExtendedDataAsciiString), de.Key))
            End While
            Return sp
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Catch ex As Exception

        End Try
        Return Nothing

    End Function

End Module
