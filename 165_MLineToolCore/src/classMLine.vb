' Manages a named set of sublines that are drawn as offset polylines along one picked curve, and
' saves or loads that set as XML through file dialogs. SelectEntity stores the picked curve in
' formMLine.AppVars.CurveEntity, which DetermineOffset, Draw and EraseSelectedEntities all read;
' without it, Draw only reports errors. Draw sorts the sublines and reads the cursor through a
' point monitor. For each subline, DetermineOffset picks the offset curve on the cursor's side,
' then CreatePline chains its pieces into a polyline and trims it between ActualStartingPoint and
' ActualEndingPoint. CalcFormula and ParseStriping pull the trimmed end back to finish on a whole
' stripe when the layer names a dash pattern.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class classMLine
    ''' <summary>
    ''' Set by DetermineOffset to "+" or "-" for the side it last chose, and kept across calls on
    ''' this instance.
    ''' </summary>
    Private side As String = String.Empty
    Public Property Name As String = String.Empty
    ''' <summary>
    ''' Stays Nothing after the parameterless constructor until it is assigned or filled by XML
    ''' deserialization; Draw sorts this list in place, so its order changes after drawing.
    ''' </summary>
    Public Property SubLines As List(Of classSubLine)
    ''' <summary>
    ''' Trim limits used by CreatePline: each generated polyline is cut to the stretch between the
    ''' points on it closest to these two, whichever order they lie in.
    ''' </summary>
    Public Property ActualStartingPoint As Point3d
    Public Property ActualEndingPoint As Point3d
    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to build instances in Open; unlike
    ''' New(name), it leaves SubLines Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(name As String)
        SubLines = New List(Of classSubLine)
        Me.Name = name
    End Sub

    ''' <summary>
    ''' Asks for a file, then writes this whole instance as XML. Returns False when the dialog is
    ''' cancelled; the writer is closed in Finally even when serialization throws, and the exception
    ''' still propagates.
    ''' </summary>
    Public Function Save() As Boolean
        Dim writer As StreamWriter = Nothing
        Dim serializer As XmlSerializer = Nothing
        Dim rtnVal As Boolean = False
        Try
            Dim saveDialog As New Windows.Forms.SaveFileDialog With {
                .Filter = "XML Files (*.xml)|*.xml",
                .RestoreDirectory = True
            }

            If saveDialog.ShowDialog() = DialogResult.OK Then
                serializer = New XmlSerializer(GetType(classMLine))
                Dim fn As String = saveDialog.FileName
                Dim fi As New FileInfo(fn)
                ' Name becomes the chosen file name with its extension, for example road.xml, and
                ' is written into the XML with everything else.
                Name = fi.Name
                ' False overwrites an existing file rather than appending to it.
                writer = New StreamWriter(fn, False)
                serializer.Serialize(writer, Me)
                rtnVal = True
            End If
            Return rtnVal
        Catch ex As Exception
            Throw
        Finally
            If writer IsNot Nothing Then writer.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads a classMLine from a chosen XML file into a temporary object and copies only its
    ''' SubLines onto this instance. Name is taken from the file name, not from the stored value,
    ''' and the trim points are left as they were. Returns False on cancel or when the file does not
    ''' exist.
    ''' </summary>
    Public Function Open() As Boolean
        Dim deserializer As XmlSerializer = Nothing
        Dim rtnVal As Boolean = False
        Dim obj As classMLine = Nothing
        Try
            ' Open a simple file dialog 
            Dim openDialog As New Windows.Forms.OpenFileDialog With {
                .DefaultExt = "xml",
                .Filter = "XML Files (*.xml)|*.xml"
            }

            If openDialog.ShowDialog() = DialogResult.OK Then
                deserializer = New XmlSerializer(GetType(classMLine))
                Dim fi As New FileInfo(openDialog.FileName)

                If fi.Exists Then
                    Using reader As FileStream = fi.OpenRead()
                        obj = CType(deserializer.Deserialize(reader), classMLine)
                        Name = fi.Name
                        SubLines = obj.SubLines
                        rtnVal = True
                    End Using
                End If

            End If
            Return rtnVal
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Prompts for a curve, stores it as the shared CurveEntity and returns the prompt's message,
    ''' or an empty string when nothing usable was picked. Any earlier curve is unhighlighted,
    ''' disposed and cleared first, so only one curve stays highlighted.
    ''' </summary>
    Public Function SelectEntity() As String
        Try
            Dim msg As String = String.Empty
            If formMLine.AppVars.CurveEntity IsNot Nothing Then
                formMLine.AppVars.CurveEntity.Unhighlight()
                formMLine.AppVars.CurveEntity.Dispose()
                formMLine.AppVars.CurveEntity = Nothing
            End If

            Dim doc = Application.DocumentManager.MdiActiveDocument
            Dim db = doc.Database
            Dim ed = doc.Editor
            Using docLock = doc.LockDocument()
                Using tr = db.TransactionManager.StartTransaction
                    Dim prompt1 As String = "Select an object"

                    Dim selEntity = eventPromptForEntityEnding.GetEntity(doc, tr, prompt1)
                    If selEntity IsNot Nothing Then
                        Dim returnCurve = TryCast(selEntity.SelectedObject, Curve)
                        If returnCurve IsNot Nothing Then
                            ' selAlignment becomes Nothing when the picked curve is not a Civil 3D
                            ' alignment.
                            formMLine.selAlignment = TryCast(returnCurve, Autodesk.Civil.DatabaseServices.Alignment)

                            ' When the selection result sets Remove, the id is tracked in
                            ' ExternalCollection; EraseSelectedEntities takes it out again.
                            If selEntity.Remove Then formMLine.AppVars.ExternalCollection.Add(returnCurve.Id)
                            formMLine.AppVars.CurveEntity = returnCurve
                            ed.WriteMessage(vbCrLf & "Selected ..." & vbCrLf)
                            formMLine.AppVars.CurveEntity.Highlight()
                            msg = selEntity.Message
                        Else
                            ed.WriteMessage(vbCrLf &
                                        "No entity selected, or selected entity could not be processed." & vbCrLf)
                        End If
                    End If

                    ' Committed whether or not a curve was picked.
                    tr.Commit()
                End Using
            End Using
            Return msg
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Draws one polyline per subline at the subline offset plus offset, on the side nearest the
    ''' cursor. An error in one subline is only reported and the rest still draw. The transaction is
    ''' committed either way, so lines already added stay, and True is returned.
    ''' </summary>
    Public Function Draw(offset As Double) As Boolean
        Try
            Dim doc = Application.DocumentManager.MdiActiveDocument
            Dim db = doc.Database
            Dim ed = doc.Editor

            Using docLock = doc.LockDocument
                Using tr = db.TransactionManager.StartTransaction
                    Try
                        Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                        Dim btr As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                        ' Sorting in place fixes the order in which sublines are drawn, using
                        ' classSubLine's own comparison.
                        SubLines.Sort()

                        ' The point monitor supplies the cursor position and its projection on the
                        ' curve, which DetermineOffset uses to pick a side. If it fails, the error
                        ' is only written out and drawing goes on with whatever the monitor holds.
                        Dim pointMon As New eventPointMonitor()
                        Dim ip As New Point3d()
                        Try
                            pointMon.CurveEntity = formMLine.AppVars.CurveEntity
                            ed.WriteMessage("Type: " & pointMon.CurveEntity.GetType.Name)
                            ip = pointMon.GetOffset()
                        Catch ex As Exception
                            ed.WriteMessage("Error: " & ex.Message)
                        End Try

                        For Each subL As classSubLine In SubLines
                            Dim offsetCurve As Curve
                            Dim nPline As Polyline
                            Try
                                ' Determine the offset direction
                                offsetCurve = DetermineOffset(subL.Offset + offset, pointMon, doc)
                                nPline = CreatePline(offsetCurve, subL)

                                ' Set layer if LayerInfo is available
                                If subL.Layer <> Nothing Then
                                    ' The layer is applied only when it already exists in the
                                    ' layer table; a missing layer is skipped silently rather than
                                    ' created.
                                    Dim lt = CType(tr.GetObject(doc.Database.LayerTableId, OpenMode.ForWrite), LayerTable)
                                    If lt.Has(subL.Layer) Then
                                        nPline.Layer = subL.Layer
                                    End If
                                End If
                                ' The pay item's XData is attached only when it yields a result
                                ' buffer; when the associated alignment name resolves to an
                                ' alignment, that name is written into the buffer first.
                                If subL.PayItem IsNot Nothing Then
                                    If subL.PayItem.ResultBuffer(Nothing) IsNot Nothing Then
                                        Dim xData As New classXData
                                        Dim rb = subL.PayItem.ResultBuffer(Nothing)
                                        If formMLine.assAlignment IsNot Nothing Then
                                            Dim align = formMLine.GetAlignmentByName(formMLine.assAlignment)
                                            If align IsNot Nothing Then
                                                rb = xData.UpdateXData(rb, align.Name)
                                            End If
                                        End If

                                        ' The XData application name must be registered in the
                                        ' drawing before the buffer can be set on an entity, so
                                        ' registration comes before the assignment.
                                        xData.AddRegAppTableRecord(tr, doc)
                                        nPline.XData = rb
                                    End If
                                End If

                                ' Color index 256 is ByLayer, so color, lineweight and linetype
                                ' all follow the layer.
                                nPline.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                                nPline.LineWeight = LineWeight.ByLayer
                                nPline.Linetype = "ByLayer"
                                ' Plinegen makes the linetype pattern run continuously across
                                ' vertices instead of restarting at each one.
                                nPline.Plinegen = True

                                btr.AppendEntity(nPline)
                                tr.AddNewlyCreatedDBObject(nPline, True)

                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                ' A failure in one subline, including a Nothing curve from
                                ' DetermineOffset, is only reported, and the loop continues with
                                ' the next subline.
                                ed.WriteMessage("Error: " & ex.Message)
                            Catch ex As Exception
                                ed.WriteMessage("Error: " & ex.Message)
                            Finally
                                ' The offset curve is a temporary object owned here, released
                                ' whether or not the polyline was built.
                                If offsetCurve IsNot Nothing Then offsetCurve.Dispose()
                                If nPline IsNot Nothing Then nPline.Dispose()

                            End Try
                        Next


                    Catch ex As Exception
                        ' A failure outside the per-subline loop stops the remaining sublines, yet
                        ' the commit below still keeps what was already added.
                        ed.WriteMessage("Error: " & ex.Message)
                    End Try

                    tr.Commit()
                End Using
            End Using

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns one offset curve into a single lightweight polyline: it explodes the curve into
    ''' segments, chains them end to start, then trims the chain to the start and end limits and
    ''' lets CalcFormula move the end. The curve passed in stays owned by the caller and is not
    ''' disposed here; the other intermediate objects are.
    ''' </summary>
    Private Function CreatePline(c As Curve, l As classSubLine) As Polyline
        ' Explode the curve into individual entities
        Dim exCol As New DBObjectCollection
        Try
            ' Exploding fails for simple curves such as lines, which then serve as their own
            ' single segment.
            c.Explode(exCol)
        Catch ex As Exception
            'If can't explode entity, assume its a line and add to collection
            exCol.Add(c)
        End Try

        ' Take the 1st edge found
        Dim initialEdge As Curve = CType(exCol(0), Curve)

        ' Create a plane
        Dim p As New Plane(New Point3d(0, 0, 0), Vector3d.ZAxis)

        ' Create a polyline and add the initial edge's vertices to it
        Dim pline As New Polyline()
        ' The first edge is taken in its own direction, so its bulge is not reversed; the second
        ' vertex gets bulge 0 until the next edge sets it.
        pline.AddVertexAt(pline.NumberOfVertices, initialEdge.StartPoint.Convert2d(p),
                                  classPLine.BulgeFromCurve(initialEdge, False), 0, 0)
        pline.AddVertexAt(pline.NumberOfVertices, initialEdge.EndPoint.Convert2d(p), 0, 0, 0)
        exCol.Remove(initialEdge)

        ' Starting one above the remaining count lets the loop below run at least once.
        Dim initialCount As Integer = exCol.Count + 1

        Dim lastVertex As Point3d = initialEdge.EndPoint
        If initialEdge IsNot c Then initialEdge.Dispose()

        ' Loop through, until we've added them all
        While exCol.Count > 0 And exCol.Count < initialCount
            initialCount = exCol.Count
            For Each edge As Curve In exCol
                ' Look for an edge that is coincident with our last vertex
                If edge.StartPoint = lastVertex Or edge.EndPoint = lastVertex Then
                    ' Add the vertex
                    Dim bulge As Double = classPLine.BulgeFromCurve(edge, edge.EndPoint = lastVertex)

                    ' The bulge belongs to the vertex that begins the new segment, which is the
                    ' current last vertex.
                    pline.SetBulgeAt(pline.NumberOfVertices - 1, bulge)
                    If edge.StartPoint = lastVertex Then
                        lastVertex = edge.EndPoint
                    Else
                        lastVertex = edge.StartPoint
                    End If

                    pline.AddVertexAt(pline.NumberOfVertices,
                                              lastVertex.Convert2d(p),
                                              0, 0, 0)

                    ' Remove the edge and bail off the for loop
                    exCol.Remove(edge)
                    If edge IsNot c Then edge.Dispose()
                    ' Leaving the For Each is required after removing an item from the collection
                    ' it enumerates.
                    Exit For
                End If
            Next
        End While
        For Each leftEdge As DBObject In exCol
            If leftEdge IsNot c Then leftEdge.Dispose()
        Next

        ' Ensure we have a correct start and end point
        Dim startPoint As Point3d
        Dim endPoint As Point3d
        'Here we need to take into account that the selected entity may not have the same start and end point as the endingpoint selected
        If pline.GetDistAtPoint(pline.GetClosestPointTo(ActualStartingPoint, False)) >
               pline.GetDistAtPoint(pline.GetClosestPointTo(ActualEndingPoint, False)) Then
            startPoint = pline.GetClosestPointTo(ActualEndingPoint, False)
            endPoint = pline.GetClosestPointTo(ActualStartingPoint, False)
        Else
            startPoint = pline.GetClosestPointTo(ActualStartingPoint, False)
            endPoint = pline.GetClosestPointTo(ActualEndingPoint, False)
        End If

        endPoint = CalcFormula(l, pline, startPoint, endPoint)

        Dim trimPoints As New Point3dCollection
        trimPoints.Add(startPoint)
        trimPoints.Add(endPoint)

        ' Splitting at two interior points gives three pieces, and the middle one is kept. When a
        ' limit coincides with an end of the polyline there are two pieces, and the one inside the
        ' limits is chosen by which end matches. A single piece means the limits are the
        ' polyline's own ends.
        Dim splitColl As DBObjectCollection = pline.GetSplitCurves(trimPoints)
        Dim wholePline As Polyline = pline
        If splitColl.Count = 3 Then
            pline = CType(splitColl(1), Polyline)
        Else
            If splitColl.Count = 2 Then
                If pline.StartPoint = startPoint Or pline.StartPoint = endPoint Then
                    pline = CType(splitColl(0), Polyline)
                ElseIf pline.EndPoint = startPoint Or pline.EndPoint = endPoint Then
                    pline = CType(splitColl(1), Polyline)
                Else
                    pline = CType(splitColl(0), Polyline)
                End If
            Else
                pline = CType(splitColl(0), Polyline)
            End If
        End If

        ' Every other piece and the unsplit polyline are disposed; wholePline holds the original
        ' because pline was rebound to the kept piece.
        For Each piece As DBObject In splitColl
            If piece IsNot pline Then piece.Dispose()
        Next
        wholePline.Dispose()

        Return pline
    End Function

    ''' <summary>
    ''' Returns the end point, moved back along the trimmed stretch so the line finishes at the end
    ''' of a full stripe group when the pay item's layer names a stripe or skip pattern. With no pay
    ''' item, a layer mentioning neither word, or no parsable pattern, the end point comes back
    ''' unchanged.
    ''' </summary>
    Private Function CalcFormula(l As classSubLine, p As Polyline, sPoint As Point3d, ePoint As Point3d) As Point3d
        ' If Pay Item is nothing then do nothing
        If IsNothing(l.PayItem) Then
            Return ePoint
        End If
        ' The two empty branches let stripe and skip layers fall through to the pattern logic; the
        ' check ignores case.
        If l.PayItem.Attributes.Layer.ToLower.Contains("stripe") Then

        ElseIf l.PayItem.Attributes.Layer.ToLower.Contains("skip") Then

        Else
            Return ePoint
        End If
        ' The pattern itself is read from the subline's layer name, not from the pay item's layer
        ' checked above.
        Dim rtnDict = ParseStriping(l)
        If IsNothing(rtnDict) OrElse rtnDict.Count = 0 Then
            Return ePoint
        End If


        ' The same split rules as in CreatePline isolate the stretch between the two points, so
        ' distances below are measured from sPoint.
        Dim trimPoints As New Point3dCollection
        trimPoints.Add(sPoint)
        trimPoints.Add(ePoint)

        'Shorten the polyline to only adjust the part that is needed
        Dim splitColl As DBObjectCollection = p.GetSplitCurves(trimPoints)
        If splitColl.Count = 3 Then
            p = CType(splitColl(1), Polyline)
        Else
            If splitColl.Count = 2 Then
                If p.StartPoint = sPoint Or p.StartPoint = ePoint Then
                    p = CType(splitColl(0), Polyline)
                ElseIf p.EndPoint = sPoint Or p.EndPoint = ePoint Then
                    p = CType(splitColl(1), Polyline)
                Else
                    p = CType(splitColl(0), Polyline)
                End If
            Else
                p = CType(splitColl(0), Polyline)
            End If
        End If

        ' Distance from sPoint to the current end point along that stretch.
        Dim indexDist As Double = p.GetDistAtPoint(ePoint)
        Dim initDist As Double = 0

        Dim striped1 = rtnDict("Stripe1")
        Dim striped2 = rtnDict("Stripe2")
        Dim skip = rtnDict("Skip")

        ' Rounds down to whole cycles of stripe, stripe and skip. If all three are 0, the division
        ' yields NaN, every comparison below fails, and the end point is kept.
        initDist = Math.Floor(indexDist / (striped1 + striped2 + skip)) * (striped1 + striped2 + skip)
        Dim remDist = indexDist - initDist

        ' If the leftover covers the stripes, the line ends after them. Otherwise it steps back
        ' over the previous skip to the end of the last full stripe. So 95 ends at 90 and 85 ends
        ' at 50. A length shorter than the first stripe gives a negative distance, so the end
        ' point is kept.
        If remDist >= striped1 + striped2 Then
            initDist += striped1 + striped2
        Else
            initDist -= skip
        End If

        If initDist >= 0 Then ePoint = p.GetPointAtDist(initDist)
        ' All split pieces are disposed, including the one that was measured; ePoint is a value
        ' and survives.
        For Each piece As DBObject In splitColl
            piece.Dispose()
        Next

        Return ePoint
    End Function

    ''' <summary>
    ''' Reads a dash pattern from the first parenthesised group in the subline's layer name. "Stripe
    ''' (10-10-30)" gives Stripe1 10, Stripe2 10, Skip 30, and "(10-30)" gives Stripe1 10, Stripe2
    ''' 0, Skip 30; parts that are not integers become 0. Returns Nothing for an empty layer, for a
    ''' description containing "solid" (ignoring case), or for a group with other than two or three
    ''' parts. Returns an empty dictionary when the layer has no parentheses.
    ''' </summary>
    Private Function ParseStriping(l As classSubLine) As Dictionary(Of String, Integer)
        Dim rDescription As String = l.PayItem.Attributes.Description
        Dim rLayer As String = l.Layer
        ' Both tests must be true, so this catches only null or empty layer names; a
        ' whitespace-only name goes on to the regex.
        If String.IsNullOrEmpty(rLayer) And String.IsNullOrWhiteSpace(rLayer) Then
            Return Nothing
        ElseIf rDescription.ToLower.Contains("solid") Then
            Return Nothing
        Else
            Dim pattern As String = "\(([^)]+)\)" ' Regex pattern to capture content inside parentheses
            Dim rx As New Regex(pattern)
            Dim rxMatch As Match = rx.Match(rLayer)

            Dim rtnDict As New Dictionary(Of String, Integer)

            If rxMatch.Success Then
                ' Value includes the parentheses, which are stripped next; only the first match is
                ' used.
                Dim capturedString As String = rxMatch.Value ' Get the captured string including parentheses

                ' Remove the parentheses from the captured string
                Dim cleanedString As String = capturedString.Replace("(", "").Replace(")", "")
                Dim parts As String() = cleanedString.Split("-") ' Split the string by "-"
                Dim stripe1 As Integer = 0
                Dim stripe2 As Integer = 0
                Dim skipVar As Integer = 0

                If parts.Length = 3 Then
                    Integer.TryParse(parts(0), stripe1)
                    Integer.TryParse(parts(1), stripe2)
                    Integer.TryParse(parts(2), skipVar)

                    rtnDict.Add("Stripe1", stripe1)
                    rtnDict.Add("Stripe2", stripe2)
                    rtnDict.Add("Skip", skipVar)
                ElseIf parts.Length = 2 Then
                    Integer.TryParse(parts(0), stripe1)
                    Integer.TryParse(parts(1), skipVar)
                    rtnDict.Add("Stripe1", stripe1)
                    rtnDict.Add("Stripe2", stripe2)
                    rtnDict.Add("Skip", skipVar)
                Else
                    rtnDict = Nothing
                End If

            End If
            Return rtnDict
        End If


    End Function

    ''' <summary>
    ''' Returns the offset of the shared CurveEntity on the side nearest the cursor, or Nothing when
    ''' no curve is selected or an offset gives more than one curve. The caller owns the returned
    ''' curve and must dispose it; the side not chosen is disposed here.
    ''' </summary>
    Private Function DetermineOffset(offset As Double, pointMon As eventPointMonitor,
                                     doc As Document) As Curve
        Dim db = doc.Database
        Dim ed1 = doc.Editor

        ' See if we have an offset curve
        If formMLine.AppVars.CurveEntity IsNot Nothing Then
            ' If we have an offset curve, then get the offset curves
            ' for both the positive and negative offset distance
            If offset <> 0 Then
                ' If the offset is not zero then we need to determine the 
                ' direction we want to offset on

                ' We're going to find out which offset curve the cursor 
                ' is closer to (either side of the original curve)
                Dim dist As Double = 0
                ' Get the closest point on the curve that was found in the PointMonitor for this offset curve
                dist = formMLine.AppVars.CurveEntity.GetDistAtPoint(pointMon.PointOnCurve)

                Dim posCurves = formMLine.AppVars.CurveEntity.GetOffsetCurves(offset)
                Dim negCurves = formMLine.AppVars.CurveEntity.GetOffsetCurves(-offset)

                ' Offsets of some shapes split into several curves; that case is refused and every
                ' result is disposed.
                If posCurves.Count > 1 Or negCurves.Count > 1 Then
                    ed1.WriteMessage(vbCrLf & "More than one positive or negitive offset curve found.")
                    For Each extra As DBObject In posCurves
                        extra.Dispose()
                    Next
                    For Each extra As DBObject In negCurves
                        extra.Dispose()
                    Next
                    Return Nothing
                End If

                Dim posCurve As Curve = TryCast(posCurves(0), Curve)
                Dim negCurve As Curve = TryCast(negCurves(0), Curve)

                Dim posDist As Double = 0
                Dim negDist As Double = 0

                If posCurve IsNot Nothing Then
                    Dim cp As New Point3d()
                    ' An offset curve can be shorter than the base, such as the inner side of an
                    ' arc, so the distance is clamped to its end. A base distance of 120 on an
                    ' inner offset 100 long compares the cursor with that offset's end point.
                    If dist > posCurve.GetDistAtPoint(posCurve.EndPoint) Then
                        cp = posCurve.GetPointAtDist(posCurve.GetDistAtPoint(posCurve.EndPoint))
                    Else
                        cp = posCurve.GetPointAtDist(dist)
                    End If
                    posDist = cp.DistanceTo(pointMon.LastCursorPoint)
                End If
                If negCurve IsNot Nothing Then
                    Dim cp As New Point3d()
                    If dist > negCurve.GetDistAtPoint(negCurve.EndPoint) Then
                        cp = negCurve.GetPointAtDist(negCurve.GetDistAtPoint(negCurve.EndPoint))
                    Else
                        cp = negCurve.GetPointAtDist(dist)
                    End If
                    negDist = cp.DistanceTo(pointMon.LastCursorPoint)
                End If

                'Based which side is shorter will determine the offset polyline to use. 
                If posDist < negDist Then
                    offset = offset
                    side = "+"
                    If negCurve IsNot Nothing Then negCurve.Dispose()
                    Return posCurve
                Else
                    offset = -offset
                    side = "-"
                    If posCurve IsNot Nothing Then posCurve.Dispose()
                    Return negCurve
                End If
            Else
                ' If the offset is zero just use what we have
                Dim offsetCurves = formMLine.AppVars.CurveEntity.GetOffsetCurves(offset)
                ' A zero offset yields a copy of the base curve, which is used as is.
                If offsetCurves.Count > 1 Then
                    ed1.WriteMessage(vbCrLf & "More than one offset curve found.")
                    Return Nothing
                End If
                Dim resultCurve As Curve = TryCast(offsetCurves(0), Curve)
                Return resultCurve
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Erases the selected base curve from the drawing, drops its id from ExternalCollection and
    ''' clears CurveEntity. With no curve selected, the transaction ends without a commit and
    ''' nothing changes.
    ''' </summary>
    Public Sub EraseSelectedEntities()
        Try
            Dim doc = Application.DocumentManager.MdiActiveDocument
            Dim db = doc.Database
            Using docLock = doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction
                    If formMLine.AppVars.CurveEntity IsNot Nothing Then
                        Dim objID As ObjectId = formMLine.AppVars.CurveEntity.ObjectId
                        Dim rEnt As Curve = CType(tr.GetObject(objID, OpenMode.ForRead), Curve)
                        If rEnt IsNot Nothing Then
                            ' The curve was opened for read, so it must be upgraded before Erase.
                            rEnt.UpgradeOpen()
                            rEnt.Erase()
                            rEnt.Dispose()
                            If formMLine.AppVars.ExternalCollection.Contains(objID) Then formMLine.AppVars.ExternalCollection.Remove(objID)
                            formMLine.AppVars.CurveEntity = Nothing
                        End If
                        tr.Commit()
                    End If
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub


End Class
