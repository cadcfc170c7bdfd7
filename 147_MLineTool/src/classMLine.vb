' Builds polylines offset from a curve picked in the active AutoCAD drawing, one per sub-line, and
' saves or loads the sub-line set as XML. SelectEntity stores the picked curve in the shared
' formMLine.AppVars.CurveEntity, which Draw, DetermineOffset and EraseSelectedEntities all read,
' so selection must come first. Draw sorts SubLines and fills a point monitor with the cursor
' position. For each sub-line, DetermineOffset picks the offset curve on the cursor's side, and
' CreatePline chains it into one polyline and trims it between ActualStartingPoint and
' ActualEndingPoint. CalcFormula can pull the end back to a whole stripe pattern. Draw then sets
' layer, xdata and ByLayer styling and appends the result to model space.
Imports System.IO
Imports System.Xml.Serialization
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports AcB = Autodesk.AutoCAD.ApplicationServices
Imports AcColors = Autodesk.AutoCAD.Colors
Imports AcDb = Autodesk.AutoCAD.DatabaseServices
Imports AcEd = Autodesk.AutoCAD.EditorInput
Imports AcGeom = Autodesk.AutoCAD.Geometry
Imports AcR = Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Public Class classMLine
    ''' <summary>
    ''' Set to "+" or "-" by DetermineOffset, depending on which side of the curve the cursor was
    ''' nearer.
    ''' </summary>
    Private side As String = String.Empty

    Public Property Name As String = String.Empty

    ''' <summary>
    ''' Draw calls List.Sort on this list, so classSubLine must provide its own ordering, or Sort
    ''' throws.
    ''' </summary>
    Public Property SubLines As List(Of classSubLine)
    ''' <summary>
    ''' CreatePline projects both points onto each new polyline to trim it. Either point may lie
    ''' nearer the polyline's start, because CreatePline orders them itself.
    ''' </summary>
    Public Property ActualStartingPoint As AcGeom.Point3d
    Public Property ActualEndingPoint As AcGeom.Point3d

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor. SubLines stays Nothing until it is
    ''' deserialized or assigned.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Starts with an empty SubLines list, so sub-lines can be added at once.
    ''' </summary>
    Public Sub New(name As String)
        Me.SubLines = New List(Of classSubLine)
        Me.Name = name
    End Sub

    ''' <summary>
    ''' Returns False if the dialog is cancelled and True once the file is written. Any exception is
    ''' rethrown, and the writer is still closed in Finally.
    ''' </summary>
    Public Function Save() As Boolean
        Dim xsMLine As XmlSerializer
        Dim writer As StreamWriter = Nothing
        Dim bln As Boolean = False
        Try
            Dim dlg As SaveFileDialog = New SaveFileDialog
            dlg.Filter = "XML Files (*.xml)|*.xml"
            dlg.RestoreDirectory = True

            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                xsMLine = New XmlSerializer(GetType(classMLine))
                Dim FileNamePath As String = dlg.FileName
                Dim fi As New FileInfo(FileNamePath)
                ' Name becomes the chosen file name, extension included, before serializing, so
                ' the saved XML carries that name.
                Me.Name = fi.Name

                ' False overwrites any existing file instead of appending to it.
                writer = New StreamWriter(FileNamePath, False)
                xsMLine.Serialize(writer, Me)
                bln = True
            End If

            Return bln
        Catch ex As Exception
            Throw
        Finally
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies only Name (the file name) and SubLines from the loaded object. ActualStartingPoint
    ''' and ActualEndingPoint keep their current values. Returns False on cancel or when the file no
    ''' longer exists.
    ''' </summary>
    Public Function Open() As Boolean
        Dim xsMLine As XmlSerializer = Nothing
        Dim bln As Boolean = False
        Dim mline As classMLine = Nothing
        Try
            Dim dlg As OpenFileDialog = New OpenFileDialog
            dlg.DefaultExt = "xml"
            dlg.Filter = "XML Files (*.xml)|*.xml"
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                xsMLine = New XmlSerializer(GetType(classMLine))
                Dim fileNameAndPath As String = dlg.FileName
                Dim fi As New FileInfo(fileNameAndPath)

                If fi.Exists Then
                    Using fs As FileStream = fi.OpenRead
                        mline = xsMLine.Deserialize(fs)

                        Me.Name = fi.Name
                        Me.SubLines = mline.SubLines
                        bln = True
                    End Using
                End If
            End If

            Return bln
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Before prompting, releases any earlier selection by unhighlighting and disposing it, so only
    ''' one curve stays highlighted. Returns the prompt result's message when a curve was picked.
    ''' Returns an empty string when nothing was picked or the object is not a curve.
    ''' </summary>
    Public Function SelectEntity() As String
        Try
            Dim Message As String = String.Empty

            If formMLine.AppVars.CurveEntity IsNot Nothing Then
                formMLine.AppVars.CurveEntity.Unhighlight()
                formMLine.AppVars.CurveEntity.Dispose()
                formMLine.AppVars.CurveEntity = Nothing
            End If
            Dim doc As AcB.Document = acApp.DocumentManager.MdiActiveDocument
            Dim db As AcDb.Database = doc.Database
            Dim ed As AcEd.Editor = doc.Editor

            Using doc.LockDocument

                Using tr As AcDb.Transaction = db.TransactionManager.StartTransaction
                    Dim sPrompt As String = "Select an object"
                    Dim info As classSelectedEntity = eventPromptForEntityEnding.GetEntity(doc, tr, sPrompt)
                    If info IsNot Nothing Then
                        Dim curve As AcDb.Curve = TryCast(info.SelectedObject, AcDb.Curve)
                        If curve IsNot Nothing Then
                            ' TryCast gives Nothing when the curve is not a Civil 3D Alignment, so
                            ' selAlignment is cleared for plain curves.
                            formMLine.selAlignment = TryCast(curve, Autodesk.Civil.DatabaseServices.Alignment)
                            If info.Remove Then
                                ' The ids recorded here are the ones EraseSelectedEntities later
                                ' removes from ExternalCollection.
                                formMLine.AppVars.ExternalCollection.Add(curve.Id)
                            End If
                            ' Becomes the shared source curve that Draw offsets and
                            ' EraseSelectedEntities erases.
                            formMLine.AppVars.CurveEntity = curve
                            ed.WriteMessage(ControlChars.CrLf & "Selected ..." & ControlChars.CrLf)
                            formMLine.AppVars.CurveEntity.Highlight()

                            Message = info.Message
                        Else
                            ed.WriteMessage(ControlChars.CrLf & "No entity selected, or selected entity could not be processed." & ControlChars.CrLf)
                        End If
                    End If
                    ' Commits even when nothing was selected; the transaction has made no changes
                    ' in that case.
                    tr.Commit()
                End Using
            End Using

            Return Message
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The offset argument is added to every sub-line's own offset. If one sub-line fails while its
    ''' properties are set, only that sub-line is skipped and the others are still drawn. Returns
    ''' True unless an exception escapes.
    ''' </summary>
    Public Function Draw(ByVal offset As Double) As Boolean

        Try
            Dim doc As AcB.Document = acApp.DocumentManager.MdiActiveDocument
            Dim db As AcDb.Database = doc.Database

            Using doc.LockDocument

                Using tr As AcDb.Transaction = db.TransactionManager.StartTransaction
                    Try
                        ' Open the Block table for write
                        Dim acBlkTbl As AcDb.BlockTable
                        acBlkTbl = DirectCast(tr.GetObject(db.BlockTableId, AcDb.OpenMode.ForWrite), AcDb.BlockTable)

                        ' Open the Block table record Model space for write
                        Dim acBlkTblRec As AcDb.BlockTableRecord
                        acBlkTblRec = DirectCast(tr.GetObject(acBlkTbl(AcDb.BlockTableRecord.ModelSpace),
                                                                   AcDb.OpenMode.ForWrite), AcDb.BlockTableRecord)

                        ' Draw order follows classSubLine's comparison.
                        Me.SubLines.Sort()
                        ' GetOffset fills the monitor. DetermineOffset later reads its
                        ' PointOnCurve and LastCursorPoint to pick the side of each offset.
                        Dim pointMon As New eventPointMonitor
                        Try
                            pointMon.CurveEntity = formMLine.AppVars.CurveEntity
                            pointMon.GetOffset()
                        Catch ex As Exception
                            Throw
                        End Try
                        For Each subLine In Me.SubLines
                            ' Nothing means no curve is selected or one side gave more than one
                            ' offset curve. That sub-line is skipped.
                            Dim b = DetermineOffset(subLine.Offset + offset, pointMon, doc)
                            If b Is Nothing Then Continue For
                            Dim pline = CreatePline(b, subLine)
                            Try
                                ' The layer is assigned only if it exists in the drawing's layer
                                ' table. Otherwise the polyline keeps its default layer.
                                If subLine.Layer <> Nothing AndAlso CType(tr.GetObject(doc.Database.LayerTableId,
                                     AcDb.OpenMode.ForWrite), AcDb.LayerTable).Has(subLine.Layer) Then
                                    pline.Layer = subLine.Layer
                                End If

                                ' When the alignment named by formMLine.assAlignment resolves, its
                                ' name is written into the pay item's xdata.
                                If subLine.PayItem IsNot Nothing AndAlso subLine.PayItem.ResultBuffer(Nothing) IsNot Nothing Then
                                    Dim xdata As New classXData
                                    Dim rb As AcDb.ResultBuffer = subLine.PayItem.ResultBuffer(Nothing)
                                    If formMLine.assAlignment IsNot Nothing Then
                                        Dim aAlignment As Autodesk.Civil.DatabaseServices.Alignment = formMLine.GetAlignmentByName(formMLine.assAlignment)
                                        If aAlignment IsNot Nothing Then
                                            rb = xdata.UpdateXData(rb, aAlignment.Name)
                                        End If
                                    End If
                                    ' The xdata application name is registered before XData is
                                    ' assigned, because AutoCAD rejects xdata whose application is
                                    ' not in the RegApp table.
                                    xdata.AddRegAppTableRecord(tr, doc)
                                    pline.XData = rb
                                End If

                                ' Color index 256 means ByLayer. Together with the next two lines,
                                ' the polyline's look comes entirely from its layer.
                                pline.Color = AcColors.Color.FromColorIndex(AcColors.ColorMethod.ByLayer, 256)
                                pline.LineWeight = AcDb.LineWeight.ByLayer
                                pline.Linetype = "ByLayer"
                                ' Plinegen keeps the linetype pattern running continuously across
                                ' vertices instead of restarting at each one.
                                pline.Plinegen = True

                                ' Add the new object to the block table record and the transaction
                                acBlkTblRec.AppendEntity(pline)
                                tr.AddNewlyCreatedDBObject(pline, True)
                            Catch ex As Exception
                                ' do nothing
                            Finally
                                ' The offset curve b is never added to the database, so it is
                                ' disposed on every pass.
                                b.Dispose()
                                pline.Dispose()
                            End Try
                        Next
                    Catch ex As Exception
                        Throw
                    End Try
                    ' The transaction commits only when no error left the loop.
                    tr.Commit()
                End Using
            End Using

            Return True
        Catch ex As System.Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Explodes the offset curve into segments; if Explode throws, the curve itself is the only
    ''' segment. The segments are chained end to start into a polyline on the XY plane. That
    ''' polyline is then cut down to the part between the projections of ActualStartingPoint and
    ''' ActualEndingPoint, with the end possibly adjusted by CalcFormula. Only the kept piece is
    ''' returned.
    ''' </summary>
    Private Function CreatePline(ByVal c As AcDb.Curve, ByVal l As classSubLine) As AcDb.Polyline
        Dim objs As New AcDb.DBObjectCollection
        Try
            c.Explode(objs)
        Catch ex As Exception
            objs.Add(c)
        End Try

        ' Get the first entity...

        Dim line As AcDb.Curve = objs(0)

        ' ... find link to it's neighbour, till there are no more.

        ' Setup variables for the plane

        Dim ptLoc As AcGeom.Point3d = New AcGeom.Point3d(0, 0, 0)
        ' A plane through the origin with a Z normal makes Convert2d keep X and Y and drop Z.
        Dim vec As AcGeom.Vector3d = AcGeom.Vector3d.ZAxis
        Dim pl As AcGeom.Plane = New AcGeom.Plane(ptLoc, vec)

        ' Create a new pline and add the 1'st line

        Dim p As New AcDb.Polyline

        ' Add the first vertex and bulge

        p.AddVertexAt(p.NumberOfVertices, line.StartPoint.Convert2d(pl), classPLine.BulgeFromCurve(line, False), 0, 0)

        ' Add end point of first line

        p.AddVertexAt(p.NumberOfVertices, line.EndPoint.Convert2d(pl), 0, 0, 0)

        ' Remove 1'st line

        objs.Remove(line)

        ' Set one above the count so the loop runs at least once. The loop ends when a pass adds
        ' no segment, meaning none touches the current end point. Any segments left over are
        ' disposed by DisposeAll. Example: 4 segments give 3 left after the first, numObjs 4, then
        ' 2, 1, 0.
        Dim numObjs As Integer = objs.Count + 1

        ' Keep track of current end point

        Dim pt As AcGeom.Point3d = line.EndPoint
        ' c belongs to the caller, so the first segment is disposed only when it came from
        ' Explode.
        If line IsNot c Then line.Dispose()

        Do While objs.Count > 0 And objs.Count < numObjs

            numObjs = objs.Count

            For Each obj As AcDb.Curve In objs
                ' Points must match exactly. Chaining only grows forward from the current end, so
                ' segments lying before the first segment are never added.
                If obj.StartPoint = pt Or obj.EndPoint = pt Then
                    ' The second argument is True when the segment is walked from its end point
                    ' back to its start point.
                    Dim bulge As Double = classPLine.BulgeFromCurve(obj, obj.EndPoint = pt)

                    ' Set the bulge of the previous vertex (this blows up with an illegeal argument when the bulge is 0 can you set the bulge of a line to 0 it automaticaly makes it a pline if it's not O.K.? [which is why the BulgeFromCurve is created])
                    p.SetBulgeAt(p.NumberOfVertices - 1, bulge)

                    ' Update the end point

                    If obj.StartPoint = pt Then
                        ' The next end point is the segment's far end, whichever way it was
                        ' walked.
                        pt = obj.EndPoint
                    Else
                        pt = obj.StartPoint
                    End If

                    ' Add the next vertex

                    p.AddVertexAt(p.NumberOfVertices, pt.Convert2d(pl), 0, 0, 0)

                    ' Remove used line

                    objs.Remove(obj)
                    obj.Dispose()

                    ' The scan restarts from the new end point after every match.
                    Exit For
                End If
            Next
        Loop
        DisposeAll(objs)

        Dim startPoint As AcGeom.Point3d
        Dim endPoint As AcGeom.Point3d
        ' Orders the two projections by distance along the polyline, so the split points run from
        ' start to end. Example: ActualStartingPoint projects at 80 and ActualEndingPoint at 20,
        ' so startPoint is taken at 20 and endPoint at 80.
        If p.GetDistAtPoint(p.GetClosestPointTo(ActualStartingPoint, False)) >
            p.GetDistAtPoint(p.GetClosestPointTo(ActualEndingPoint, False)) Then
            startPoint = p.GetClosestPointTo(ActualEndingPoint, False)
            endPoint = p.GetClosestPointTo(ActualStartingPoint, False)
        Else
            startPoint = p.GetClosestPointTo(ActualStartingPoint, False)
            endPoint = p.GetClosestPointTo(ActualEndingPoint, False)
        End If

        ' For stripe or skip pay items, the end can move back to a whole pattern repeat.
        endPoint = CalcFormula(l, p, startPoint, endPoint)
        Dim pts As New AcGeom.Point3dCollection
        pts.Add(startPoint)
        pts.Add(endPoint)

        Dim whole As AcDb.Polyline = p
        ' Two interior split points give 3 pieces, and the middle one is wanted. If one point lies
        ' on an end, there are 2 pieces. If both lie on the ends, or the points coincide, there is
        ' 1.
        Dim col As AcDb.DBObjectCollection = p.GetSplitCurves(pts)
        If col.Count = 3 Then
            p = col(1)
        ElseIf col.Count = 2 Then
            ' If a split point is the polyline's start, the wanted part is the first piece. If a
            ' split point is its end, the wanted part is the second piece.
            If p.StartPoint = startPoint Or p.StartPoint = endPoint Then
                p = col(0)
            ElseIf p.EndPoint = startPoint Or p.EndPoint = endPoint Then
                p = col(1)
            Else
                p = col(0)
            End If
        Else
            p = col(0)
        End If
        ' All other pieces and the unsplit polyline are disposed; only the returned piece
        ' survives.
        For Each o As AcDb.DBObject In col
            If o IsNot p Then o.Dispose()
        Next
        whole.Dispose()

        Return p

    End Function

    ''' <summary>
    ''' Returns ePoint unchanged unless the pay item's layer attribute contains "stripe" or "skip"
    ''' (case-insensitive) and a stripe pattern can be parsed. Otherwise it moves the end back so
    ''' the line stops at the end of a stripe.
    ''' </summary>
    Private Function CalcFormula(ByVal l As classSubLine,
                                     ByVal p As AcDb.Polyline,
                                     ByVal sPoint As AcGeom.Point3d,
                                     ByVal ePoint As AcGeom.Point3d) As AcGeom.Point3d

        If IsNothing(l.PayItem) Then
            Return ePoint
        End If

        ' The layer test reads the pay item's attribute, but ParseStriping takes the numbers from
        ' the sub-line's own Layer.
        If Not l.PayItem.Attributes.Layer.ToLower.Contains("stripe") AndAlso
            Not l.PayItem.Attributes.Layer.ToLower.Contains("skip") Then
            Return ePoint
        End If

        Dim stripeDict As Dictionary(Of String, Integer) = ParseStriping(l)
        If IsNothing(stripeDict) OrElse stripeDict.Count = 0 Then
            Return ePoint
        End If

        'Trim if necessary
        Dim pts As New AcGeom.Point3dCollection
        pts.Add(sPoint)
        pts.Add(ePoint)

        ' Trims to the same span as CreatePline, so distances below are measured from the trimmed
        ' start.
        Dim col As AcDb.DBObjectCollection = p.GetSplitCurves(pts)
        If col.Count = 3 Then
            p = col(1)
        ElseIf col.Count = 2 Then
            If p.StartPoint = sPoint Or p.StartPoint = ePoint Then
                p = col(0)
            ElseIf p.EndPoint = sPoint Or p.EndPoint = ePoint Then
                p = col(1)
            Else
                p = col(0)
            End If
        Else
            p = col(0)
        End If

        ' The distance from the trimmed start to the end point.
        Dim dist As Double = p.GetDistAtPoint(ePoint)
        Dim difference As Double = 0
        Dim strip1 As Integer = stripeDict("Stripe1")
        Dim strip2 As Integer = stripeDict("Stripe2")
        Dim skip As Integer = stripeDict("Skip")

        'Adjusts End point for Skip Rules
        'The end stripe must be the reference in this case
        difference = Math.Floor(dist / (strip1 + strip2 + skip)) * (strip1 + strip2 + skip)
        If (dist - difference) >= (strip1 + strip2) Then
            difference = difference + (strip1 + strip2)
        Else
            difference = difference - skip
        End If
        ' A negative result, such as dist 5 giving 0-30, leaves ePoint unchanged.
        If difference >= 0 Then ePoint = p.GetPointAtDist(difference)
        ' The pieces were only used for measuring, so all of them are disposed, including the one
        ' p points to.
        DisposeAll(col)
        Return ePoint
    End Function

    ''' <summary>
    ''' Reads the first parenthesized group in the sub-line's layer name and splits it on hyphens.
    ''' Three numbers give Stripe1, Stripe2 and Skip; two give Stripe1 and Skip, with Stripe2 set to
    ''' 0. Non-numeric parts become 0 because TryParse fails. Returns an empty dictionary when there
    ''' are no parentheses.
    ''' </summary>
    Private Function ParseStriping(ByVal l As classSubLine) As Dictionary(Of String, Integer)
        Dim stripeDict As Dictionary(Of String, Integer)
        Dim stripeStringDesc As String = l.PayItem.Attributes.Description
        Dim layer As String = l.Layer
        Dim strip1 As Integer = 0
        Dim strip2 As Integer = 0
        Dim skip As Integer = 0

        Dim strPattern As String = "\(([^)]+)\)"
        Dim regexStripes As New Regex(strPattern)
        Dim reMatch As Match

        ' Only null or empty names return here. A whitespace-only name goes on, fails the regex,
        ' and yields an empty dictionary.
        If String.IsNullOrEmpty(layer) And String.IsNullOrWhiteSpace(layer) Then
            Return Nothing
        End If

        ' Pay items described as solid have no pattern.
        If stripeStringDesc.ToLower.Contains("solid") Then
            Return Nothing
        End If

        ' Example: a layer name "Edge (10-30)" matches "(10-30)", which splits into "10" and "30".
        reMatch = regexStripes.Match(layer)

        stripeDict = New Dictionary(Of String, Integer)
        If reMatch.Success Then
            Dim stringArray() As String =
                reMatch.Value.Replace("(", "").Replace(")", "").Split("-"c)
            Select Case stringArray.Length
                Case 3
                    Integer.TryParse(stringArray(0), strip1)
                    Integer.TryParse(stringArray(1), strip2)
                    Integer.TryParse(stringArray(2), skip)

                    stripeDict.Add("Stripe1", strip1)
                    stripeDict.Add("Stripe2", strip2)
                    stripeDict.Add("Skip", skip)
                Case 2
                    Integer.TryParse(stringArray(0), strip1)
                    Integer.TryParse(stringArray(1), skip)

                    stripeDict.Add("Stripe1", strip1)
                    stripeDict.Add("Stripe2", strip2)
                    stripeDict.Add("Skip", skip)
                Case Else
                    ' Any other part count returns Nothing, which makes CalcFormula leave the end
                    ' point unchanged.
                    stripeDict = Nothing
            End Select
        End If
        Return stripeDict
    End Function

    ''' <summary>
    ''' For a nonzero offset, builds offset curves on both sides and takes a point on each at the
    ''' same distance along as pointMon.PointOnCurve. It returns the curve whose point is nearer the
    ''' last cursor position and disposes the other. Returns Nothing when no curve is selected or a
    ''' side gives several curves. The caller disposes the returned curve.
    ''' </summary>
    Private Function DetermineOffset(ByVal offset As Double, pointMon As eventPointMonitor, ByVal doc As AcB.Document) As AcDb.Curve
        Dim db As AcDb.Database = doc.Database
        Dim ed As AcEd.Editor = doc.Editor

        If formMLine.AppVars.CurveEntity IsNot Nothing Then
            If offset <> 0 Then
                Dim dist As Double = 0
                dist = formMLine.AppVars.CurveEntity.GetDistAtPoint(pointMon.PointOnCurve)
                Dim accOffCollection As AcDb.DBObjectCollection = formMLine.AppVars.CurveEntity.GetOffsetCurves(offset)
                Dim encOffCollection As AcDb.DBObjectCollection = formMLine.AppVars.CurveEntity.GetOffsetCurves(-offset)

                ' If either side splits into several curves, both collections are disposed and
                ' nothing is drawn for this sub-line.
                If accOffCollection.Count > 1 Or encOffCollection.Count > 1 Then
                    ed.WriteMessage(ControlChars.CrLf & "More than one positive or negitive offset curve found.")
                    DisposeAll(accOffCollection)
                    DisposeAll(encOffCollection)
                    Return Nothing
                Else
                    Dim positiveCurve As AcDb.Curve = TryCast(accOffCollection(0), AcDb.Curve)
                    Dim negativeCurve As AcDb.Curve = TryCast(encOffCollection(0), AcDb.Curve)
                    Dim pointFromCursorOffPositiveCurve As Double = 0
                    Dim pointFromCursorOffNegativeCurve As Double = 0

                    If positiveCurve IsNot Nothing Then
                        Dim positivePoint As New AcGeom.Point3d
                        If dist > positiveCurve.GetDistAtPoint(positiveCurve.EndPoint) Then
                            positivePoint = positiveCurve.GetPointAtDist(positiveCurve.GetDistAtPoint(positiveCurve.EndPoint))
                        Else
                            positivePoint = positiveCurve.GetPointAtDist(dist)
                        End If
                        pointFromCursorOffPositiveCurve = positivePoint.DistanceTo(pointMon.LastCursorPoint)
                    End If
                    If negativeCurve IsNot Nothing Then
                        Dim negativePoint As New AcGeom.Point3d
                        If dist > negativeCurve.GetDistAtPoint(negativeCurve.EndPoint) Then
                            negativePoint = negativeCurve.GetPointAtDist(negativeCurve.GetDistAtPoint(negativeCurve.EndPoint))
                        Else
                            negativePoint = negativeCurve.GetPointAtDist(dist)
                        End If
                        pointFromCursorOffNegativeCurve = negativePoint.DistanceTo(pointMon.LastCursorPoint)
                    End If

                    ' Ties go to the negative side. Example: cursor 2.0 from the positive point
                    ' and 8.0 from the negative one returns the positive curve.
                    If pointFromCursorOffPositiveCurve < pointFromCursorOffNegativeCurve Then
                        offset = offset
                        side = "+"
                        If negativeCurve IsNot Nothing Then negativeCurve.Dispose()
                        Return positiveCurve
                    Else
                        offset = -offset
                        side = "-"
                        If positiveCurve IsNot Nothing Then positiveCurve.Dispose()
                        Return negativeCurve
                    End If
                End If
            Else
                ' A zero offset uses the single curve GetOffsetCurves returns, with no side
                ' choice.
                Dim centerCollection As AcDb.DBObjectCollection = formMLine.AppVars.CurveEntity.GetOffsetCurves(offset)

                If centerCollection.Count > 1 Then
                    ed.WriteMessage(ControlChars.CrLf & "More than one offset curve found.")
                    Return Nothing
                Else
                    Return TryCast(centerCollection(0), AcDb.Curve)
                End If
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Disposes every object in the collection; used for curves that never enter the database.
    ''' </summary>
    Private Sub DisposeAll(ByVal col As AcDb.DBObjectCollection)
        For Each o As AcDb.DBObject In col
            o.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Reopens the stored curve by its ObjectId in a new transaction, erases it, drops its id from
    ''' ExternalCollection and clears CurveEntity. With no stored curve, the transaction ends
    ''' without a commit and nothing changes.
    ''' </summary>
    Public Sub EraseSelectedEntities()
        Try
            Dim doc As AcB.Document = acApp.DocumentManager.MdiActiveDocument
            Dim db As AcDb.Database = doc.Database
            Using doc.LockDocument
                Using tr As AcDb.Transaction = db.TransactionManager.StartTransaction
                    If formMLine.AppVars.CurveEntity IsNot Nothing Then
                        Dim id As AcDb.ObjectId = formMLine.AppVars.CurveEntity.ObjectId
                        Dim c As AcDb.Curve = CType(tr.GetObject(id, AcDb.OpenMode.ForRead), AcDb.Curve)
                        If c IsNot Nothing Then
                            ' The curve was opened for read, and Erase needs it open for write.
                            c.UpgradeOpen()

                            c.Erase()
                            c.Dispose()

                            If formMLine.AppVars.ExternalCollection.Contains(id) Then
                                formMLine.AppVars.ExternalCollection.Remove(id)
                            End If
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
