' Converts a parsed LandXML document into two survey text outputs: an SRV file of one-line point
' records with BEGIN/END chain blocks, and a KCP file of tagged point and chain records. The
' function first gathers every CgPoint that has a geometry value into a name-keyed SortedList,
' building each point's SRV line in advance. It then writes those points to both files in key
' order, and finally walks the PlanFeatures, resolving each chain's point names back through the
' same list. Four flags choose which sections are written, and problems are logged to wlog as
' errors or warnings rather than stopping the run.
Imports LandXMLNamespace

Module modConvert2CAiCE
    ''' <summary>
    ''' Returns True when any error was logged; warnings alone return False. The z text becomes the
    ''' elevation for points with two coordinates. When WindowsFormEnabled is set, frmMain must
    ''' expose the four check boxes and ToolStripProgressBar1, which is stepped three times.
    ''' </summary>
    Friend Function _Convert2CAiCE(ByVal lxml As LandXML, ByVal fout_SRV As String, ByVal fout_KCP As String, ByVal wlog As IO.StreamWriter, ByVal z As String, ByVal frmMain As Object, ByVal WindowsFormEnabled As Boolean) As Boolean

        Dim bErrorsExist As Boolean = False
        Dim pointdata As PointValue
        Dim pointlist As SortedList
        Dim bWarningsExist As Boolean = False
        ' All four flags start True, so without a form every points and chains section is
        ' converted.
        Dim bConvertSRVPoints As Boolean = True
        Dim bConvertSRVChains As Boolean = True
        Dim bConvertKCPPoints As Boolean = True
        Dim bConvertKCPChains As Boolean = True
        ' frmMain is typed Object, so these member calls are late-bound and resolved by name at
        ' run time.
        If WindowsFormEnabled Then
            bConvertSRVPoints = frmMain.CheckBoxSVRPoints.Checked
            bConvertSRVChains = frmMain.CheckBoxSRVChains.Checked
            bConvertKCPPoints = frmMain.CheckBoxKCPPoints.Checked
            bConvertKCPChains = frmMain.CheckBoxKCPChains.Checked
            frmMain.ToolStripProgressBar1.PerformStep()
        End If
        ' SortedList orders its keys with the default comparer, so string point names sort as text
        ' (for example "10" before "2"), and that order drives the point output below.
        pointlist = New SortedList

        pointdata = Nothing

        If Not lxml.CgPoints Is Nothing Then
            For Each cgps As CgPoints In lxml.CgPoints
                If Not cgps Is Nothing Then
                    For Each obj As Object In cgps.Items
                        ' TryCast yields Nothing for items that are not CgPoint, so other item
                        ' types in the collection are skipped silently.
                        Dim itm As CgPoint = TryCast(obj, CgPoint)
                        If Not itm Is Nothing Then
                            Try
                                ' A point without pointGeometry never enters pointlist, so any
                                ' chain that names it later reports it as not defined.
                                If Not (itm.pointGeometry Is Nothing) Then
                                    pointdata = New PointValue(itm.name, Compress(itm.Value))
                                    ' Only the first character is kept, in upper case; an empty
                                    ' pointGeometry makes Substring throw, which the catch below
                                    ' logs as FAILED.
                                    pointdata.Geometry = itm.pointGeometry.Substring(0, 1).ToUpper

                                    If Not itm.DTMAttribute Is Nothing Then
                                        pointdata.Attribute = itm.DTMAttribute.Substring(0, 1).ToUpper
                                    End If
                                    pointdata.Zone = itm.zoneNumber
                                    pointdata.Desc = itm.desc
                                    pointdata.Code = itm.code
                                    ' The SRV record is built as fields joined by spaces. For
                                    ' example, geometry "S", attribute "R", zone "1", three
                                    ' coordinates {"500.0","200.0","10.0"}, code "12", name "P7"
                                    ' and desc "TREE" give "S R 1 200.0 500.0 10.0 12 P7 TREE".
                                    pointdata.Command = pointdata.Geometry & " "
                                    pointdata.Command &= pointdata.Attribute & " "
                                    pointdata.Command &= pointdata.Zone & " "
                                    ' Status is assigned by PointValue from the compressed value.
                                    ' The log messages tie Warning to a single coordinate value
                                    ' and Error to none.
                                    Select Case pointdata.Status
                                        Case PointValue.PointStatus.Normal2pt
                                            ' Coors(1) is written before Coors(0), with two spaces
                                            ' between them, and z is appended as the elevation. If
                                            ' z is empty, the line already ends with the space
                                            ' after Coors(0); otherwise the extra space keeps the
                                            ' code field separated.
                                            pointdata.Command &= pointdata.Coors(1) & "  " & pointdata.Coors(0) & " " & z
                                            If z <> "" Then
                                                pointdata.Command &= " "
                                            End If
                                        Case PointValue.PointStatus.Normal3pt
                                            pointdata.Command &= pointdata.Coors(1) & " " & pointdata.Coors(0) & " " & pointdata.Coors(2) & " "
                                        Case PointValue.PointStatus.Warning
                                            pointdata.Command &= pointdata.Coors(0) & " "
                                            wlog.WriteLine(" WARNING: Point " & itm.name & " contains a SINGLE value for coordinate data.")
                                            bWarningsExist = True
                                        ' An Error point gets no coordinates in its Command but is
                                        ' still stored, so it can appear in chains and in the KCP
                                        ' file.
                                        Case PointValue.PointStatus.Error
                                            wlog.WriteLine(" ERROR: Point " & itm.name & " contains a NO values for coordinate data.")
                                            bErrorsExist = True
                                    End Select
                                    ' A missing code is written as -1, so the name and desc still
                                    ' fall in their usual positions.
                                    If itm.code Is Nothing Then
                                        pointdata.Command &= "-1 "
                                    Else
                                        pointdata.Command &= itm.code & " "
                                    End If
                                    pointdata.Command &= itm.name & " "

                                    pointdata.Command &= itm.desc

                                    ' The first definition of a name wins; later duplicates are
                                    ' only logged.
                                    If Not pointlist.Contains(itm.name) Then
                                        pointlist.Add(itm.name, pointdata)
                                    Else
                                        wlog.WriteLine(" WARNING: Duplicate point entry for " & itm.name & ".")
                                        bWarningsExist = True

                                    End If

                                Else
                                    wlog.WriteLine(" WARNING: Geometry value missing for Point " & itm.name & ".")
                                    bWarningsExist = True

                                End If
                            Catch ex As Exception
                                ' Failures are caught per point, so one bad point does not stop
                                ' the rest.
                                wlog.WriteLine(" FAILED: Could not process point " & itm.name & ". Reason: " & ex.Message)
                                bErrorsExist = True
                            End Try

                        End If
                    Next
                End If
            Next
        End If
        If WindowsFormEnabled Then frmMain.ToolStripProgressBar1.PerformStep()

        ' This is only a log header; the SRV file below is created whether or not its flags are
        ' set.
        If bConvertSRVPoints Or bConvertSRVChains Then
            wlog.WriteLine("Converting to CAiCE SRV - " & fout_SRV)
            wlog.WriteLine(vbLf & "Note: Only Survey Chains and Points are converted to CAiCE data." & vbLf)
        End If

        ' Both writers overwrite any existing file (append False), and each file exists even when
        ' its flags are off; empty files are removed after the writers close.
        Using w As New IO.StreamWriter(fout_SRV, False)
            If bConvertKCPPoints Or bConvertKCPChains Then
                wlog.WriteLine("Converting to CAiCE KCP - " & fout_KCP)
                wlog.WriteLine(vbLf & "Note: Only Survey Chains and Points are converted to CAiCE data." & vbLf)
            End If

            Using wk As New IO.StreamWriter(fout_KCP, False)
                '*** Write off points ***

                For Each pointdefs As DictionaryEntry In pointlist
                    Try
                        pointdata = DirectCast(pointdefs.Value, PointValue)
                        If bConvertSRVPoints Then
                            Select Case pointdata.Status
                                ' Error points are left out of the SRV file but still get a KCP
                                ' block with zero coordinates.
                                Case PointValue.PointStatus.Normal2pt, PointValue.PointStatus.Normal3pt
                                    w.WriteLine(pointdata.Command)
                                Case PointValue.PointStatus.Warning
                                    w.WriteLine(pointdata.Command)
                                    ' When SRV points are on, a single-value point is logged a
                                    ' second time here, after the warning from the collection
                                    ' pass.
                                    wlog.WriteLine(" WARNING: Point " & pointdata.Name & " contains a SINGLE value for coordinate data.")
                                    bWarningsExist = True
                                Case PointValue.PointStatus.Error
                                    wlog.WriteLine(" ERROR: Point " & pointdata.Name & " contains NO values for coordinate data.")
                                    bErrorsExist = True
                            End Select
                        End If
                        If bConvertKCPPoints Then
                            wk.WriteLine("*** SURVEY POINT ***")
                            wk.WriteLine("PN: " & pointdata.Name)
                            ' As in the SRV line, Coors(1) becomes XC and Coors(0) becomes YC.
                            ' Two-value points get no ZC line.
                            If pointdata.Status = PointValue.PointStatus.Normal3pt Then
                                wk.WriteLine("XC: " & pointdata.Coors(1))
                                wk.WriteLine("YC: " & pointdata.Coors(0))
                                wk.WriteLine("ZC: " & pointdata.Coors(2))
                            Else
                                If pointdata.Status = PointValue.PointStatus.Normal2pt Then
                                    wk.WriteLine("XC: " & pointdata.Coors(1))
                                    wk.WriteLine("YC: " & pointdata.Coors(0))
                                Else
                                    wk.WriteLine("XC: 0.0")
                                    wk.WriteLine("YC: 0.0")
                                    wk.WriteLine("ZC: 0.0")
                                End If
                            End If
                            ' VB Trim returns an empty string for Nothing, so unset fields simply
                            ' leave their tag line out.
                            If Trim(pointdata.Zone) <> "" Then
                                wk.WriteLine("ZN: " & pointdata.Zone)
                            End If

                            ' JN and AN are always written as 0 for every point block.
                            wk.WriteLine("JN: 0")

                            If Trim(pointdata.Attribute) <> "" Then
                                wk.WriteLine("AT: " & pointdata.Attribute)
                            End If

                            If Trim(pointdata.Geometry) <> "" Then
                                wk.WriteLine("GM: " & pointdata.Geometry)
                            End If

                            If Trim(pointdata.Code) <> "" Then
                                wk.WriteLine("FC: " & pointdata.Code)
                            End If

                            wk.WriteLine("AN: 0")

                            ' CM and PD lines are written trimmed, and only when they are not
                            ' blank.
                            If Trim(pointdata.CM) <> "" Then wk.WriteLine("CM: " & Trim(pointdata.CM))
                            If Trim(pointdata.PD) <> "" Then wk.WriteLine("PD: " & Trim(pointdata.PD))
                        End If

                    Catch ex As Exception
                        wlog.WriteLine(" FAILED: Could not process point data for " & pointdefs.Key & ". Reason: " & ex.Message)
                        bErrorsExist = True
                    End Try

                Next
                If WindowsFormEnabled Then frmMain.ToolStripProgressBar1.PerformStep()

                '*** Write chains to srv and kcp ***

                Dim tmpFeatureName As String
                ' These values carry over between chains; each chain overwrites them before they
                ' are used.
                Dim stationValue As String = ""
                Dim EntityCode As String = ""
                Dim DTMAttributeCode As String = ""

                If bConvertKCPChains Or bConvertSRVChains Then


                    If Not lxml.PlanFeatures Is Nothing Then
                        Try
                            For Each pflist As PlanFeatures In lxml.PlanFeatures
                                ' "..." serves as a sentinel meaning no chain has been processed
                                ' in this PlanFeatures list yet. It is reset per list, not per
                                ' feature, and is checked before header fields are set and before
                                ' the KCP write.
                                tmpFeatureName = "..."
                                For Each pf As PlanFeature In pflist.PlanFeature
                                    Try

                                        Dim bChainDefined As Boolean = False

                                        ' The bucket gathers the feature desc, a tab-prefixed
                                        ' field note and every chain desc. Its Descriptions and
                                        ' Comments are later copied onto cDefChain for the KCP
                                        ' output.
                                        Dim dcbucket As New PointValue.DCBucket
                                        If Not pf.desc Is Nothing Then dcbucket.Concatenate(pf.desc)
                                        If Not pf.FieldNote Is Nothing Then dcbucket.Concatenate(vbTab & pf.FieldNote)

                                        Dim cDefChain As New PointValue.SurveyChain(pf.name)

                                        If Not pf.CoordGeom Is Nothing Then
                                            If Not pf.CoordGeom.Items Is Nothing Then

                                                ' Only items whose run-time type is exactly
                                                ' CoordGeom.Chain are handled; other geometry items
                                                ' are skipped, and the chain members are read
                                                ' through late binding.
                                                For Each chain As Object In pf.CoordGeom.Items

                                                    '*** Populate chain object from survey chain values ***

                                                    If chain.GetType Is GetType(CoordGeom.Chain) Then

                                                        If chain Is Nothing Then
                                                            wlog.WriteLine(" ERROR: A chain in plan feature named " & pf.name & " is empty.")

                                                        Else

                                                            EntityCode = Trim(chain.code)
                                                            If EntityCode Is Nothing Then EntityCode = "-1"
                                                            ' Val reads the leading number, so "125.5" becomes
                                                            ' "125.5000" and non-numeric text becomes "0.0000".
                                                            ' On the next step, a chain without DTMAttribute
                                                            ' throws, and the catch for the plan feature then
                                                            ' abandons the rest of that feature.
                                                            stationValue = Format(Val(chain.station), "0.0000")

                                                            '*** Pick up chain attribute to be used for kcp file

                                                            DTMAttributeCode = chain.DTMAttribute.Substring(0, 1).ToUpper

                                                            ' The chain desc goes both into the bucket and onto
                                                            ' the end of the BEGIN line.
                                                            If Not chain.desc Is Nothing Then dcbucket.Concatenate(chain.desc)

                                                            '*** Handle srv/kcp definitions from parsed chain attributes ***

                                                            Dim chaindefinition As New List(Of String)
                                                            ' For example, feature "EP", attribute "R", zone
                                                            ' "1", station "125.5000", code "12" and desc "edge"
                                                            ' produce "BEGIN EP R 1 125.5000 12 edge".
                                                            chaindefinition.Add("BEGIN " & pf.name & " " & DTMAttributeCode & " " & chain.zone & " " & stationValue & " " & EntityCode & " " & chain.desc)

                                                            '*** 1. Handle chain data for end user's srv file ***

                                                            If StrComp(tmpFeatureName, Trim(pf.name), CompareMethod.Text) <> 0 Then
                                                                ' The KCP header fields come from the first chain of
                                                                ' a feature. They are skipped when the previous
                                                                ' feature in the same list had the same name,
                                                                ' compared without regard to case.
                                                                cDefChain.Sta = stationValue
                                                                cDefChain.Zone = chain.zone
                                                                cDefChain.Attr = DTMAttributeCode
                                                                cDefChain.Code = EntityCode
                                                            End If

                                                            ' Each chain adds one group of point names joined by
                                                            ' commas to the chain's point list.
                                                            cDefChain.Points.Add((Condense(Compress(chain.Value))).Replace(" ", ","))
                                                            tmpFeatureName = Trim(pf.name)

                                                            '*** 2. Handle chain Value information for end user's kcp file ***

                                                            Dim vals() As String = Split(Compress(chain.Value), " ")

                                                            ' Each space-separated token is looked up by name in
                                                            ' pointlist.
                                                            For Each cpoint As String In vals

                                                                Try

                                                                    ' Found points have their prebuilt SRV record
                                                                    ' appended even when their status is Error or
                                                                    ' Warning; those cases are logged as errors.
                                                                    If pointlist.Contains(cpoint) Then
                                                                        pointdata = DirectCast(pointlist.Item(cpoint), PointValue)

                                                                        Select Case pointdata.Status
                                                                            Case PointValue.PointStatus.Error
                                                                                wlog.WriteLine(" ERROR: Point " & cpoint & " in Chain " & pf.name & " has no xy coordinates defined.")
                                                                                bErrorsExist = True

                                                                            Case PointValue.PointStatus.Warning
                                                                                wlog.WriteLine(" ERROR: Point " & cpoint & " in Chain " & pf.name & " has only elevation defined.")
                                                                                bErrorsExist = True

                                                                        End Select

                                                                        chaindefinition.Add(pointdata.Command)
                                                                        ' bChainDefined is scoped to the feature, so once
                                                                        ' any point of any chain resolves, later chains of
                                                                        ' that feature are also written.
                                                                        bChainDefined = True
                                                                    Else
                                                                        ' Consecutive spaces in the compressed value produce
                                                                        ' empty tokens, which are reported here.
                                                                        If Trim(cpoint) = "" Then
                                                                            wlog.WriteLine(" ERROR: Empty partial chain. Chain " & pf.name & " may be incomplete.")
                                                                        Else
                                                                            wlog.WriteLine(" ERROR: Point " & cpoint & " in chain is not defined. Chain " & pf.name & " will not be output.")
                                                                        End If
                                                                        bErrorsExist = True
                                                                    End If
                                                                Catch ex As Exception
                                                                    wlog.WriteLine(" FAILED: Point " & cpoint & " is invalid or missing. Reason: " & ex.Message)
                                                                    bErrorsExist = True
                                                                End Try
                                                            Next
                                                            ' The whole block, from BEGIN through END, is
                                                            ' written to SRV at once below, or dropped if no
                                                            ' point resolved.
                                                            chaindefinition.Add("END")

                                                            '*** Write the end user's srv file contents ***

                                                            If bChainDefined And bConvertSRVChains Then
                                                                For Each l As String In chaindefinition
                                                                    w.WriteLine(l)
                                                                Next
                                                            End If
                                                        End If
                                                    End If
                                                Next

                                                '*** Write the end user's kcp file contents ***

                                                If tmpFeatureName <> "..." Then

                                                    ' Once any chain has set tmpFeatureName in this
                                                    ' list, this test also passes for every later
                                                    ' feature in the list.
                                                    If Not dcbucket.Descriptions = "" Then cDefChain.Description = dcbucket.Descriptions
                                                    If Not dcbucket.Comments = "" Then cDefChain.Comments = dcbucket.Comments

                                                    ' The KCP chain record is written once per feature,
                                                    ' after all its chains have been gathered.
                                                    If bChainDefined And bConvertKCPChains Then cDefChain.Write(wk)
                                                End If

                                            Else
                                                ' A feature with CoordGeom but no items is only
                                                ' logged as INFORM, while a feature with no
                                                ' CoordGeom logs nothing.
                                                wlog.WriteLine(" INFORM: No chain geometry defined for " & pf.name & ".")
                                            End If
                                        End If

                                    Catch ex As Exception
                                        ' This catch ends the current feature only, so processing
                                        ' continues with the next one.
                                        wlog.WriteLine(" FAILED: Could not process geometry for " & pf.name & ". Reason: " & ex.Message)
                                        bErrorsExist = True
                                    End Try
                                Next
                            Next
                        Catch ex As Exception
                            ' An exception escaping the per-feature handler stops every remaining
                            ' feature and list.
                            wlog.WriteLine(" FAILED: Could not process LandXML Plan Features. Reason: " & ex.Message)
                            bErrorsExist = True
                        End Try
                    Else
                        ' If the document has no PlanFeatures at all, a warning is logged and no
                        ' chains are written.
                        wlog.WriteLine(" WARNING: No Plan Features found in data.")
                        bWarningsExist = True
                    End If
                End If

                ' FileInfo reads the length on disk while wk is still open, so the writer is flushed
                ' first: a KCP file with any record ends with the END line.
                wk.Flush()
                Dim fi As New System.IO.FileInfo(fout_KCP)
                If fi.Length > 0 Then wk.WriteLine("*** END ***")
                wk.Close()
            End Using
            ' Both writers are closed here, before the files are measured for the cleanup below.
            w.Close()
        End Using

        Try
            ' A zero-length file, such as one whose flags were all off, is deleted. A failure
            ' while deleting is ignored.
            Dim fiKCP As New System.IO.FileInfo(fout_KCP)
            If fiKCP.Length = 0 Then
                fiKCP.Delete()
            End If
        Catch ex As Exception

        End Try

        Try
            Dim fiSRV As New System.IO.FileInfo(fout_SRV)
            If fiSRV.Length = 0 Then
                fiSRV.Delete()
            End If
        Catch ex As Exception

        End Try

        ' The blank line separates this conversion's messages from what follows in the log.
        If bErrorsExist Or bWarningsExist Then wlog.WriteLine("")
        ' Warnings affect only the log; the caller sees just the error flag.
        Return bErrorsExist
    End Function

End Module
