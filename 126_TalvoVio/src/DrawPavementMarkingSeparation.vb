' Draws straight stripes running from one curve (Side1) to another (Side2) in the active AutoCAD
' drawing and gathers them into a new group. The caller sets the properties first.
' DrawSeparatorStripes then projects BeginPoint, EndPoint and ReferencePoint onto Side1, builds
' the first stripe at the reference point with CreateSlashLine, and walks away from it in two
' passes, one in each direction. Each further stripe comes either from offsetting the previous
' stripe or from stepping along Side1 and turning Side1's local direction with RotateLine, and a
' pass stops once a stripe falls outside the BeginPoint–EndPoint span or cannot be completed. Kept
' stripes are appended to model space in one transaction, Group puts their ids into a group in a
' nested transaction, and the outer transaction then commits; the intersection helpers wrap
' Curve.IntersectWith and return the origin when nothing is hit.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class DrawPavementMarkingSeparation

    ''' <summary>
    ''' Set to True by CreateSlashLine when the slash at the reference point cannot reach Side2.
    ''' DrawSeparatorStripes clears it once before the two passes and checks it after each pass, so
    ''' a miss in the first pass is reported again after the second.
    ''' </summary>
    Private _CouldNotIntersect As Boolean
    Property CouldNotIntersect() As Boolean
        Get
            Return _CouldNotIntersect
        End Get
        Set (value As Boolean)
            _CouldNotIntersect = value
        End Set
    End Property

    ''' <summary>
    ''' Only PavementPayItem.Attributes.Layer is read from this object, to choose each stripe's
    ''' layer. It has to be set before DrawSeparatorStripes runs, because the stripe code
    ''' dereferences it directly.
    ''' </summary>
    Private _pavementMarking As PavementMarking
    Public Property PavementMarking() As PavementMarking
        Get
            Return _pavementMarking
        End Get
        Set(ByVal value As PavementMarking)
            _pavementMarking = value
        End Set
    End Property


    ''' <summary>
    ''' The curve every stripe starts on. BeginPoint, EndPoint and ReferencePoint are projected onto
    ''' it, and distances measured along it both bound the stripes and step between them.
    ''' </summary>
    Private _side1 As Curve
    Public Property Side1() As Curve
        Get
            Return _side1
        End Get
        Set(ByVal value As Curve)
            _side1 = value
        End Set
    End Property

    ''' <summary>
    ''' The curve every stripe ends on. Stripe ends are found by intersecting an extended slash or
    ''' offset line with it; Side2 itself is never extended.
    ''' </summary>
    Private _side2 As Curve
    Public Property Side2() As Curve
        Get
            Return _side2
        End Get
        Set(ByVal value As Curve)
            _side2 = value
        End Set
    End Property

    ''' <summary>
    ''' Projected onto Side1 in DrawSeparatorStripes. Its distance along Side1 is one end of the
    ''' span in which stripes may start, and together with EndPoint it fixes the direction string.
    ''' </summary>
    Private _beginPoint As Point3d
    Public Property BeginPoint() As Point3d
        Get
            Return _beginPoint
        End Get
        Set(ByVal value As Point3d)
            _beginPoint = value
        End Set
    End Property

    ''' <summary>
    ''' Projected onto Side1 to give the start point of both passes. The first stripe is drawn
    ''' there, and the two passes then step away from it in opposite directions.
    ''' </summary>
    Private _referencePoint As Point3d
    Public Property ReferencePoint() As Point3d
        Get
            Return _referencePoint
        End Get
        Set(ByVal value As Point3d)
            _referencePoint = value
        End Set
    End Property

    Private _endPoint As Point3d
    Public Property EndPoint() As Point3d
        Get
            Return _endPoint
        End Get
        Set(ByVal value As Point3d)
            _endPoint = value
        End Set
    End Property

    ''' <summary>
    ''' Decides how each next stripe is found: Type.Fixed offsets the previous stripe, and every
    ''' other value takes the stepping-and-rotating branch.
    ''' </summary>
    Private _slashType As Type
    Public Property SlashType() As Type
        Get
            Return _slashType
        End Get
        Set(ByVal value As Type)
            _slashType = value
        End Set
    End Property

    ''' <summary>
    ''' Absolute angle of the stripes in the XY plane, in radians, because it is combined directly
    ''' with Line.Angle. At the reference point the slash runs at exactly this angle.
    ''' </summary>
    Private _slashAngle As Double
    Public Property SlashAngle() As Double
        Get
            Return _slashAngle
        End Get
        Set(ByVal value As Double)
            _slashAngle = value
        End Set
    End Property

    ''' <summary>
    ''' The first pass uses this value as given and the second pass negates it, so a value of 10
    ''' steps +10 and then -10 from the reference point. In the offset branch it is the offset
    ''' distance from the previous stripe; in the other branch it is a distance along Side1.
    ''' </summary>
    Private _distanceBetweenPavementMarkings As Double
    Public Property DistanceBetweenPavementMarkings() As Double '+= Increase in the direction of the 2nd side -= Increase in the opposite direction of the 2nd side
        Get
            Return _distanceBetweenPavementMarkings
        End Get
        Set(ByVal value As Double)
            _distanceBetweenPavementMarkings = value
        End Set
    End Property

    ''' <summary>
    ''' Minimum stripe length. A shorter stripe is not added to the drawing, although in the offset
    ''' branch it still seeds the next offset.
    ''' </summary>
    Private _tolerance As Double
    Public Property Tolerance() As Double
        Get
            Return _tolerance
        End Get
        Set(ByVal value As Double)
            _tolerance = value
        End Set
    End Property

    Private _side1SelectionSet As SelectionSet
    Public Property Side1SelectionSet() As SelectionSet
        Get
            Return _side1SelectionSet
        End Get
        Set(ByVal value As SelectionSet)
            _side1SelectionSet = value
        End Set
    End Property

    Private _side2SelectionSet As SelectionSet
    Public Property Side2SelectionSet() As SelectionSet
        Get
            Return _side2SelectionSet
        End Get
        Set(ByVal value As SelectionSet)
            _side2SelectionSet = value
        End Set
    End Property

    ''' <summary>
    ''' When set, this same ResultBuffer is assigned to every stripe's XData, and the application is
    ''' registered once before the passes begin.
    ''' </summary>
    Private _xData As ResultBuffer
    Public Property XData() As ResultBuffer
        Get
            Return _xData
        End Get
        Set(ByVal value As ResultBuffer)
            _xData = value
        End Set
    End Property

    ''' <summary>
    ''' Rotation from Side1's local direction to SlashAngle. CalculateDifAngle and CreateSlashLine
    ''' both store into it, and the stepping branch reuses the stored value for every stripe of the
    ''' pass.
    ''' </summary>
    Private difAngle As Double = 0

    ''' <summary>
    ''' All stripes are built inside one document lock and one transaction on model space, which is
    ''' then grouped and committed. An exception inside the transaction prints a message and skips
    ''' Group and Commit, so no stripe from the call is kept. An exception outside it, for example
    ''' while locking, is swallowed without a message.
    ''' </summary>
    Public Sub DrawSeparatorStripes()
        Dim civilDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = civilDoc.Database
        Dim ed As Editor = civilDoc.Editor

        ' Collects the ObjectId of every appended stripe from both passes; Group receives the
        ' whole collection after the loops.
        Dim idList As New ObjectIdCollection()

        Try
            Using docLock = civilDoc.LockDocument()
                Using civilTran As Transaction = db.TransactionManager.StartTransaction()
                    Dim intersectErrorOccured As Boolean = False
                    Dim bt As BlockTable
                    ' Model space is opened for write because every kept stripe is appended to it
                    ' within this transaction.
                    bt = civilTran.GetObject(db.BlockTableId, OpenMode.ForWrite)
                    Dim btr As BlockTableRecord = civilTran.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' Becomes "+" when BeginPoint's projection lies before EndPoint's along Side1
                    ' and "-" otherwise. Every span check below takes its comparison order from
                    ' it.
                    Dim side1Direction As String = "+"
                    ' These projections bound the span. A stripe start is accepted only when its
                    ' distance along Side1 lies between the distances of these two points, ends
                    ' included.
                    Dim closestPointS1Start As Point3d = Side1.GetClosestPointTo((BeginPoint), False)
                    Dim closestPointS1End As Point3d = Side1.GetClosestPointTo(EndPoint, False)
                    Dim separationDistance As Double = Me.DistanceBetweenPavementMarkings
                    Dim tempPoint As Point3d = New Point3d()
                    Dim offsetPolyline As Polyline2d = Nothing
                    Dim index As Integer = 1
                    Dim collectionOffsetPline As DBObjectCollection = Nothing
                    Dim tempSide1Point As Point3d = New Point3d()
                    Dim tempSide2Point As Point3d = New Point3d()
                    Dim newIntersectCollection As Point3dCollection = Nothing

                    Try
                        CouldNotIntersect = False
                        side1Direction = GetDirection(Side1, closestPointS1Start, closestPointS1End)

                        ' The application is registered before any entity receives _xData, because
                        ' AutoCAD accepts xdata only for application names present in the RegApp
                        ' table.
                        If (XData IsNot Nothing) Then
                            Dim xDataHelper As XData = New XData()
                            xDataHelper.AddRegAppTableRecord(civilTran, civilDoc)
                        End If
                        ' The two passes share the same start point. Pass 0 keeps the spacing as
                        ' given, and pass 1 negates it to walk the other way from ReferencePoint.
                        For i As Integer = 0 To 1
                            intersectErrorOccured = False
                            If (i = 1) Then
                                separationDistance *= -1
                            End If

                            ' Each pass restarts from ReferencePoint's projection, so the first
                            ' slash is rebuilt at the same place in both passes.
                            tempPoint = Side1.GetClosestPointTo(ReferencePoint, False)
                            ' CreateSlashLine on the next line stores its own value in the same
                            ' field, and that later value is the one the stepping branch rotates
                            ' by.
                            difAngle = CalculateDifAngle(tempPoint)
                            ' A Nothing result means the slash from the reference point missed
                            ' Side2 or raised an exception. The pass then draws nothing and goes
                            ' straight to cleanup.
                            offsetPolyline = CreateSlashLine(tempPoint, civilDoc)

                            If (offsetPolyline IsNot Nothing) Then
                                ' Only pass 0 appends the reference stripe, so it is drawn once.
                                ' In pass 1 the identical polyline serves only as the seed for the
                                ' first offset, or is disposed by the stepping branch.
                                If (i = 0) Then
                                    If XData IsNot Nothing Then
                                        offsetPolyline.XData = _xData
                                    End If
                                    ' In VB an empty string compares equal to Nothing, so an empty
                                    ' layer name also skips the lookup. A name missing from the
                                    ' layer table leaves the stripe's layer unchanged.
                                    If _pavementMarking.PavementPayItem.Attributes.Layer <> Nothing Then
                                        Dim layerTable As LayerTable = civilTran.GetObject(civilDoc.Database.LayerTableId, OpenMode.ForRead)
                                        If layerTable.Has(_pavementMarking.PavementPayItem.Attributes.Layer) Then
                                            offsetPolyline.Layer = _pavementMarking.PavementPayItem.Attributes.Layer
                                        End If
                                    End If
                                    ' Colour, lineweight and linetype are all set to follow the
                                    ' layer, so the layer chosen above decides how the stripe
                                    ' looks.
                                    offsetPolyline.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                                    offsetPolyline.LineWeight = LineWeight.ByLayer
                                    offsetPolyline.Linetype = "ByLayer"
                                    ' AppendEntity returns the new ObjectId, which is recorded for
                                    ' the group; AddNewlyCreatedDBObject then hands the entity to
                                    ' the transaction.
                                    idList.Add(btr.AppendEntity(offsetPolyline))
                                    civilTran.AddNewlyCreatedDBObject(offsetPolyline, True)
                                End If
                            Else
                                intersectErrorOccured = True
                            End If

                            ' Each iteration places one stripe further from the reference point.
                            ' The loop ends when a step sets intersectErrorOccured, meaning the
                            ' stripe left the span or could not be built, or through the jump to
                            ' skip.
                            While Not intersectErrorOccured
                                Select Case SlashType
                                    Case Type.Fixed
                                        collectionOffsetPline = New DBObjectCollection()
                                        ' Offsetting the previous stripe by separationDistance
                                        ' keeps each new stripe parallel to the last. A result
                                        ' with more or fewer than one curve ends the pass.
                                        collectionOffsetPline = offsetPolyline.GetOffsetCurves(separationDistance)

                                        If offsetPolyline IsNot Nothing Then
                                            offsetPolyline.Dispose()
                                        End If

                                        If collectionOffsetPline.Count = 1 Then
                                            ' TryCast yields Nothing when the offset curve is not
                                            ' a Polyline2d, and the check below then ends the
                                            ' pass.
                                            offsetPolyline = TryCast(collectionOffsetPline.Item(0), Polyline2d)
                                        Else
                                            intersectErrorOccured = True
                                        End If

                                        If offsetPolyline <> Nothing Then
                                            ' The offset is extended to meet each side, so the
                                            ' stripe still reaches both curves where the plain
                                            ' offset would fall short of them or run past them.
                                            tempSide1Point = (GetIntersectPoint(Side1, offsetPolyline))
                                            tempSide2Point = (GetIntersectPoint(Side2, offsetPolyline))

                                            ' Both intersections are required; an origin result
                                            ' for either one means no hit and ends the pass.
                                            If tempSide1Point <> (New Point3d()) And tempSide2Point <> (New Point3d()) Then
                                                If offsetPolyline IsNot Nothing Then
                                                    offsetPolyline.Dispose()
                                                End If
                                                ' Snapping both points onto their curves gives
                                                ' GetDistAtPoint a point that lies on Side1. The
                                                ' stripe is then rebuilt as a straight two-vertex
                                                ' polyline between the snapped points, and that
                                                ' polyline becomes the seed for the next offset.
                                                tempSide1Point = Side1.GetClosestPointTo(tempSide1Point, False)
                                                tempSide2Point = Side2.GetClosestPointTo(tempSide2Point, False)

                                                newIntersectCollection = New Point3dCollection()
                                                newIntersectCollection.Add(tempSide1Point)
                                                newIntersectCollection.Add(tempSide2Point)
                                                ' The arguments give a simple, open, zero-width 2D
                                                ' polyline at elevation 0, with no bulges.
                                                offsetPolyline = New Polyline2d(0, newIntersectCollection, 0.0, False, 0.0, 0.0, Nothing)
                                                Dim distanceAtPointSide1 As Double = 0.0

                                                ' If Side1 cannot report a distance for the point,
                                                ' the jump to skip abandons the rest of this pass;
                                                ' the new stripe is disposed there without being
                                                ' drawn.
                                                Try
                                                    distanceAtPointSide1 = Side1.GetDistAtPoint(tempSide1Point)
                                                Catch
                                                    GoTo skip
                                                End Try

                                                ' For "+" the span is from dist(start) to dist(end);
                                                ' for "-" it is from dist(end) to dist(start). For
                                                ' example, with start at 5 and end at 80 along
                                                ' Side1, a stripe starting at 83 ends the pass
                                                ' without being drawn.
                                                If side1Direction = "+" Then

                                                    If distanceAtPointSide1 >= Side1.GetDistAtPoint(closestPointS1Start) And distanceAtPointSide1 <= Side1.GetDistAtPoint(closestPointS1End) Then
                                                        ' A stripe shorter than _tolerance is reported and
                                                        ' left out of the drawing, but the loop continues
                                                        ' and the next offset is taken from this short
                                                        ' stripe.
                                                        If offsetPolyline.Length >= _tolerance Then
                                                            If XData IsNot Nothing Then
                                                                offsetPolyline.XData = _xData
                                                            End If
                                                            If _pavementMarking.PavementPayItem.Attributes.Layer <> Nothing Then
                                                                Dim layerTable As LayerTable = civilTran.GetObject(civilDoc.Database.LayerTableId, OpenMode.ForRead)
                                                                If layerTable.Has(_pavementMarking.PavementPayItem.Attributes.Layer) Then
                                                                    offsetPolyline.Layer = _pavementMarking.PavementPayItem.Attributes.Layer
                                                                End If
                                                            End If
                                                            offsetPolyline.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                                                            offsetPolyline.LineWeight = LineWeight.ByLayer
                                                            offsetPolyline.Linetype = "ByLayer"
                                                            idList.Add(btr.AppendEntity(offsetPolyline))
                                                            civilTran.AddNewlyCreatedDBObject(offsetPolyline, True)
                                                        Else
                                                            ed.WriteMessage(vbCrLf & "Line too short")
                                                        End If
                                                    Else
                                                        intersectErrorOccured = True
                                                    End If
                                                Else
                                                    ' Mirrors the "+" test for the case where travel
                                                    ' from BeginPoint to EndPoint runs against Side1's
                                                    ' own direction.
                                                    If distanceAtPointSide1 <= Side1.GetDistAtPoint(closestPointS1Start) And distanceAtPointSide1 >= Side1.GetDistAtPoint(closestPointS1End) Then
                                                        If offsetPolyline.Length >= _tolerance Then
                                                            If XData IsNot Nothing Then
                                                                offsetPolyline.XData = _xData
                                                            End If
                                                            If _pavementMarking.PavementPayItem.Attributes.Layer <> Nothing Then
                                                                Dim layerTable As LayerTable = civilTran.GetObject(civilDoc.Database.LayerTableId, OpenMode.ForRead)
                                                                If layerTable.Has(_pavementMarking.PavementPayItem.Attributes.Layer) Then
                                                                    offsetPolyline.Layer = _pavementMarking.PavementPayItem.Attributes.Layer
                                                                End If
                                                            End If
                                                            offsetPolyline.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                                                            offsetPolyline.LineWeight = LineWeight.ByLayer
                                                            offsetPolyline.Linetype = "ByLayer"
                                                            idList.Add(btr.AppendEntity(offsetPolyline))
                                                            civilTran.AddNewlyCreatedDBObject(offsetPolyline, True)
                                                        Else
                                                            ed.WriteMessage(vbCrLf & "Line too short")
                                                        End If
                                                    Else
                                                        intersectErrorOccured = True
                                                    End If
                                                End If
                                            Else
                                                intersectErrorOccured = True
                                            End If
                                        Else
                                            intersectErrorOccured = True
                                        End If
                                    Case Else
                                        ' This branch steps along Side1 by separationDistance from
                                        ' the previous start. For example, a reference point at 30
                                        ' along Side1 with spacing 10 gives 40 in pass 0 and 20 in
                                        ' pass 1.
                                        Dim distanceAtPointSide1 As Double = Side1.GetDistAtPoint(tempPoint) + separationDistance

                                        If side1Direction = "+" Then
                                            ' The new distance must fall within the span;
                                            ' otherwise the pass ends before any geometry is
                                            ' built.
                                            If distanceAtPointSide1 >= Side1.GetDistAtPoint(closestPointS1Start) And distanceAtPointSide1 <= Side1.GetDistAtPoint(closestPointS1End) Then
                                                ' tempPoint carries the position from one iteration
                                                ' to the next, so each stripe starts
                                                ' separationDistance along Side1 from the previous
                                                ' one, whether or not that one was drawn.
                                                tempPoint = Side1.GetPointAtDist(distanceAtPointSide1)
                                            Else
                                                intersectErrorOccured = True
                                            End If
                                        Else
                                            If distanceAtPointSide1 <= Side1.GetDistAtPoint(closestPointS1Start) And (distanceAtPointSide1) >= Side1.GetDistAtPoint(closestPointS1End) Then
                                                tempPoint = Side1.GetPointAtDist(distanceAtPointSide1)
                                            Else
                                                intersectErrorOccured = True
                                            End If
                                        End If

                                        If Not intersectErrorOccured Then
                                            Try
                                                ' The previous stripe, or in pass 1 the unused
                                                ' reference stripe, is disposed before a new one
                                                ' replaces it.
                                                If offsetPolyline IsNot Nothing Then
                                                    offsetPolyline.Dispose()
                                                End If
                                                ' A point a short step along Side1 gives Side1's
                                                ' local direction at tempPoint. Turning that
                                                ' direction by the difAngle computed at the
                                                ' reference point keeps every stripe at the same
                                                ' angle to Side1's local direction, rather than at
                                                ' the same absolute angle.
                                                Dim tempTempPoint = GetrPoint(tempPoint, side1Direction, Side1.StartPoint, Side1.EndPoint)
                                                Dim rLine As Line = RotateLine(tempPoint, tempTempPoint, difAngle)
                                                ' The rotated line is disposed right after the
                                                ' intersection, because only the Side2 point is
                                                ' kept.
                                                Dim secondIntersect As Point3d = GetIntersectPoint(Side2, rLine)
                                                rLine.Dispose()
                                                Dim newIntersectPointCollection As Point3dCollection = New Point3dCollection()

                                                ' An origin result means the rotated line missed
                                                ' Side2. The collection then holds fewer than two
                                                ' points, no polyline is made, and the pass ends.
                                                If secondIntersect <> (New Point3d()) Then
                                                    newIntersectPointCollection.Add(tempPoint)
                                                    newIntersectPointCollection.Add(secondIntersect)
                                                End If

                                                If newIntersectPointCollection.Count > 1 Then
                                                    offsetPolyline = New Polyline2d(0, newIntersectPointCollection, 0.0, False, 0.0, 0.0, Nothing)
                                                Else
                                                    offsetPolyline = Nothing
                                                End If

                                                If offsetPolyline Is Nothing Then
                                                    intersectErrorOccured = True
                                                Else
                                                    ' Unlike the offset branch, a stripe shorter than
                                                    ' _tolerance is dropped here without a message, and
                                                    ' the loop moves on to the next step.
                                                    If (offsetPolyline.Length >= _tolerance) Then
                                                        If XData IsNot Nothing Then
                                                            offsetPolyline.XData = _xData
                                                        End If
                                                        If _pavementMarking.PavementPayItem.Attributes.Layer <> Nothing Then
                                                            Dim layerTable As LayerTable = civilTran.GetObject(civilDoc.Database.LayerTableId, OpenMode.ForRead)
                                                            If layerTable.Has(_pavementMarking.PavementPayItem.Attributes.Layer) Then
                                                                offsetPolyline.Layer = _pavementMarking.PavementPayItem.Attributes.Layer
                                                            End If
                                                        End If
                                                        offsetPolyline.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                                                        offsetPolyline.LineWeight = LineWeight.ByLayer
                                                        offsetPolyline.Linetype = "ByLayer"
                                                        idList.Add(btr.AppendEntity(offsetPolyline))
                                                        civilTran.AddNewlyCreatedDBObject(offsetPolyline, True)
                                                    End If
                                                End If
                                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                                ' Exceptions in this branch are printed and the loop
                                                ' goes on. tempPoint has already been advanced
                                                ' above, so the next iteration steps on from the new
                                                ' position.
                                                ed.WriteMessage("ERROR: " & ex.Message)
                                            Catch ex As Exception
                                                ed.WriteMessage("ERROR: " & ex.Message)
                                            End Try
                                        End If
                                End Select
                                If intersectErrorOccured Then
                                    If offsetPolyline IsNot Nothing Then
                                        offsetPolyline.Dispose()
                                    End If
                                End If

                                index += 1
                            End While

skip:
                            ' Reached both after the loop ends and through the GoTo when a Side1
                            ' distance cannot be computed.
                            If offsetPolyline IsNot Nothing Then
                                offsetPolyline.Dispose()
                            End If

                            If CouldNotIntersect Then
                                ed.WriteMessage(vbCrLf & "One or more separator lines could not intersect with side 2. This could be caused by the angle chosen for the separator lines.")
                            End If
                        Next

                        ' Group runs its own transaction nested in civilTran, so the group and its
                        ' member stripes are stored together when civilTran commits on the next
                        ' line.
                        Group(civilDoc, idList)
                        civilTran.Commit()
                    Catch ex As Exception
                        ed.WriteMessage(vbCrLf & "Something broke when placing separator lines.")
                    Finally
                        If offsetPolyline IsNot Nothing Then
                            offsetPolyline.Dispose()
                        End If
                    End Try

                End Using
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the rotation that turns Side1's direction at tempPoint into SlashAngle. The
    ''' direction comes from a line to a point 0.001 further along Side1 in the
    ''' BeginPoint-to-EndPoint sense. For example, SlashAngle π/4 with Side1 heading at 3π/2 gives
    ''' π/4 − 3π/2 = −5π/4, and turning 3π/2 by −5π/4 yields π/4.
    ''' </summary>
    Private Function CalculateDifAngle(tempPoint) As Double
        Dim extraPoint As New Point3d(tempPoint.X + 0.001, tempPoint.Y, tempPoint.Z)
        Dim extraPoint2 As Point3d
        Dim extraLine As Line

        If GetDirection(Side1, Side1.GetClosestPointTo(BeginPoint, False), Side1.GetClosestPointTo(EndPoint, False)) = "+" Then
            extraPoint2 = Side1.GetPointAtDist(Side1.GetDistAtPoint(tempPoint) + 0.001)
        Else
            extraPoint2 = Side1.GetPointAtDist(Side1.GetDistAtPoint(tempPoint) - 0.001)
        End If

        extraLine = New Line(tempPoint, extraPoint2)
        Return SlashAngle - extraLine.Angle
    End Function

    ''' <summary>
    ''' Draws markers for one slash construction in its own committed transaction: green circles of
    ''' radius 0.25 at tempPoint and side2SlashPoint, oLine in lime green and rLine in magenta. Both
    ''' lines are appended to model space, so the drawing owns them afterwards.
    ''' </summary>
    Private Sub DebugLines(civilDoc As Document, tempPoint As Point3d, side2SlashPoint As Point3d, oLine As Line, rLine As Line)
        Dim db As Database = civilDoc.Database

        Using civilTran As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable
            bt = civilTran.GetObject(db.BlockTableId, OpenMode.ForWrite)
            Dim btr As BlockTableRecord = civilTran.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim myCircle = New Circle(tempPoint, Vector3d.ZAxis, 0.25)
            myCircle.Color = Color.FromColor(System.Drawing.Color.Green)
            btr.AppendEntity(myCircle)
            civilTran.AddNewlyCreatedDBObject(myCircle, True)

            Dim myCircle2 = New Circle(side2SlashPoint, Vector3d.ZAxis, 0.25)
            myCircle2.Color = Color.FromColor(System.Drawing.Color.Green)
            btr.AppendEntity(myCircle2)
            civilTran.AddNewlyCreatedDBObject(myCircle2, True)

            oLine.Color = Color.FromColor(System.Drawing.Color.LimeGreen)
            btr.AppendEntity(oLine)
            civilTran.AddNewlyCreatedDBObject(oLine, True)

            rLine.Color = Color.FromColor(System.Drawing.Color.Magenta)
            btr.AppendEntity(rLine)
            civilTran.AddNewlyCreatedDBObject(rLine, True)
            civilTran.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns a point 0.001 from tempPoint along Side1, stepping in the sense of the direction
    ''' string while the stepped distance stays within the two given points, and the other way
    ''' otherwise. Callers pass Side1.StartPoint and Side1.EndPoint, so the range is the whole
    ''' curve. For "+" on a Side1 of length 50, 20 gives 20.001, while at 50 the step to 50.001 is
    ''' out of range and 49.999 is returned.
    ''' </summary>
    Private Function GetrPoint(tempPoint As Point3d, direction As String, side1BeginPoint As Point3d, side1EndPoint As Point3d) As Point3d
        Dim rPoint As Point3d
        Dim distanceAtPointSide1 = Side1.GetDistAtPoint(tempPoint) + 0.001

        If direction = "+" Then
            If distanceAtPointSide1 >= Side1.GetDistAtPoint(side1BeginPoint) And distanceAtPointSide1 <= Side1.GetDistAtPoint(side1EndPoint) Then
                rPoint = Side1.GetPointAtDist(Side1.GetDistAtPoint(tempPoint) + 0.001)
            Else
                rPoint = Side1.GetPointAtDist(Side1.GetDistAtPoint(tempPoint) - 0.001)
            End If
        Else
            If distanceAtPointSide1 <= Side1.GetDistAtPoint(side1BeginPoint) And (distanceAtPointSide1) >= Side1.GetDistAtPoint(side1EndPoint) Then
                rPoint = Side1.GetPointAtDist(Side1.GetDistAtPoint(tempPoint) - 0.001)
            Else
                rPoint = Side1.GetPointAtDist(Side1.GetDistAtPoint(tempPoint) + 0.001)
            End If
        End If

        Return rPoint
    End Function

    ''' <summary>
    ''' Builds the stripe at tempPoint by turning Side1's local direction to SlashAngle,
    ''' intersecting that slash with Side2, and joining tempPoint to the hit in a two-vertex
    ''' polyline; it also stores difAngle. It returns Nothing, with CouldNotIntersect set, when the
    ''' slash misses Side2, and Nothing on any exception. The polyline is not in the database, so
    ''' the caller must append or dispose it.
    ''' </summary>
    Private Function CreateSlashLine(tempPoint As Point3d, civilDoc As Document) As Polyline2d
        Dim db As Database = civilDoc.Database
        Dim secondIntersectPolyline As Polyline2d = Nothing

        Using civilTran As Transaction = db.TransactionManager.StartTransaction()
            Dim checkSide1 As Curve = Nothing
            Dim collectionSide1 As DBObjectCollection = New DBObjectCollection()
            Dim slashLine As Line = Nothing

            Dim bt As BlockTable
            bt = civilTran.GetObject(db.BlockTableId, OpenMode.ForWrite)
            Dim btr As BlockTableRecord = civilTran.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim side2IntersectPoint As Point3d = New Point3d()
            Dim side2SlashPoint As Point3d = New Point3d()
            Dim rPoint As Point3d = New Point3d()

            Try
                side2IntersectPoint = Side2.GetClosestPointTo(Me.BeginPoint(), False)
                collectionSide1 = Side1.GetOffsetCurves(0.00001)

                If collectionSide1.Count > 0 Then
                    checkSide1 = collectionSide1(0)
                End If
                rPoint = New Point3d((tempPoint.X + 0.001), tempPoint.Y, tempPoint.Z)

                Dim side1Direction As String = GetDirection(Side1, Side1.GetClosestPointTo(BeginPoint, False), Side1.GetClosestPointTo(EndPoint, False))
                ' rPoint lies a short step along Side1, so oLine follows Side1's local direction.
                ' Subtracting its angle from SlashAngle gives the turn RotateLine applies to make
                ' the slash run at SlashAngle.
                rPoint = GetrPoint(tempPoint, side1Direction, Side1.StartPoint, Side1.EndPoint)

                Dim oLine = New Line(tempPoint, rPoint)
                difAngle = SlashAngle - oLine.Angle()
                slashLine = RotateLine(tempPoint, rPoint, difAngle)
                ' The slash line is extended during the intersection, so it can reach Side2 even
                ' when it is shorter than the gap; an origin result means it missed.
                side2SlashPoint = GetIntersectPoint(Side2, slashLine)
                Dim newIntersectPointCollection As Point3dCollection = New Point3dCollection()

                If side2SlashPoint <> (New Point3d()) Then
                    newIntersectPointCollection.Add(tempPoint)
                    newIntersectPointCollection.Add(side2SlashPoint)
                Else
                    CouldNotIntersect = True
                End If

                ' Without the Side2 point the collection holds only zero points, so
                ' secondIntersectPolyline stays Nothing and is returned as such.
                If newIntersectPointCollection.Count > 1 Then
                    secondIntersectPolyline = New Polyline2d(0, newIntersectPointCollection, 0.0, False, 0.0, 0.0, Nothing)
                End If
            Catch ex As Exception
                CreateSlashLine = Nothing
                Exit Function
            Finally
                ' Finally runs on both the normal and the error path, including the Exit Function
                ' above, and disposes the temporary slash line and the offset curves of Side1.
                If slashLine IsNot Nothing Then
                    slashLine.Dispose()
                End If
                If checkSide1 IsNot Nothing Then
                    checkSide1.Dispose()
                End If
                If collectionSide1.Count > 0 Then
                    For Each elem As Object In collectionSide1
                        CType(elem, DBObject).Dispose()
                    Next
                End If
            End Try
            ' Nothing is added in this transaction, so the commit only ends it; on the error path
            ' Using disposes it uncommitted.
            civilTran.Commit()
        End Using

        Return secondIntersectPolyline
    End Function

    ''' <summary>
    ''' Rotates rotatePoint about pivotPoint by angle, in radians and counter-clockwise in the XY
    ''' plane, and returns a new line from the pivot to the rotated point, extended with Extend(10).
    ''' For example, pivot (1,1), rotatePoint (2,1) and angle π/2 turn the offset (1,0) into (0,1),
    ''' giving the end point (1,2). The end point's Z is always 0, and the caller owns the line.
    ''' </summary>
    Private Function RotateLine(pivotPoint As Point3d, rotatePoint As Point3d, angle As Double) As Line
        Dim xTranslate As Double = rotatePoint.X - pivotPoint.X
        Dim yTranslate As Double = rotatePoint.Y - pivotPoint.Y
        Dim xRotate As Double = 0
        Dim yRotate As Double = 0
        Dim zRotate As Double = 0

        xRotate = pivotPoint.X + (xTranslate * Math.Cos(angle) - yTranslate * Math.Sin(angle))
        yRotate = pivotPoint.Y + (xTranslate * Math.Sin(angle) + yTranslate * Math.Cos(angle))
        Dim newPoint As Point3d = New Point3d(xRotate, yRotate, zRotate)

        Dim newLine As Line = New Line(pivotPoint, newPoint)
        newLine.Extend(10)
        Return newLine
    End Function

    ''' <summary>
    ''' Intersects ent1 with ent2, extending only ent2 (the object IntersectWith is called on), and
    ''' returns the first point found. With no hit it returns New Point3d(), the origin, which
    ''' callers compare against to detect a miss, so a hit exactly at the origin also counts as a
    ''' miss.
    ''' </summary>
    Private Function GetIntersectPoint(ent1 As Curve, ent2 As Curve) As Point3d
        Dim newIntersectCollection As Point3dCollection = New Point3dCollection()
        Dim interSectPoint As Point3d = New Point3d

        ent2.IntersectWith(ent1, Intersect.ExtendThis, newIntersectCollection, IntPtr.Zero, IntPtr.Zero)

        If newIntersectCollection IsNot Nothing Then
            If newIntersectCollection.Count > 0 Then
                interSectPoint = newIntersectCollection.Item(0)
            End If
        End If

        Return interSectPoint
    End Function

    ''' <summary>
    ''' Intersects the two curves without extending either, with both projected onto the world XY
    ''' plane. It returns the first point found, or the origin when there is none.
    ''' </summary>
    Private Function GetIntersectionPointExtendBothOperands(ent1 As Curve, ent2 As Curve) As Point3d
        Dim newIntersectCollection As Point3dCollection = New Point3dCollection()
        Dim interSectPoint As Point3d = New Point3d()
        Dim p As Plane = New Plane(New Point3d(0, 0, 0), New Vector3d(0, 0, 1))

        'THIS DEFINES 0 AS A POINTER
        Dim zero As IntPtr = IntPtr.Zero

        'THIS DEFINES 0 ANOTHER AS A POINTER
        Dim fun As IntPtr = IntPtr.Zero

        ent1.IntersectWith(ent2, Intersect.OnBothOperands, p, newIntersectCollection,
          IntPtr.Zero, IntPtr.Zero)

        If newIntersectCollection IsNot Nothing Then
            If newIntersectCollection.Count > 0 Then
                interSectPoint = newIntersectCollection.Item(0)
            End If
        End If

        Return interSectPoint
    End Function

    ''' <summary>
    ''' Like GetIntersectPoint, but both curves are extended before intersecting; it returns the
    ''' first point or the origin.
    ''' </summary>
    Private Function GetIntersectPointExtendBoth(ent1 As Curve, ent2 As Curve) As Point3d
        Dim newIntersectCollection As Point3dCollection = New Point3dCollection()

        'THIS DEFINES 0 AS A POINTER
        Dim zero As IntPtr = IntPtr.Zero

        'THIS DEFINES 0 ANOTHER AS A POINTER
        Dim fun As IntPtr = IntPtr.Zero

        Dim interSectPoint As Point3d = New Point3d()

        ent1.IntersectWith(ent2, Intersect.ExtendBoth, newIntersectCollection, zero, fun)

        If newIntersectCollection IsNot Nothing Then
            If newIntersectCollection.Count > 0 Then
                interSectPoint = newIntersectCollection.Item(0)
            End If
        End If

        Return interSectPoint
    End Function

    ''' <summary>
    ''' Extends only the argument ent2, the same curve GetIntersectPoint(ent1, ent2) extends. It
    ''' returns the first point or the origin.
    ''' </summary>
    Private Function GetIntersectPointExtendArgument(ent1 As Curve, ent2 As Curve) As Point3d
        Dim newIntersectCollection As Point3dCollection = New Point3dCollection()
        Dim zero As IntPtr = IntPtr.Zero
        Dim fun As IntPtr = IntPtr.Zero
        Dim interSectPoint As Point3d = New Point3d()

        ent1.IntersectWith(ent2, Intersect.ExtendArgument, newIntersectCollection, zero, fun)

        If newIntersectCollection IsNot Nothing Then
            If newIntersectCollection.Count > 0 Then
                interSectPoint = newIntersectCollection.Item(0)
            End If
        End If

        Return interSectPoint
    End Function

    ''' <summary>
    ''' Returns "+" when point1 lies before point2 along entity, measured from its start, and "-"
    ''' otherwise, including when both are at the same distance. Both points must lie on the curve
    ''' for GetDistAtPoint, which is why callers project them first. For example, distances 5 and 80
    ''' give "+", while 80 and 5 give "-".
    ''' </summary>
    Private Function GetDirection(entity As Curve, point1 As Point3d, point2 As Point3d) As String
        Dim direction As String = String.Empty

        If entity.GetDistAtPoint(point1) < entity.GetDistAtPoint(point2) Then
            direction = "+"
        Else
            direction = "-"
        End If

        Return direction
    End Function

    ''' <summary>
    ''' Prompts for a single entity, showing message on a new line, and opens it for read in
    ''' civilTran. Nothing is returned when the prompt does not end with OK. The object is usable
    ''' only while civilTran stays open.
    ''' </summary>
    Function GetEntity(civilTran As Transaction, civilEd As Editor, message As String) As DBObject
        Dim entityLinetypeOptions As New PromptEntityOptions(vbCrLf & message)
        Dim entityLinetypeResult As PromptEntityResult = civilEd.GetEntity(entityLinetypeOptions)
        Dim entityLinetype As DBObject = Nothing
        If entityLinetypeResult.Status = PromptStatus.OK Then
            entityLinetype = civilTran.GetObject(entityLinetypeResult.ObjectId, OpenMode.ForRead)
        End If

        Return entityLinetype
    End Function

    ''' <summary>
    ''' Prompts for a selection, with message as the prompt for adding objects, and returns Nothing
    ''' unless the user completes the selection with OK.
    ''' </summary>
    Function GetEntitySelectionSet(civilTran As Transaction, civilEd As Editor, message As String) As SelectionSet
        Dim sSet As SelectionSet = Nothing
        Dim selOpts As New PromptSelectionOptions()
        selOpts.MessageForAdding = vbCrLf & message
        Dim selRes As PromptSelectionResult = civilEd.GetSelection(selOpts)

        If selRes.Status = PromptStatus.OK Then
            sSet = selRes.Value
        End If

        Return sSet
    End Function

    ''' <summary>
    ''' Creates a selectable group in the drawing's group dictionary that holds every id in ids. The
    ''' name is found by trying "UnnamedStriping", then "UnnamedStriping1" and so on. The method
    ''' runs its own transaction, nested when DrawSeparatorStripes calls it, and commits only when a
    ''' free name is found; otherwise no group is created.
    ''' </summary>
    Private Sub Group(ByVal doc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal ids As ObjectIdCollection)
        ' Get the database and Editor objects

        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim strName As String
        strName = "UnnamedStriping"
        'Open the Group dictionary for read

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            Dim grpDict As DBDictionary =
              tr.GetObject(db.GroupDictionaryId,
                             OpenMode.ForRead)
            'See if the group already exists

            Dim ctr As Integer = 0
            Dim validName As Boolean = False

            ' Names are tried in order until a free one turns up. ctr reaches 100 right after
            ' "UnnamedStriping99" is found taken, so 100 names are tried in all, the base name and
            ' 1 to 99, before giving up.
            Do


                Try
                    If grpDict.Contains(strName) = True Then
                        ed.WriteMessage(vbCrLf & "Group name already exists, trying different name..." & vbCrLf)
                        ctr += 1
                        strName = "UnnamedStriping" & CStr(ctr)
                        validName = False
                    Else

                        ed.WriteMessage(vbCrLf & "Created group with name: " & strName & vbCrLf)
                        validName = True
                        Exit Do
                    End If

                    If ctr >= 100 Then
                        ed.WriteMessage(vbCrLf & "Could not find a suitable group name, you will have to manually create the group." & vbCrLf)
                        validName = False
                        Exit Do
                    End If
                Catch ex As Exception
                    ed.WriteMessage(vbCrLf & "Invalid group name, trying different name..." & vbCrLf)
                    validName = False
                End Try
            Loop While validName = False

            If validName = True Then
                'Open the group dictionary for write and create the group

                Dim lcG As Group = New _
                  Group("Striping group with no name.", True)

                ' The dictionary was opened for read, so it must be upgraded to write before SetAt
                ' can add the entry.
                grpDict.UpgradeOpen()
                ' The group is stored under strName and registered with tr before the ids are
                ' inserted, so it is already in the database when the entities are added to it.
                grpDict.SetAt(strName, lcG)
                tr.AddNewlyCreatedDBObject(lcG, True)

                Dim bt As BlockTable

                bt = tr.GetObject(db.BlockTableId,
                                   OpenMode.ForRead)

                Dim btr As BlockTableRecord = _
                 tr.GetObject(bt(BlockTableRecord.ModelSpace),
                                OpenMode.ForRead)

                'Then add all ids to this group
                lcG.InsertAt(0, ids)

                'Commit the changes
                tr.Commit()
            End If

        End Using

    End Sub

#Region "Enums"
    ''' <summary>
    ''' Values of SlashType. Fixed selects the offset branch of the stripe loop, and Variable, like
    ''' any value other than Fixed, reaches its Case Else.
    ''' </summary>
    Public Enum Type As Integer
        Fixed = 0
        Variable = 1
    End Enum

#End Region

End Class
