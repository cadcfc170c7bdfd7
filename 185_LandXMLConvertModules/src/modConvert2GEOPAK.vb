Imports LandXMLNamespace

Module modConvert2GEOPAK
    ''' <summary>
    ''' Writes the document's points and survey chains as GEOPAK COGO input: one
    ''' "STORE name N northing E easting [EL elevation]" line a point, then one
    ''' "STORE CHAIN name point point ..." line a plan feature, its chains' points in order. Returns
    ''' True only when errors were logged, as _Convert2CAiCE does. frmMain is late-bound; its INP
    ''' check boxes choose points and chains only when WindowsFormEnabled is True. An empty output
    ''' file is deleted.
    ''' </summary>
    Friend Function _Convert2GEOPAK(ByVal lxml As LandXML, ByVal fout_INP As String, ByVal wlog As IO.StreamWriter, ByVal frmMain As Object, ByVal WindowsFormEnabled As Boolean) As Boolean

        ' bErrorsExist is the only value returned. bWarningsExist just decides whether a blank
        ' separator line ends this conversion's log entries.
        Dim bErrorsExist As Boolean = False
        Dim bWarningsExist As Boolean = False
        ' Both default to True, so a run without the form converts points and chains alike. The
        ' late-bound frmMain members are used only when WindowsFormEnabled is True.
        Dim bConvertPoints As Boolean = True
        Dim bConvertChains As Boolean = True
        If WindowsFormEnabled Then
            bConvertPoints = frmMain.CheckBoxINPPoints.Checked
            bConvertChains = frmMain.CheckBoxINPChains.Checked
            frmMain.ToolStripProgressBar1.PerformStep()
        End If

        ' Points keyed by name; the first of duplicate names is kept, as in the CAiCE conversion.
        Dim pointlist As New SortedList
        If lxml.CgPoints IsNot Nothing Then
            For Each cgps As CgPoints In lxml.CgPoints
                If cgps Is Nothing OrElse cgps.Items Is Nothing Then Continue For
                For Each obj As Object In cgps.Items
                    Dim itm As CgPoint = TryCast(obj, CgPoint)
                    If itm Is Nothing OrElse itm.name Is Nothing Then Continue For
                    ' The Contains test comes first because SortedList.Add throws on a key it
                    ' already holds; later duplicates are only logged as warnings.
                    If pointlist.Contains(itm.name) Then
                        wlog.WriteLine(" WARNING: Duplicate point entry for " & itm.name & ".")
                        bWarningsExist = True
                    Else
                        ' PointValue classifies the coordinate text, and the Select below branches
                        ' on the resulting Status.
                        Dim pointdata As New PointValue(itm.name, Compress(itm.Value))
                        pointdata.Code = itm.code
                        pointdata.Desc = itm.desc
                        pointlist.Add(itm.name, pointdata)
                    End If
                Next
            Next
        End If

        ' The log header is written only when something is selected, yet the output file below is
        ' opened and created either way.
        If bConvertPoints Or bConvertChains Then
            wlog.WriteLine("Converting to GEOPAK INP - " & fout_INP)
            wlog.WriteLine(vbLf & "Note: Only Survey Chains and Points are converted to GEOPAK data." & vbLf)
        End If

        ' False overwrites any existing file. The Using block closes the writer before the length
        ' test below reads the file size.
        Using w As New IO.StreamWriter(fout_INP, False)
            If bConvertPoints Then
                For Each pointdefs As DictionaryEntry In pointlist
                    Dim pointdata As PointValue = DirectCast(pointdefs.Value, PointValue)
                    ' LandXML gives northing first, then easting and elevation.
                    Select Case pointdata.Status
                        Case PointValue.PointStatus.Normal2pt
                            w.WriteLine("STORE " & pointdata.Name & " N " & pointdata.Coors(0) & " E " & pointdata.Coors(1))
                        Case PointValue.PointStatus.Normal3pt
                            w.WriteLine("STORE " & pointdata.Name & " N " & pointdata.Coors(0) & " E " & pointdata.Coors(1) & " EL " & pointdata.Coors(2))
                        Case PointValue.PointStatus.Warning
                            wlog.WriteLine(" WARNING: Point " & pointdata.Name & " contains a SINGLE value for coordinate data and is not written to GEOPAK.")
                            bWarningsExist = True
                        Case Else
                            wlog.WriteLine(" ERROR: Point " & pointdata.Name & " contains NO values for coordinate data.")
                            bErrorsExist = True
                    End Select
                Next
            End If
            If WindowsFormEnabled Then frmMain.ToolStripProgressBar1.PerformStep()

            If bConvertChains Then
                ' A missing PlanFeatures list is only a warning, so it alone leaves the result
                ' False.
                If lxml.PlanFeatures Is Nothing Then
                    wlog.WriteLine(" WARNING: No Plan Features found in data.")
                    bWarningsExist = True
                Else
                    For Each pflist As PlanFeatures In lxml.PlanFeatures
                        If pflist Is Nothing OrElse pflist.PlanFeature Is Nothing Then Continue For
                        For Each pf As PlanFeature In pflist.PlanFeature
                            If pf.CoordGeom Is Nothing OrElse pf.CoordGeom.Items Is Nothing Then
                                wlog.WriteLine(" INFORM: No chain geometry defined for " & pf.name & ".")
                                Continue For
                            End If
                            Dim chainpoints As New List(Of String)
                            ' Only Chain items of the geometry are read; any other item type is
                            ' skipped without a message.
                            For Each chain As Object In pf.CoordGeom.Items
                                Dim ch As CoordGeom.Chain = TryCast(chain, CoordGeom.Chain)
                                If ch Is Nothing Then Continue For
                                ' Splitting on single spaces gives "" for a leading, trailing or
                                ' empty piece. "" is not a point key, so it falls to the
                                ' empty-chain error. Example: pieces "1 2 3" and "3 4" give the
                                ' chain 1 2 3 4.
                                For Each cpoint As String In Split(Compress(ch.Value), " ")
                                    If pointlist.Contains(cpoint) Then
                                        Select Case DirectCast(pointlist(cpoint), PointValue).Status
                                            Case PointValue.PointStatus.Normal2pt, PointValue.PointStatus.Normal3pt
                                                ' A chain piece that starts on the point the last one
                                                ' ended on continues it.
                                                If chainpoints.Count = 0 OrElse chainpoints(chainpoints.Count - 1) <> cpoint Then chainpoints.Add(cpoint)
                                            Case Else
                                                wlog.WriteLine(" ERROR: Point " & cpoint & " in Chain " & pf.name & " has no xy coordinates defined.")
                                                bErrorsExist = True
                                        End Select
                                    ElseIf Trim(cpoint) = "" Then
                                        wlog.WriteLine(" ERROR: Empty partial chain. Chain " & pf.name & " may be incomplete.")
                                        bErrorsExist = True
                                    Else
                                        ' An undefined point is left out, but the rest of the
                                        ' chain is still collected and written.
                                        wlog.WriteLine(" ERROR: Point " & cpoint & " in chain is not defined. Chain " & pf.name & " is written without it.")
                                        bErrorsExist = True
                                    End If
                                Next
                            Next
                            ' A chain needs at least two points to be stored. A chain whose points
                            ' were all rejected writes nothing and adds no further message.
                            If chainpoints.Count > 1 Then
                                w.WriteLine("STORE CHAIN " & pf.name & " " & Join(chainpoints.ToArray, " "))
                            ElseIf chainpoints.Count = 1 Then
                                wlog.WriteLine(" WARNING: Chain " & pf.name & " has a single point and is not written to GEOPAK.")
                                bWarningsExist = True
                            End If
                        Next
                    Next
                End If
            End If
            If WindowsFormEnabled Then frmMain.ToolStripProgressBar1.PerformStep()
        End Using

        ' The file is empty when nothing was selected or no point or chain was written. Such a
        ' file is deleted, and any failure to read or delete it is ignored.
        Try
            Dim fiINP As New System.IO.FileInfo(fout_INP)
            If fiINP.Length = 0 Then fiINP.Delete()
        Catch ex As Exception

        End Try

        ' Warnings affect only this separator line, never the returned value.
        If bErrorsExist Or bWarningsExist Then wlog.WriteLine("")
        Return bErrorsExist
    End Function

End Module
