' Defines a corridor subassembly that draws nothing in corridor mode; it only tests a horizontal
' offset target against a distance window and records an error when the test fails.
' GetLogicalNamesImplement and GetInputParametersImplement each call the base class, then register
' the target and seven inputs with their defaults. DrawImplement reads those values back, using
' the same constants when a read throws. It then either draws a one-link layout preview and stops,
' or resolves the target offset and applies the type rule.
Imports Autodesk
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports ElsaNo.FDOTSAUtilities

Public Class BrideDex
    Inherits SATemplate
    ''' <summary>
    ''' These defaults serve both the parameter registration and the fallbacks in DrawImplement, so
    ''' changing one constant changes both.
    ''' </summary>
    Private Const SideDefault As Integer = 0
    Private Const LayoutWidthDefault As Double = 12.0
    Private Const LayoutGradeDefault As Double = 1.0
    Private Const ReferenceFromAlignmentDefault As Integer = 1
    Private Const TypeDefault As Integer = 1
    Private Const MinimumDistanceDefault As Double = 0.0
    Private Const MaximumDistanceDefault As Double = 9999.0

    Protected Overrides Sub GetLogicalNamesImplement(corridorState As CorridorState)

        MyBase.GetLogicalNamesImplement(corridorState)
        ' DrawImplement later looks this target up by the name Target in ParamsOffsetTarget.
        corridorState.ParamsLong.Add("Target", 4).DisplayName = "PELTELIN Conditional Horizontal Target"

    End Sub

    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)

        MyBase.GetInputParametersImplement(corridorState)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Get all double and long into separate collections
        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim doubleCollection As ParamDoubleCollection = corridorState.ParamsDouble
        Dim longCollection As ParamLongCollection = corridorState.ParamsLong

        ''''''''''''''''''''''''''''''''''''''
        ' Add offsets into displayed items
        ''''''''''''''''''''''''''''''''''''''
        longCollection.Add("Side", SideDefault)
        doubleCollection.Add("LayoutWidth", LayoutWidthDefault)
        doubleCollection.Add("LayoutGrade", LayoutGradeDefault)
        longCollection.Add("ReferenceFromAlignment", ReferenceFromAlignmentDefault)
        longCollection.Add("Type", TypeDefault)
        doubleCollection.Add("MinimumDistance", MinimumDistanceDefault)
        doubleCollection.Add("MaximumDistance", MaximumDistanceDefault)

    End Sub

    Protected Overrides Sub DrawImplement(corridorState As CorridorState)

        MyBase.DrawImplement(corridorState)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Get all double and long into separate collections
        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim dColl As ParamDoubleCollection = corridorState.ParamsDouble
        Dim lColl As ParamLongCollection = corridorState.ParamsLong
        Dim otColl As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim pts As PointCollection = corridorState.Points
        Dim links As LinkCollection = corridorState.Links
        Dim shapes As ShapeCollection = corridorState.Shapes
        Dim trans As Autodesk.AutoCAD.DatabaseServices.TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager

        Dim side As Long
        Try
            ' Each read is wrapped so that a missing or unreadable parameter falls back to its
            ' default instead of aborting the draw.
            side = lColl.Value("Side")
        Catch ex As System.Exception
            side = SideDefault
        End Try

        Dim layoutWidth As Double
        Try
            layoutWidth = dColl.Value("LayoutWidth")
        Catch ex As System.Exception
            layoutWidth = LayoutWidthDefault
        End Try

        Dim layoutGrade As Double
        Try
            layoutGrade = dColl.Value("LayoutGrade")
        Catch ex As System.Exception
            layoutGrade = LayoutGradeDefault
        End Try

        ' Only the width is checked. A zero or negative value is reported and replaced by 12,
        ' while the grade is left unchecked because layout mode uses only its magnitude.
        If layoutWidth <= 0.0# Then
            corridorState.RecordError(CorridorError.InvalidValueForParameter2, "Layout Width", "BrideDex")
            layoutWidth = LayoutWidthDefault
        End If

        Dim referenceFromAlignment As Long
        Try
            referenceFromAlignment = lColl.Value("ReferenceFromAlignment")
        Catch ex As System.Exception
            referenceFromAlignment = ReferenceFromAlignmentDefault
        End Try

        Dim targetType As Long
        Try
            targetType = lColl.Value("Type")
            ' Normalizes the type to 0 or 1: zero stays 0, and any other value, such as 2 or -1,
            ' becomes 1.
            If targetType = 0 Then
                targetType = 0
            Else
                targetType = 1
            End If
        Catch ex As System.Exception
            targetType = TypeDefault
        End Try

        Dim minDistance As Double
        Try
            minDistance = dColl.Value("MinimumDistance")
        Catch ex As System.Exception
            minDistance = MinimumDistanceDefault
        End Try

        Dim maxDistance As Double
        Try
            maxDistance = dColl.Value("MaximumDistance")
        Catch ex As System.Exception
            maxDistance = MaximumDistanceDefault
        End Try

        Dim esIdAlignment As New ObjectId
        Dim originPoint As New PointInMem
        GetAlignmentAndOrigin(corridorState, esIdAlignment, originPoint)
        Dim sideMultiplier As Double = 1.0
        ' Side 1 mirrors the preview point to negative X. Every other side value keeps it
        ' positive.
        If side = 1 Then
            sideMultiplier = -1
        End If
        If corridorState.Mode = CorridorMode.Layout Then
            Dim ySideMultiplier As Double = 1
            ' Type 1 draws the preview sloping downward and type 0 draws it upward, so the two
            ' modes look different in layout.
            If targetType = 1 Then
                ySideMultiplier = -1
            End If
            Dim ptHoriz As Point
            ptHoriz = pts.Add(0.0#, 0.0#, "")
            ptHoriz.IsHidden = True
            Dim pt As Point
            ' With the defaults, side 0 and type 1 place the point at (12, -12), and side 1 places
            ' it at (-12, -12). A grade of -0.5 gives a vertical distance of 6, since only the
            ' grade's magnitude counts.
            pt = pts.Add(sideMultiplier * layoutWidth, ySideMultiplier * layoutWidth * Math.Abs(layoutGrade), "")
            Dim ptlink(1) As Point
            Dim lnk(1) As Link
            ptlink(0) = ptHoriz
            ptlink(1) = pt
            lnk(0) = links.Add(ptlink, "")
            corridorState.LayoutModeDisplayType = CorridorLayoutModeDisplay.IsArchitectural
            corridorState.RecordError(CorridorError.WarningMessage, CorridorErrorLevel.Info, "", "PELTELINConditionalHorizontalTarget", False)
            ' Layout mode ends here, so the target lookup and range test below run only outside
            ' layout mode.
            Exit Sub
        End If

        Dim offsetTarget As WidthOffsetTarget
        Try
            offsetTarget = otColl.Value("Target")
        Catch ex As System.Exception
            ' A missing target is an error only for type 1. Type 0 treats a missing target as
            ' acceptable and exits without a message.
            If targetType <> 0 Then
                corridorState.RecordError(CorridorError.TargetNotFound2, CorridorErrorLevel.Error, "", "BrideDex", False)
            End If
            Exit Sub
        End Try

        Dim esIdTargetAlignment As New ObjectId
        Dim offset As Double
        Dim station As Double
        Dim stationDrape As Double
        GetAlignmentAndOrigin(corridorState, esIdTargetAlignment, originPoint)
        ' The offset and stations come back through the ByRef arguments, and targetAvailable tells
        ' whether an offset was found at the origin's station.
        Dim targetAvailable As Boolean = CalcAlignmentOffsetToThisAlignment(esIdTargetAlignment, originPoint.Station, offsetTarget, AlignmentSide.Left,
                                                                            offset, station, stationDrape)
        ' With reference 0, the offset is measured from the current attachment point instead of
        ' the alignment. For example, a target at 20 with a current offset of 5 gives 15.
        If referenceFromAlignment = 0 Then
            offset -= corridorState.CurrentOffset
        End If
        ' Type 1 requires the target to exist with an absolute offset inside the window. For
        ' example, an offset of -15 with a minimum of 0 and a maximum of 9999 passes.
        If targetType = 1 Then
            If Not (targetAvailable And Math.Abs(offset) >= minDistance And Math.Abs(offset) <= maxDistance) Then
                corridorState.RecordError(CorridorError.TargetNotFound2, CorridorErrorLevel.Error, "", "BrideDex", False)
                Exit Sub
            End If
        Else
            ' Type 0 inverts the test: an error is recorded when the target exists and lies inside
            ' the window, and nothing is drawn in either case.
            If targetAvailable And Math.Abs(offset) >= minDistance And Math.Abs(offset) <= maxDistance Then
                corridorState.RecordError(CorridorError.TargetNotFound2, CorridorErrorLevel.Error, "", "BrideDex", False)
            End If

        End If
    End Sub

End Class
