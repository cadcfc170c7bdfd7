' Draws chevron pavement markings between two boundary curves in the active AutoCAD drawing.
' Callers first set the two side curves (picked directly or merged from selection sets by
' CreateSideFromSelectionSet), the diverge/merge point, a breaking-line point, the spacing, the
' tolerance and the chevron type, and then call DrawChevrons. DrawChevrons asks CreateBreakLine
' for points of a guide line that starts near the diverge/merge point and keeps the picked point's
' fractional position across the gap between the sides. It turns those points into an in-memory 2D
' polyline and has CreateChevs place a V-shaped polyline along it at each spacing step. Group then
' collects the new entities into a named group. CreateBreakLine, CreateChevs and Group each open a
' nested transaction inside DrawChevrons' locked outer transaction, so their results are kept only
' when that outer transaction commits.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Holds every drawing input as mutable state; the private helpers read the fields directly rather
''' than taking parameters, so all inputs must be set before DrawChevrons runs.
''' </summary>
Public Class DrawPavementMarkingChevrons
    Private _pavementMarking As PavementMarking
    ''' <summary>
    ''' Spacing along the break line between chevron vertices; CreateBreakLine also samples the
    ''' break line every tenth of it, so 50 gives one chevron every 50 units and one break-line
    ''' point every 5.
    ''' </summary>
    Private _distanceBetweenChevrons As Double
    ''' <summary>
    ''' Minimum total length of a chevron polyline, counting both legs; shorter chevrons are built
    ''' in memory but not added to the drawing.
    ''' </summary>
    Private _tolerance As Double
    ''' <summary>
    ''' Picked point between the sides whose relative position across the gap the break line keeps;
    ''' CreateBreakLine may move it back toward the diverge/merge point in 1-unit steps, and it
    ''' writes the moved value back here.
    ''' </summary>
    Private _breakingLinePoint As Point3d
    ''' <summary>
    ''' Start of the break line; CreateChevs also measures distances along each side from this
    ''' point's projection when it chooses the chevron orientation.
    ''' </summary>
    Private _divergeMergePoint As Point3d
    Private _isDiverge As Boolean
    ''' <summary>
    ''' Boundary curves the chevrons span; the drawing code only intersects them with unbounded
    ''' cross lines, so they do not have to be database-resident.
    ''' </summary>
    Private _side1 As Curve
    Private _side2 As Curve
    ''' <summary>
    ''' Raw picks that CreateSideFromSelectionSet merges into _side1 or _side2.
    ''' </summary>
    Private _side1SelectionSet As SelectionSet
    Private _side2SelectionSet As SelectionSet
    ''' <summary>
    ''' Extended data copied onto each chevron that is drawn, when it is set.
    ''' </summary>
    Private _xData As ResultBuffer
    ''' <summary>
    ''' Chooses which 45-degree cross line each side uses: Diverge keeps the hit that lies farther
    ''' from the diverge/merge point along the side, Merge keeps the nearer one.
    ''' </summary>
    Private _type As ChevronType


#Region "Public Properties"
    Public Property PavementMarking As PavementMarking
        Get
            Return _pavementMarking
        End Get
        Set(value As PavementMarking)
            _pavementMarking = value
        End Set
    End Property

    Public Property DistanceBetweenChevrons As Double
        Get
            Return _distanceBetweenChevrons
        End Get
        Set(value As Double)
            _distanceBetweenChevrons = value
        End Set
    End Property

    Public Property Tolerance As Double
        Get
            Return _tolerance
        End Get
        Set(value As Double)
            _tolerance = value
        End Set
    End Property

    Public Property BreakingLinePoint As Point3d
        Get
            Return _breakingLinePoint
        End Get
        Set(value As Point3d)
            _breakingLinePoint = value
        End Set
    End Property

    Public Property DivergeMergePoint As Point3d
        Get
            Return _divergeMergePoint
        End Get
        Set(value As Point3d)
            _divergeMergePoint = value
        End Set
    End Property

    Public Property IsDiverge As Boolean
        Get
            Return _isDiverge
        End Get
        Set(value As Boolean)
            _isDiverge = value
        End Set
    End Property

    Public Property Side1 As Curve
        Get
            Return _side1
        End Get
        Set(value As Curve)
            _side1 = value
        End Set
    End Property

    Public Property Side2 As Curve
        Get
            Return _side2
        End Get
        Set(value As Curve)
            _side2 = value
        End Set
    End Property

    Public Property Side1SelectionSet As SelectionSet
        Get
            Return _side1SelectionSet
        End Get
        Set(value As SelectionSet)
            _side1SelectionSet = value
        End Set
    End Property

    Public Property Side2SelectionSet As SelectionSet
        Get
            Return _side2SelectionSet
        End Get
        Set(value As SelectionSet)
            _side2SelectionSet = value
        End Set
    End Property

    Public Property XData As ResultBuffer
        Get
            Return _xData
        End Get
        Set(value As ResultBuffer)
            _xData = value
        End Set
    End Property

    Public Property Type As ChevronType
        Get
            Return _type
        End Get
        Set(value As ChevronType)
            _type = value
        End Set
    End Property

    ''' <summary>
    ''' Merge is 0, and CreateChevs relies on that when it compares _type to 0 for the merge branch.
    ''' </summary>
    Public Enum ChevronType
        Merge = 0
        Diverge = 1
    End Enum
#End Region

#Region "Main Functions"
    ''' <summary>
    ''' Runs the whole operation under a document lock and one outer transaction. Any error from a
    ''' step is caught here and written to the command line instead of being thrown on. In that case
    ''' the outer transaction is disposed without Commit, so chevrons and groups that the nested
    ''' transactions committed are rolled back as well.
    ''' </summary>
    Public Sub DrawChevrons()
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim ids As New ObjectIdCollection
        Try
            Using doc.LockDocument
                ' CreateBreakLine, CreateChevs and Group each start their own transaction while
                ' this one is open, so their transactions nest inside it.
                Using tr As Transaction = db.TransactionManager.StartTransaction
                    Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                    Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim breakLine As Polyline2d = Nothing
                    ' CreateBreakLine returns Nothing when anything inside it fails, and the check
                    ' below turns that into an exception.
                    Dim breakLinePointCollection As Point3dCollection = CreateBreakLine()
                    Try
                        'Create the break line and chevrons
                        If breakLinePointCollection IsNot Nothing Then
                            ' The break line is an open, zero-width 2D polyline through the
                            ' sampled points. It only guides where the chevrons go, is not
                            ' appended to the drawing, and is disposed in the Finally block.
                            breakLine = New Polyline2d(Poly2dType.SimplePoly, breakLinePointCollection, 0.0, False, 0.0, 0.0, Nothing)
                            ids = CreateChevs(breakLine)
                        Else
                            Throw New Exception("Error creating breakline.")
                        End If
                    Catch ex As Exception
                        Throw ex
                    Finally
                        If breakLine IsNot Nothing Then
                            breakLine.Dispose()
                        End If

                    End Try

                    'Group the items together
                    Group(doc, ids)

                    ' Group runs before this Commit, so the new group belongs to the same outer
                    ' transaction; this commit is what makes the nested commits permanent.
                    tr.Commit()
                End Using
            End Using
            ' Refreshes the display so the new chevrons show at once.
            Core.Application.UpdateScreen()
        Catch ex As Exception
            ed.WriteMessage("Error creating chevrons: " + ex.Message)
        End Try

    End Sub 'Consolidated function for drawing chevrons, called by the Striping Assistant Commands. 

    ''' <summary>
    ''' Prompts for a single entity and opens it for read in the caller's transaction; it returns
    ''' Nothing when the user cancels or the prompt fails, so callers must check the result before
    ''' treating it as a Curve.
    ''' </summary>
    Public Function GetEntity(civilTran As Transaction, civilEd As Editor, message As String) As DBObject
        Dim opt As New PromptEntityOptions(vbCrLf + message)
        Dim res As PromptEntityResult = civilEd.GetEntity(opt)
        If res.Status <> PromptStatus.OK Then Return Nothing

        Return civilTran.GetObject(res.ObjectId, OpenMode.ForRead)
    End Function 'Allows users to pick a curve.

    ''' <summary>
    ''' Returns the user's selection, or Nothing for any status other than OK; its result has the
    ''' shape that Side1SelectionSet and Side2SelectionSet hold.
    ''' </summary>
    Public Function GetEntitySelectionSet(civilTran As Transaction, civilEd As Editor, message As String) As SelectionSet
        Dim selection As SelectionSet = Nothing
        Dim selOpts As New PromptSelectionOptions()
        selOpts.MessageForAdding = vbCrLf + message
        Dim selRes = civilEd.GetSelection(selOpts)
        If selRes.Status = PromptStatus.OK Then
            selection = selRes.Value

        Else
            'do nothing
        End If
        Return selection
    End Function 'Allows users to pick multiple curves within a selection set.

    ''' <summary>
    ''' Reports whether Side1 and Side2 actually cross within their own extents; both sides must be
    ''' set.
    ''' </summary>
    Public Function TestIntersect() As Boolean
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim boolIntersect As Boolean = False
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim pts As New Point3dCollection
            Dim pl As New Plane(ed.CurrentUserCoordinateSystem.CoordinateSystem3d.Origin, ed.CurrentUserCoordinateSystem.CoordinateSystem3d.Zaxis)


            ' OnBothOperands extends neither curve, so sides that would meet only if prolonged
            ' count as not intersecting.
            _side1.IntersectWith(_side2, Intersect.OnBothOperands, pts, 0, 0)


            If pts.Count > 0 Then
                boolIntersect = True
            End If
        End Using

        Return boolIntersect
    End Function


    ''' <summary>
    ''' Intersects side with l treated as unbounded, since ExtendThis applies to l, the calling
    ''' curve, and returns the first hit. When there is no hit it returns a default Point3d, the
    ''' origin, which callers compare against New Point3d to detect a miss.
    ''' </summary>
    Private Function GetIntersectPoint(side As Curve, l As Curve) As Point3d
        Dim pts As New Point3dCollection
        Dim intersectPoint As New Point3d
        l.IntersectWith(side, Intersect.ExtendThis, pts, 0, 0)

        If pts IsNot Nothing AndAlso pts.Count > 0 Then
            intersectPoint = pts(0)
        End If

        Return intersectPoint
    End Function
    ''' <summary>
    ''' Like GetIntersectPoint, but both curves are extended, so two segments that would meet only
    ''' beyond their ends still yield a point.
    ''' </summary>
    Private Function GetIntersectPointExtendBoth(ent1 As Curve, ent2 As Curve) As Point3d
        Dim pts As New Point3dCollection
        Dim intersectPoint As New Point3d
        ent1.IntersectWith(ent2, Intersect.ExtendBoth, pts, 0, 0)

        If pts IsNot Nothing AndAlso pts.Count > 0 Then
            intersectPoint = pts(0)
        End If

        Return intersectPoint
    End Function
    ''' <summary>
    ''' Returns every hit of ent2, treated as unbounded, against ent1 as drawn; an empty collection
    ''' means the cross line misses that side.
    ''' </summary>
    Private Function GetIntersectPoints(ent1 As Entity, ent2 As Entity) As Point3dCollection
        Dim pts As New Point3dCollection
        ent2.IntersectWith(ent1, Intersect.ExtendThis, pts, 0, 0)

        Return pts
    End Function
    ''' <summary>
    ''' Returns only the points where ent1 and ent2 cross within their actual extents, because
    ''' OnBothOperands extends neither curve.
    ''' </summary>
    Private Function GetIntersectPointsExtendBoth(ent1 As Entity, ent2 As Entity) As Point3dCollection
        Dim pts As New Point3dCollection
        ent1.IntersectWith(ent2, Intersect.OnBothOperands, pts, 0, 0)

        Return pts
    End Function

    ''' <summary>
    ''' Returns "+" when point1 lies no farther along the curve than point2, else "-", which tells
    ''' callers whether the curve runs from point1 toward point2. For example, distances of 10 at
    ''' point1 and 40 at point2 give "+", and equal distances also give "+". GetDistAtPoint needs
    ''' points on the curve, so CreateChevs projects both points onto the side first.
    ''' </summary>
    Private Function GetDirection(entity As Curve, point1 As Point3d, point2 As Point3d) As String
        'Get the direction for each side by comparing the distance of the closest point to the intersection point.
        'The closest point on the direction of travel will have a smaller distance at point than the opposite point.
        Dim direction As String = String.Empty
        If entity.GetDistAtPoint(point1) <= entity.GetDistAtPoint(point2) Then
            direction = "+"
        Else
            direction = "-"
        End If
        Return direction
    End Function
    ''' <summary>
    ''' Rotates rotatePoint counter-clockwise about pivotPoint by angle radians in the XY plane and
    ''' returns a new Line from the pivot to the rotated point, which the caller must dispose.
    ''' </summary>
    Private Function RotateLine(pivotPoint As Point3d, rotatePoint As Point3d, angle As Double) As Line
        'Rotate a point based on a pivot with a certain angle.
        Dim relativeX = rotatePoint.X - pivotPoint.X
        Dim relativeY = rotatePoint.Y - pivotPoint.Y
        Dim x = 0.0
        Dim y = 0.0
        Dim z = 0.0

        ' Standard 2D rotation. Example: pivot (0,0), point (0.01,0) and angle pi/4 give about
        ' (0.00707,0.00707). The rotated end gets Z 0 whatever the inputs' elevation.
        x = pivotPoint.X + (relativeX * Math.Cos(angle) - relativeY * Math.Sin(angle))
        y = pivotPoint.Y + (relativeX * Math.Sin(angle) + relativeY * Math.Cos(angle))

        Dim newPoint As New Point3d(x, y, z)
        Dim newLine As New Line(pivotPoint, newPoint)
        Return newLine
    End Function

    ''' <summary>
    ''' Builds the break-line points in two passes. The first pass finds a cross-section near
    ''' BreakingLinePoint where one unbounded perpendicular meets both sides, and records what
    ''' fraction of the gap lies between Side1 and that point. The second pass walks from
    ''' DivergeMergePoint toward BreakingLinePoint in steps of DistanceBetweenChevrons/10 and places
    ''' a point at that same fraction of the local gap at each step. The transaction adds nothing to
    ''' the drawing.
    ''' </summary>
    Private Function CreateBreakLine() As Point3dCollection
        'Creates chevron start points then creates the chevrons off the startpoint.
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try
            Dim breakCollection As New Point3dCollection

            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                'Create reference line for finding breakline
                Dim refLine As New Line(DivergeMergePoint, BreakingLinePoint)
                Dim offsetLine As Line = Nothing
                ' A 0.01 offset of the reference line gives a parallel line; the segment from any
                ' point on refLine to its closest point on this copy is perpendicular to refLine,
                ' and the cross lines below take their direction from it.
                Dim offsetCollection = refLine.GetOffsetCurves(0.01)
                Try
                    'create breaklinepoints along the reference line

                    Dim xDistance As Double = DistanceBetweenChevrons / 10 'specify the distance between point creations, this will increase the chance of missing the intersection.
                    ' Sampling example: with DistanceBetweenChevrons 50 the step is 5, so a
                    ' 200-unit reference line yields up to 41 stations, at distances 0, 5, ...
                    ' 200, and each one whose cross line meets both sides adds a point.
                    Dim direction As String = "+"
                    Dim isDone As Boolean = False

                    'Chooses the proper direction of incremental distance between chevron break line points. This handles flipped curves.
                    If refLine.GetDistAtPoint(DivergeMergePoint) > refLine.GetDistAtPoint(BreakingLinePoint) Then
                        direction = "-"
                        xDistance = xDistance * -1
                    End If

                    ' GetOffsetCurves returns a collection whose first entry should be the
                    ' parallel Line; any other result aborts the whole break line.
                    offsetLine = TryCast(offsetCollection(0), Line)

                    If offsetLine Is Nothing Then
                        Throw New Exception("Error determining break line.")
                    End If


                    'Extension line to the existing line from breaklinepoint to the nearest point on the parallel line.
                    Dim extLine As New Line(BreakingLinePoint, offsetLine.GetClosestPointTo(BreakingLinePoint, False))

                    Dim intersectPoint1 = New Point3d
                    Dim intersectPoint2 = New Point3d
                    ' s1Distance / segmentDistance is the fraction of the gap from Side1 to the
                    ' breaking point; it is measured once and reused at every sample.
                    Dim s1Distance As Double = 0.0
                    Dim s2Distance As Double = 0.0
                    Dim segmentDistance As Double = 0.0
                    Dim adjustedSegDist As Double = 0.0
                    Dim divergeMergePtTemp As Point3d = DivergeMergePoint
                    Dim breakLinePtTemp As New Point3d
                    Dim distAtPoint As Double = 0.0
                    Try
                        'loop until the original end point ~ breaking line point has passed.
                        While isDone = False
                            Dim boolIntersect As Boolean = False
                            ' The intersection helpers treat extLine as unbounded, so only its
                            ' direction matters and this Extend call does not limit the search.
                            extLine.Extend(1.0)
                            ' The same perpendicular must meet both sides; otherwise the breaking
                            ' point moves 1 unit along refLine and the test is repeated.
                            If GetIntersectPoints(Side1, extLine).Count > 0 And 'still intersecting
                               GetIntersectPoints(Side2, extLine).Count > 0 Then
                                boolIntersect = True
                            End If

                            If Not boolIntersect Then

                                'Increment the break line
                                If direction = "+" Then
                                    'Make sure that the break line is still inside the breaking line end points
                                    distAtPoint = refLine.GetDistAtPoint(BreakingLinePoint) - 1
                                    ' The search stops when the next position would fall before
                                    ' the start of refLine, at DivergeMergePoint, and ends with
                                    ' the current extLine.
                                    If distAtPoint >= refLine.GetDistAtPoint(refLine.StartPoint) And distAtPoint <= refLine.GetDistAtPoint(refLine.EndPoint) Then 'keep in bounds
                                        'move the breaking line point.
                                        BreakingLinePoint = refLine.GetPointAtDist(refLine.GetDistAtPoint(BreakingLinePoint) - 1)
                                        'recreate a 2nd extension line to test the new break line point
                                        extLine.Dispose()
                                        ' BreakingLinePoint itself is overwritten before this line
                                        ' is rebuilt, so the second pass and CreateChevs use the
                                        ' moved point.
                                        extLine = New Line(BreakingLinePoint, offsetLine.GetClosestPointTo(BreakingLinePoint, False))
                                        extLine.Extend(1.0)

                                    Else
                                        isDone = True
                                    End If

                                Else
                                    distAtPoint = refLine.GetDistAtPoint(BreakingLinePoint) + 1
                                    If distAtPoint <= refLine.GetDistAtPoint(refLine.StartPoint) And distAtPoint >= refLine.GetDistAtPoint(refLine.EndPoint) Then 'keep in bounds
                                        'move the breaking line point.
                                        BreakingLinePoint = refLine.GetPointAtDist(refLine.GetDistAtPoint(BreakingLinePoint) - 1)
                                        'recreate a 2nd extension line to test the new break line point
                                        extLine.Dispose()
                                        extLine = New Line(BreakingLinePoint, offsetLine.GetClosestPointTo(BreakingLinePoint, False))
                                        extLine.Extend(1.0)
                                    Else
                                        isDone = True
                                    End If
                                End If

                            Else
                                isDone = True
                            End If
                        End While

                        ' Example: if the sides are 12 apart on this cross line and
                        ' BreakingLinePoint is 3 from the Side1 hit, the fraction is 0.25, and
                        ' each later sample is placed a quarter of the way from Side1 to Side2.
                        intersectPoint1 = GetIntersectPoint(Side1, extLine)
                        intersectPoint2 = GetIntersectPoint(Side2, extLine)
                        segmentDistance = intersectPoint1.DistanceTo(intersectPoint2)
                        s1Distance = BreakingLinePoint.DistanceTo(intersectPoint1)
                        s2Distance = BreakingLinePoint.DistanceTo(intersectPoint2)

                        extLine.Dispose()
                    Catch ex As Exception
                        Throw ex
                    Finally
                        If extLine IsNot Nothing Then
                            extLine.Dispose()
                        End If
                    End Try

                    Try

                        breakCollection = New Point3dCollection
                        isDone = False
                        ' Second pass: a station walks from DivergeMergePoint along refLine, and a
                        ' perpendicular is dropped through it at each step.
                        While isDone = False

                            ' Projecting the station onto the parallel offset gives the
                            ' perpendicular's second point.
                            breakLinePtTemp = offsetLine.GetClosestPointTo(divergeMergePtTemp, False)
                            extLine = New Line(divergeMergePtTemp, breakLinePtTemp)
                            extLine.Extend(1.0)

                            intersectPoint1 = GetIntersectPoint(Side1, extLine)
                            intersectPoint2 = GetIntersectPoint(Side2, extLine)
                            extLine.Dispose()

                            ' A miss on either side leaves the default Point3d, so that station
                            ' adds no point and the walk carries on.
                            If intersectPoint1 <> New Point3d And intersectPoint2 <> New Point3d Then
                                'create break line
                                'adjust the ratio of the length of the chevron vs the passed breakline start point

                                'segmentDistance = the segment width at point intersectpoint1 ~ intersectpoint2
                                extLine = New Line(intersectPoint1, intersectPoint2)
                                Dim newSegmentDistance = intersectPoint1.DistanceTo(intersectPoint2)
                                ' Scales the stored fraction to the local width: with fraction
                                ' 0.25 and a local gap of 8, the point lands 2 units from the
                                ' Side1 hit toward Side2.
                                adjustedSegDist = (s1Distance / segmentDistance) * newSegmentDistance
                                ' extLine starts at intersectPoint1, so its distance there is 0
                                ' and adding adjustedSegDist moves toward intersectPoint2.
                                If extLine.GetDistAtPoint(intersectPoint1) < extLine.GetDistAtPoint(intersectPoint2) Then
                                    breakCollection.Add(extLine.GetPointAtDist(extLine.GetDistAtPoint(intersectPoint1) + adjustedSegDist))
                                Else
                                    breakCollection.Add(extLine.GetPointAtDist(extLine.GetDistAtPoint(intersectPoint1) - adjustedSegDist))
                                End If
                                extLine.Dispose()
                            End If


                            ' The next station is the current one projected onto refLine plus the
                            ' step; it moves only while it stays at or before BreakingLinePoint,
                            ' so no sample lies past that point.
                            distAtPoint = refLine.GetDistAtPoint(refLine.GetClosestPointTo(divergeMergePtTemp, False)) + xDistance
                            If direction = "+" Then
                                If distAtPoint <= refLine.GetDistAtPoint(BreakingLinePoint) Then 'keep in bounds
                                    'move the point.
                                    divergeMergePtTemp = refLine.GetPointAtDist(distAtPoint)
                                    isDone = False
                                Else
                                    isDone = True
                                End If

                            Else
                                If distAtPoint >= refLine.GetDistAtPoint(BreakingLinePoint) Then 'keep in bounds
                                    'move the point.
                                    divergeMergePtTemp = refLine.GetPointAtDist(distAtPoint)
                                    isDone = False
                                Else
                                    isDone = True
                                End If


                            End If


                        End While


                    Catch ex As Exception
                        Throw ex
                    Finally
                        If extLine IsNot Nothing Then
                            extLine.Dispose()
                        End If
                    End Try
                Catch ex As Exception
                    Throw ex
                Finally
                    If refLine IsNot Nothing Then
                        refLine.Dispose()
                    End If
                    If offsetLine IsNot Nothing Then
                        refLine.Dispose()
                    End If
                    ' The offset curves are plain in-memory objects that were never appended, so
                    ' each one is disposed explicitly.
                    If offsetCollection.Count > 0 Then
                        For Each offsetObject As DBObject In offsetCollection
                            offsetObject.Dispose()
                        Next
                    End If

                End Try

                ' Nothing was added in this transaction; the commit ends it without an abort
                ' inside DrawChevrons' outer transaction.
                tr.Commit()
            End Using

            Return breakCollection
        Catch ex As Exception
            ' Any failure, such as an unset side or an offset that is not a Line, turns into
            ' Nothing, which DrawChevrons reports as a break-line error.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Variant that takes the sides, break line, start and intersection points, target block and
    ''' transaction from the caller instead of the fields. It spaces chevrons along breakLine from
    ''' startPoint by DistanceBetweenChevrons, negated when direction is "-", and returns the ids of
    ''' the chevrons it appended to btr.
    ''' </summary>
    Private Function CreateChevs(side1 As Curve, side2 As Curve, ByRef breakLine As Polyline2d, startPoint As Point3d, intersectionPoint As Point3d, btr As BlockTableRecord, civilDoc As Document, civilTran As Transaction, direction As String) As ObjectIdCollection
        Dim boolDone As Boolean = False
        Dim maxDistance As Double = 0
        Dim endPoint As Point3d = breakLine.EndPoint
        ' A 10-unit offset of the break line gives a parallel curve; the segment from a station to
        ' its closest point on it follows the break line's normal, which RotateLine turns into the
        ' two 45-degree cross lines.
        Dim breakLineExtended As Curve = breakLine.GetOffsetCurves(10.0)(0)
        Dim breakLinePoint As Point3d = breakLine.GetPointAtDist(breakLine.GetDistAtPoint(startPoint))
        ' Each side's direction relative to intersectionPoint sets the sign used when measuring
        ' how far along that side a hit lies.
        Dim side1Direction As String = GetDirection(side1, intersectionPoint, side1.GetClosestPointTo(startPoint, False))
        Dim side2Direction As String = GetDirection(side2, intersectionPoint, side2.GetClosestPointTo(startPoint, False))
        Dim chevIds As New ObjectIdCollection

        If DistanceBetweenChevrons <> 0 Then
            maxDistance = DistanceBetweenChevrons
        End If

        ' XData.AddRegAppTableRecord runs in the caller's transaction before any chevron gets
        ' _xData.
        If Not XData Is Nothing Then
            Dim xdata1 As New XData()
            xdata1.AddRegAppTableRecord(civilTran, civilDoc)
        End If

        ' A negative spacing walks the stations toward smaller distances along the break line.
        If direction = "-" Then
            maxDistance = maxDistance * -1
        End If


        'Chevron Process here
        Dim i As Integer = 0
        Dim side1Angle As Double = 0.0
        Dim side2Angle As Double = 0.0
        While boolDone = False
            Dim pts As New Point3dCollection


            Dim side1IntersectionPt As New Point3d
            Dim side2IntersectionPt As New Point3d
            Dim closestPoint = breakLineExtended.GetClosestPointTo(breakLinePoint, False)
            ' The normal rotated by 45 and by 135 degrees gives two lines through the station,
            ' each at 45 degrees to the break line and at right angles to each other.
            Dim pLine As Line = RotateLine(breakLinePoint, closestPoint, Math.PI / 4)
            Dim nLine As Line = RotateLine(breakLinePoint, closestPoint, 3 * Math.PI / 4)
            ' Angles are chosen only while one is still 0, normally at the first station; later
            ' stations reuse them, so the chevrons in a run share one orientation.
            If side1Angle = 0.0 Or side2Angle = 0.0 Then
                'Create angles
                '1) get intersection points 
                Dim s1p1 As Point3d = GetIntersectPoint(side1, pLine)
                Dim s2p1 As Point3d = GetIntersectPoint(side2, pLine)
                Dim s1n1 As Point3d = GetIntersectPoint(side1, nLine)
                Dim s2n1 As Point3d = GetIntersectPoint(side2, nLine)

                Dim s1p1_distance As Double = 0.0
                Dim s1n1_distance As Double = 0.0
                Dim s2p1_distance As Double = 0.0
                Dim s2n1_distance As Double = 0.0


                ' Gives a signed distance along each side from intersectionPoint to each hit,
                ' positive in the side's direction, which is why the subtraction is reversed for a
                ' "-" side.
                If side1Direction = "-" Then
                    s1p1_distance = side1.GetDistAtPoint(intersectionPoint) - side1.GetDistAtPoint(s1p1)
                    s1n1_distance = side1.GetDistAtPoint(intersectionPoint) - side1.GetDistAtPoint(s1n1)
                Else
                    s1p1_distance = side1.GetDistAtPoint(s1p1) - side1.GetDistAtPoint(intersectionPoint)
                    s1n1_distance = side1.GetDistAtPoint(s1n1) - side1.GetDistAtPoint(intersectionPoint)

                End If

                If side2Direction = "-" Then
                    s2p1_distance = side2.GetDistAtPoint(intersectionPoint) - side2.GetDistAtPoint(s2p1)
                    s2n1_distance = side2.GetDistAtPoint(intersectionPoint) - side2.GetDistAtPoint(s2n1)
                Else
                    s2p1_distance = side2.GetDistAtPoint(s2p1) - side2.GetDistAtPoint(intersectionPoint)
                    s2n1_distance = side2.GetDistAtPoint(s2n1) - side2.GetDistAtPoint(intersectionPoint)
                End If

                ' Diverge keeps the hit farther from intersectionPoint along the side, and the
                ' merge branch keeps the nearer one; 45 means pLine and 135 means nLine.
                If _type = ChevronType.Diverge Then
                    If s1p1_distance > s1n1_distance Then
                        side1IntersectionPt = s1p1
                        side1Angle = 45.0
                    Else
                        side1IntersectionPt = s1n1
                        side1Angle = 135.0
                    End If
                    If s2p1_distance > s2n1_distance Then
                        side2IntersectionPt = s2p1
                        side2Angle = 45.0
                    Else
                        side2IntersectionPt = s2n1
                        side2Angle = 135.0
                    End If
                ElseIf _type = 0 Then
                    If s1p1_distance < s1n1_distance Then
                        side1IntersectionPt = s1p1
                        side1Angle = 45.0
                    Else
                        side1IntersectionPt = s1n1
                        side2Angle = 135.0
                    End If
                    If s2p1_distance < s2n1_distance Then
                        side2IntersectionPt = s2p1
                        side2Angle = 45.0
                    Else
                        side2IntersectionPt = s2n1
                        side2Angle = 135.0
                    End If
                End If
            Else

                'use angles
                Dim plPts As Point3dCollection = Nothing
                Dim plPts2 As Point3dCollection = Nothing
                If side1Angle = 45.0 Then
                    'use p line
                    plPts = GetIntersectPoints(side1, pLine)
                Else
                    'use n line
                    plPts = GetIntersectPoints(side1, nLine)
                End If
                If side2Angle = 45.0 Then
                    'use p line
                    plPts2 = GetIntersectPoints(side2, pLine)
                Else
                    'use n line
                    plPts2 = GetIntersectPoints(side2, nLine)
                End If
                ' When a chosen cross line no longer reaches its side, the run ends at this
                ' station.
                If plPts.Count > 0 Then
                    side1IntersectionPt = plPts(0)
                Else
                    boolDone = True
                End If
                If plPts2.Count > 0 Then
                    side2IntersectionPt = plPts2(0)
                Else
                    boolDone = True
                End If

            End If

            If boolDone = False Then

                pts.Add(side1IntersectionPt)
                pts.Add(breakLinePoint)
                pts.Add(side2IntersectionPt)

                'Draw the chevron if it is at least as long as the tolerance
                Dim pline2d As New Polyline2d(Poly2dType.SimplePoly, pts, 0, False, 0, 0, Nothing)
                ' Tolerance filter: a chevron with two 6-unit legs has Length 12 and is drawn only
                ' when _tolerance is 12 or less.
                If pline2d.Length >= _tolerance Then
                    If Not _xData Is Nothing Then
                        pline2d.XData = _xData
                    End If
                    ' The pay item's layer is applied only if it exists in the layer table;
                    ' otherwise the chevron's layer is left as it is.
                    If _pavementMarking.PavementPayItem.Attributes.Layer <> Nothing Then
                        Dim civilLt As LayerTable = civilTran.GetObject(civilDoc.Database.LayerTableId, OpenMode.ForRead)
                        If civilLt.Has(_pavementMarking.PavementPayItem.Attributes.Layer) Then
                            pline2d.Layer = _pavementMarking.PavementPayItem.Attributes.Layer
                        End If
                    End If

                    chevIds.Add(btr.AppendEntity(pline2d))
                    civilTran.AddNewlyCreatedDBObject(pline2d, True)
                End If
                pline2d.Dispose()

                'Increment the break line
                Dim dAtPoint = breakLine.GetDistAtPoint(breakLinePoint) + maxDistance
                ' Advance example: spacing 50, starting at distance 0, on a break line whose end
                ' lies at 200 gives stations 0, 50, 100, 150 and 200; the next candidate, 250,
                ' ends the run.
                If direction = "+" Then
                    If dAtPoint <= breakLine.GetDistAtPoint(endPoint) Then
                        breakLinePoint = breakLine.GetPointAtDist(dAtPoint)
                    Else
                        boolDone = True
                    End If
                Else
                    If dAtPoint >= breakLine.GetDistAtPoint(endPoint) Then
                        breakLinePoint = breakLine.GetPointAtDist(dAtPoint)
                    Else
                        boolDone = True
                    End If
                End If
            End If

            'Reset loop
            pLine.Dispose()
            ' The cross lines are rebuilt at every station, so each pair is disposed before the
            ' next pass.
            nLine.Dispose()
            i += 1
        End While
        Return chevIds
    End Function
    ''' <summary>
    ''' Places chevrons along the in-memory break line using the Side1 and Side2 fields, starting
    ''' from its point nearest DivergeMergePoint and moving on by DistanceBetweenChevrons each time.
    ''' At each station two cross lines at 45 degrees to the break line are intersected with the
    ''' sides, and the chevron's vertex sits on the break line while its legs end on the sides. New
    ''' polylines are appended to model space in a nested transaction, and their ids are returned
    ''' for grouping.
    ''' </summary>
    Private Function CreateChevs(breakLine As Polyline2d) As ObjectIdCollection
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim ids As New ObjectIdCollection

        Try

            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim boolDone As Boolean = False
                Dim maxDistance As Double = 0
                ' The starting station is the projection of DivergeMergePoint onto the break line;
                ' the break line's first sample lies there when that cross-section meets both
                ' sides.
                Dim breakLinePoint As Point3d = breakLine.GetClosestPointTo(DivergeMergePoint, False)
                Dim endPoint As Point3d = breakLine.EndPoint
                Dim breakLineExtended As Curve = Nothing
                Dim s1BreakLinePoint As Point3d = breakLine.GetPointAtDist(breakLine.GetDistAtPoint(breakLinePoint))
                ' Each side's direction comes from the projections of DivergeMergePoint and
                ' BreakingLinePoint onto that side, so a side drawn from the breaking end toward
                ' the diverge end gets "-".
                Dim side1Direction As String = GetDirection(Side1, Side1.GetClosestPointTo(DivergeMergePoint, False), Side1.GetClosestPointTo(BreakingLinePoint, False))
                Dim side2Direction As String = GetDirection(Side2, Side2.GetClosestPointTo(DivergeMergePoint, False), Side2.GetClosestPointTo(BreakingLinePoint, False))
                ' distanceDirection is set to "+" here, so stations advance toward the break
                ' line's end point.
                Dim distanceDirection As String = "+"

                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                ' The 0.01 offset supplies the normal direction at any station through
                ' GetClosestPointTo; the whole collection is disposed in Finally.
                Dim offsetCollection = breakLine.GetOffsetCurves(0.01)
                breakLineExtended = offsetCollection(0)


                If DistanceBetweenChevrons <> 0 Then
                    maxDistance = DistanceBetweenChevrons
                End If

                ' XData.AddRegAppTableRecord runs in this nested transaction before any chevron
                ' gets _xData.
                If Not XData Is Nothing Then
                    Dim xdata1 As New XData()
                    xdata1.AddRegAppTableRecord(tr, doc)
                End If

                If distanceDirection = "-" Then
                    maxDistance = maxDistance * -1
                End If


                'Chevron Process here
                Dim i As Integer = 0
                Dim side1Angle As Double = 0.0
                Dim side2Angle As Double = 0.0
                Dim pLine As Line = Nothing
                Dim nLine As Line = Nothing
                Dim breakLine2d As Polyline2d = Nothing
                Try
                    While boolDone = False
                        Dim pts As New Point3dCollection

                        Dim side1IntersectionPt As New Point3d
                        Dim side2IntersectionPt As New Point3d
                        ' closestPoint lies 0.01 from the station along the break line's normal,
                        ' and RotateLine turns that short normal into the two cross lines.
                        Dim closestPoint = breakLineExtended.GetClosestPointTo(s1BreakLinePoint, False)
                        Dim boolGetIntersectPointError As Boolean = False
                        'create lines for intersecting
                        pLine = RotateLine(s1BreakLinePoint, closestPoint, Math.PI / 4)
                        nLine = RotateLine(s1BreakLinePoint, closestPoint, 3 * Math.PI / 4)
                        ' Extend does not bound the search, because both intersection helpers
                        ' treat the cross line as unbounded.
                        pLine.Extend(1.0)
                        nLine.Extend(1.0)

                        ' The angles are chosen at the first station and then reused, so every
                        ' chevron in the run keeps the same orientation even where the sides
                        ' curve.
                        If side1Angle = 0.0 Or side2Angle = 0.0 Then
                            'Create angles
                            '1) get intersection points 
                            Dim s1p1 As Point3d = GetIntersectPoint(Side1, pLine)
                            Dim s2p1 As Point3d = GetIntersectPoint(Side2, pLine)
                            Dim s1n1 As Point3d = GetIntersectPoint(Side1, nLine)
                            Dim s2n1 As Point3d = GetIntersectPoint(Side2, nLine)

                            Dim s1p1_distance = 0.0
                            Dim s1n1_distance = 0.0
                            Dim s2p1_distance = 0.0
                            Dim s2n1_distance = 0.0

                            If side1Direction = "-" Then
                                ' Distances are measured between the projections onto the side of
                                ' DivergeMergePoint and of each hit, signed by the side's
                                ' direction, so positive values lie toward BreakingLinePoint.
                                ' Example: on a "+" side with the diverge projection at 20 and
                                ' hits at 35 and 28, pLine scores 15 and nLine scores 8.
                                s1p1_distance = Side1.GetDistAtPoint(Side1.GetClosestPointTo(DivergeMergePoint, False)) - Side1.GetDistAtPoint(Side1.GetClosestPointTo(s1p1, False))
                                s1n1_distance = Side1.GetDistAtPoint(Side1.GetClosestPointTo(DivergeMergePoint, False)) - Side1.GetDistAtPoint(Side1.GetClosestPointTo(s1n1, False))

                            Else
                                s1p1_distance = Side1.GetDistAtPoint(Side1.GetClosestPointTo(s1p1, False)) - Side1.GetDistAtPoint(Side1.GetClosestPointTo(DivergeMergePoint, False))
                                s1n1_distance = Side1.GetDistAtPoint(Side1.GetClosestPointTo(s1n1, False)) - Side1.GetDistAtPoint(Side1.GetClosestPointTo(DivergeMergePoint, False))
                            End If

                            If side2Direction = "-" Then
                                s2p1_distance = Side2.GetDistAtPoint(Side2.GetClosestPointTo(DivergeMergePoint, False)) - Side2.GetDistAtPoint(Side2.GetClosestPointTo(s2p1, False))
                                s2n1_distance = Side2.GetDistAtPoint(Side2.GetClosestPointTo(DivergeMergePoint, False)) - Side2.GetDistAtPoint(Side2.GetClosestPointTo(s2n1, False))

                            Else
                                s2p1_distance = Side2.GetDistAtPoint(Side2.GetClosestPointTo(s2p1, False)) - Side2.GetDistAtPoint(Side2.GetClosestPointTo(DivergeMergePoint, False))
                                s2n1_distance = Side2.GetDistAtPoint(Side2.GetClosestPointTo(s2n1, False)) - Side2.GetDistAtPoint(Side2.GetClosestPointTo(DivergeMergePoint, False))
                            End If

                            ' Diverge picks the line whose hit is farther from DivergeMergePoint,
                            ' so with 15 against 8 it takes pLine (45); Merge picks the nearer
                            ' hit, nLine (135). Each side chooses on its own.
                            If _type = ChevronType.Diverge Then
                                If s1p1_distance > s1n1_distance Then
                                    side1Angle = 45.0
                                Else
                                    side1Angle = 135.0
                                End If
                                If s2p1_distance > s2n1_distance Then
                                    side2Angle = 45.0
                                Else
                                    side2Angle = 135.0
                                End If
                            ElseIf _type = 0 Then
                                If s1p1_distance < s1n1_distance Then
                                    side1Angle = 45.0
                                Else
                                    side1Angle = 135.0
                                End If
                                If s2p1_distance < s2n1_distance Then
                                    side2Angle = 45.0
                                Else
                                    side2Angle = 135.0
                                End If
                            End If
                        End If

                        Dim plPts As Point3dCollection = Nothing
                        Dim plPts2 As Point3dCollection = Nothing


                        ' The hits are taken again with GetIntersectPoints, and the first entry of
                        ' each collection is used as the leg end.
                        If side1Angle = 45.0 Then
                            'use p line
                            plPts = GetIntersectPoints(Side1, pLine)
                        Else
                            'use n line
                            plPts = GetIntersectPoints(Side1, nLine)
                        End If
                        If side2Angle = 45.0 Then
                            'use p line
                            plPts2 = GetIntersectPoints(Side2, pLine)
                        Else
                            'use n line
                            plPts2 = GetIntersectPoints(Side2, nLine)
                        End If
                        ' A miss on a side marks this station as skipped. The run ends here only
                        ' when the station lies beyond the break line's end; otherwise the station
                        ' advance below moves on.
                        If plPts.Count > 0 Then
                            side1IntersectionPt = plPts(0)
                        Else
                            'Test the points before deciding it is done.
                            If distanceDirection = "+" Then
                                If breakLine.GetDistAtPoint(s1BreakLinePoint) > breakLine.GetDistAtPoint(breakLine.EndPoint) Then
                                    boolDone = True
                                End If
                            Else
                                If breakLine.GetDistAtPoint(s1BreakLinePoint) < breakLine.GetDistAtPoint(breakLine.EndPoint) Then
                                    boolDone = True
                                End If
                            End If
                            boolGetIntersectPointError = True
                        End If
                        If plPts2.Count > 0 Then
                            side2IntersectionPt = plPts2(0)
                        Else
                            'Test the points before deciding it is done.
                            If distanceDirection = "+" Then
                                If breakLine.GetDistAtPoint(s1BreakLinePoint) > breakLine.GetDistAtPoint(breakLine.EndPoint) Then
                                    boolDone = True
                                End If
                            Else
                                If breakLine.GetDistAtPoint(s1BreakLinePoint) < breakLine.GetDistAtPoint(breakLine.EndPoint) Then
                                    boolDone = True
                                End If
                            End If
                            boolGetIntersectPointError = True
                        End If

                        ' Only a station that hit both sides, while the run is not yet finished,
                        ' produces a chevron.
                        If boolGetIntersectPointError = False AndAlso boolDone = False Then

                            ' The vertex order Side1 hit, station, Side2 hit makes an open V whose
                            ' point lies on the break line.
                            pts.Add(side1IntersectionPt)
                            pts.Add(s1BreakLinePoint)
                            pts.Add(side2IntersectionPt)

                            'Draw the chevron if it is at least as long as the tolerance
                            breakLine2d = New Polyline2d(Poly2dType.SimplePoly, pts, 0, False, 0, 0, Nothing)
                            ' Both legs count toward Length, so a chevron with 4-unit and 5-unit
                            ' legs (9 in total) is skipped when _tolerance is 10.
                            If breakLine2d.Length >= _tolerance Then
                                If Not _xData Is Nothing Then
                                    breakLine2d.XData = _xData
                                End If
                                If _pavementMarking.PavementPayItem.Attributes.Layer <> Nothing Then
                                    Dim civilLt As LayerTable = tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead)
                                    If civilLt.Has(_pavementMarking.PavementPayItem.Attributes.Layer) Then
                                        breakLine2d.Layer = _pavementMarking.PavementPayItem.Attributes.Layer
                                    End If
                                End If
                                ' Color index 256 with ColorMethod.ByLayer, together with ByLayer
                                ' lineweight and linetype, makes the chevron take its appearance
                                ' from the layer chosen above.
                                breakLine2d.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 256)
                                breakLine2d.LineWeight = LineWeight.ByLayer
                                breakLine2d.Linetype = "ByLayer"

                                ' The ids collected here are the ones DrawChevrons passes to
                                ' Group.
                                ids.Add(btr.AppendEntity(breakLine2d))
                                tr.AddNewlyCreatedDBObject(breakLine2d, True)
                            End If
                            breakLine2d.Dispose()

                        End If

                        'Increment the break line
                        Dim dAtPoint = breakLine.GetDistAtPoint(s1BreakLinePoint) + maxDistance
                        ' With distance 100 at the current station, spacing 50 and the end at 120,
                        ' the candidate 150 exceeds 120, so the run stops after this station.
                        If distanceDirection = "+" Then
                            If dAtPoint <= breakLine.GetDistAtPoint(endPoint) Then
                                s1BreakLinePoint = breakLine.GetPointAtDist(dAtPoint)
                            Else
                                boolDone = True
                            End If
                        Else
                            If dAtPoint >= breakLine.GetDistAtPoint(endPoint) Then
                                s1BreakLinePoint = breakLine.GetPointAtDist(dAtPoint)
                            Else
                                boolDone = True
                            End If
                        End If

                        pLine.Dispose()
                        nLine.Dispose()

                        'Reset loop
                        i += 1
                    End While
                Catch ex As Exception
                    Throw ex
                Finally
                    ' Disposes the temporary cross lines, the last chevron object and the offset
                    ' copies even when an error interrupts the loop; the error is then rethrown to
                    ' DrawChevrons.
                    If pLine IsNot Nothing Then
                        pLine.Dispose()
                    End If
                    If nLine IsNot Nothing Then
                        nLine.Dispose()
                    End If
                    'Dispose these created object
                    If breakLine2d IsNot Nothing Then
                        breakLine2d.Dispose()
                    End If
                    If breakLineExtended IsNot Nothing Then
                        breakLineExtended.Dispose()
                    End If
                    If offsetCollection.Count > 0 Then
                        For Each offsetObject As DBObject In offsetCollection
                            offsetObject.Dispose()
                        Next
                    End If
                End Try



                ' Commits the nested transaction; the chevrons last only if DrawChevrons' outer
                ' transaction commits as well.
                tr.Commit()
            End Using

            Return ids
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Merges the chosen selection set into one lightweight polyline, stores it in _side1 or _side2
    ''' and returns it. It returns Nothing when the set is Nothing, an object cannot be opened as a
    ''' Curve, or another error occurs. The polyline is kept in memory and not added to the
    ''' database.
    ''' </summary>
    Public Function CreateSideFromSelectionSet(civilTran As Transaction, civilEd As Editor, isSide1 As Boolean) As Curve
        Dim pl As New Polyline
        ' A default Plane is the world XY plane, so Convert2d keeps world X and Y and drops Z.
        Dim pl3d As New Plane()
        Try
            If isSide1 Then
                For Each picked As SelectedObject In _side1SelectionSet
                    Dim c As Curve = civilTran.GetObject(picked.ObjectId, OpenMode.ForRead)
                    ' Each picked curve adds its start and end as two vertices at the end of the
                    ' polyline, in selection order; the bulge from Pline.BulgeFromCurve on the
                    ' start vertex keeps an arc's curvature, and the zero bulge on the end vertex
                    ' makes a straight segment to the next curve's start.
                    pl.AddVertexAt(pl.NumberOfVertices, c.StartPoint.Convert2d(pl3d), Pline.BulgeFromCurve(c, False), 0, 0)
                    pl.AddVertexAt(pl.NumberOfVertices, c.EndPoint.Convert2d(pl3d), 0, 0, 0)
                Next
                _side1 = pl
            Else
                For Each picked As SelectedObject In _side2SelectionSet
                    Dim c As Curve = civilTran.GetObject(picked.ObjectId, OpenMode.ForRead)
                    pl.AddVertexAt(pl.NumberOfVertices, c.StartPoint.Convert2d(pl3d), Pline.BulgeFromCurve(c, False), 0, 0)
                    pl.AddVertexAt(pl.NumberOfVertices, c.EndPoint.Convert2d(pl3d), 0, 0, 0)
                Next
                _side2 = pl
            End If

            Return pl
        Catch ex As Exception
            Return Nothing
        End Try

    End Function 'Used to convert the selection set into a polyline. This allows us to loop through the polyline collectively instead of on each line.
    Public Function ValidateSelectionSet(civilTran As Transaction, selection As SelectionSet) As Boolean
        Dim isValid As Boolean = False
        Dim curves = New List(Of Curve)
        For Each picked As SelectedObject In selection
            If Not IsDBNull(picked) Then
                Dim ent As Curve = civilTran.GetObject(picked.ObjectId, OpenMode.ForRead)
            End If
        Next
        Return isValid
    End Function

    ''' <summary>
    ''' Wraps the new chevrons in a selectable group under the first free name among
    ''' "UnnamedStriping", "UnnamedStriping1" and so on. If no free name is found, it reports this
    ''' and ends its transaction without Commit, so the entities stay ungrouped.
    ''' </summary>
    Private Sub Group(doc As Document, ids As ObjectIdCollection)
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim groupName As String = "UnnamedStriping"
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim groupDiction As DBDictionary = tr.GetObject(db.GroupDictionaryId, OpenMode.ForRead)

            ' acceptName is what ends the Do loop; each pass either accepts the current name or
            ' moves on to the next suffix.
            Dim acceptName As Boolean = Nothing
            Dim counter As Integer = 0
            Do
                Try
                    ' Trace: if the base name and "UnnamedStriping1" already exist, the third pass
                    ' tries "UnnamedStriping2" and accepts it when it is free.
                    If groupDiction.Contains(groupName) Then
                        ed.WriteMessage(vbCrLf + "Group name already exists, trying different name..." + vbCrLf)
                        counter = counter + 1
                        groupName = "UnnamedStriping" & counter
                        acceptName = False
                    Else
                        ed.WriteMessage(vbCrLf + "Created group with name: " + groupName + vbCrLf)
                        acceptName = True
                        Exit Do
                    End If

                    ' The limit is checked after the rename, so the search gives up once 100 names
                    ' have been found taken.
                    If counter >= 100 Then
                        ed.WriteMessage(vbCrLf + "Could not find a suitable group name, you will have to manually create the group." + vbCrLf)
                        acceptName = False
                        Exit Do
                    End If

                Catch ex As Exception
                    ed.WriteMessage(vbCrLf + "Invalid group name, trying different name..." + vbCrLf)
                    acceptName = False

                End Try
            Loop Until acceptName = True

            ' The group is created and committed only inside this branch; otherwise the Using
            ' block disposes the transaction and nothing is written.
            If acceptName Then
                ' The group is created with this fixed description and marked selectable.
                Dim group1 As New Group("Striping group with no name.", True)
                ' The group dictionary was opened for read and is upgraded only now, once a name
                ' has been accepted; the group is added to the dictionary and the transaction
                ' before any entities are inserted.
                groupDiction.UpgradeOpen()
                groupDiction.SetAt(groupName, group1)
                tr.AddNewlyCreatedDBObject(group1, True)

                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                ' Places all chevron ids at the start of the new, empty group.
                group1.InsertAt(0, ids)

                ' This commits the nested transaction; the group lasts only when DrawChevrons'
                ' outer transaction commits as well.
                tr.Commit()

            End If


        End Using


    End Sub

#End Region

End Class
