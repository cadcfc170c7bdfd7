' Defines a Civil 3D corridor subassembly that draws a four-sided driveway slab outward from the
' subassembly origin. GetLogicalNamesImplement and GetInputParametersImplement register the
' targets and numeric inputs. DrawImplement reads them back, falling back to the constants below
' if a read throws. In layout mode it draws a fixed preview slab. Otherwise it sizes the slab from
' where a sloped line from the origin meets the tiedown surface, capped by a tolerance width.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

#Region "Definitions"

''' <summary>
''' BelteVexSlab3 Template
''' </summary>
Public Class BelteVexSlab3
    Inherits SATemplate

#Region "Private Constants"

    ''' <summary>
    ''' Side 0 draws toward positive offsets, and any other value draws toward negative offsets, as
    ''' decided in DrawImplement.
    ''' </summary>
    Const SideDefault As Integer = 0
    Const DrivewayThicknessDefault As Double = 0.5
    Const DrivewayPad3LengthDefault As Double = 6.0
    Const DrivewayPad3SlopeDefault As Double = -0.04
    Const DrivewayPad3ToleranceDefault As Double = 40

    ''' <summary>
    ''' Code strings come from CodesSpecific and are given to the points, links and shape so that
    ''' corridor styles and labels can find the slab.
    ''' </summary>
    Dim CodeShapeDrivewayDefault As String = CodesSpecific.Codes.Driveway.Code
    Dim CodeLinkTopDefault As String = CodesSpecific.Codes.Top.Code
    Dim CodeLinkDatumDefault As String = CodesSpecific.Codes.Datum.Code
    Dim CodeLinkDrivewaySlopeLabelDefault As String = CodesSpecific.Codes.DrivewaySlopeLabel.Code

#End Region

    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        With corridorState.ParamsLong
            Dim param As ParamLong
            ' Registers the offset target that DrawImplement must find before it draws anything
            ' outside layout mode.
            param = .Add("Slab3Trigger", 4)
            param.DisplayName = "Trigger Slab 3 To Draw"

            ' Registers the surface target that DrawImplement reads under the same name for the
            ' surface intersection.
            param = .Add("DrivewayTiedown", 1)
            param.DisplayName = "Driveway Tiedown"
        End With
    End Sub
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        With corridorState
            Dim paramD As ParamDoubleCollection = .ParamsDouble
            Dim paramL As ParamLongCollection = .ParamsLong
            Dim paramStr As ParamStringCollection = .ParamsString

            'Doubles
            paramD.Add("DrivewayThickness", DrivewayThicknessDefault)
            paramD.Add("DrivewayPad3Length", DrivewayPad3LengthDefault)
            paramD.Add("DrivewayPad3Slope", DrivewayPad3SlopeDefault)
            paramD.Add("DrivewayPad3Tolerance", DrivewayPad3ToleranceDefault)
            'Long
            paramL.Add("Side", SideDefault)

        End With
    End Sub

    ''' <summary>
    ''' Reads the inputs and then adds four points, four links and one shape, or adds nothing when a
    ''' corridor-mode check fails.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        With corridorState
            Dim paramD As ParamDoubleCollection = .ParamsDouble
            Dim paramL As ParamLongCollection = .ParamsLong
            Dim paramStr As ParamStringCollection = .ParamsString
            Dim pts As PointCollection = .Points
            Dim links As LinkCollection = .Links
            Dim shapes As ShapeCollection = .Shapes

            Dim ParamOffsetTargets As ParamOffsetTargetCollection = .ParamsOffsetTarget
            Dim ParamElevationTargets As ParamElevationTargetCollection = .ParamsElevationTarget
            Dim ParamSurfaces As ParamSurfaceCollection = .ParamsSurface

            Dim side As Integer
            Dim direction As Integer
            Dim thickness As Double
            Dim slopeAcross As Double
            Dim slopeAlong As Double
            Dim tolerance As Double
            Dim alignment As Alignment = Nothing
            Dim alignmentId As ObjectId
            Dim offsetTarget As WidthOffsetTarget
            Dim origin As New PointInMem
            Dim elevation As Double
            Dim padOffset As Double
            Dim padElevation As Double
            Dim slopeTolerance As Double
            Dim padter As Double
            Dim ipoint As IPoint = Nothing
            Dim surfaceId As ObjectId

            ' Each parameter read is wrapped so that a missing or unreadable value falls back to
            ' its default instead of stopping the draw.
            Try
                side = paramL.Value("Side")
            Catch
                side = SideDefault
            End Try
            ' The direction multiplier flips the sign of every horizontal point offset below.
            If side = 0 Then
                direction = 1
            Else
                direction = -1
            End If
            Try
                thickness = paramD.Value("DrivewayThickness")
            Catch
                thickness = DrivewayThicknessDefault
            End Try

            Try
                slopeAcross = paramD.Value("DrivewayPad3Slope")
            Catch
                slopeAcross = DrivewayPad3SlopeDefault
            End Try

            ' The tolerance is the largest horizontal width the slab may take before its top is
            ' forced onto slopeAcross.
            Try
                tolerance = paramD.Value("DrivewayPad3Tolerance")
                padter = tolerance
            Catch
                tolerance = DrivewayPad3ToleranceDefault
                padter = tolerance
            End Try
            ' Fills alignmentId and origin, which the offset and surface calculations below use as
            ' their reference.
            GetAlignmentAndOrigin(corridorState, alignmentId, origin)

            Dim shapepts(0 To 4) As Point
            Dim shapelinks(0 To 3) As Link
            Dim shape As Autodesk.Civil.DatabaseServices.Shape

            ' The layout preview ignores the targets. With thickness 0.5 and Side 0, the points
            ' are (0,0), (6,-0.24), (6,-0.74) and (0,-0.5).
            If corridorState.Mode = CorridorMode.Layout Then
                shapepts(0) = pts.Add(0, 0, FormatCodes(CodeLinkTopDefault, ","))
                shapepts(1) = pts.Add(6 * direction, -0.24, FormatCodes(CodeLinkTopDefault, ","))
                shapepts(2) = pts.Add(6 * direction, -0.24 - thickness, FormatCodes(CodeLinkDatumDefault, ","))
                shapepts(3) = pts.Add(0, -thickness, FormatCodes(CodeLinkDatumDefault, ","))

                ' Only the top link carries the slope label code. The other three edges are coded
                ' as datum.
                shapelinks(0) = links.Add(shapepts(0), shapepts(1), FormatCodes(CodeLinkTopDefault & "," & CodeLinkDrivewaySlopeLabelDefault, ","))
                shapelinks(1) = links.Add(shapepts(1), shapepts(2), FormatCodes(CodeLinkDatumDefault, ","))
                shapelinks(2) = links.Add(shapepts(2), shapepts(3), FormatCodes(CodeLinkDatumDefault, ","))
                shapelinks(3) = links.Add(shapepts(3), shapepts(0), FormatCodes(CodeLinkDatumDefault, ","))
                shape = shapes.Add(shapelinks, FormatCodes(CodeShapeDrivewayDefault, ","))
            Else
                Try
                    ' If this read throws, the outer Catch rethrows the exception. If it returns
                    ' Nothing, the method ends without drawing.
                    offsetTarget = ParamOffsetTargets.Value("Slab3Trigger")
                    Try
                        ' A failed surface read is ignored, which leaves surfaceId at its default.
                        ' Any resulting failure in IntersectSurface then ends the method through
                        ' the inner Catch.
                        surfaceId = ParamSurfaces.Value("DrivewayTiedown")
                    Catch ex As Exception

                    End Try
                    If Not offsetTarget Is Nothing Then
                        ' The draw continues only when this returns True. The padOffset it sets is
                        ' replaced by the intersection result below.
                        If CalcAlignmentOffsetToThisAlignment(alignmentId, origin.Station, offsetTarget, side, padOffset, elevation, Nothing) Then
                            Try
                                ' The side flag is True for every Side value except 1, and the
                                ' search line runs from the origin at slopeAcross.
                                ipoint = corridorState.IntersectSurface(surfaceId, alignmentId, origin, Not side = 1, slopeAcross)

                                ' Offset and elevation are taken relative to the origin, so point
                                ' coordinates below are local.
                                padOffset = ipoint.Offset - origin.Offset
                                padElevation = ipoint.Elevation - origin.Elevation

                                'check slope tolerance
                                If (Math.Abs(padOffset) > padter) Then
                                    ' Example with tolerance 40 and slope -0.04: an intersection
                                    ' 55 away gives a width of 40 and a drop of -1.6. One 25 away
                                    ' with a rise of -0.9 gives a width of 25 and a drop of -0.9.
                                    slopeAlong = padter
                                    slopeTolerance = slopeAcross * padter
                                Else
                                    slopeAlong = Math.Abs(padOffset)
                                    slopeTolerance = padElevation
                                End If
                            Catch ex As Exception
                                ' A failed intersection ends the method quietly, so no part of the
                                ' slab is drawn.
                                Exit Sub
                            End Try
                            ' Same outline as the layout preview, but the outer edge is at the
                            ' computed width and height instead of 6 and -0.24.
                            shapepts(0) = pts.Add(0, 0, FormatCodes(CodeLinkTopDefault, ","))
                            shapepts(1) = pts.Add(slopeAlong * direction, slopeTolerance, FormatCodes(CodeLinkTopDefault, ","))
                            shapepts(2) = pts.Add(slopeAlong * direction, slopeTolerance - thickness, FormatCodes(CodeLinkDatumDefault, ","))
                            shapepts(3) = pts.Add(0, -thickness, FormatCodes(CodeLinkDatumDefault, ","))

                            shapelinks(0) = links.Add(shapepts(0), shapepts(1), FormatCodes(CodeLinkTopDefault & "," & CodeLinkDrivewaySlopeLabelDefault, ","))
                            shapelinks(1) = links.Add(shapepts(1), shapepts(2), FormatCodes(CodeLinkDatumDefault, ","))
                            shapelinks(2) = links.Add(shapepts(2), shapepts(3), FormatCodes(CodeLinkDatumDefault, ","))
                            shapelinks(3) = links.Add(shapepts(3), shapepts(0), FormatCodes(CodeLinkDatumDefault, ","))
                            shape = shapes.Add(shapelinks, FormatCodes(CodeShapeDrivewayDefault, ","))
                        Else
                            ' The offset to the target could not be computed, so nothing is drawn
                            ' for this station.
                            Exit Sub
                        End If
                    End If

                Catch ex As Exception
                    ' Rethrows so that failures outside the inner handlers reach the corridor
                    ' framework unchanged.
                    Throw
                End Try

            End If
        End With
    End Sub
End Class

#End Region
