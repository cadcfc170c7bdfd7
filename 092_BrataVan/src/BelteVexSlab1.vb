' Builds one closed four-sided driveway slab for a corridor subassembly, running from the
' attachment point out to one side. Three SATemplate hooks are overridden: one registers the
' offset and elevation target names, one registers the thickness, side and driveway-type inputs
' with defaults, and DrawImplement reads those names back, so a renamed string must change in both
' places. DrawImplement first picks width, back-edge rise, thickness and grade from a table keyed
' by driveway type. In layout mode it draws from those values; in other modes it replaces width
' and rise with distances measured to the targets. Whenever it draws, it adds four points, four
' links in ring order and one shape.
Imports System

Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

Imports Autodesk.AutoCAD.DatabaseServices


Imports ElsaNo

Public Class BelteVexSlab1
    Inherits SATemplate

    ''' <summary>
    ''' Side 0 draws toward positive offsets; DrawImplement turns any other stored value into a
    ''' mirror factor of -1.
    ''' </summary>
    Private Const SideDefault As Integer = 0
    ''' <summary>
    ''' Type 0 matches no Case row in DrawImplement, so the default driveway draws with the Case
    ''' Else values.
    ''' </summary>
    Private Const DrivewayTypeDefault As Integer = 0
    ''' <summary>
    ''' Only driveway types 254 and 255 read the thickness input, falling back to this value; every
    ''' other table row fixes thickness at 0.5.
    ''' </summary>
    Private Const DrivewayThicknessDefault As Double = 0.5
    Private Const DrivewayPad1OffsetDefault As Double = 10.0
    Private Const DrivewayPad1SlopeDefault As Double = 0.08

    ''' <summary>
    ''' Point, link and shape codes put on the geometry, read from ElsaNo.CodesSpecific when an
    ''' instance is created; the top code marks the upper edge and the datum code the other three
    ''' sides.
    ''' </summary>
    Private CodeShapeDrivewayDefault As String = ElsaNo.CodesSpecific.Codes.Driveway.Code
    Private CodeLinkTopDefault As String = ElsaNo.CodesSpecific.Codes.Top.Code
    Private CodeLinkDatumDefault As String = ElsaNo.CodesSpecific.Codes.Datum.Code
    Private CodeLinkDrivewaySlopeLabelDefault As String = ElsaNo.CodesSpecific.Codes.DrivewaySlopeLabel.Code

    ''' <summary>
    ''' Registers the two target names that DrawImplement looks up in ParamsOffsetTarget and
    ''' ParamsElevationTarget outside layout mode, after the base class adds its own entries; the
    ''' display names are what a user sees when assigning the back-of-slab targets.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        With corridorState.ParamsLong
            Dim longParam As ParamLong
            longParam = .Add("Slab1OffsetTarget", ParamLogicalNameType.OffsetTarget)
            longParam.DisplayName = "Back of Slab 1 Offset Target"
            longParam = .Add("Slab1ElevationTarget", ParamLogicalNameType.ElevationTarget)
            longParam.DisplayName = "Back of Slab 1 Elevation Target"
        End With
    End Sub

    ''' <summary>
    ''' Declares the inputs after the base class's own; DrawImplement reads DrivewayThickness, Side
    ''' and DrivewayType back under exactly these names and falls back to the same constants if a
    ''' read throws.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        With corridorState.ParamsDouble
            .Add("DrivewayThickness", DrivewayThicknessDefault)
        End With

        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            .Add("DrivewayType", DrivewayTypeDefault)
        End With
    End Sub

    'We cannot dim variables inside a sub to the same name as a class/object.
    'And Point is a component of CivilObjects. So, you can't have a variable name "Point".
    'So I tried using a new object namespace variables in subroutines with <NameSpace>.<Class/Object>.
    'finally found a real world example at http://www.codeproject.com/Questions/486802/Variable-conflict-with-imported-class-AutoCAD-com.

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

            ' sideMult is 1 or -1 and mirrors the layout-mode widths; outside layout mode the sign
            ' of the width comes from the target's measured offset instead.
            Dim side As Integer, sideMult As Integer
            Dim drivewaySlab1Width As Double
            Dim drivewaySlab1Thickness As Double
            Dim drivewaySlab1Slope As Double
            Dim drivewaySlab1Grade As Double

            Try
                side = paramsLong.Value("Side")
            Catch ex As Exception
                side = SideDefault
            End Try

            ' Only the exact value 0 counts as the positive side; 1, 2 or -1 all mirror, so with
            ' width 7.0 the back corners sit at x = -7.0.
            If side = 0 Then
                sideMult = 1
            Else
                sideMult = -1
            End If

            Dim driveway As Integer
            Try
                driveway = paramsLong.Value("DrivewayType")
            Catch ex As Exception
                driveway = DrivewayTypeDefault
            End Try

            ' Each row sets width, back-edge rise (a vertical distance, not a ratio), thickness
            ' and grade. In rows 1 to 39 and Case Else the grade equals rise divided by width to
            ' three places, e.g. 0.553 / 7.0 = 0.079 for type 5, so a changed width or rise needs
            ' a matching grade. Several types share identical rows.
            Select Case driveway
                Case 1
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.528
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.088
                Case 2
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.528
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.088
                Case 3
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.528
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.088
                Case 4
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.528
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.088
                Case 5
                    drivewaySlab1Width = 7.0
                    drivewaySlab1Slope = 0.553
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.079
                Case 6
                    drivewaySlab1Width = 8.0
                    drivewaySlab1Slope = 0.584
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.073
                Case 7
                    drivewaySlab1Width = 9.0
                    drivewaySlab1Slope = 0.603
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.067
                Case 8
                    drivewaySlab1Width = 10.0
                    drivewaySlab1Slope = 0.63
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.063
                Case 9
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.528
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.088
                Case 10
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.528
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.088
                Case 11
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.528
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.088
                Case 12
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.528
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.088
                Case 13
                    drivewaySlab1Width = 8.0
                    drivewaySlab1Slope = 0.584
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.073
                Case 14
                    drivewaySlab1Width = 9.0
                    drivewaySlab1Slope = 0.603
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.067
                Case 15
                    drivewaySlab1Width = 10.0
                    drivewaySlab1Slope = 0.63
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.063
                Case 16
                    drivewaySlab1Width = 7.0
                    drivewaySlab1Slope = 0.595
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.085
                Case 17
                    drivewaySlab1Width = 7.0
                    drivewaySlab1Slope = 0.609
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.087
                Case 18
                    drivewaySlab1Width = 7.0
                    drivewaySlab1Slope = 0.63
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.09
                Case 19
                    drivewaySlab1Width = 7.0
                    drivewaySlab1Slope = 0.644
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.092
                Case 20
                    drivewaySlab1Width = 8.0
                    drivewaySlab1Slope = 0.688
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.086
                Case 21
                    drivewaySlab1Width = 9.0
                    drivewaySlab1Slope = 0.738
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.082
                Case 22
                    drivewaySlab1Width = 10.0
                    drivewaySlab1Slope = 0.77
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.077
                Case 23
                    drivewaySlab1Width = 10.0
                    drivewaySlab1Slope = 0.8
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.08
                Case 24
                    drivewaySlab1Width = 10.0
                    drivewaySlab1Slope = 0.82
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.082
                Case 25
                    drivewaySlab1Width = 5.0
                    drivewaySlab1Slope = 0.495
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.099
                Case 26
                    drivewaySlab1Width = 5.0
                    drivewaySlab1Slope = 0.495
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.099
                Case 27
                    drivewaySlab1Width = 5.0
                    drivewaySlab1Slope = 0.495
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.099
                Case 28
                    drivewaySlab1Width = 5.0
                    drivewaySlab1Slope = 0.495
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.099
                Case 29
                    drivewaySlab1Width = 5.0
                    drivewaySlab1Slope = 0.495
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.099
                Case 30
                    drivewaySlab1Width = 5.0
                    drivewaySlab1Slope = 0.495
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.099
                Case 31
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.564
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.094
                Case 32
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.582
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.097
                Case 33
                    drivewaySlab1Width = 6.0
                    drivewaySlab1Slope = 0.594
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.099
                Case 34
                    drivewaySlab1Width = 3.0
                    drivewaySlab1Slope = 0.426
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.142
                Case 35
                    drivewaySlab1Width = 4.0
                    drivewaySlab1Slope = 0.464
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.116
                Case 36
                    drivewaySlab1Width = 3.0
                    drivewaySlab1Slope = 0.426
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.142
                Case 37
                    drivewaySlab1Width = 4.0
                    drivewaySlab1Slope = 0.464
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.116
                Case 38
                    drivewaySlab1Width = 4.0
                    drivewaySlab1Slope = 0.5
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.125
                Case 39
                    drivewaySlab1Width = 5.0
                    drivewaySlab1Slope = 0.55
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.11
                ' Types 254 and 255 have no width or rise, so in layout mode points 0 and 1
                ' coincide at (0, 0) and points 2 and 3 at (0, -thickness), leaving a zero-width
                ' shape. These are the only rows taking thickness from the input, and their grade
                ' carries the side sign, 0.2 or -0.2.
                Case 254 'parcels
                    drivewaySlab1Width = 0.0
                    drivewaySlab1Slope = 0.0
                    Try
                        drivewaySlab1Thickness = paramsDouble.Value("DrivewayThickness")
                    Catch ex As Exception
                        drivewaySlab1Thickness = DrivewayThicknessDefault
                    End Try
                    drivewaySlab1Grade = 0.2 * sideMult
                Case 255 'tempconnect
                    drivewaySlab1Width = 0.0
                    drivewaySlab1Slope = 0.0
                    Try
                        drivewaySlab1Thickness = paramsDouble.Value("DrivewayThickness")
                    Catch ex As Exception
                        drivewaySlab1Thickness = DrivewayThicknessDefault
                    End Try
                    drivewaySlab1Grade = 0.2 * sideMult
                ' Any type code without its own row, including the default 0 and anything from 40
                ' to 253, gets the same values as type 5.
                Case Else
                    'temporary
                    drivewaySlab1Width = 7.0
                    drivewaySlab1Slope = 0.553
                    drivewaySlab1Thickness = 0.5
                    drivewaySlab1Grade = 0.079
            End Select

            ' The point array has slots 0 to 4 and the link array 0 to 3; points and links fill
            ' slots 0 to 3 in ring order, so every link slot reaches the shape.
            Dim points1(4) As Autodesk.Civil.DatabaseServices.Point
            Dim links1(3) As Autodesk.Civil.DatabaseServices.Link
            Dim shape1 As Autodesk.Civil.DatabaseServices.Shape

            ' Layout mode draws straight from the table; other modes need the targets and take
            ' width and rise from them.
            If corridorState.Mode = CorridorMode.Layout Then
                '--1. add points
                'Alignment point 
                points1(0) = points.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault, ","))

                'target points
                points1(1) = points.Add(drivewaySlab1Width * sideMult, drivewaySlab1Slope, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault, ","))
                ' Back corners share x = width * sideMult, and each bottom corner sits thickness
                ' below its top corner. For type 5 on side 0 the ring is (0, 0), (7.0, 0.553),
                ' (7.0, 0.053), (0, -0.5).
                points1(2) = points.Add(drivewaySlab1Width * sideMult, drivewaySlab1Slope - drivewaySlab1Thickness, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                points1(3) = points.Add(0.0, 0.0 - drivewaySlab1Thickness, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))

                '--2. add links
                links1(0) = links.Add(points1(0), points1(1), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault + "," + CodeLinkDrivewaySlopeLabelDefault, ","))
                ' Link 0 above, the top edge, is the only one that also carries the slope-label
                ' code; this link and the next two are datum-coded, and the last returns to point
                ' 0, closing the ring the shape is built from.
                links1(1) = links.Add(points1(1), points1(2), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                links1(2) = links.Add(points1(2), points1(3), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                links1(3) = links.Add(points1(3), points1(0), ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))

                '--3. add shape
                shape1 = shapes.Add(links1, ElsaNo.FDOTSAUtilities.FormatCodes(CodeShapeDrivewayDefault, ","))
            Else
                ' Outside layout mode the slab is sized from targets measured relative to the
                ' subassembly's origin on its start alignment.
                Dim startAlignmentId As ObjectId

                Dim pt As New PointInMem
                ' Fills startAlignmentId and pt with the alignment and the origin's station,
                ' offset and elevation, all used below.
                FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, startAlignmentId, pt)

                Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
                Dim transMan As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
                Dim baseAlignment As Autodesk.Civil.DatabaseServices.Alignment = CType(transMan.GetObject(startAlignmentId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False), Autodesk.Civil.DatabaseServices.Alignment)
                Dim paramsOffsetTargetObject As Autodesk.Civil.DatabaseServices.WidthOffsetTarget = Nothing
                Dim paramsElevationTargetObject As Autodesk.Civil.DatabaseServices.SlopeElevationTarget = Nothing
                ' Origin offset and elevation are subtracted from target values so the slab's
                ' points stay relative to the attachment point at (0, 0).
                Dim offset As Double = pt.Offset, elevation As Double = pt.Elevation, returnElevation As Double
                Try
                    ' If either target lookup throws, the empty Catch below absorbs it and the
                    ' method ends without adding geometry for this station.
                    paramsOffsetTargetObject = paramsOffsetTarget.Value("Slab1OffsetTarget")
                    paramsElevationTargetObject = paramsElevationTarget.Value("Slab1ElevationTarget")
                    ' With no offset target, nothing is drawn outside layout mode; the table width
                    ' is never drawn on this path.
                    If Not paramsOffsetTargetObject Is Nothing Then
                        Dim CalcOffset As Double
                        Dim offsetAtStation As Double
                        Dim ElevationAtStation As Double
                        ' Width is the target's offset minus the origin offset, and rise is the
                        ' elevation target at the current station minus the origin elevation. With
                        ' origin offset 12.0 and elevation 100.8, a target offset of 19.5 and
                        ' target elevation 101.2 give width 7.5 and rise 0.4. A Nothing elevation
                        ' target makes GetElevation throw, which the Catch absorbs.
                        If FDOTSAUtilities.CalcAlignmentOffsetToThisAlignment(startAlignmentId, pt.Station, paramsOffsetTargetObject, side, offsetAtStation, ElevationAtStation, CalcOffset) = True Then
                            drivewaySlab1Width = offsetAtStation - offset
                            returnElevation = paramsElevationTargetObject.GetElevation(startAlignmentId, corridorState.CurrentStation) - elevation
                            ' The measured elevation difference replaces the table rise, so the
                            ' top edge meets the elevation target at the back corner.
                            drivewaySlab1Slope = returnElevation
                            '--1. add points
                            'Alignment point 
                            points1(0) = points.Add(0.0, 0.0, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault, ","))

                            'target points
                            points1(1) = points.Add(drivewaySlab1Width, drivewaySlab1Slope, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkTopDefault, ","))
                            ' Unlike layout mode, width is not multiplied by sideMult, because the
                            ' subtraction above already gives a negative width for a target on the
                            ' other side; thickness still comes from the table row or the input.
                            points1(2) = points.Add(drivewaySlab1Width, drivewaySlab1Slope - drivewaySlab1Thickness, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))
                            ' The front bottom corner stays thickness below the origin whatever
                            ' the targets give.
                            points1(3) = points.Add(0.0, 0.0 - drivewaySlab1Thickness, ElsaNo.FDOTSAUtilities.FormatCodes(CodeLinkDatumDefault, ","))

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
