Imports LandXMLNamespace

Module modVerifyLandXML
    ''' <summary>
    ''' Checks the document before it is converted and logs what the conversions would stumble on:
    ''' no points, points without a name or without coordinates, duplicate names, plan features
    ''' without chains and chain points that no CgPoint defines. Ends with a count of points, chains,
    ''' errors and warnings. The document is not changed.
    ''' </summary>
    Friend Sub _VerifyLandXML(ByVal lxml As LandXML, ByVal wlog As IO.StreamWriter)

        ' Errors count what would break a conversion; warnings count what still converts. Only
        ' these two counters feed the summary line; INFORM messages are not counted.
        Dim nErrors As Integer = 0
        Dim nWarnings As Integer = 0
        Dim nChains As Integer = 0
        ' Keyed by point name and holding each point's PointValue. It serves both for duplicate
        ' detection and for the chain lookups further down.
        Dim names As New SortedList

        wlog.WriteLine("Verifying LandXML data")
        ' A missing document logs one error and returns before the summary line, so no counts are
        ' written.
        If lxml Is Nothing Then
            wlog.WriteLine(" ERROR: No LandXML data loaded.")
            wlog.WriteLine("")
            Exit Sub
        End If

        If lxml.CgPoints IsNot Nothing Then
            For Each cgps As CgPoints In lxml.CgPoints
                If cgps Is Nothing OrElse cgps.Items Is Nothing Then Continue For
                For Each obj As Object In cgps.Items
                    Dim itm As CgPoint = TryCast(obj, CgPoint)
                    ' Only direct CgPoint items are examined; any other item in a group, including
                    ' a nested group, is passed over.
                    If itm Is Nothing Then Continue For
                    ' This must come before the Contains call, because a SortedList throws on a
                    ' Nothing key; Trim turns Nothing into "", so unnamed points stop here.
                    If Trim(itm.name) = "" Then
                        wlog.WriteLine(" ERROR: A point has no name.")
                        nErrors += 1
                        Continue For
                    End If
                    ' The first point with a name is kept. Later ones are only warned about, and
                    ' their coordinates are not checked.
                    If names.Contains(itm.name) Then
                        wlog.WriteLine(" WARNING: Duplicate point entry for " & itm.name & ".")
                        nWarnings += 1
                        Continue For
                    End If
                    Dim pv As New PointValue(itm.name, Compress(itm.Value))
                    names.Add(itm.name, pv)
                    ' The messages show that Warning covers both zero values and one value, so the
                    ' Compress test below separates them. For example, "" is an error and "100.5"
                    ' is a warning.
                    Select Case pv.Status
                        Case PointValue.PointStatus.Warning
                            If Compress(itm.Value) = "" Then
                                wlog.WriteLine(" ERROR: Point " & itm.name & " contains NO values for coordinate data.")
                                nErrors += 1
                            Else
                                wlog.WriteLine(" WARNING: Point " & itm.name & " contains a SINGLE value for coordinate data.")
                                nWarnings += 1
                            End If
                        Case PointValue.PointStatus.Error
                            wlog.WriteLine(" ERROR: Point " & itm.name & " has more than three coordinate values.")
                            nErrors += 1
                    End Select
                Next
            Next
        End If
        If names.Count = 0 Then
            wlog.WriteLine(" WARNING: No points found in data.")
            nWarnings += 1
        End If

        If lxml.PlanFeatures IsNot Nothing Then
            For Each pflist As PlanFeatures In lxml.PlanFeatures
                If pflist Is Nothing OrElse pflist.PlanFeature Is Nothing Then Continue For
                For Each pf As PlanFeature In pflist.PlanFeature
                    ' A feature without geometry is only reported; it adds to neither counter.
                    If pf.CoordGeom Is Nothing OrElse pf.CoordGeom.Items Is Nothing Then
                        wlog.WriteLine(" INFORM: No chain geometry defined for " & pf.name & ".")
                        Continue For
                    End If
                    For Each obj As Object In pf.CoordGeom.Items
                        Dim ch As CoordGeom.Chain = TryCast(obj, CoordGeom.Chain)
                        If ch Is Nothing Then Continue For
                        ' Every Chain counts, including empty ones. Lines, curves and other
                        ' geometry items are skipped and not counted.
                        nChains += 1
                        If ch.Value Is Nothing OrElse Compress(ch.Value) = "" Then
                            wlog.WriteLine(" ERROR: Empty partial chain. Chain " & pf.name & " may be incomplete.")
                            nErrors += 1
                            Continue For
                        End If
                        ' Compress leaves single spaces, so Split yields no empty tokens. For
                        ' example, "CP1 CP2 CPX" with CPX undefined gives one error, and a name
                        ' repeated in a chain is reported each time.
                        For Each cpoint As String In Split(Compress(ch.Value), " ")
                            If Not names.Contains(cpoint) Then
                                wlog.WriteLine(" ERROR: Point " & cpoint & " in chain is not defined. Chain " & pf.name & " is incomplete.")
                                nErrors += 1
                            End If
                        Next
                    Next
                Next
            Next
        End If

        ' names.Count holds unique named points, so duplicates and unnamed points are left out.
        wlog.WriteLine(" " & names.Count & " points, " & nChains & " chains, " & nErrors & " errors, " & nWarnings & " warnings.")
        wlog.WriteLine("")
    End Sub

End Module
