' Builds a closed cross-section for a single-slope traffic railing as corridor points, links and a
' shape. GetInputParametersImplement registers Side, InsertionPoint, InsertionPointOffset and
' Slope with defaults, and DrawImplement reads them back, falling back to the constants when a
' read throws. Side sets the horizontal direction, InsertionPoint chooses which side of the rail
' base sits at the insertion point, and Slope tilts the base. GetOutputParametersImplement adds
' Slope again and marks it as an output.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports PELTELINCodes
Imports ElsaNo.Utilities

''' <summary>
''' Single slope traffic railing with a selectable insertion point.
''' </summary>
Public Class ZallaNor
    Inherits SATemplate

#Region "Constants"

    Private Const SideDefault As Long = 0
    Private Const SizeDefault As Long = 0
    Private Const InsertionPointDefault As Long = 0
    ''' <summary>
    ''' 1/8 = 0.125. DrawImplement subtracts it from the input offset, so the default input puts
    ''' points(0) at the insertion point. It is also the width and the drop of the chamfer between
    ''' points(4) and points(5).
    ''' </summary>
    Private Const InsertionPointOffsetDefault As Double = 1.0 / 8.0
    Private Const SlopeDefault As Double = -0.02

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Input parameters of the subassembly.
    ''' </summary>
    ''' <param name="corridorState">Current <see cref="Autodesk.Civil.Runtime.CorridorState">corridor state.</see></param>
    Protected Overrides Sub GetInputParametersImplement( _
            ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        'Access the corridor state's long/double collection.
        Dim longCol As ParamLongCollection = corridorState.ParamsLong
        Dim doubleCol As ParamDoubleCollection = corridorState.ParamsDouble

        'Add parameters to the appropriate collection.
        longCol.Add("Side", SideDefault)
        longCol.Add("InsertionPoint", InsertionPointDefault)
        doubleCol.Add("InsertionPointOffset", InsertionPointOffsetDefault)
        doubleCol.Add("Slope", SlopeDefault)

    End Sub

    ''' <summary>
    ''' Output parameters of the subassembly.
    ''' </summary>
    ''' <param name="corridorState">Current <see cref="Autodesk.Civil.Runtime.CorridorState">corridor state.</see></param>
    Protected Overrides Sub GetOutputParametersImplement( _
            ByVal corridorState As CorridorState)

        MyBase.GetOutputParametersImplement(corridorState)

        'Access the corridor state's double collection.
        Dim doubleCol As ParamDoubleCollection = corridorState.ParamsDouble

        'Create a new slope parameter.
        Dim Slope As ParamDouble
        ' Slope was already registered as an input. It is added again here so that its access can
        ' be switched to Output.
        Slope = doubleCol.Add("Slope", SlopeDefault)

        'Exit if the parameter is nothing.
        If Slope Is Nothing Then Exit Sub

        'Modify parameter access type.
        Slope.Access = Autodesk.Civil.Runtime.ParamAccessType.Output

    End Sub

    ''' <summary>
    ''' Drawing of the subassembly.
    ''' </summary>
    ''' <param name="corridorState">Current <see cref="Autodesk.Civil.Runtime.CorridorState">corridor state.</see></param>
    Protected Overrides Sub DrawImplement( _
            ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        'The Side input parameter value
        Dim Side As Long = 0

        Dim InsertionPointInput As Long = 0.0

        Dim InsertionPointOffsetInput As Double = InsertionPointOffsetDefault

        Dim Direction As Double = 1.0

        'Access the corridor state's point and link collection.
        Dim pointCol As PointCollection = corridorState.Points
        Dim linkCol As LinkCollection = corridorState.Links
        Dim shapesCol As ShapeCollection = corridorState.Shapes

        Dim points(6) As Point
        Dim links(5) As Link

        Dim xloc As Double = 0.0
        Dim zloc As Double = 0.0

        Dim SlopeInput As Double = SlopeDefault

        Dim longCol As ParamLongCollection = corridorState.ParamsLong
        Dim doubleCol As ParamDoubleCollection = corridorState.ParamsDouble


        ' Each read is wrapped separately. A parameter that is missing or fails to read falls back
        ' to its own default without affecting the others.
        Try
            Side = longCol.Value("Side")
        Catch ex As Exception
            Side = SideDefault
        End Try
        Try
            SlopeInput = doubleCol.Value("Slope")
        Catch ex As Exception
            SlopeInput = SlopeDefault
        End Try
        Try
            InsertionPointInput = longCol.Value("InsertionPoint")
        Catch ex As Exception
            InsertionPointInput = InsertionPointDefault
        End Try

        Try
            InsertionPointOffsetInput = doubleCol.Value("InsertionPointOffset")
        Catch ex As Exception
            InsertionPointOffsetInput = InsertionPointOffsetDefault
        End Try

        ' Side 0 draws toward negative offsets (Direction -1). Any other value draws toward
        ' positive offsets.
        If Side = SideDefault Then
            Direction = -1
        End If


        ' Only 0 takes this branch; any other value takes the Else branch. In both branches
        ' points(0) is moved along the base slope by the input offset minus 1/8. For example, an
        ' input of 0.5 with Direction +1 and Slope -0.02 gives offset 0.375 and elevation 0.0075.
        If InsertionPointInput = InsertionPointDefault Then
            'Points for traffic rail at insertion point 0
            points(0) = pointCol.Add((InsertionPointOffsetInput - InsertionPointOffsetDefault) * Direction, 0.0 + ((InsertionPointOffsetInput - InsertionPointOffsetDefault) * (SlopeInput * -1)), CodesSpecific.Codes.Barrier.Code)
            ' With defaults (Direction -1, Slope -0.02) the points trace out as: p1 (-1.3333,
            ' 0.0267), p2 (-0.75, 3.0267), p3 (0, 3.0267), p4 (0, 2.0267), p5 (-0.125, 1.9017), p6
            ' (-0.125, 0.0025).
            points(1) = pointCol.Add(points(0).Offset + (4 / 3 * Direction), points(0).Elevation + (4 / 3 * (SlopeInput * -1)), CodesSpecific.Codes.Barrier.Code)
            points(2) = pointCol.Add(points(1).Offset + (-7 / 12 * Direction), points(1).Elevation + 3.0, CodesSpecific.Codes.Barrier.Code)
            points(3) = pointCol.Add(points(0).Offset, points(2).Elevation, CodesSpecific.Codes.Barrier.Code)
            ' points(3) through points(5) form the vertical face above the insertion point, then a
            ' 1/8 by 1/8 chamfer stepping back toward the rail.
            points(4) = pointCol.Add(points(0).Offset, points(3).Elevation + (-1.0), CodesSpecific.Codes.Barrier.Code)
            points(5) = pointCol.Add(points(4).Offset + (InsertionPointOffsetDefault * Direction), points(4).Elevation + (-InsertionPointOffsetDefault), CodesSpecific.Codes.Barrier.Code)
            ' The elevation puts points(6) on the base slope line, 1/8 horizontally from
            ' points(0).
            points(6) = pointCol.Add(points(5).Offset, points(0).Elevation + (InsertionPointOffsetDefault * (SlopeInput * -1)), CodesSpecific.Codes.Barrier.Code)
        Else
            'Points for traffic rail at insertion point 1
            points(0) = pointCol.Add((InsertionPointOffsetInput - InsertionPointOffsetDefault) * Direction, 0.0 + ((InsertionPointOffsetInput - InsertionPointOffsetDefault) * (SlopeInput * -1)), CodesSpecific.Codes.Barrier.Code)
            ' In this branch the base corner coincides with points(0). The sloped face starts at
            ' the insertion point and the vertical face is at 4/3.
            points(1) = pointCol.Add(points(0).Offset, points(0).Elevation, CodesSpecific.Codes.Barrier.Code)
            points(2) = pointCol.Add(points(1).Offset + (7 / 12 * Direction), points(1).Elevation + 3.0, CodesSpecific.Codes.Barrier.Code)
            points(3) = pointCol.Add(points(0).Offset + (4 / 3 * Direction), points(2).Elevation, CodesSpecific.Codes.Barrier.Code)
            points(4) = pointCol.Add(points(3).Offset, points(3).Elevation + (-1.0), CodesSpecific.Codes.Barrier.Code)
            points(5) = pointCol.Add(points(4).Offset + (-(InsertionPointOffsetDefault * Direction)), points(4).Elevation + (-InsertionPointOffsetDefault), CodesSpecific.Codes.Barrier.Code)
            ' 29/24 equals 4/3 minus 1/8, the horizontal distance of points(5) from points(0).
            ' This keeps points(6) on the base slope line.
            points(6) = pointCol.Add(points(5).Offset, points(0).Elevation + (29 / 24) * (SlopeInput * -1), CodesSpecific.Codes.Barrier.Code)
        End If

        ' points(0) is only a reference for positioning the other points and is not linked. The
        ' six links run points(1) through points(6) and back, and that loop is what the shape is
        ' built from.
        links(0) = linkCol.Add(points(1), points(2), CodesSpecific.Codes.Barrier.Code)
        links(1) = linkCol.Add(points(2), points(3), CodesSpecific.Codes.Barrier.Code)
        links(2) = linkCol.Add(points(3), points(4), CodesSpecific.Codes.Barrier.Code)
        links(3) = linkCol.Add(points(4), points(5), CodesSpecific.Codes.Barrier.Code)
        links(4) = linkCol.Add(points(5), points(6), CodesSpecific.Codes.Barrier.Code)
        links(5) = linkCol.Add(points(6), points(1), CodesSpecific.Codes.Barrier.Code)

        'Specify a shape to be created.
        shapesCol.Add(links, CodesSpecific.Codes.Barrier.Code)

    End Sub

#End Region

End Class
