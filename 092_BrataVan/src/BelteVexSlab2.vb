' Builds a closed four-sided driveway pad for a corridor subassembly, laid out like BelteVexSlab1.
' One hook registers an offset target and an elevation target name, one registers thickness,
' offset, slope and side inputs, and DrawImplement reads them back by the same names. Unlike
' BelteVexSlab1, the back-edge rise here is a slope ratio times the width. Layout mode draws a
' fixed 6.0-wide pad; other modes take the width from the offset target and draw nothing without
' one.
Imports System

Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

Imports Autodesk.AutoCAD.DatabaseServices

Imports ElsaNo

Public Class BelteVexSlab2
    Inherits SATemplate

    ''' <summary>
    ''' Side 0 keeps layout-mode x values positive; any other value mirrors them.
    ''' </summary>
    Private Const SideDefault As Integer = 0
    Private Const DrivewayThicknessDefault As Double = 0.5
    ''' <summary>
    ''' Starting width outside layout mode, replaced by the measured target distance before any
    ''' point is drawn.
    ''' </summary>
    Private Const DrivewayPad2OffsetDefault As Double = 5.0
    ''' <summary>
    ''' Default rise per unit of width, used when the slope input cannot be read.
    ''' </summary>
    Private Const DrivewayPad2SlopeDefault As Double = 0.02

    ''' <summary>
    ''' Same point, link and shape codes as BelteVexSlab1, so both pads carry matching top, datum
    ''' and driveway codes.
    ''' </summary>
    Private CodeShapeDrivewayDefault As String = ElsaNo.CodesSpecific.Codes.Driveway.Code
    Private CodeLinkTopDefault As String = ElsaNo.CodesSpecific.Codes.Top.Code
    Private CodeLinkDatumDefault As String = ElsaNo.CodesSpecific.Codes.Datum.Code
    Private CodeLinkDrivewaySlopeLabelDefault As String = ElsaNo.CodesSpecific.Codes.DrivewaySlopeLabel.Code

    ''' <summary>
    ''' Registers the target names DrawImplement looks up; only Slab2OffsetTarget is read back when
    ''' drawing.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        With corridorState.ParamsLong
            Dim longParam As ParamLong
            longParam = .Add("Slab2OffsetTarget", ParamLogicalNameType.OffsetTarget)
            longParam.DisplayName = "Back of Slab 2 Offset Target"
            longParam = .Add("Slab2ElevationTarget", ParamLogicalNameType.ElevationTarget)
        End With
    End Sub

    ''' <summary>
    ''' Input defaults are thickness 0.5, offset 5.0, a slope of 0.02 rise per unit of width, and
    ''' side 0.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        With corridorState.ParamsDouble
            .Add("DrivewayThickness", DrivewayThicknessDefault)
            .Add("DrivewayPad2Offset", DrivewayPad2OffsetDefault)
            .Add("DrivewayPad2Slope", DrivewayPad2SlopeDefault)
        End With
        With corridorState.ParamsLong
            .Add("Side", SideDefault)
        End With
    End Sub

    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        'Create some short-cuts to commonly used variables
        With corridorState
            Dim paramsDouble As ParamDoubleCollection = .ParamsDouble
            Dim paramsLong As ParamLongCollection = .ParamsLong
            Dim paramsString As ParamStringCollection = .ParamsString
            Dim points As PointCollection = .Points
            Dim links As LinkCollection = .Links
            Dim shapes As ShapeCollection = .Shapes
            Dim paramsOffsetTarget As ParamOffsetTargetCollection = .ParamsOffsetTarget
            Dim paramsElevationTarget As ParamElevationTargetCollection = .ParamsElevationTarget


            Dim side As Integer, sideMult As Integer
            Dim drivewaySlab2Elevation As Double
            Dim drivewaySlab2Thickness As Double
            Dim drivewaySlab2Slope As Double
            Dim drivewayThickness As Double

            Try
                side = paramsLong.Value("Side")
            Catch ex As Exception
                side = SideDefault
            End Try

            ' Only 0 gives sideMult 1, and sideMult affects only the layout-mode points.
            If side = 0 Then
                sideMult = 1
            Else
                sideMult = -1
            End If

            ' Thickness sets how far each bottom corner sits below its top corner.
            Try
                drivewaySlab2Thickness = paramsDouble.Value("DrivewayThickness")
            Catch ex As Exception
                drivewaySlab2Thickness = DrivewayThicknessDefault
            End Try

            ' Read for the target-based drawing only; the layout sketch below uses its own fixed
            ' rise.
            Try
                drivewaySlab2Slope = paramsDouble.Value("DrivewayPad2Slope")
            Catch ex As Exception
                drivewaySlab2Slope = DrivewayPad2SlopeDefault
            End Try
            Try
                drivewayThickness = paramsDouble.Value("DrivewayThickness")
            Catch ex As Exception
                drivewayThickness = DrivewayThicknessDefault
            End Try

            Dim points1(4) As Autodesk.Civil.DatabaseServices.Point
            Dim links1(3) As Autodesk.Civil.DatabaseServices.Link
            Dim shape1 As Autodesk.Civil.DatabaseServices.Shape

            If corridorState.Mode = CorridorMode.Layout Then
                'Alignment point 
                points1(0) = points.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault, ","))

                'target points
                points1(1) = points.Add(6 * sideMult, 1.2 / 10, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault, ","))
                ' Layout draws a fixed 6.0-wide pad whose top rises 1.2 / 10 = 0.12, the default
                ' 0.02 slope over 6.0. With default thickness the ring is (0, 0), (6, 0.12), (6,
                ' -0.38), (0, -0.5), mirrored in x when side is not 0. The slope and offset inputs
                ' are not read here.
                points1(2) = points.Add(6 * sideMult, 1.2 / 10 - drivewaySlab2Thickness, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                points1(3) = points.Add(0.0, 0.0 - drivewaySlab2Thickness, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))

                '--2. add links
                links1(0) = links.Add(points1(0), points1(1), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault + "," + CodeLinkDrivewaySlopeLabelDefault, ","))
                links1(1) = links.Add(points1(1), points1(2), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                links1(2) = links.Add(points1(2), points1(3), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                links1(3) = links.Add(points1(3), points1(0), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))

                '--3. add shape
                shape1 = shapes.Add(links1, ElsaNo.FDOTSAUtilities.FormatCodes(CodeShapeDrivewayDefault, ","))
            Else
                Dim startAlignmentId As ObjectId

                Dim pt As New PointInMem
                ' Fills startAlignmentId and pt with the alignment and the origin station and
                ' offset used to measure the target.
                FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, startAlignmentId, pt)

                Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
                Dim transMan As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
                Dim baseAlignment As Autodesk.Civil.DatabaseServices.Alignment = CType(transMan.GetObject(startAlignmentId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False), Autodesk.Civil.DatabaseServices.Alignment)
                Dim paramsOffsetTargetObject As Autodesk.Civil.DatabaseServices.WidthOffsetTarget = Nothing
                Dim drivewayPad2Offset As Double = DrivewayPad2OffsetDefault
                Dim OffsetAtStation As Double, ElevationAtStation As Double, CalcOffset As Double, currentOffset As Double = pt.Offset
                ' A lookup or calculation that throws lands in the empty Catch below, and the
                ' method ends with no geometry.
                Try
                    paramsOffsetTargetObject = paramsOffsetTarget.Value("Slab2OffsetTarget")
                    If Not paramsOffsetTargetObject Is Nothing Then
                        ' Width is target offset minus origin offset and keeps its sign, so the
                        ' rise slope * width flips too. A target 8.0 to the left gives width -8.0
                        ' and a top at 0.02 * -8.0 = -0.16 with the default slope.
                        If FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(startAlignmentId, pt.Station, paramsOffsetTargetObject, side, OffsetAtStation, ElevationAtStation, CalcOffset) = True Then
                            drivewayPad2Offset = OffsetAtStation - currentOffset
                            '--1. add points
                            'Alignment point 
                            points1(0) = points.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault, ","))

                            'target points
                            points1(1) = points.Add(drivewayPad2Offset, drivewaySlab2Elevation + drivewaySlab2Slope * drivewayPad2Offset, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault, ","))
                            ' Both back corners take a rise of drivewaySlab2Slope times the
                            ' width, added to drivewaySlab2Elevation, which holds 0 here. A width
                            ' of 5.0 with the default slope gives a top at 0.1 and, with the default thickness, a bottom
                            ' at 0.1 - 0.5 = -0.4.
                            points1(2) = points.Add(drivewayPad2Offset, drivewaySlab2Elevation + (drivewaySlab2Slope * drivewayPad2Offset - drivewaySlab2Thickness), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                            ' The front bottom corner sits thickness below the origin whatever the
                            ' width.
                            points1(3) = points.Add(0.0, 0.0 - drivewaySlab2Thickness, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))

                            '--2. add links
                            links1(0) = links.Add(points1(0), points1(1), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault + "," + CodeLinkDrivewaySlopeLabelDefault, ","))
                            links1(1) = links.Add(points1(1), points1(2), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                            links1(2) = links.Add(points1(2), points1(3), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                            links1(3) = links.Add(points1(3), points1(0), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))

                            '--3. add shape
                            shape1 = shapes.Add(links1, ElsaNo.FDOTSAUtilities.FormatCodes(CodeShapeDrivewayDefault, ","))
                        Else
                            ' When the offset cannot be computed for this station, nothing is
                            ' drawn.
                            Exit Sub
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
        End With
    End Sub
End Class
