Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports PELTELINCodes
Imports ElsaNo.Utilities

''' <summary>
''' Single slope traffic railing placed in a median.
''' </summary>
Public Class PELTELINSingleSlopeMedianTrafficRailing
    Inherits SATemplate

#Region "Constants"

    ''' <summary>
    ''' Side 0 draws toward positive offsets; any other value mirrors the shape to negative offsets.
    ''' </summary>
    Private Const SideDefault As Long = 0
    ''' <summary>
    ''' Cross-slope as rise per unit of width; -0.02 lowers the far base corner by 0.02 over the
    ''' 1-unit base.
    ''' </summary>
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
        ' These names must match the keys read in DrawImplement, or the read fails and the
        ' defaults are used.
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
        ' Adding "Slope" again and marking it as output reports back the slope used for drawing.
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

        Dim Direction As Double = 1.0

        'Access the corridor state's point and link collection.
        Dim pointCol As PointCollection = corridorState.Points
        Dim linkCol As LinkCollection = corridorState.Links
        Dim shapesCol As ShapeCollection = corridorState.Shapes

        ' VB array bounds are upper indices, so each array holds four elements; every link slot
        ' must be filled before the array goes to shapesCol.Add.
        Dim points(3) As Point
        Dim links(3) As Link


        Dim SlopeInput As Double = SlopeDefault

        Dim longCol As ParamLongCollection = corridorState.ParamsLong
        Dim doubleCol As ParamDoubleCollection = corridorState.ParamsDouble


        ' A missing or unreadable value falls back to the default instead of aborting the draw.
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


        ' Only Side 0 keeps Direction at 1; every other value, including negative ones, mirrors
        ' the points.
        If Side = SideDefault Then
            'Points for traffic rail on left side of resolvedBaseLine(alignment)

            points(0) = pointCol.Add(0.0, 0.0, CodesSpecific.Codes.Barrier.Code)
            ' Direction appears twice, so the elevation is always p0 plus SlopeInput on either
            ' side; with -0.02 the far base corner sits at -0.02.
            points(1) = pointCol.Add(points(0).Offset + (1 * Direction) * 1, points(0).Elevation + (1 * Direction) * (Direction * SlopeInput), CodesSpecific.Codes.Barrier.Code)
            ' Top corner is 5/12 out and 3 up from p0, giving a top width of 5/12 against a base
            ' width of 1.
            points(2) = pointCol.Add(points(0).Offset + (1 * Direction) * 5 / 12, points(0).Elevation + 3, CodesSpecific.Codes.Barrier.Code)
            ' Directly above p0, so the face on the p0 side is vertical.
            points(3) = pointCol.Add(points(0).Offset + (1 * Direction) * 0, points(2).Elevation, CodesSpecific.Codes.Barrier.Code)
        Else

            Direction = -1

            'Points for traffic rail on right side of resolvedBaseLine(alignment)
            points(0) = pointCol.Add(0.0, 0.0, CodesSpecific.Codes.Barrier.Code)
            points(1) = pointCol.Add(points(0).Offset + (1 * Direction) * 1, points(0).Elevation + (1 * Direction) * (Direction * SlopeInput), CodesSpecific.Codes.Barrier.Code)
            points(2) = pointCol.Add(points(0).Offset + (1 * Direction) * 5 / 12, points(0).Elevation + 3, CodesSpecific.Codes.Barrier.Code)
            points(3) = pointCol.Add(points(0).Offset + (1 * Direction) * 0, points(2).Elevation, CodesSpecific.Codes.Barrier.Code)
        End If

        ' Links must run p0 to p1 to p2 to p3 and back to p0 in this order to close the outline
        ' the shape is built from.
        links(0) = linkCol.Add(points(0), points(1), CodesSpecific.Codes.Barrier.Code)
        links(1) = linkCol.Add(points(1), points(2), CodesSpecific.Codes.Barrier.Code)
        links(2) = linkCol.Add(points(2), points(3), CodesSpecific.Codes.Barrier.Code)
        links(3) = linkCol.Add(points(3), points(0), CodesSpecific.Codes.Barrier.Code)

        'Specify a shape to be created.
        shapesCol.Add(links, CodesSpecific.Codes.Barrier.Code)

    End Sub

#End Region

End Class
