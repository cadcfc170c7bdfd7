Imports PayItemDataBase.PayItemSharedSubs
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.Text.RegularExpressions
Imports PayItemDataBase

''' <summary>
''' A class for Drawing Pavement Markings
''' </summary>
Public Class DrawPavmentMarkings
    Inherits Draw
    Private _insidePavementMarking As PavementMarking

    Public Property InsidePavementMarking() As PavementMarking
        Get
            Return _insidePavementMarking
        End Get
        Set(ByVal Value As PavementMarking)
            _insidePavementMarking = Value
        End Set
    End Property

    Private _outsidePavementMarking As PavementMarking

    Public Property OutsidePavementMarking() As PavementMarking
        Get
            Return _outsidePavementMarking
        End Get
        Set(ByVal Value As PavementMarking)
            _outsidePavementMarking = Value
        End Set
    End Property

    Private _insideOffsetCurve As Autodesk.AutoCAD.DatabaseServices.Curve

    Public Property InsideOffsetCurve() As Autodesk.AutoCAD.DatabaseServices.Curve
        Get
            Return _insideOffsetCurve
        End Get
        Set(ByVal Value As Autodesk.AutoCAD.DatabaseServices.Curve)
            _insideOffsetCurve = Value
        End Set
    End Property

    Private _outsideOffsetCurve As Autodesk.AutoCAD.DatabaseServices.Curve

    Public Property OutsideOffsetCurve() As Autodesk.AutoCAD.DatabaseServices.Curve
        Get
            Return _outsideOffsetCurve
        End Get
        Set(ByVal Value As Autodesk.AutoCAD.DatabaseServices.Curve)
            _outsideOffsetCurve = Value
        End Set
    End Property

    ''' <summary>
    ''' Spacing between the two lines of a double marking; in perpendicular mode it is the spacing
    ''' along the curve between the two cross lines.
    ''' </summary>
    Private _distanceBetweenStripes As Double

    Public Property DistanceBetweenStripes() As Double
        Get
            Return _distanceBetweenStripes
        End Get
        Set(ByVal Value As Double)
            _distanceBetweenStripes = Value
        End Set
    End Property

    Public Enum PMJustification
        Inside
        Center
        Outside
    End Enum

    Private _startOnStripe As Boolean

    Public Property StartOnStripe() As Boolean
        Get
            Return _startOnStripe
        End Get
        Set(ByVal Value As Boolean)
            _startOnStripe = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, PlaceStriping draws cross lines instead of running stripes.
    ''' </summary>
    Private _drawPerpendicular As Boolean

    Public Property DrawPerpendicular() As Boolean
        Get
            Return _drawPerpendicular
        End Get
        Set(ByVal Value As Boolean)
            _drawPerpendicular = Value
        End Set
    End Property

    ''' <summary>
    ''' Offset from CurveEntity where perpendicular lines end; they start at Offset.
    ''' </summary>
    Private _endingOffset As Double

    Public Property EndingOffset() As Double
        Get
            Return _endingOffset
        End Get
        Set(ByVal Value As Double)
            _endingOffset = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a PMJustification value as an integer.
    ''' </summary>
    Private _justification As Integer

    Public Property Justification() As Integer
        Get
            Return _justification
        End Get
        Set(ByVal Value As Integer)
            _justification = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal cur As Autodesk.AutoCAD.DatabaseServices.Curve, ByVal poffset As Double)
        'Set curve to project onto.
        Me.CurveEntity = cur
        'Set Offset
        Me.Offset = poffset
    End Sub

    ''' <summary>
    ''' Work curves made during PlaceStriping and disposed at its end.
    ''' </summary>
    Private mainOffsetCurve As Autodesk.AutoCAD.DatabaseServices.Curve = Nothing
    Private tempPosCurve As Autodesk.AutoCAD.DatabaseServices.Curve = Nothing
    Private tempNegCurve As Autodesk.AutoCAD.DatabaseServices.Curve = Nothing
    ''' <summary>
    ''' "+" or "-" as picked by DetermineOffsets; read when placing double markings.
    ''' </summary>
    Private side As String = String.Empty

    'Pavement marking properties
    Private _InsideSolid As Boolean
    Public Property InsideSolid() As Boolean
        Get
            Return _InsideSolid
        End Get
        Set(ByVal Value As Boolean)
            _InsideSolid = Value
        End Set
    End Property

    ''' <summary>
    ''' True when the pattern begins with a skip rather than paint.
    ''' </summary>
    Private _InsideStartSkip As Boolean
    Public Property InsideStartSkip() As Boolean
        Get
            Return _InsideStartSkip
        End Get
        Set(ByVal Value As Boolean)
            _InsideStartSkip = Value
        End Set
    End Property

    ''' <summary>
    ''' Pattern lengths for the inside line, set by ParseStriping and read by CalcFormula; the
    ''' outside ones below work the same way.
    ''' </summary>
    Private _InsideStripe1 As Integer
    Public Property InsideStripe1() As Integer
        Get
            Return _InsideStripe1
        End Get
        Set(ByVal Value As Integer)
            _InsideStripe1 = Value
        End Set
    End Property

    Private _InsideStripe2 As Integer
    Public Property InsideStripe2() As Integer
        Get
            Return _InsideStripe2
        End Get
        Set(ByVal Value As Integer)
            _InsideStripe2 = Value
        End Set
    End Property

    Private _InsideSkip As Integer
    Public Property InsideSkip() As Integer
        Get
            Return _InsideSkip
        End Get
        Set(ByVal Value As Integer)
            _InsideSkip = Value
        End Set
    End Property

    Private _OutsideSolid As Boolean
    Public Property OutsideSolid() As Boolean
        Get
            Return _OutsideSolid
        End Get
        Set(ByVal Value As Boolean)
            _OutsideSolid = Value
        End Set
    End Property

    Private _OutsideStartSkip As Boolean
    Public Property OutsideStartSkip() As Boolean
        Get
            Return _OutsideStartSkip
        End Get
        Set(ByVal Value As Boolean)
            _OutsideStartSkip = Value
        End Set
    End Property

    Private _OutsideStripe1 As Integer
    Public Property OutsideStripe1() As Integer
        Get
            Return _OutsideStripe1
        End Get
        Set(ByVal Value As Integer)
            _OutsideStripe1 = Value
        End Set
    End Property

    Private _OutsideStripe2 As Integer
    Public Property OutsideStripe2() As Integer
        Get
            Return _OutsideStripe2
        End Get
        Set(ByVal Value As Integer)
            _OutsideStripe2 = Value
        End Set
    End Property

    Private _OutsideSkip As Integer
    Public Property OutsideSkip() As Integer
        Get
            Return _OutsideSkip
        End Get
        Set(ByVal Value As Integer)
            _OutsideSkip = Value
        End Set
    End Property

    'parse striping
    Private Sub ParseStriping(pi as PayItemDataBase.Payitem, isInside As Boolean)
        ' Sets the inside or outside pattern fields from the pay item. Flags here are only ever
        ' set to True and lengths only overwritten, so values from an earlier call on the same
        ' instance stay unless replaced.
        Dim desc As String = pi.Attributes.Description
        Dim layer As String = pi.Attributes.Layer

        'if this string is nothing jsut return
        If String.IsNullOrEmpty(layer) And String.IsNullOrWhiteSpace(layer) Then
            ' Both checks must hold, so only a null or empty layer name returns here; a
            ' whitespace-only name goes on.
            Exit Sub
        End If

        'test description for stripe data
        If desc.ToLower.Contains("solid") Then
            ' A description containing solid, in any case, marks the line solid and the layer is
            ' not read at all.
            If isInside Then
                InsideSolid = true
            Else
                OutsideSolid = true
            End If
            'descriptiom said solid, this will override layer
            Exit Sub
        End If

        'test layer for skip data
        If layer.ToLower.Contains("skip") Then
            ' A layer name containing skip, in any case, means the pattern starts with a skip.
            ' This stays set even when the parentheses below give no lengths.
            If isInside Then
                InsideStartSkip = True
            Else
                OutsideStartSkip = True
            End If
        End If

        'regex to find striping data
        Dim pattern = "\(([^)]+)\)"
        ' Only the first parenthesised group is used. Example: (10-10-30) gives stripe 10, second
        ' stripe 10 and skip 30; (10-30) gives stripe 10 and skip 30 and leaves the second stripe
        ' as it was.
        Dim regex As Regex = New Regex(pattern)
        Dim match As Match = regex.Match(layer) 'Findstring in parentheses

        If match.Success = True Then
            Dim stripingstringArray() As String = match.Value.Replace("(", "").Replace(")", "").Split("-") 'Get text inbetween parentheses - remove them from output and split by dash

            If stripingstringArray.Length = 3 Then
                If isInside Then
                    ' A part that is not an integer sets that length to 0. Since the dash is the
                    ' separator, negative lengths cannot be written.
                    Integer.TryParse(stripingstringArray(0), InsideStripe1) 'try to parse to integer
                    Integer.TryParse(stripingstringArray(1), InsideStripe2)
                    Integer.TryParse(stripingstringArray(2), InsideSkip)
                Else
                    Integer.TryParse(stripingstringArray(0), OutsideStripe1) 'try to parse to integer
                    Integer.TryParse(stripingstringArray(1), OutsideStripe2)
                    Integer.TryParse(stripingstringArray(2), OutsideSkip)
                End If
            Else If stripingstringArray.Length = 2 Then
                If isInside Then
                    Integer.TryParse(stripingstringArray(0), InsideStripe1) 'try to parse to integer
                    Integer.TryParse(stripingstringArray(1), InsideSkip)
                Else
                    Integer.TryParse(stripingstringArray(0), OutsideStripe1) 'try to parse to integer
                    Integer.TryParse(stripingstringArray(1), OutsideSkip)
                End If
            Else 'This is a solid line
                ' One part, or more than three, is treated as solid; no parentheses at all leaves
                ' every field unchanged.
                If isInside Then
                    InsideSolid = True
                Else
                    OutsideSolid = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new striping method to be called only when PI is unavailible
    ''' </summary>
    ''' <param name="description"></param>
    Private Sub ParseStriping(description As String, isInside As Boolean)
        'if this string is nothing jsut return
        If String.IsNullOrEmpty(description) And String.IsNullOrWhiteSpace(description) Then
            ' Both checks must hold, so only a null or empty description returns; whitespace-only
            ' text goes on.
            Exit Sub
        End If

        'test description for stripe data
        If description.ToLower.Contains("solid") Then
            If isInside Then
                InsideSolid = True
            Else
                OutsideSolid = True
            End If
            Exit Sub
        End If

        'regex to find striping data
        Dim pattern = "\(([^)]+)\)"
        ' Unlike the pay item overload there is no skip test, and a group with other than two or
        ' three parts sets nothing.
        Dim regex As Regex = New Regex(pattern)
        Dim match As Match = regex.Match(description) 'Findstring in parentheses

        If match.Success = True Then
            Dim stripingstringArray() As String = match.Value.Replace("(", "").Replace(")", "").Split("-") 'Get text inbetween parentheses - remove them from output and split by dash

            If stripingstringArray.Length = 3 Then
                If isInside Then
                    Integer.TryParse(stripingstringArray(0), InsideStripe1) 'try to parse to integer
                    Integer.TryParse(stripingstringArray(1), InsideStripe2)
                    Integer.TryParse(stripingstringArray(2), InsideSkip)
                Else
                    Integer.TryParse(stripingstringArray(0), OutsideStripe1) 'try to parse to integer
                    Integer.TryParse(stripingstringArray(1), OutsideStripe2)
                    Integer.TryParse(stripingstringArray(2), OutsideSkip)
                End If
            Else If stripingstringArray.Length = 2 Then
                If isInside Then
                    Integer.TryParse(stripingstringArray(0), InsideStripe1) 'try to parse to integer
                    Integer.TryParse(stripingstringArray(1), InsideSkip)
                Else
                    Integer.TryParse(stripingstringArray(0), OutsideStripe1) 'try to parse to integer
                    Integer.TryParse(stripingstringArray(1), OutsideSkip)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the striping for the current settings in the active drawing, under one document lock
    ''' and one transaction. If anything throws, the commit is skipped and ending the Using discards
    ''' everything drawn in this call.
    ''' </summary>
    Public Sub PlaceStriping()
        'AutoCAD references.
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Autodesk.AutoCAD.DatabaseServices.Database = doc.Database
        Dim acDocEd As Editor = doc.Editor
        Dim objIdCol As New ObjectIdCollection

        'Place striping
        Using doc.LockDocument
            ' Start a transaction.
            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                Try
                    'Only try to draw object if there is a curve passed in
                    If CurveEntity IsNot Nothing Then
                        'Get Database/Model Space
                        Dim acBlkTbl As BlockTable
                        acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForWrite)
                        Dim civilBlockTableRecord As BlockTableRecord
                        civilBlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                        'project the starting and ending point onto the curve
                        GetAcutalStartAndEndPoints()

                        ''''--------NEW STRIPING CODE----------'''''
                        If DrawPerpendicular Then

                            ' Perpendicular mode draws cross lines from Offset to EndingOffset
                            ' instead of running stripes. Both cases take layer and xdata from the
                            ' inside marking, so it must be set.
                            Dim pt1 As Point3d
                            If OutsidePavementMarking IsNot Nothing Then
                                ' With an outside marking, the two cross lines sit half the stripe
                                ' spacing either side of the start point. Example: spacing 2 at
                                ' distance 50 puts them at 49 and 51.
                                pt1 = CurveEntity.GetPointAtDist(CurveEntity.GetDistAtPoint(ActualStartingPoint) - DistanceBetweenStripes / 2)
                                Dim pt2 As Point3d = CurveEntity.GetPointAtDist(CurveEntity.GetDistAtPoint(ActualStartingPoint) + DistanceBetweenStripes / 2)

                                CreateLine(acTrans, doc, pt1, civilBlockTableRecord, objIdCol)
                                CreateLine(acTrans, doc, pt2, civilBlockTableRecord, objIdCol)
                            Else
                                pt1 = ActualStartingPoint

                                CreateLine(acTrans, doc, pt1, civilBlockTableRecord, objIdCol)
                            End If
                        Else
                            ' Sets side and the inside and outside curves that the code below
                            ' reads.
                            DetermineInsideAndOutsideCurves(doc)
                            ''''Inside Striping

                            If Me._insideOffsetCurve IsNot Nothing Then
                                'get striping options for inside curve from description or layer name
                                ParseStriping(_insidePavementMarking.PavementPayItem, True)

                                ' Runs after ParseStriping above, because trimming to a full
                                ' stripe reads the fields it sets.
                                Dim insidePline As Polyline = CreatePline(Me.InsideOffsetCurve, True)

                                If InsidePavementMarking IsNot Nothing Then
                                    'add xdata 
                                    If InsidePavementMarking.PavementPayItem.ResultBuffer(Nothing) IsNot Nothing Then
                                        Dim exData As New XData
                                        ' Runs before XData is assigned below; AutoCAD rejects
                                        ' xdata whose application name is not registered in the
                                        ' drawing.
                                        exData.AddRegAppTableRecord(acTrans, doc)
                                    End If
                                    If _insidePavementMarking.PavementPayItem.Attributes.Layer <> vbNullString Then
                                        'reset layer name
                                        Dim addedMarking As Entity = insidePline
                                        ' The pay item layer is applied only when the drawing
                                        ' already has it; otherwise the polyline keeps its default
                                        ' layer.
                                        If CType(acTrans.GetObject(doc.Database.LayerTableId, OpenMode.ForRead), LayerTable).Has(_insidePavementMarking.PavementPayItem.Attributes.Layer) Then
                                            addedMarking.Layer = _insidePavementMarking.PavementPayItem.Attributes.Layer
                                        End If
                                    End If
                                    If _insidePavementMarking.PavementPayItem.ResultBuffer(Nothing) IsNot Nothing Then
                                        insidePline.XData = _insidePavementMarking.PavementPayItem.ResultBuffer(Nothing)
                                    End If
                                    ' Color, lineweight and linetype follow the layer, so the pay
                                    ' item layer controls how the stripe looks; 256 is the ByLayer
                                    ' color index.
                                    insidePline.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                                    insidePline.LineWeight = LineWeight.ByLayer
                                    insidePline.Linetype = "ByLayer"
                                    ' Generates the linetype pattern along the whole polyline
                                    ' instead of restarting it at each vertex.
                                    insidePline.Plinegen = True
                                    'add btr to
                                    civilBlockTableRecord.AppendEntity(insidePline)
                                    acTrans.AddNewlyCreatedDBObject(insidePline, True)
                                Else
                                    Throw New Exception("Could not create inside stripe.")
                                End If
                            End If
                            ''''Outside Striping

                            If Me._outsideOffsetCurve IsNot Nothing Then
                                'get striping options for outside curve from description or layer name
                                ParseStriping(_outsidePavementMarking.PavementPayItem, False)

                                ' Runs after the outside ParseStriping call above for the same
                                ' reason as the inside stripe.
                                Dim outsidePline As Polyline = CreatePline(Me.OutsideOffsetCurve, False)
                                If OutsidePavementMarking IsNot Nothing Then
                                    'add xdata 
                                    If OutsidePavementMarking.PavementPayItem.ResultBuffer(Nothing) IsNot Nothing Then
                                        Dim exData As New XData
                                        exData.AddRegAppTableRecord(acTrans, doc)
                                    End If
                                    If _outsidePavementMarking.PavementPayItem.Attributes.Layer <> vbNullString Then
                                        'reset layer name
                                        Dim addedMarking As Entity = outsidePline
                                        If CType(acTrans.GetObject(doc.Database.LayerTableId, OpenMode.ForRead), LayerTable).Has(_outsidePavementMarking.PavementPayItem.Attributes.Layer) Then
                                            addedMarking.Layer = _outsidePavementMarking.PavementPayItem.Attributes.Layer
                                        End If
                                    End If
                                    If _outsidePavementMarking.PavementPayItem.ResultBuffer(Nothing) IsNot Nothing Then
                                        outsidePline.XData = _outsidePavementMarking.PavementPayItem.ResultBuffer(Nothing)
                                    End If
                                    outsidePline.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                                    outsidePline.LineWeight = LineWeight.ByLayer
                                    outsidePline.Linetype = "ByLayer"
                                    outsidePline.Plinegen = True
                                    'add btr to
                                    civilBlockTableRecord.AppendEntity(outsidePline)
                                    acTrans.AddNewlyCreatedDBObject(outsidePline, True)
                                Else
                                    Throw New Exception("Could not create outside stripe.")
                                End If
                            End If
                        End If

                    End If
                Catch ex As Exception
                    Throw
                Finally
                    ' These work curves are not added to the drawing by this class, so they are
                    ' disposed here whether or not drawing succeeded.
                    If Me.mainOffsetCurve IsNot Nothing Then
                        Me.mainOffsetCurve.Dispose()
                    End If
                    If Me.tempPosCurve IsNot Nothing Then
                        Me.tempPosCurve.Dispose()
                    End If
                    If Me.tempNegCurve IsNot Nothing Then
                        Me.tempNegCurve.Dispose()
                    End If
                End Try
                ' Commit the changes and dispose of the transaction.
                acTrans.Commit()
            End Using
        End Using
    End Sub

    'Used to determine what the end of the polyline should be
    Private Function CalcFormula(ByVal p As Polyline, ByVal sPoint As Point3d, ByVal ePoint As Point3d, ByVal isInside As Boolean) As Point3d

        Dim pts As New Point3dCollection From {sPoint, ePoint}
        Dim c As DBObjectCollection = p.GetSplitCurves(pts)

        ' Three pieces means both points were inside the polyline; the middle piece is the span
        ' between them.
        If c.Count = 3 Then
            p = CType(c.Item(1), Polyline)
        Else If c.Count = 2 Then
            'Just find the longest section, that should be the one we want
            If p.StartPoint = sPoint Or p.StartPoint = ePoint Then
                p = CType(c.Item(0), Polyline)
            ElseIf p.EndPoint = sPoint Or p.EndPoint = ePoint Then
                p = CType(c.Item(1), Polyline)
            Else
                p = CType(c.Item(0), Polyline)
            End If
        Else
            ' One piece means both points are at the polyline ends, so the whole polyline is the
            ' span.
            p = CType(c.Item(0), Polyline)
        End If

        ' Measured on the split-off span, so totalDist is the length being marked.
        Dim totalDist As Double = p.GetDistAtPoint(ePoint)
        Dim endDist As Double = 0.0

        'checks if stripe or markings is solid
        If isInside Then
            If Not InsideSolid And (InsideStripe1 + InsideStripe2 + InsideSkip) > 0 Then
                ' Rounds the run down to whole pattern cycles of stripe, second stripe and skip.
                ' Example: stripe 10, skip 30 and no second stripe give a 40 cycle, so a 95 run
                ' gives endDist 80. When the three lengths sum to zero, the projected end point
                ' is kept.
                endDist = Math.Floor(totalDist / (InsideStripe1 + InsideStripe2 + InsideSkip)) * (InsideStripe1 + InsideStripe2 + InsideSkip)
                ' With a starting skip, the end stays on the cycle boundary found above.
                If Not InsideStartSkip Then
                    ' With no starting skip, each cycle begins with paint, so the end moves to the
                    ' end of the last full stripe. In the example the 15 left over covers the 10
                    ' stripe, so the end becomes 90. With an 85 run only 5 is left, so the end
                    ' steps back over the skip to 50, the end of the previous stripe.
                    If totalDist - endDist >= (InsideStripe1 + InsideStripe2) Then
                        endDist = endDist + (InsideStripe1 + InsideStripe2)
                    ElseIf endDist >= InsideSkip Then
                        endDist = endDist - InsideSkip
                    Else
                        endDist = totalDist
                    End If
                End If
                ' Solid markings skip this and keep the projected end point.
                ePoint = p.GetPointAtDist(endDist)
            End If
        Else
            ' Same rule as the inside branch, using the outside lengths.
            If Not OutsideSolid And (OutsideStripe1 + OutsideStripe2 + OutsideSkip) > 0 Then
                endDist = Math.Floor(totalDist / (OutsideStripe1 + OutsideStripe2 + OutsideSkip)) * (OutsideStripe1 + OutsideStripe2 + OutsideSkip)
                If Not OutsideStartSkip Then
                    If totalDist - endDist >= (OutsideStripe1 + OutsideStripe2) Then
                        endDist = endDist + (OutsideStripe1 + OutsideStripe2)
                    ElseIf endDist >= OutsideSkip Then
                        endDist = endDist - OutsideSkip
                    Else
                        endDist = totalDist
                    End If
                End If
                ePoint = p.GetPointAtDist(endDist)
            End If
        End If
        For Each piece As DBObject In c
            piece.Dispose()
        Next
        Return ePoint
    End Function

    ''' <summary>
    ''' Joins the exploded pieces of c into one polyline and trims it to the projected start and end
    ''' points. For dashed markings it also pulls the end back so the pattern finishes on a full
    ''' stripe. ParseStriping must run before this for the same side.
    ''' </summary>
    Private Function CreatePline(ByVal c As Autodesk.AutoCAD.DatabaseServices.Curve, ByVal isInside As Boolean) As Autodesk.AutoCAD.DatabaseServices.Polyline
        Dim collCurves As New DBObjectCollection
        Try
            'Attempt to explode the curve entity
            c.Explode(collCurves)
        Catch
            'if explode faild there is only one element in the collection and it is the curve itself
            collCurves.Add(c)
        End Try

        'Start by creating a polyline outta the striping pl
        'Get first curve and split it into the polyline
        Dim cc As Curve = CType(collCurves.Item(0), Curve)
        ' Vertices are taken in the XY plane, so any elevation of the source curve is dropped.
        Dim plane As Plane = New Plane(New Point3d(0, 0, 0), Vector3d.ZAxis)
        Dim plintToReturn As New Polyline
        'First add a starting vertex for the polyline
        plintToReturn.AddVertexAt(plintToReturn.NumberOfVertices, cc.StartPoint.Convert2d(plane), Pline.BulgeFromCurve(cc, False), 0.0, 0.0)
        plintToReturn.AddVertexAt(plintToReturn.NumberOfVertices, cc.EndPoint.Convert2d(plane), 0.0, 0.0, 0.0)

        collCurves.Remove(cc)
        ' Guard for the loop below: a pass that attaches no piece leaves the count unchanged and
        ' ends the loop. Pieces that never touch the chain are left out instead of looping
        ' forever.
        Dim timesEnumerated As Integer = collCurves.Count + 1
        'Determine as point to extend the next curve from (the end point of the current curve)
        Dim connectPt As Point3d = cc.EndPoint
        If cc IsNot c Then
            cc.Dispose()
        End If
        'Loop through all of the segments following the first one and create new line segments
        While collCurves.Count > 0 And collCurves.Count < timesEnumerated
            timesEnumerated = collCurves.Count
            For Each element As Curve In collCurves
                ' Point equality uses the AutoCAD global tolerance, so ends that nearly touch
                ' still chain.
                If (element.StartPoint = connectPt) Or (element.EndPoint = connectPt) Then
                    Dim myBulge As Double
                    ' The flag is True when the piece is walked from its end back to its start.
                    myBulge = Pline.BulgeFromCurve(element, element.EndPoint = connectPt)
                    ' The bulge belongs to the vertex where the segment starts, which is the
                    ' current last vertex.
                    plintToReturn.SetBulgeAt(plintToReturn.NumberOfVertices - 1, myBulge)
                    'Update the connection point
                    If element.StartPoint = connectPt Then
                        connectPt = element.EndPoint
                    Else
                        connectPt = element.StartPoint
                    End If
                    plintToReturn.AddVertexAt(plintToReturn.NumberOfVertices, connectPt.Convert2d(plane), 0.0, 0.0, 0.0)
                    ' The collection changes here, which is why the For loop exits at once and the
                    ' While loop starts a new scan.
                    collCurves.Remove(element)
                    If element IsNot c Then element.Dispose()
                    Exit For
                End If

            Next
        End While
        ' Calculate the distane between starting and ending points along the poiltine
        Dim startDist As Double = plintToReturn.GetDistAtPoint(plintToReturn.GetClosestPointTo(Me.ActualStartingPoint, False))
        Dim endDist As Double = plintToReturn.GetDistAtPoint(plintToReturn.GetClosestPointTo(Me.ActualEndingPoint, False))

        'Split the polyline at the points (starting and ending)
        'Arrange the points so that the one farthest down the pline is the last point
        Dim startPoint As Point3d
        Dim endPoint As Point3d
        ' Orders the two points by distance along the polyline, whatever way round they were
        ' picked, so the split pieces come out before, span, after.
        If startDist > endDist Then
            startPoint = plintToReturn.GetClosestPointTo(Me.ActualEndingPoint, False)
            endPoint = plintToReturn.GetClosestPointTo(Me.ActualStartingPoint, False)
        Else
            startPoint = plintToReturn.GetClosestPointTo(Me.ActualStartingPoint, False)
            endPoint = plintToReturn.GetClosestPointTo(Me.ActualEndingPoint, False)
        End If

        ' Must run before the split below, since the split uses the moved end point.
        endPoint = CalcFormula(plintToReturn, startPoint, endPoint, isInside)

        Dim pts As New Point3dCollection From {startPoint, endPoint}
        ' Requires a Curve object to be passed in
        Dim curves As DBObjectCollection = plintToReturn.GetSplitCurves(pts)

        Dim fullPline As Polyline = plintToReturn
        ' Same choice of the span as in CalcFormula.
        If curves.Count = 3 Then
            plintToReturn = CType(curves.Item(1), Polyline)
        Else If curves.Count = 2 Then
            'Just find the longest section, that should be the one we want
            If plintToReturn.StartPoint = startPoint Or plintToReturn.StartPoint = endPoint Then
                plintToReturn = CType(curves.Item(0), Polyline)
            ElseIf plintToReturn.EndPoint = startPoint Or plintToReturn.EndPoint = endPoint Then
                plintToReturn = CType(curves.Item(1), Polyline)
            Else
                plintToReturn = CType(curves.Item(0), Polyline)
            End If
        Else
            plintToReturn = CType(curves.Item(0), Polyline)
        End If

        For Each piece As DBObject In curves
            If piece IsNot plintToReturn Then
                piece.Dispose()
            End If
        Next
        For Each leftover As DBObject In collCurves
            If leftover IsNot c Then
                leftover.Dispose()
            End If
        Next
        fullPline.Dispose()
        Return plintToReturn
    End Function

    ''' <summary>
    ''' Same as the other overload but without the pattern adjustment, so the polyline ends exactly
    ''' at the projected points.
    ''' </summary>
    Private Function CreatePline(ByVal c As Autodesk.AutoCAD.DatabaseServices.Curve) As Autodesk.AutoCAD.DatabaseServices.Polyline
        Dim collCurves As New DBObjectCollection
        Try
            'Attempt to explode the curve entity
            c.Explode(collCurves)
        Catch
            'if explode faild there is only one element in the collection and it is the curve itself
            collCurves.Add(c)
        End Try

        'Start by creating a polyline outta the striping pl
        'Get first curve and split it into the polyline
        Dim cc As Curve = CType(collCurves.Item(0), Curve)
        Dim plane As Plane = New Plane(New Point3d(0, 0, 0), Vector3d.ZAxis)
        Dim plintToReturn As New Polyline
        'First add a starting vertex for the polyline
        plintToReturn.AddVertexAt(plintToReturn.NumberOfVertices, cc.StartPoint.Convert2d(plane), Pline.BulgeFromCurve(cc, False), 0.0, 0.0)
        plintToReturn.AddVertexAt(plintToReturn.NumberOfVertices, cc.EndPoint.Convert2d(plane), 0.0, 0.0, 0.0)

        collCurves.Remove(cc)
        Dim timesEnumerated As Integer = collCurves.Count + 1
        'Determine as point to extend the next curve from (the end point of the current curve)
        Dim connectPt As Point3d = cc.EndPoint
        'Loop through all of the segments following the first one and create new line segments
        While collCurves.Count > 0 And collCurves.Count < timesEnumerated
            timesEnumerated = collCurves.Count
            For Each element As Curve In collCurves
                If (element.StartPoint = connectPt) Or (element.EndPoint = connectPt) Then
                    Dim myBulge As Double
                    myBulge = Pline.BulgeFromCurve(element, element.EndPoint = connectPt)
                    plintToReturn.SetBulgeAt(plintToReturn.NumberOfVertices - 1, myBulge)
                    'Update the connection point
                    If element.StartPoint = connectPt Then
                        connectPt = element.EndPoint
                    Else
                        connectPt = element.StartPoint
                    End If
                    plintToReturn.AddVertexAt(plintToReturn.NumberOfVertices, connectPt.Convert2d(plane), 0.0, 0.0, 0.0)
                    collCurves.Remove(element)
                    Exit For
                End If

            Next
        End While
        ' Calculate the distane between starting and ending points along the poiltine
        Dim startDist As Double = plintToReturn.GetDistAtPoint(plintToReturn.GetClosestPointTo(Me.ActualStartingPoint, False))
        Dim endDist As Double = plintToReturn.GetDistAtPoint(plintToReturn.GetClosestPointTo(Me.ActualEndingPoint, False))

        'Split the polyline at the points (starting and ending)
        'Arrange the points so that the one farthest down the pline is the last point
        Dim startPoint As Point3d
        Dim endPoint As Point3d
        If startDist > endDist Then
            startPoint = plintToReturn.GetClosestPointTo(Me.ActualEndingPoint, False)
            endPoint = plintToReturn.GetClosestPointTo(Me.ActualStartingPoint, False)
        Else
            startPoint = plintToReturn.GetClosestPointTo(Me.ActualStartingPoint, False)
            endPoint = plintToReturn.GetClosestPointTo(Me.ActualEndingPoint, False)
        End If

        Dim pts As New Point3dCollection From {startPoint, endPoint}
        ' Requires a Curve object to be passed in
        Dim curves As DBObjectCollection = plintToReturn.GetSplitCurves(pts)

        If curves.Count = 3 Then
            plintToReturn = CType(curves.Item(1), Polyline)
        Else If curves.Count = 2 Then
            'Just find the longest section, that should be the one we want
            If plintToReturn.StartPoint = startPoint Or plintToReturn.StartPoint = endPoint Then
                plintToReturn = CType(curves.Item(0), Polyline)
            ElseIf plintToReturn.EndPoint = startPoint Or plintToReturn.EndPoint = endPoint Then
                plintToReturn = CType(curves.Item(1), Polyline)
            Else
                plintToReturn = CType(curves.Item(0), Polyline)
            End If
        Else
            plintToReturn = CType(curves.Item(0), Polyline)
        End If

        Return plintToReturn
    End Function
    ''' <summary>
    ''' Draws one cross line through startPoint, from the curve at Offset to the curve at
    ''' EndingOffset, using the inside marking's layer and xdata. It also adds the new id to
    ''' objIdCol.
    ''' </summary>
    Private Sub CreateLine(ByVal tr As Transaction, ByVal Doc As Document, ByVal startPoint As Point3d, ByVal civilBlockTableRecord As BlockTableRecord, ByRef objIdCol As ObjectIdCollection)
        Dim offsetPline1 As Autodesk.AutoCAD.DatabaseServices.Curve
        Dim offsetPline2 As Autodesk.AutoCAD.DatabaseServices.Curve

        offsetPline1 = DetermineOffsets(Offset, Doc)
        ' Each call picks the side again; see DetermineOffsets for how the offset sign can change.
        offsetPline2 = DetermineOffsets(EndingOffset, Doc)

        ' Extending the offset curves lets an end be found even beyond their ends.
        Dim pt1 As Point3d = offsetPline1.GetClosestPointTo(startPoint, True)
        Dim pt2 As Point3d = offsetPline2.GetClosestPointTo(startPoint, True)
        offsetPline1.Dispose()
        offsetPline2.Dispose()

        Dim myLine As Line = New Line(pt1, pt2)

        If _insidePavementMarking.PavementPayItem.Attributes.Layer <> vbNullString Then
            'reset layer name
            Dim addedMarking As Entity = myLine
            If CType(tr.GetObject(Doc.Database.LayerTableId, OpenMode.ForRead), LayerTable).Has(_insidePavementMarking.PavementPayItem.Attributes.Layer) Then
                addedMarking.Layer = _insidePavementMarking.PavementPayItem.Attributes.Layer
            End If
        End If
        If _insidePavementMarking.PavementPayItem.ResultBuffer(Nothing) IsNot Nothing Then
            myLine.XData = _insidePavementMarking.PavementPayItem.ResultBuffer(Nothing)
        End If
        myLine.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        myLine.LineWeight = LineWeight.ByLayer
        myLine.Linetype = "ByLayer"
        objIdCol.Add(civilBlockTableRecord.AppendEntity(myLine))
        tr.AddNewlyCreatedDBObject(myLine, True)
    End Sub

    ''' <summary>
    ''' Detemine which offset should be used for a perpendicular line that represents either the start or end of the pavement marking
    ''' </summary>
    ''' <param name="offset"></param>
    ''' <param name="doc"></param>
    ''' <returns></returns>
    Private Function DetermineOffsets(ByRef offset As Double, ByVal doc As Document) As Autodesk.AutoCAD.DatabaseServices.Curve
        ' Returns the curve at the given offset from CurveEntity. It returns Nothing when there is
        ' no curve or the offset gives more than one piece. For a nonzero offset both sides are
        ' built and the one nearer the last cursor point wins; its sign is stored in side.
        Dim offsetPline As Autodesk.AutoCAD.DatabaseServices.Curve

        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        If Me.CurveEntity IsNot Nothing Then
            If offset <> 0 Then
                'This is where the fun starts

                Dim pEventHandler As PointMonitorEventHandlers = New PointMonitorEventHandlers

                'Make the program think that the last cursor point was the starting point of this, That way it will always pick the closest curve.
                'Might be wrong to assume this though.

                Dim osnap As Double = 0
                Try
                    'Save the closest point to the right-of-way
                    pEventHandler.CurveEntity = Me.CurveEntity
                    ' If this throws, osnap stays 0 and both sides are compared at the start of
                    ' their offset curves.
                    osnap = Me.CurveEntity.GetDistAtPoint(pEventHandler.GetOffset)
                Catch e1 As Exception
                    ed.WriteMessage(vbCrLf & "Error " & e1.Message)
                End Try

                Dim curveCollectionOff As DBObjectCollection = Me.CurveEntity.GetOffsetCurves(offset)
                Dim curveCollectionNegOff As DBObjectCollection = Me.CurveEntity.GetOffsetCurves(-offset)

                If (curveCollectionOff.Count > 1) Or (curveCollectionNegOff.Count > 1) Then
                    ed.WriteMessage(vbCrLf & "More than one positive or negitive offset curve found.")
                    For Each extra As DBObject In curveCollectionOff
                        extra.Dispose()
                    Next
                    For Each extra As DBObject In curveCollectionNegOff
                        extra.Dispose()
                    Next
                    Return Nothing
                End If

                'Get the curves
                Dim tryCurvePos As Autodesk.AutoCAD.DatabaseServices.Curve = TryCast(curveCollectionOff(0), Autodesk.AutoCAD.DatabaseServices.Curve)
                Dim tryCurveNeg As Autodesk.AutoCAD.DatabaseServices.Curve = TryCast(curveCollectionNegOff(0), Autodesk.AutoCAD.DatabaseServices.Curve)

                'make sure both offsets curves got returned
                Dim tempPosBegDist As Double = 0
                Dim tempNegBegDist As Double = 0
                If tryCurvePos IsNot Nothing Then
                    Dim tempPosBeg As Point3d = Nothing
                    'If the offset is longer than the curve, make it the entire lenght of the curve
                    If osnap > tryCurvePos.GetDistAtPoint(tryCurvePos.EndPoint) Then
                        'use the last point in the curve
                        tempPosBeg = tryCurvePos.GetPointAtDist(tryCurvePos.GetDistAtPoint(tryCurvePos.EndPoint))
                    Else
                        tempPosBeg = tryCurvePos.GetPointAtDist(osnap)
                    End If
                    tempPosBegDist = tempPosBeg.DistanceTo(pEventHandler.LastCursorPoint)
                End If
                If tryCurveNeg IsNot Nothing Then
                    Dim tempNegBeg As Point3d = Nothing
                    'If the offset is longer than the curve, make it the entire lenght of the curve
                    If osnap > tryCurveNeg.GetDistAtPoint(tryCurveNeg.EndPoint) Then
                        'use the last point in the curve
                        tempNegBeg = tryCurveNeg.GetPointAtDist(tryCurveNeg.GetDistAtPoint(tryCurveNeg.EndPoint))
                    Else
                        tempNegBeg = tryCurveNeg.GetPointAtDist(osnap)
                    End If
                    tempNegBegDist = tempNegBeg.DistanceTo(pEventHandler.LastCursorPoint)
                End If

                'Measure the distance between right of way (going down the curve) and the entered points
                'The point with offset will be the one closest to curve
                'We now know the side!
                'Offset = [The Offset] (Set by user)
                'Side = [+ or -] (Set by program)
                If tempPosBegDist < tempNegBegDist Then
                    offset = offset
                    side = "+"
                    offsetPline = tryCurvePos
                    If tryCurveNeg IsNot Nothing Then
                        tryCurveNeg.Dispose()
                    End If
                Else
                    ' offset is ByRef, so choosing the negative side flips the sign in the
                    ' caller's variable as well.
                    offset = -offset
                    side = "-"
                    offsetPline = tryCurveNeg
                    If tryCurvePos IsNot Nothing Then
                        tryCurvePos.Dispose()
                    End If
                End If
            Else
                'Normal Situation
                Dim curveCollectionOff As DBObjectCollection = Me.CurveEntity.GetOffsetCurves(offset)

                If (curveCollectionOff.Count > 1) Then
                    ed.WriteMessage(vbCrLf & "More than one offset curve found.")
                    Return Nothing
                End If

                offsetPline = TryCast(curveCollectionOff(0), Autodesk.AutoCAD.DatabaseServices.Curve)
            End If
        Else
            offsetPline = Nothing
        End If
        Return offsetPline
    End Function

    ''' <summary>
    ''' Pulls the start and end points toward each other along CurveEntity by their buffer
    ''' distances. A zero or negative buffer leaves that point where it is. The direction is taken
    ''' once, before either point moves. Example: start at 100, end at 300 and both buffers 5 give
    ''' 105 and 295; with the points the other way round, 300 and 100 become 295 and 105.
    ''' </summary>
    Private Sub GetAcutalStartAndEndPoints()
        'Determine whether street is going down or up the alignment
        Dim directionString As String = GetDirection()

        'move the starting point
        If Me.StartingPointBufferDistance > 0 Then
            Dim dist As Double = Me.CurveEntity.GetDistAtPoint(Me.ActualStartingPoint)

            'if stationing increasing add extension else subtract
            If directionString = "-" Then
                dist -= StartingPointBufferDistance
            Else
                dist += StartingPointBufferDistance
            End If

            'set new start point
            Me.ActualStartingPoint = Me.CurveEntity.GetPointAtDist(dist)
        End If

        'move the ending point
        If Me.EndingPointBufferDistance > 0 Then
            Dim dist As Double = Me.CurveEntity.GetDistAtPoint(Me.ActualEndingPoint)

            'if stationing increasing add extension else subtract
            If directionString = "-" Then
                dist += EndingPointBufferDistance
            Else
                dist -= EndingPointBufferDistance
            End If

            'set new end point
            Me.ActualEndingPoint = Me.CurveEntity.GetPointAtDist(dist)
        End If
    End Sub

    'Find what direction a line should be drawn
    Private Function GetDirection() As String
        ' Returns "+" when the start point lies earlier along the curve than the end point, and
        ' "-" otherwise, including when they coincide.
        Dim ouputDirectionString As String = String.Empty
        If Me.CurveEntity.GetDistAtPoint(Me.ActualStartingPoint) < Me.CurveEntity.GetDistAtPoint(Me.ActualEndingPoint) Then
            ouputDirectionString = "+"
        Else
            ouputDirectionString = "-"
        End If
        Return ouputDirectionString
    End Function

    'Find what direction a line should be drawn
    Private Function GetDirection(entity As Autodesk.AutoCAD.DatabaseServices.Curve, point1 As Point3d, point2 As Point3d) As String
        Dim ouputDirectionString As String = String.Empty
        If entity.GetDistAtPoint(point1) < entity.GetDistAtPoint(point2) Then
            ouputDirectionString = "+"
        Else
            ouputDirectionString = "-"
        End If
        Return ouputDirectionString
    End Function

    ''' <summary>
    ''' Puts ids into a new selectable group in its own transaction. The group is named
    ''' UnnamedStriping or, if that is taken, UnnamedStriping1 and up.
    ''' </summary>
    Private Sub Group(ByVal doc As Document, ByVal ids As ObjectIdCollection)
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim groupName As String = "UnnamedStriping"

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim groupDict As DBDictionary = tr.GetObject(db.GroupDictionaryId, OpenMode.ForRead)
            Dim ctr As Integer = 0
            Dim workingGroupName As Boolean = False

            Do
                Try
                    If groupDict.Contains(groupName) Then
                        ed.WriteMessage(vbCrLf & "Group name already exists, trying different name..." & vbCrLf)
                        ctr = ctr + 1
                        groupName = "UnnamedStriping" & CStr(ctr)
                        workingGroupName = False
                    Else
                        ed.WriteMessage(vbCrLf & "Created group with name: " & groupName & vbCrLf)
                        workingGroupName = True
                        Exit Do
                    End If

                    ' After names up to UnnamedStriping99 are all taken it gives up, and the
                    ' transaction ends without a commit, so no group is made.
                    If ctr >= 100 Then
                        ed.WriteMessage(vbCrLf & "Could not find a suitable group name, you will have to manually create the group." & vbCrLf)
                        workingGroupName = False
                        Exit Do
                    End If
                Catch ex As Exception
                    ed.WriteMessage(vbCrLf & "Invalid group name, trying different name..." & vbCrLf)
                    workingGroupName = False
                End Try
            Loop Until workingGroupName = True

            If workingGroupName Then
                Dim wgGroup As Autodesk.AutoCAD.DatabaseServices.Group
                ' The first argument is the group's description, not its name; the name is the
                ' dictionary key set below. True makes the group selectable.
                wgGroup = New Autodesk.AutoCAD.DatabaseServices.Group("Striping group with no name.", True)
                ' The dictionary was opened for read to test names and is upgraded only once a
                ' free name is found.
                groupDict.UpgradeOpen()
                groupDict.SetAt(groupName, wgGroup)
                tr.AddNewlyCreatedDBObject(wgGroup, True)

                Dim btbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btblr As BlockTableRecord = tr.GetObject(btbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                'add ids
                wgGroup.InsertAt(0, ids)
                tr.Commit()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Builds the inside and outside stripe curves. With both markings the two curves are
    ''' DistanceBetweenStripes apart, placed by Justification. With only an inside marking, the main
    ''' offset curve is the inside stripe.
    ''' </summary>
    Private Sub DetermineInsideAndOutsideCurves(ByVal doc As Document)
        'step 1, get main offset curve from object and offset user is supposed to go from
        Me.mainOffsetCurve = DetermineOffsets(Me.Offset, doc)

        If _insidePavementMarking IsNot Nothing And _outsidePavementMarking IsNot Nothing Then

            'Create a positive & negative curve that is the distance of the stripes
            'also determine which is mainOffsetCurve based off justification
            Select Case _justification
                ' Inside and Outside keep the main offset curve as one stripe and offset the other
                ' by the full spacing, in a direction chosen by side. Center offsets both by half:
                ' spacing 0.5 gives curves 0.25 either side of the main one. Justification is
                ' compared with the enum values 0 to 2, and any other number matches no case.
                Case PMJustification.Inside
                    If side = "+" Then
                        ' Only the first piece of each offset result is used.
                        tempPosCurve = TryCast(mainOffsetCurve.GetOffsetCurves(_distanceBetweenStripes)(0), Autodesk.AutoCAD.DatabaseServices.Curve)
                        tempNegCurve = mainOffsetCurve
                    Else
                        tempPosCurve = TryCast(mainOffsetCurve.GetOffsetCurves(-_distanceBetweenStripes)(0), Autodesk.AutoCAD.DatabaseServices.Curve)
                        tempNegCurve = mainOffsetCurve
                    End If
                Case PMJustification.Center
                    tempPosCurve = TryCast(mainOffsetCurve.GetOffsetCurves(_distanceBetweenStripes / 2)(0), Autodesk.AutoCAD.DatabaseServices.Curve)
                    tempNegCurve = TryCast(mainOffsetCurve.GetOffsetCurves(-(_distanceBetweenStripes / 2))(0), Autodesk.AutoCAD.DatabaseServices.Curve)
                Case PMJustification.Outside
                    If side = "-" Then
                        tempPosCurve = mainOffsetCurve
                        tempNegCurve = TryCast(mainOffsetCurve.GetOffsetCurves(_distanceBetweenStripes)(0), Autodesk.AutoCAD.DatabaseServices.Curve)
                    Else
                        tempPosCurve = mainOffsetCurve
                        tempNegCurve = TryCast(mainOffsetCurve.GetOffsetCurves(-_distanceBetweenStripes)(0), Autodesk.AutoCAD.DatabaseServices.Curve)
                    End If
            End Select

            Dim offset1 As Double = 0.0
            Dim offset2 As Double = 0.0
            Dim closestPoint1 As Point3d = Me.CurveEntity.GetClosestPointTo(tempPosCurve.StartPoint, False)
            Dim closestPoint2 As Point3d = Me.CurveEntity.GetClosestPointTo(tempNegCurve.StartPoint, False)

            If tempPosCurve IsNot Nothing Then
                offset1 = closestPoint1.DistanceTo(tempPosCurve.StartPoint)
            End If

            If tempNegCurve IsNot Nothing Then
                offset2 = closestPoint2.DistanceTo(tempNegCurve.StartPoint)
            End If


            ' The curve whose start lies nearer the base curve becomes the inside stripe, whatever
            ' the temporary curves are called.
            If offset1 < offset2 Then
                _insideOffsetCurve = tempPosCurve
                _outsideOffsetCurve = tempNegCurve
            Else
                _insideOffsetCurve = tempNegCurve
                _outsideOffsetCurve = tempPosCurve
            End If
            'Create Normal Striping
        ElseIf _insidePavementMarking IsNot Nothing Then
            _insideOffsetCurve = mainOffsetCurve
            _outsideOffsetCurve = Nothing
        Else
            ' An outside marking on its own also ends here, since the outside curve is only made
            ' alongside an inside one.
            Throw New Exception("No pavement marking selected!")
        End If
    End Sub
End Class
