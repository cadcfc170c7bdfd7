' Draws reinforcing steel and concrete diaphragm lines into the active MicroStation model for a
' section made of a row of beams under a slab. BeamList is treated as ordered left to right, and
' each diaphragm routine pairs a beam's right side with the next beam's left side. Bar ends are
' found by intersecting vertical cLine probes with shared line sets (upperSteelLines,
' lowerSteelLines, lowerDiaphragmLines) through GetComponentIntersectionPoints.
' DrawDiaprhagmConcrete fills lowerDiaphragmLines, which
' DrawIntermediateDiaprhagmVerticalBarsOriginal reads, and DrawDiaphragmReinforcing picks the bar
' routines by Options.DiaphragmType. Most routines report errors in a message box rather than
' rethrowing them.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Windows.Forms

Partial Friend Class MicroStationElements

    ''' <summary>
    ''' Places bottom distribution bar cells across the slab between the two coping cover points
    ''' when the slab is flat. For any other slab it only adds a three-line note saying the steel
    ''' must be added by hand. The chosen spacing and the end cover points are also written to class
    ''' fields (LongitudinalBarSpacing, leftLongitudinalBar, rightLongitudinalBar).
    ''' </summary>
    Public Function DrawDistributionSteel()

        If meData.Beams.FlatSlab = True Then
            Dim LeftLongitudinalCoverPt As MicroStationDGN.Point3d
            Dim RightLongitudinalCoverPt As MicroStationDGN.Point3d
            Dim DistributionBarSpacing As Double

            ' Each cover point sits inside its lower coping point by the coping steel cover. It
            ' sits above that point by the bottom cover plus the rise over the horizontal cover.
            ' The slope is sidewalkSlope when RaisedSidewalk contains "none" (case-insensitive)
            ' and deckSlope otherwise. Example: lower coping at (-20, 0), cover 0.1667, bottom
            ' cover 0.125 and slope 0.02 give about (-19.8333, 0.1283).
            LeftLongitudinalCoverPt.X = leftElements.LowerCopingPt.X + meData.Reinforcing.SlabReinforcing.LeftCopingSteelCover
            If meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") Then
                LeftLongitudinalCoverPt.Y = leftElements.LowerCopingPt.Y + meData.Reinforcing.SlabReinforcing.BottomCover + (meData.Reinforcing.SlabReinforcing.LeftCopingSteelCover * leftElements.sidewalkSlope)
            Else
                LeftLongitudinalCoverPt.Y = leftElements.LowerCopingPt.Y + meData.Reinforcing.SlabReinforcing.BottomCover + (meData.Reinforcing.SlabReinforcing.LeftCopingSteelCover * leftElements.deckSlope)
            End If

            ' The right point mirrors the left: the cover is subtracted from X and the slope term
            ' is subtracted from Y, so a positive slope lowers the right point where it raises the
            ' left one.
            RightLongitudinalCoverPt.X = rightElements.LowerCopingPt.X - meData.Reinforcing.SlabReinforcing.RightCopingSteelCover
            If meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") Then
                RightLongitudinalCoverPt.Y = rightElements.LowerCopingPt.Y + meData.Reinforcing.SlabReinforcing.BottomCover - (meData.Reinforcing.SlabReinforcing.RightCopingSteelCover * rightElements.sidewalkSlope)
            Else
                RightLongitudinalCoverPt.Y = rightElements.LowerCopingPt.Y + meData.Reinforcing.SlabReinforcing.BottomCover - (meData.Reinforcing.SlabReinforcing.RightCopingSteelCover * rightElements.deckSlope)
            End If

            Dim numberBars As Double
            Dim roundedSpacing As Double

            ' Only the exact, case-sensitive value "uniform" takes the computed branch; any other
            ' spacing type uses DistributionSpacing unchanged. The sum of the absolute X values
            ' equals the distance between the cover points only when they straddle X = 0.
            If meData.Reinforcing.SlabReinforcing.DistributionSpacingType = "uniform" Then
                numberBars = (Math.Abs(LeftLongitudinalCoverPt.X) + Math.Abs(RightLongitudinalCoverPt.X)) / meData.Reinforcing.SlabReinforcing.DistributionSpacing
                ' Rounds to the nearest 1/48 by scaling up by 48, adding 0.5 before CInt, then
                ' scaling back. Example: 20.013 × 48 = 960.62, plus 0.5 gives CInt 961, and 961 /
                ' 48 = 20.0208.
                roundedSpacing = (CInt((numberBars * 12.0 * 4.0) + 0.5)) / 4.0 / 12.0
                DistributionBarSpacing = roundedSpacing
            Else
                DistributionBarSpacing = meData.Reinforcing.SlabReinforcing.DistributionSpacing
            End If

            ' The spacing must be positive. The While loop below advances X by this value, so zero
            ' or a negative value would never reach the right cover point.
            LongitudinalBarSpacing = DistributionBarSpacing

            ' Stored in class fields so the cover points outlive this call.
            leftLongitudinalBar.X = LeftLongitudinalCoverPt.X
            leftLongitudinalBar.Y = LeftLongitudinalCoverPt.Y
            rightLongitudinalBar.X = RightLongitudinalCoverPt.X
            rightLongitudinalBar.Y = RightLongitudinalCoverPt.Y

            Dim intersectionPoint As cPoint2D
            Dim lowerPoint As MicroStationDGN.Point3d
            Dim currentX As Double = LeftLongitudinalCoverPt.X
            Dim currentY As Double = LeftLongitudinalCoverPt.Y

            intersectionPoint = New cPoint2D
            Dim startPoint As New cPoint2D
            Dim endPoint As New cPoint2D
            Dim rebarElement As MicroStationDGN.CellElement
            Dim rebarCopy As MicroStationDGN.CellElement

            ' Only X changes per bar; every vertical probe keeps this fixed span from Y = 1000
            ' down to -1000 so that it crosses lowerSteelLines.
            startPoint.Y = 1000
            endPoint.Y = -1000

            ' Bars are placed from the left cover point at each spacing step while X stays
            ' strictly left of the right cover point. The right end bar is placed after the loop,
            ' so it is not doubled when the span is an exact multiple of the spacing. Example: X
            ' from -19.83 to 19.83 at spacing 1 gives loop bars at -19.83 through 19.17 (40 bars),
            ' then one more at 19.83.
            While currentX >= LeftLongitudinalCoverPt.X And currentX < RightLongitudinalCoverPt.X
                startPoint.X = currentX
                endPoint.X = startPoint.X
                Dim currentBar As New cLine(startPoint, endPoint)

                ' Each bar cell is set where this vertical line meets lowerSteelLines, so bars
                ' follow the bottom steel profile rather than the straight line between the cover
                ' points.
                intersectionPoint = GetComponentIntersectionPoints(currentBar, lowerSteelLines)
                lowerPoint.X = intersectionPoint.X
                lowerPoint.Y = intersectionPoint.Y
                Try
                    ' If creating or adding the cell fails, a message is shown and the loop moves
                    ' on to the next bar, so the message can appear once per bar.
                    rebarElement = oMSApp.CreateCellElement2("SS-Rebar", lowerPoint, oMSApp.Point3dFromXYZ(1, 1, 1), True, oMSApp.Matrix3dIdentity)
                    rebarCopy = oMSApp.CreateCellElement2("SS-Rebar", lowerPoint, oMSApp.Point3dFromXYZ(1, 1, 1), True, oMSApp.Matrix3dIdentity)
                    If Not meData.Beams.FlatSlab Then rebarElement.Rotate(lowerPoint, 3.141592653589793, 0, 0)
                    oMSApp.ActiveModelReference.AddElement(rebarElement)
                Catch ex As Exception
                    MessageBox.Show("Could not fine cellname: SS-Rebar")
                End Try

                currentX = currentX + DistributionBarSpacing

            End While

            ' Places the closing bar at the right cover point, found the same way as the loop
            ' bars.
            startPoint.X = RightLongitudinalCoverPt.X
            endPoint.X = startPoint.X
            Dim currentLine As New cLine(startPoint, endPoint)
            intersectionPoint = GetComponentIntersectionPoints(currentLine, lowerSteelLines)
            lowerPoint.X = intersectionPoint.X
            lowerPoint.Y = intersectionPoint.Y

            Try
                rebarElement = oMSApp.CreateCellElement2("SS-Rebar", lowerPoint, oMSApp.Point3dFromXYZ(1, 1, 1), True, oMSApp.Matrix3dIdentity)
                If Not meData.Beams.FlatSlab Then rebarElement.Rotate(lowerPoint, 3.141592653589793, 0, 0)
                oMSApp.ActiveModelReference.AddElement(rebarElement)
            Catch ex As Exception
                MessageBox.Show("Could not fine cellname: SS-Rebar")
            End Try
        Else
            Dim textNodeElement As MicroStationDGN.TextNodeElement
            Dim testTextStyle As Object

            ' The note is anchored one unit to the right of the right upper coping point, at its
            ' height.
            textNodeElement = oMSApp.CreateTextNodeElement1(Nothing, oMSApp.Point3dFromXYZ(rightElements.UpperCopingPt.X + 1, rightElements.UpperCopingPt.Y, 0), oMSApp.Matrix3dIdentity)

            ' The text style named in settings is made active only if the design file has it. In
            ' either case, justification value 13 is applied to the active style before the note
            ' goes on level "Default" with colour 3.
            testTextStyle = oMSApp.ActiveDesignFile.TextStyles.Find(meSettings.SuperSectionSettingsSymbologiesField.TextStyle)
            If Not testTextStyle Is Nothing Then oMSApp.ActiveSettings.TextStyle = testTextStyle
            oMSApp.ActiveSettings.TextStyle.Justification = CType(13, MicroStationDGN.MsdTextJustification)
            Dim testLevel As MicroStationDGN.Level
            testLevel = oMSApp.ActiveDesignFile.Levels.Item("Default")
            textNodeElement.Level = testLevel
            textNodeElement.Color = 3
            textNodeElement.AddTextLine("Distribution Steel Has Not Been Placed")
            textNodeElement.AddTextLine("Distribution Steel Must Be Manually")
            textNodeElement.AddTextLine("Added To Drawing")
            oMSApp.ActiveModelReference.AddElement(textNodeElement)
        End If
    End Function

    ''' <summary>
    ''' Draws one concrete diaphragm line between each adjacent pair of beams. Each line is kept as
    ''' a cLine in lowerDiaphragmLines, at the same index as the left beam of the pair.
    ''' </summary>
    Public Function DrawDiaprhagmConcrete()
        ' There is one slot per adjacent pair: 4 beams give slots 0 to 2. With a single beam the
        ' array is empty and the loop does not run.
        ReDim lowerDiaphragmLines(0 To BeamList.Length - 2)

        Dim topLeftPoint2D As cPoint2D
        Dim topRightPoint2D As cPoint2D
        Dim testLine As cLine
        Dim testMSLine As MicroStationDGN.LineElement
        Dim leftPoint As MicroStationDGN.Point3d
        Dim rightPoint As MicroStationDGN.Point3d

        For index As Integer = 0 To BeamList.Length - 2
            ' The "end" type (case-insensitive) joins the bottom flange corners. Any other type
            ' uses each beam's own diaphragm offsets, with X measured from the beam centre and Y
            ' from CenterPt.Y less the beam height.
            If meData.Options.DiaphragmType.ToLower = "end" Then
                leftPoint = BeamList(index).BottomRightFlangePt
                rightPoint = BeamList(index + 1).BottomLeftFlangePt
            Else
                leftPoint.X = BeamList(index).CenterPt.X + BeamList(index).Beam.RightDiaprhagmXPt
                leftPoint.Y = BeamList(index).CenterPt.Y - BeamList(index).Beam.Height + BeamList(index).Beam.DiaprhagmYPt
                rightPoint.X = BeamList(index + 1).CenterPt.X + BeamList(index + 1).Beam.LeftDiaprhagmXPt
                rightPoint.Y = BeamList(index + 1).CenterPt.Y - BeamList(index + 1).Beam.Height + BeamList(index + 1).Beam.DiaprhagmYPt
            End If

            testMSLine = oMSApp.CreateLineElement2(Nothing, leftPoint, rightPoint)
            testMSLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDiaphragmLevel)
            oMSApp.ActiveModelReference.AddElement(testMSLine)

            topLeftPoint2D = New cPoint2D(leftPoint.X, leftPoint.Y)
            topRightPoint2D = New cPoint2D(rightPoint.X, rightPoint.Y)
            testLine = New cLine(topLeftPoint2D, topRightPoint2D)

            ' The cLine copy is what DrawIntermediateDiaprhagmVerticalBarsOriginal intersects its
            ' probes against; the MicroStation element is only drawing output.
            lowerDiaphragmLines(index) = testLine
        Next

    End Function

    ''' <summary>
    ''' Runs the vertical-bar routine for every diaphragm type, then the end pair or the
    ''' intermediate pair of routines. DrawIntermediateDiaprhagmVerticalBars catches its own errors,
    ''' so a failure there does not stop the steps after it. Any exception that does reach this
    ''' Catch skips the remaining steps and is reported once.
    ''' </summary>
    Public Function DrawDiaphragmReinforcing()
        Try
            DrawIntermediateDiaprhagmVerticalBars()

            If meData.Options.DiaphragmType.ToLower = "end" Then
                DrawEndDiaprhagmHorizontalBars()
                DrawDiaprhagmBeamBars()
            Else
                DrawIntermediateDiaprhagmHorizontalBars()
                DrawIntermediateDiaphragmInsertBars()
            End If
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.DrawDiaphragmReinforcing" & vbLf & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For each beam, draws two vertical bars at CenterlineBeamBarSpacing on either side of the
    ''' beam centre. Each bar runs from a bottom-cover height up to the upper steel, and both bars
    ''' in the pair are trimmed to end at the same height.
    ''' </summary>
    Public Function DrawDiaprhagmBeamBars()
        Dim lowerLeftPoint As MicroStationDGN.Point3d
        Dim lowerRightPoint As MicroStationDGN.Point3d
        Dim upperLeftPoint As MicroStationDGN.Point3d
        Dim upperRightPoint As MicroStationDGN.Point3d

        Try

            Dim testMSLine As MicroStationDGN.LineElement
            Dim upperLeft2D As cPoint2D
            Dim upperRight2D As cPoint2D
            Dim currentPoint As cPoint2D
            Dim currentPoint2 As cPoint2D
            Dim currentLine As cLine

            For Each concBeam As ConcreteBeamItem In BeamList

                lowerLeftPoint.X = concBeam.CenterPt.X - meSettings.SuperSectionSettingsDiaphragmSettingsField.CenterlineBeamBarSpacing
                upperLeftPoint.X = lowerLeftPoint.X
                ' Despite the "upper" names, these points are the bars' bottom ends: beam bottom
                ' (CenterPt.Y less Height) plus BeamVerticalBarBottomCover. The "lower" points
                ' take their Y from the steel intersections further down.
                upperLeftPoint.Y = concBeam.CenterPt.Y - concBeam.Beam.Height + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamVerticalBarBottomCover

                currentPoint = New cPoint2D(lowerLeftPoint.X, upperLeftPoint.Y)
                ' The probe starts at the bar's bottom end and extends 1000 units upward to reach
                ' upperSteelLines.
                currentPoint2 = New cPoint2D(lowerLeftPoint.X, upperLeftPoint.Y + 1000)

                currentLine = New cLine(currentPoint, currentPoint2)
                upperLeft2D = GetComponentIntersectionPoints(currentLine, upperSteelLines)

                lowerRightPoint.X = concBeam.CenterPt.X + meSettings.SuperSectionSettingsDiaphragmSettingsField.CenterlineBeamBarSpacing

                upperRightPoint.X = lowerRightPoint.X
                upperRightPoint.Y = upperLeftPoint.Y

                lowerRightPoint.Y = concBeam.CenterPt.Y
                currentPoint = New cPoint2D(lowerRightPoint.X, upperRightPoint.Y)
                currentPoint2 = New cPoint2D(lowerRightPoint.X, upperRightPoint.Y + 1000)
                currentLine = New cLine(currentPoint, currentPoint2)
                upperRight2D = GetComponentIntersectionPoints(currentLine, upperSteelLines)

                ' When either probe finds no upper steel, the beam is skipped and gets neither
                ' bar.
                If Not upperLeft2D Is Nothing And Not upperRight2D Is Nothing Then

                    lowerLeftPoint.Y = upperLeft2D.Y
                    lowerRightPoint.Y = upperRight2D.Y
                    ' Both top ends are set to the lower of the two hits. Example: a left hit at Y
                    ' = 3.10 and a right hit at 3.05 give 3.05 for both bars.
                    If lowerLeftPoint.Y <= lowerRightPoint.Y Then
                        lowerRightPoint.Y = lowerLeftPoint.Y
                    Else
                        lowerLeftPoint.Y = lowerRightPoint.Y
                    End If


                    testMSLine = oMSApp.CreateLineElement2(Nothing, upperLeftPoint, lowerLeftPoint)
                    testMSLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(testMSLine)

                    testMSLine = oMSApp.CreateLineElement2(Nothing, upperRightPoint, lowerRightPoint)
                    testMSLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(testMSLine)

                End If

            Next

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.DrawDiaphragmBeamBars routine" & vbLf & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For each adjacent beam pair, works out how many stirrups fit between the beam faces at
    ''' StirrupSpacing measured along the skew. It centres that group in the gap and has
    ''' CreateVerticalBars build each bar from a vertical probe line. Pairs whose leftover width
    ''' exceeds twice MaxVertBarOffset are skipped with a message.
    ''' </summary>
    Public Function DrawIntermediateDiaprhagmVerticalBars()
        Dim theta As Double

        Dim numberBars As Integer
        Dim remainingBeamWidth As Double
        Dim remainingLongitudinalWidth As Double

        Dim currentBeam As ConcreteBeamItem
        Dim nextBeam As ConcreteBeamItem

        Dim leftPoint As MicroStationDGN.Point3d
        Dim rightPoint As MicroStationDGN.Point3d

        Dim currentLine As cLine
        Dim testMSLine As MicroStationDGN.LineElement

        Dim p1 As MicroStationDGN.Element = Nothing
        Dim p2 As MicroStationDGN.Element = Nothing

        Dim straightFlag As Boolean = False

        Try
            ' theta is the complement of SkewAngle in radians, so Cos(theta) converts along-skew
            ' distances to section X distances. SkewAngle 90 gives Cos = 1; SkewAngle 60 gives
            ' 0.866.
            theta = (90 - meData.Reinforcing.DiaphragmReinforcing.SkewAngle) * (PI / 180)

            For index As Integer = 1 To BeamList.Length - 1
                currentBeam = BeamList(index - 1)
                nextBeam = BeamList(index)

                ' Creates temporary cover elements for both beams and hands them to
                ' CreateVerticalBars. They are removed from the active model when the pair is
                ' finished or skipped.
                p1 = CreateBeamCellCoverElement(currentBeam, 0.1667, "outside")
                p2 = CreateBeamCellCoverElement(nextBeam, 0.1667, "outside")

                ' When both beams are narrower at the top than at the bottom, the gap runs between
                ' the bottom flange corners and straightFlag is set. Otherwise it runs between
                ' points WebBarOffset outside each web face, at the top corner heights.
                If currentBeam.Beam.Width < currentBeam.Beam.BottomWidth And nextBeam.Beam.Width < nextBeam.Beam.BottomWidth Then
                    leftPoint = currentBeam.BottomRightFlangePt
                    rightPoint = nextBeam.BottomLeftFlangePt
                    straightFlag = True
                Else
                    leftPoint = currentBeam.TopRightPt
                    leftPoint.X = currentBeam.CenterPt.X + (currentBeam.Beam.WebThickness / 2 + meSettings.SuperSectionSettingsDiaphragmSettingsField.WebBarOffset)

                    rightPoint = nextBeam.TopLeftPt
                    rightPoint.X = nextBeam.CenterPt.X - (nextBeam.Beam.WebThickness / 2 + meSettings.SuperSectionSettingsDiaphragmSettingsField.WebBarOffset)
                    straightFlag = False
                End If

                remainingLongitudinalWidth = rightPoint.X - leftPoint.X

                remainingBeamWidth = remainingLongitudinalWidth / Cos(theta)

                ' CInt rounds the quotient plus 0.5 to the nearest integer. Example: a 6.0 section
                ' gap at SkewAngle 60 is 6.0 / 0.866 = 6.93 along the skew, and at spacing 1.0
                ' this gives CInt(7.43) = 7 bars.
                numberBars = CInt(remainingBeamWidth / meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing + 0.5)

                ' leftSpacing is the along-skew length spanned by the bars, for example 6 × 1.0 =
                ' 6.0 for 7 bars. Its X projection is 5.196.
                Dim leftSpacing As Double = (numberBars - 1) * meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing
                Dim remainingLongitudinalSpacing As Double = Cos(theta) * leftSpacing

                ' The leftover along-skew width is shared by the two ends, so each end may take at
                ' most MaxVertBarOffset.
                If remainingBeamWidth - leftSpacing > meSettings.SuperSectionSettingsDiaphragmSettingsField.MaxVertBarOffset * 2 Then
                    MsgBox("Solution for vertical diaphragm bars could not be found with the" & vbLf & "specified spacing of: " & meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing.ToString & " ft" & vbLf & " and the minimum beam cover of " & meSettings.SuperSectionSettingsDiaphragmSettingsField.MinVertBarOffset & "ft" & vbLf & " and the maximum beam cover of " & meSettings.SuperSectionSettingsDiaphragmSettingsField.MaxVertBarOffset & "ft")
                    ' Setting p1 and p2 to Nothing after removal keeps the Finally block from
                    ' removing the same elements again.
                    If Not p1 Is Nothing Then oMSApp.ActiveModelReference.RemoveElement(p1)
                    If Not p2 Is Nothing Then oMSApp.ActiveModelReference.RemoveElement(p2)
                    p1 = Nothing
                    p2 = Nothing
                    Continue For
                End If

                Dim linePoint2D As New cPoint2D
                Dim startPoint2D As New cPoint2D
                Dim endPoint2D As New cPoint2D

                ' The leftover X distance is split evenly. With a 6.0 gap and 5.196 used, the
                ' first bar sits 0.402 right of leftPoint, and later bars follow every
                ' StirrupSpacing × Cos(theta) = 0.866 in X.
                linePoint2D.X = leftPoint.X + Abs(remainingLongitudinalWidth - remainingLongitudinalSpacing) / 2

                For numberLines As Integer = 0 To numberBars - 1
                    startPoint2D.X = linePoint2D.X + (meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing * Cos(theta) * numberLines)
                    startPoint2D.Y = 10
                    endPoint2D.X = startPoint2D.X
                    endPoint2D.Y = -10

                    currentLine = New cLine(startPoint2D, endPoint2D)

                    ' CreateVerticalBars receives the pair, the 20-unit probe, the cover elements,
                    ' straightFlag and the lower-cased diaphragm type. A Nothing result places no
                    ' bar at that position.
                    testMSLine = CreateVerticalBars(currentBeam, nextBeam, -1, startPoint2D, endPoint2D, p1, p2, straightFlag, meData.Options.DiaphragmType.ToLower)
                    If Not testMSLine Is Nothing Then
                        testMSLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                        oMSApp.ActiveModelReference.AddElement(testMSLine)
                    End If
                Next

                If Not p1 Is Nothing Then oMSApp.ActiveModelReference.RemoveElement(p1)
                If Not p2 Is Nothing Then oMSApp.ActiveModelReference.RemoveElement(p2)
                p1 = Nothing
                p2 = Nothing

            Next
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.DrawDiaprhagmVerticalBars routine" & vbLf & ex.Message)
        Finally
            ' Runs after an exception or a normal end; in the normal case both elements are
            ' already Nothing. An exception ends all remaining pairs, but this still removes the
            ' current pair's cover elements.
            If Not p1 Is Nothing Then oMSApp.ActiveModelReference.RemoveElement(p1)
            If Not p2 Is Nothing Then oMSApp.ActiveModelReference.RemoveElement(p2)
        End Try

    End Function

    ''' <summary>
    ''' Draws horizontal insert bars of InsertBarLength out from the web faces, only on sides facing
    ''' a neighbouring beam. The first beam gets right-side bars, inner beams get both sides, and
    ''' the last beam gets left-side bars. A lone beam takes the first branch and gets right-side
    ''' bars only.
    ''' </summary>
    Public Function DrawIntermediateDiaphragmInsertBars()
        Dim startX As Double
        Dim endX As Double
        Dim currentY As Double

        Dim leftPoint As MicroStationDGN.Point3d
        Dim rightPoint As MicroStationDGN.Point3d

        Try
            Dim testLine As MicroStationDGN.LineElement

            For beamIndex As Integer = 0 To BeamList.Length - 1
                ' InsertBarLocations is a comma-separated list of heights above the beam bottom
                ' (CenterPt.Y less Height). Entries that Double.TryParse rejects, such as an empty
                ' one from a trailing comma, are skipped. Example: "0.5,1.25" gives bars at bottom
                ' + 0.5 and bottom + 1.25.
                Dim insertBarLocations() As String = BeamList(beamIndex).Beam.InsertBarLocations.Split(",")

                If beamIndex = 0 Then
                    startX = BeamList(beamIndex).CenterPt.X + BeamList(beamIndex).Beam.WebThickness / 2
                    endX = startX + meData.Reinforcing.DiaphragmReinforcing.InsertBarLength
                    For Each numberString As String In insertBarLocations
                        If Double.TryParse(numberString, currentY) Then
                            leftPoint.X = startX
                            leftPoint.Y = BeamList(beamIndex).CenterPt.Y - BeamList(beamIndex).Beam.Height + currentY
                            rightPoint.X = endX
                            rightPoint.Y = leftPoint.Y
                            testLine = oMSApp.CreateLineElement2(Nothing, leftPoint, rightPoint)
                            testLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                            oMSApp.ActiveModelReference.AddElement(testLine)
                        End If
                    Next
                ElseIf beamIndex > 0 And beamIndex < BeamList.Length - 1 Then
                    For Each numberString As String In insertBarLocations
                        If Double.TryParse(numberString, currentY) Then
                            endX = BeamList(beamIndex).CenterPt.X - BeamList(beamIndex).Beam.WebThickness / 2
                            startX = endX - meData.Reinforcing.DiaphragmReinforcing.InsertBarLength
                            leftPoint.X = startX
                            leftPoint.Y = BeamList(beamIndex).CenterPt.Y - BeamList(beamIndex).Beam.Height + currentY
                            rightPoint.X = endX
                            rightPoint.Y = leftPoint.Y
                            testLine = oMSApp.CreateLineElement2(Nothing, leftPoint, rightPoint)
                            testLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                            oMSApp.ActiveModelReference.AddElement(testLine)

                            ' The right-side bar reuses the Y of the left-side bar just drawn.
                            ' Example: centre X 10, web thickness 0.5 and length 2 give a left bar
                            ' from 7.75 to 9.75 and a right bar from 10.25 to 12.25.
                            startX = BeamList(beamIndex).CenterPt.X + BeamList(beamIndex).Beam.WebThickness / 2
                            endX = startX + meData.Reinforcing.DiaphragmReinforcing.InsertBarLength
                            leftPoint.X = startX
                            rightPoint.X = endX
                            testLine = oMSApp.CreateLineElement2(Nothing, leftPoint, rightPoint)
                            testLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                            oMSApp.ActiveModelReference.AddElement(testLine)
                        End If
                    Next
                Else
                    ' On the last beam the bar ends at the left web face and extends
                    ' InsertBarLength to the left.
                    endX = BeamList(beamIndex).CenterPt.X - BeamList(beamIndex).Beam.WebThickness / 2
                    startX = endX - meData.Reinforcing.DiaphragmReinforcing.InsertBarLength
                    For Each numberString As String In insertBarLocations
                        If Double.TryParse(numberString, currentY) Then
                            leftPoint.X = startX
                            leftPoint.Y = BeamList(beamIndex).CenterPt.Y - BeamList(beamIndex).Beam.Height + currentY
                            rightPoint.X = endX
                            rightPoint.Y = leftPoint.Y
                            testLine = oMSApp.CreateLineElement2(Nothing, leftPoint, rightPoint)
                            testLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                            oMSApp.ActiveModelReference.AddElement(testLine)
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.DrawIntermediateDiaphragmInsertBars routine" & vbLf & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Places vertical stirrups between adjacent beams using the same count and centring as
    ''' DrawIntermediateDiaprhagmVerticalBars. Unlike that routine, it draws each bar itself, from
    ''' the upper steel down to the stored diaphragm line, and uses no cover elements.
    ''' lowerDiaphragmLines must already be filled by DrawDiaprhagmConcrete.
    ''' </summary>
    Public Function DrawIntermediateDiaprhagmVerticalBarsOriginal()
        Dim theta As Double

        Dim numberBars As Integer
        Dim remainingBeamWidth As Double
        Dim remainingLongitudinalWidth As Double

        Dim currentBeam As ConcreteBeamItem
        Dim nextBeam As ConcreteBeamItem

        Dim leftPoint As MicroStationDGN.Point3d
        Dim rightPoint As MicroStationDGN.Point3d

        Dim currentLine As cLine
        Dim testMSLine As MicroStationDGN.LineElement

        Try
            theta = (90 - meData.Reinforcing.DiaphragmReinforcing.SkewAngle) * (PI / 180)
            For index As Integer = 1 To BeamList.Length - 1
                currentBeam = BeamList(index - 1)
                nextBeam = BeamList(index)

                ' Each beam's end of the gap is chosen on its own: its top corner when it is wider
                ' at the top than the bottom, otherwise its bottom flange corner. No web offset is
                ' applied here.
                If currentBeam.Beam.Width > currentBeam.Beam.BottomWidth Then
                    leftPoint = currentBeam.TopRightPt
                Else
                    leftPoint = currentBeam.BottomRightFlangePt
                End If

                If nextBeam.Beam.Width > nextBeam.Beam.BottomWidth Then
                    rightPoint = nextBeam.TopLeftPt
                Else
                    rightPoint = nextBeam.BottomLeftFlangePt
                End If

                remainingLongitudinalWidth = rightPoint.X - leftPoint.X

                remainingBeamWidth = remainingLongitudinalWidth / Cos(theta)

                numberBars = CInt(remainingBeamWidth / meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing + 0.5)

                Dim leftSpacing As Double = (numberBars - 1) * meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing
                Dim remainingLongitudinalSpacing As Double = Cos(theta) * leftSpacing

                If remainingBeamWidth - leftSpacing > meSettings.SuperSectionSettingsDiaphragmSettingsField.MaxVertBarOffset * 2 Then
                    MsgBox("Solution for vertical diaphragm bars could not be found with the" & vbLf & "specified spacing of: " & meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing.ToString & " ft" & vbLf & " and the minimum beam cover of " & meSettings.SuperSectionSettingsDiaphragmSettingsField.MinVertBarOffset & "ft" & vbLf & " and the maximum beam cover of " & meSettings.SuperSectionSettingsDiaphragmSettingsField.MaxVertBarOffset & "ft")
                    Continue For
                End If

                Dim linePoint2D As New cPoint2D
                Dim startPoint2D As New cPoint2D
                Dim endPoint2D As New cPoint2D
                Dim steelIntersection As cPoint2D
                Dim lowerPoint As MicroStationDGN.Point3d
                Dim diaphragmMidPoint As cPoint2D
                Dim diaphragmIntersection As MicroStationDGN.Point3d

                ' Centres the bar group in the gap exactly as the other vertical-bar routine does:
                ' half the unused X distance is placed before the first bar.
                linePoint2D.X = leftPoint.X + Abs(remainingLongitudinalWidth - remainingLongitudinalSpacing) / 2

                For numberLines As Integer = 0 To numberBars - 1
                    startPoint2D.X = linePoint2D.X + (meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing * Cos(theta) * numberLines)
                    startPoint2D.Y = 10
                    endPoint2D.X = startPoint2D.X
                    endPoint2D.Y = -10
                    currentLine = New cLine(startPoint2D, endPoint2D)
                    ' Both hits are read without a Nothing check. A probe that misses either line
                    ' set throws, and the Catch then ends all remaining pairs with one message.
                    steelIntersection = GetComponentIntersectionPoints(currentLine, upperSteelLines)
                    lowerPoint.X = steelIntersection.X
                    lowerPoint.Y = steelIntersection.Y
                    diaphragmMidPoint = GetComponentIntersectionPoints(currentLine, lowerDiaphragmLines)
                    diaphragmIntersection.X = diaphragmMidPoint.X
                    ' The bar's bottom end is the diaphragm line hit raised by
                    ' BeamVerticalBarBottomCover, so the bar stops inside the diaphragm rather
                    ' than on its edge.
                    diaphragmIntersection.Y = diaphragmMidPoint.Y + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamVerticalBarBottomCover
                    currentLine = New cLine(startPoint2D, endPoint2D)
                    testMSLine = oMSApp.CreateLineElement2(Nothing, lowerPoint, diaphragmIntersection)
                    testMSLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(testMSLine)
                Next
            Next
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.DrawDiaprhagmVerticalBars routine" & vbLf & ex.Message)
        End Try

    End Function


End Class
