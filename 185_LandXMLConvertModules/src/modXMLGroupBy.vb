Imports LandXMLNamespace

Module modXMLGroupBy
    ''' <summary>
    ''' Returns a copy of the document whose points are regrouped into CgPoints groups by gb:
    ''' UNGROUPED puts every point in one group, FEATURECODE groups by code, POINTGROUP by the name of
    ''' the group the point stood in, DESCCODE by the description code (desc up to its first tab) and
    ''' FEATUREPOINTGROUP by group name and code together. Groups are ordered by their names, points
    ''' keep document order inside a group. Plan features, surfaces, pipe networks and the other
    ''' elements are handed on unchanged. With RemoveSurveyMetadata the Survey nodes are left out, and
    ''' so are the program generated points: those without a pointGeometry, which no field code set.
    ''' The source document is not changed.
    ''' </summary>
    Friend Function _XMLGroupBy(ByVal lxml As LandXML, ByVal gb As GroupBy, ByVal wlog As IO.StreamWriter, ByVal RemoveSurveyMetadata As Boolean) As LandXML

        Dim result As New LandXML
        result.date = lxml.date
        result.time = lxml.time
        result.version = lxml.version
        result.language = lxml.language
        result.readOnly = lxml.readOnly
        result.LandXMLId = lxml.LandXMLId
        result.PlanFeatures = lxml.PlanFeatures
        result.Surfaces = lxml.Surfaces
        result.PipeNetworks = lxml.PipeNetworks
        result.Any = lxml.Any
        If Not RemoveSurveyMetadata Then result.Survey = lxml.Survey

        wlog.WriteLine("Grouping LandXML points by " & gb.ToString)
        If RemoveSurveyMetadata Then wlog.WriteLine(" INFORM: Survey metadata and program generated points are removed.")

        ' Group name to its points; SortedList orders the groups by name.
        Dim groups As New SortedList(StringComparer.OrdinalIgnoreCase)
        Dim removed As Integer = 0
        Dim count As Integer = 0
        Dim pending As New List(Of KeyValuePair(Of String, CgPoint))
        If lxml.CgPoints IsNot Nothing Then
            For Each cgps As CgPoints In lxml.CgPoints
                CollectPoints(cgps, pending)
            Next
        End If

        For Each entry As KeyValuePair(Of String, CgPoint) In pending
            Dim itm As CgPoint = entry.Value
            If RemoveSurveyMetadata AndAlso Trim(itm.pointGeometry) = "" Then
                removed += 1
                Continue For
            End If
            Dim code As String = Trim(itm.code)
            Dim key As String
            Select Case gb
                Case GroupBy.FEATURECODE
                    key = code
                Case GroupBy.POINTGROUP
                    key = entry.Key
                Case GroupBy.DESCCODE
                    Dim pv As New PointValue
                    pv.Desc = If(itm.desc, "")
                    key = Trim(pv.PD)
                Case GroupBy.FEATUREPOINTGROUP
                    key = If(code = "", entry.Key, entry.Key & " - " & code)
                Case Else
                    key = If(lxml.CgPoints IsNot Nothing AndAlso lxml.CgPoints.Length > 0, lxml.CgPoints(0).name, "")
            End Select
            If key Is Nothing Then key = ""
            If Not groups.Contains(key) Then groups.Add(key, New List(Of Object))
            DirectCast(groups(key), List(Of Object)).Add(itm)
            count += 1
        Next

        Dim newgroups As New List(Of CgPoints)
        For Each g As DictionaryEntry In groups
            Dim cg As New CgPoints
            If CStr(g.Key) <> "" Then cg.name = CStr(g.Key)
            cg.Items = DirectCast(g.Value, List(Of Object)).ToArray
            newgroups.Add(cg)
        Next
        If newgroups.Count > 0 Then result.CgPoints = newgroups.ToArray

        wlog.WriteLine(" " & count & " points in " & newgroups.Count & " groups." & If(removed > 0, " " & removed & " program generated points removed.", ""))
        wlog.WriteLine("")
        Return result
    End Function

    ''' <summary>
    ''' Adds the points of a group and of the groups nested in it, each with the name of the
    ''' outermost group that holds it.
    ''' </summary>
    Private Sub CollectPoints(ByVal cgps As CgPoints, ByVal points As List(Of KeyValuePair(Of String, CgPoint)), Optional ByVal groupName As String = Nothing)
        If cgps Is Nothing OrElse cgps.Items Is Nothing Then Exit Sub
        If groupName Is Nothing Then groupName = If(cgps.name, "")
        For Each obj As Object In cgps.Items
            If TypeOf obj Is CgPoint Then
                points.Add(New KeyValuePair(Of String, CgPoint)(groupName, DirectCast(obj, CgPoint)))
            ElseIf TypeOf obj Is CgPoints Then
                CollectPoints(DirectCast(obj, CgPoints), points, groupName)
            End If
        Next
    End Sub

End Module
