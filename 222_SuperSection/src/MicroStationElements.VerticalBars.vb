' Works out where vertical diaphragm bars run, either between two adjacent beams or as an extra
' bar beside one beam, using MicroStation geometry. Each routine drops a vertical probe line
' through a fixed Y band at the bar's X and intersects it with beam cover outlines and with the
' class's upperSteelLines and lowerDiaphragmLines sets. The top end is the lowest hit above a
' beam's bottom, or the upper steel. The bottom end is the highest cover hit below that bottom, or
' the lower diaphragm rebar raised by the bottom-cover setting. CreateVerticalBars and
' CreateVerticalBarsOriginal return the bar line, or Nothing, to their caller;
' AttemptExtraVerticalBarsOriginal adds its bar to the active model itself.
Option Explicit On

Imports System.Math

Partial Friend Class MicroStationElements

    ''' <summary>
    ''' Returns a vertical bar at pt1.X between a top end and a bottom end, or Nothing when either
    ''' end is missing or an error is caught. The top comes from the cover hits, and if none
    ''' qualify, from the upper steel. The bottom comes first from the lower diaphragm rebar and
    ''' then from the cover hits. The result is built from pt1.X, the two beams, the two cover
    ''' elements, fatBottom and the diaphragm type in meData.Options.
    ''' </summary>
    Public Function CreateVerticalBars(ByVal leftBeam As ConcreteBeamItem, ByVal rightBeam As ConcreteBeamItem, ByVal side As Integer, ByVal pt1 As cPoint2D, ByVal pt2 As cPoint2D, ByVal leftCoverEl As MicroStationDGN.Element, ByVal rightCoverEl As MicroStationDGN.Element, ByVal fatBottom As Boolean, ByVal endDiaphragm As String) As MicroStationDGN.LineElement
        Dim newLine As MicroStationDGN.LineElement
        Dim tempPt As MicroStationDGN.Point3d, tempPt2 As MicroStationDGN.Point3d, tempPointLine As MicroStationDGN.Point3d, tempPoint2 As MicroStationDGN.Point3d
        ' testBool becomes True once a usable top end is found, and bottomBool once a usable
        ' bottom end is found; the bar is built only when both are True.
        Dim testBool As Object = False
        Dim bottomBool As Object = False
        Dim anIntersectLine As MicroStationDGN.LineElement

        Dim intersectline As MicroStationDGN.LineElement
        Dim lowPt As cPoint2D, highPt As cPoint2D
        Dim maxY1 As Double, maxY2 As Double
        Dim coverGraphicRange1 As MicroStationDGN.Element = Nothing
        Dim coverGraphicRange2 As MicroStationDGN.Element = Nothing

        Dim iPtsOnIntersector1() As MicroStationDGN.Point3d = Nothing
        Dim iPtsOnIntersector2() As MicroStationDGN.Point3d = Nothing
        lowPt = New cPoint2D
        highPt = New cPoint2D
        Try
            'make the long line
            tempPt.X = CType(pt1.X, Double)
            ' The probe runs from Y 20 down to Y -20, so geometry outside that band is never hit.
            ' The 20 also seeds the lowest-hit search for the top, and the -20 seeds the
            ' highest-hit search for the bottom.
            tempPt.Y = 20.0#
            tempPt2.X = tempPt.X
            tempPt2.Y = -20.0#
            'get the intersect graphic data
            intersectline = oMSApp.CreateLineElement2(Nothing, tempPt, tempPt2)
            ' Each array holds the points where the probe crosses that beam's cover outline. Both
            ' arrays are read again later for the bottom end, so they must be filled before either
            ' search.
            iPtsOnIntersector1 = intersectline.GetIntersectionPointsOnIntersector(
                CType(leftCoverEl, MicroStationDGN.Element), oMSApp.Matrix3dIdentity)
            iPtsOnIntersector2 = intersectline.GetIntersectionPointsOnIntersector(
                CType(rightCoverEl, MicroStationDGN.Element), oMSApp.Matrix3dIdentity)
            'check for needless bar, the bar hits the bottom of the left or right beam.
            maxY1 = leftBeam.CenterPt.Y - leftBeam.Beam.Height / 2
            ' A beam's bottom is its centre Y minus half its height. For example, a centre at -2
            ' and a height of 3 give -3.5. Hits above this value are top candidates and hits below
            ' it are bottom candidates.
            maxY2 = rightBeam.CenterPt.Y - rightBeam.Beam.Height / 2
            'If found intersections, use them
            If iPtsOnIntersector1 IsNot Nothing And meData.Options.DiaphragmType.ToLower = "end" = False Then
                If iPtsOnIntersector1.Length > 0 And Not fatBottom Then
                    lowPt = New cPoint2D(tempPt.X, tempPt.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector1.Length - 1
                        ' Keeps the lowest hit still above the beam bottom. For example, hits at
                        ' -1, -3 and -4 with maxY1 = -3.5 leave lowPt.Y at -3, because -4 lies
                        ' below the bottom.
                        If iPtsOnIntersector1(ipoint).Y < lowPt.Y And iPtsOnIntersector1(ipoint).Y > maxY1 Then
                            lowPt.Y = iPtsOnIntersector1(ipoint).Y
                            testBool = True
                        End If
                    Next
                    ' tempPointLine is written even when no hit qualified, and then its Y is still
                    ' 20. testBool is what marks whether the value is usable.
                    tempPointLine.X = tempPt.X
                    tempPointLine.Y = CType(lowPt.Y, Double)
                End If
            End If
            If iPtsOnIntersector2 IsNot Nothing And meData.Options.DiaphragmType.ToLower = "end" = False Then
                If iPtsOnIntersector2.Length > 0 And Not fatBottom Then
                    lowPt = New cPoint2D(tempPt.X, tempPt.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector2.Length - 1
                        If iPtsOnIntersector2(ipoint).Y < lowPt.Y And iPtsOnIntersector2(ipoint).Y > maxY2 Then
                            lowPt.Y = iPtsOnIntersector2(ipoint).Y
                            testBool = True
                        End If
                    Next
                    ' A qualifying right-cover hit replaces the left-cover top, so the right beam
                    ' wins whenever both beams give a top.
                    If lowPt.Y < tempPt.Y Then
                        tempPointLine.X = tempPt.X
                        tempPointLine.Y = CType(lowPt.Y, Double)
                    End If
                End If
            End If
            'If no intercetions found try to hit the upper longitudinal steel.
            If Not testBool Then
                ' The upper steel is tried only when neither cover gave a top, using the same
                ' full-length probe.
                Dim verticalLine As New cLine(New cPoint2D(tempPt.X, tempPt.Y), New cPoint2D(tempPt2.X, tempPt2.Y))
                Dim temp As cPoint2D = GetComponentIntersectionPoints(verticalLine, upperSteelLines)
                If temp IsNot Nothing Then
                    tempPointLine.X = CType(temp.X, Double)
                    tempPointLine.Y = CType(temp.Y, Double)
                    testBool = True
                End If
            End If
            'if the vertical rebar intersected any element and it is not on the beam, give up and return nothing
            If Not testBool Then
                newLine = Nothing
                ' GoTo leaves the Try block, so the Finally block still runs before Nothing is
                ' returned.
                GoTo CleanUp
            End If
            'start over and look for bottom of diaphragm, use highest point. This will give us the point to cut the vertical bar to.
            If Not bottomBool Then
                'check the diaphragm rebar
                Dim verticalLine As New cLine(New cPoint2D(tempPt.X, tempPt.Y), New cPoint2D(tempPt2.X, tempPt2.Y))
                Dim temp As cPoint2D = GetComponentIntersectionPoints(verticalLine, lowerDiaphragmLines)
                If temp IsNot Nothing Then
                    ' The bottom end sits above the rebar hit by the bottom-cover setting. For
                    ' example, a hit at -2.5 with a cover of 0.125 gives -2.375.
                    highPt.Y = temp.Y + (meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamVerticalBarBottomCover)
                    bottomBool = True
                Else
                    bottomBool = False
                End If
                If bottomBool Then
                    tempPoint2.X = CType(temp.X, Double)
                    tempPoint2.Y = CType(highPt.Y, Double)
                End If
            End If
            If iPtsOnIntersector1 IsNot Nothing Then
                ' Used only when the diaphragm rebar gave no bottom. It takes the highest
                ' left-cover hit below the beam bottom and accepts it only if that hit lies above
                ' the left beam's BottomLeftFlangePt.
                If (iPtsOnIntersector1.Length > 0 And Not fatBottom) And Not bottomBool Then
                    'this code will ensure that if there is an intersection with the vertical rebar that there is an end point
                    highPt = New cPoint2D(tempPt2.X, tempPt2.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector1.Length - 1
                        ' For example, hits at -3.8 and -4.2 with maxY1 = -3.5 end with highPt.Y =
                        ' -3.8. That value is accepted when the flange point's Y is lower, say
                        ' -4.0.
                        If iPtsOnIntersector1(ipoint).Y > highPt.Y And iPtsOnIntersector1(ipoint).Y < maxY1 Then
                            highPt.Y = iPtsOnIntersector1(ipoint).Y
                            If highPt.Y > leftBeam.BottomLeftFlangePt.Y Then
                                bottomBool = True
                            End If
                        End If
                    Next
                    If bottomBool Then
                        ' highPt.X is the probe's X, so the bar stays vertical.
                        tempPoint2.X = CType(highPt.X, Double)
                        tempPoint2.Y = CType(highPt.Y, Double)
                    End If
                End If
            End If
            If iPtsOnIntersector2 IsNot Nothing Then
                ' The right cover is searched only when no bottom has been found yet, with the
                ' same rule against the right beam's flange point.
                If iPtsOnIntersector2.Length > 0 And Not bottomBool And Not fatBottom Then
                    highPt = New cPoint2D(tempPt2.X, tempPt2.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector2.Length - 1
                        If iPtsOnIntersector2(ipoint).Y > highPt.Y And iPtsOnIntersector2(ipoint).Y < maxY2 Then
                            highPt.Y = iPtsOnIntersector2(ipoint).Y
                            If highPt.Y > rightBeam.BottomLeftFlangePt.Y Then
                                bottomBool = True
                            End If
                        End If
                    Next
                    If bottomBool Then
                        tempPoint2.X = CType(highPt.X, Double)
                        tempPoint2.Y = CType(highPt.Y, Double)
                    End If
                End If
            End If
            ' Both ends are required. If either is missing, no line is created and Nothing is
            ' returned.
            If Not testBool Or Not bottomBool Then
                newLine = Nothing
                GoTo CleanUp
            Else
                ' The line runs from the top end down to the bottom end. It is only created here,
                ' not added to the model; placing it is left to the caller.
                anIntersectLine = oMSApp.CreateLineElement2(Nothing, tempPointLine, tempPoint2)
            End If
            newLine = anIntersectLine
        Catch ex As Exception
            ' After an error the user sees a message box and newLine is still unassigned, so
            ' Nothing is returned.
            MsgBox("Error in MicroStationElements.CreateVerticalBars routine" & vbLf & ex.Message)
        Finally
            If coverGraphicRange1 IsNot Nothing Then oMSApp.ActiveModelReference.RemoveElement(coverGraphicRange1)
            If coverGraphicRange2 IsNot Nothing Then oMSApp.ActiveModelReference.RemoveElement(coverGraphicRange2)
        End Try
CleanUp:
        Return newLine
    End Function

    ''' <summary>
    ''' Has the same inputs and result as CreateVerticalBars, but chooses the ends in a different
    ''' order. The top comes from the left cover, else the right cover, else the upper steel. The
    ''' bottom comes from the cover hits first, and the lower diaphragm rebar is only a fallback.
    ''' Whether the covers are probed depends on the endDiaphragm argument rather than the option.
    ''' </summary>
    Public Function CreateVerticalBarsOriginal(ByVal leftBeam As ConcreteBeamItem, ByVal rightBeam As ConcreteBeamItem, ByVal side As Integer, ByVal pt1 As cPoint2D, ByVal pt2 As cPoint2D, ByVal leftCoverEl As MicroStationDGN.Element, ByVal rightCoverEl As MicroStationDGN.Element, ByVal fatBottom As Boolean, ByVal endDiaphragm As String) As MicroStationDGN.LineElement
        Dim newLine As MicroStationDGN.LineElement
        Dim tempPt As MicroStationDGN.Point3d, tempPt2 As MicroStationDGN.Point3d, tempPointLine As MicroStationDGN.Point3d, tempPoint2 As MicroStationDGN.Point3d
        Dim testBool As Object = False
        Dim bottomBool As Object = False
        Dim intersectline As MicroStationDGN.LineElement
        Dim anIntersectLine As MicroStationDGN.LineElement = Nothing
        Dim lowPt As cPoint2D, highPt As cPoint2D
        Dim maxY1 As Double, maxY2 As Double
        Dim iPtsOnIntersector1() As MicroStationDGN.Point3d = Nothing
        Dim iPtsOnIntersector2() As MicroStationDGN.Point3d = Nothing
        lowPt = New cPoint2D
        highPt = New cPoint2D
        Try
            'make the long line
            tempPt.X = CType(pt1.X, Double)
            tempPt.Y = 20.0#
            tempPt2.X = tempPt.X
            tempPt2.Y = -20.0#
            intersectline = oMSApp.CreateLineElement2(Nothing, tempPt, tempPt2)
            'get the intersect graphic data
            If endDiaphragm.ToLower = "end" = False Then
                iPtsOnIntersector1 = intersectline.GetIntersectionPointsOnIntersector(
                    CType(leftCoverEl, MicroStationDGN.Element), oMSApp.Matrix3dIdentity)
                iPtsOnIntersector2 = intersectline.GetIntersectionPointsOnIntersector(
                    CType(rightCoverEl, MicroStationDGN.Element), oMSApp.Matrix3dIdentity)
            End If
            ' maxY2 is computed up front because the right-cover top branch reads it. maxY1 is set
            ' inside the left branch only.
            maxY2 = rightBeam.CenterPt.Y - rightBeam.Beam.Height / 2
            'if the vertical line hits one or both of the beams but not the diaphragm rebar use these parameters for Top, Left, and Right. Else use diaphgram rebar for Top.  
            If iPtsOnIntersector1 IsNot Nothing Then
                'check for needless bar, the bar hits the bottom of the left or right beam.
                If iPtsOnIntersector1.Length > 0 And Not fatBottom Then
                    ' maxY1 is set under the same conditions that guard the later left-cover
                    ' bottom search, so it is always set by the time that search reads it.
                    maxY1 = leftBeam.CenterPt.Y - leftBeam.Beam.Height / 2
                    lowPt = New cPoint2D(tempPt.X, tempPt.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector1.Length - 1
                        If iPtsOnIntersector1(ipoint).Y < lowPt.Y And iPtsOnIntersector1(ipoint).Y > maxY1 Then
                            lowPt.Y = iPtsOnIntersector1(ipoint).Y
                            testBool = True
                        End If
                    Next
                    tempPointLine.X = tempPt.X
                    tempPointLine.Y = CType(lowPt.Y, Double)
                End If
            ElseIf iPtsOnIntersector2 IsNot Nothing Then
                If iPtsOnIntersector2.Length > 0 And Not fatBottom Then
                    lowPt = New cPoint2D(tempPt.X, tempPt.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector2.Length - 1
                        If iPtsOnIntersector2(ipoint).Y < lowPt.Y And iPtsOnIntersector2(ipoint).Y > maxY2 Then
                            lowPt.Y = iPtsOnIntersector2(ipoint).Y
                            testBool = True
                        End If
                    Next
                    tempPointLine.X = tempPt.X
                    tempPointLine.Y = CType(lowPt.Y, Double)
                End If
            Else
                'no intersections, look for upper longitudinal steel
                'use upper components
                Dim verticalLine As New cLine(New cPoint2D(tempPt.X, tempPt.Y), New cPoint2D(tempPt2.X, tempPt2.Y))
                Dim temp As cPoint2D = GetComponentIntersectionPoints(verticalLine, upperSteelLines)
                If temp IsNot Nothing Then
                    tempPointLine.X = CType(temp.X, Double)
                    tempPointLine.Y = CType(temp.Y, Double)
                    testBool = True
                End If
            End If
            'if the vertical rebar intersected any element and it is not on the beam, give up and return nothing
            If Not testBool Then
                newLine = Nothing
                GoTo CleanUp
            End If
            'start over and look for bottom of diaphragm, use highest point. This will give us the point to cut the vertical bar to.
            If iPtsOnIntersector1 IsNot Nothing Then
                ' Picks the highest left-cover hit below the beam bottom. It counts as a bottom
                ' end only if that hit lies above the left beam's BottomLeftFlangePt.
                If (iPtsOnIntersector1.Length > 0 And Not fatBottom) Then
                    'this code will ensure that if there is an intersection with the vertical rebar that there is an end point
                    highPt = New cPoint2D(tempPt2.X, tempPt2.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector1.Length - 1
                        If iPtsOnIntersector1(ipoint).Y > highPt.Y And iPtsOnIntersector1(ipoint).Y < maxY1 Then
                            highPt.Y = iPtsOnIntersector1(ipoint).Y
                            If highPt.Y > leftBeam.BottomLeftFlangePt.Y Then
                                bottomBool = True
                            End If
                        End If
                    Next
                    If bottomBool Then
                        tempPoint2.X = CType(highPt.X, Double)
                        tempPoint2.Y = CType(highPt.Y, Double)
                    End If
                End If
            End If
            If iPtsOnIntersector2 IsNot Nothing Then
                ' The right cover is tried only if the left cover gave no bottom end.
                If iPtsOnIntersector2.Length > 0 And Not bottomBool And Not fatBottom Then
                    highPt = New cPoint2D(tempPt2.X, tempPt2.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector2.Length - 1
                        If iPtsOnIntersector2(ipoint).Y > highPt.Y And iPtsOnIntersector2(ipoint).Y < maxY2 Then
                            highPt.Y = iPtsOnIntersector2(ipoint).Y
                            If highPt.Y > rightBeam.BottomLeftFlangePt.Y Then
                                bottomBool = True
                            End If
                        End If
                    Next
                    If bottomBool Then
                        tempPoint2.X = CType(highPt.X, Double)
                        tempPoint2.Y = CType(highPt.Y, Double)
                    End If
                End If
            End If
            ' The diaphragm rebar is consulted last here, whereas CreateVerticalBars consults it
            ' first. The same bottom-cover offset is added to the hit's Y.
            If Not bottomBool Then
                'use diaphragm rebar for bottom if no intercept found
                Dim verticalLine As New cLine(New cPoint2D(tempPt.X, tempPt.Y), New cPoint2D(tempPt2.X, tempPt2.Y))
                Dim temp As cPoint2D = GetComponentIntersectionPoints(verticalLine, lowerDiaphragmLines)
                If temp IsNot Nothing Then
                    highPt.Y = temp.Y + (meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamVerticalBarBottomCover)
                    bottomBool = True
                Else
                    bottomBool = False
                End If
                If bottomBool Then
                    tempPoint2.X = CType(temp.X, Double)
                    tempPoint2.Y = CType(highPt.Y, Double)
                End If
            End If

            ' Both ends are required, or Nothing is returned.
            If Not testBool Or Not bottomBool Then
                newLine = Nothing
                GoTo CleanUp
            End If
            ' The line is created but not added to the model; the caller receives it.
            anIntersectLine = oMSApp.CreateLineElement2(Nothing, tempPointLine, tempPoint2)
            newLine = anIntersectLine
        Catch ex As Exception
            ' A caught error shows a message and returns Nothing.
            MsgBox("Error in MicroStationElements.CreateVerticalBars routine" & vbLf & ex.Message)
        End Try
CleanUp:
        Return newLine
    End Function

    ''' <summary>
    ''' Tries to draw one additional vertical bar beside a single beam, offset from an existing bar
    ''' lineEl. The top is clipped to the beam's cover outline, and the bottom to a lower cover hit
    ''' or the lower diaphragm rebar. Unlike the two functions above, the finished bar is added
    ''' straight to the active model.
    ''' </summary>
    Public Sub AttemptExtraVerticalBarsOriginal(ByVal beam As ConcreteBeamItem, ByVal side As Integer, ByVal lineEl As MicroStationDGN.LineElement, ByVal skewAngle As Double)
        'retired sub runs in 17-57
        Dim coverGraphicRange1 As MicroStationDGN.Element = Nothing
        Dim iPtsOnIntersector1() As MicroStationDGN.Point3d = Nothing
        Dim tempPt As MicroStationDGN.Point3d, tempPt2 As MicroStationDGN.Point3d
        Dim exLine As MicroStationDGN.LineElement
        Dim vertHeight As Double, maxY1 As Double, testBool As Boolean = False, bottomBool As Boolean = False
        Dim lowPt As cPoint2D, highPt As cPoint2D, newTempPoint As MicroStationDGN.Point3d, newTempPoint2 As MicroStationDGN.Point3d
        Try
            ' Builds a temporary cover outline around the beam for the probe to hit. The Finally
            ' block removes it again whether or not a bar is drawn.
            coverGraphicRange1 = CreateBeamCellCoverElement(beam, 0.1667, "outside")
            'make the extra long line and replace the current line

            tempPt.X = lineEl.StartPoint.X - (meData.Reinforcing.DiaphragmReinforcing.StirrupSpacing * Cos(skewAngle)) * side
            ' The X just set is one stirrup spacing times Cos(skewAngle) away from lineEl's start,
            ' and side picks the direction. For example, a start X of 5, a spacing of 0.5, a skew
            ' of 0 and side = 1 give 4.5, while side = -1 gives 5.5. This probe spans only Y 10 to
            ' -10.
            tempPt.Y = 10.0#
            tempPt2.X = tempPt.X
            tempPt2.Y = -10.0#
            'temp line for the highest point
            exLine = oMSApp.CreateLineElement2(Nothing, tempPt, tempPt2)
            'make sure the beam is wider at the bottom flange than at the bottom, if not then exit
            If beam.Beam.Width > beam.Beam.BottomWidth Then
                ' This point is reached only when the beam's Width exceeds its BottomWidth;
                ' otherwise nothing is drawn.
                testBool = False : bottomBool = False
                iPtsOnIntersector1 = exLine.GetIntersectionPointsOnIntersector(
                    CType(coverGraphicRange1, MicroStationDGN.Element), oMSApp.Matrix3dIdentity)
                ' The intersection array is read directly here, and any exception is handled by
                ' the Catch block.
                If iPtsOnIntersector1.Length > 0 Then
                    'check for needless bar, the bar hits the bottom of the left or right beam.
                    maxY1 = beam.CenterPt.Y - beam.Beam.Height / 2
                    ' The top end is the lowest cover hit that is still above the beam bottom,
                    ' found the same way as in CreateVerticalBars.
                    lowPt = New cPoint2D(tempPt.X, tempPt.Y)
                    For ipoint As Integer = 0 To iPtsOnIntersector1.Length - 1
                        If iPtsOnIntersector1(ipoint).Y < lowPt.Y And iPtsOnIntersector1(ipoint).Y > maxY1 Then
                            lowPt.Y = iPtsOnIntersector1(ipoint).Y : testBool = True
                        End If
                    Next
                    If testBool Then
                        ' The bottom end is the highest cover hit below the beam bottom. It is
                        ' searched for only after a top has been found, and unlike the two
                        ' functions there is no flange-point check.
                        highPt = New cPoint2D(tempPt2.X, tempPt2.Y)
                        For ipoint As Integer = 0 To iPtsOnIntersector1.Length - 1
                            If iPtsOnIntersector1(ipoint).Y > highPt.Y And iPtsOnIntersector1(ipoint).Y < maxY1 Then
                                highPt.Y = iPtsOnIntersector1(ipoint).Y : bottomBool = True
                            End If
                        Next
                    End If

                    'instead look for longitudinal steel cell or shear keys
                    If testBool And Not bottomBool Then
                        ' If the cover gives no bottom, the lower diaphragm rebar plus the
                        ' bottom-cover setting is used instead; with neither, no bar is drawn.
                        Dim exLine2 As New cLine(New cPoint2D(exLine.StartPoint.X, exLine.StartPoint.Y), New cPoint2D(exLine.EndPoint.X, exLine.EndPoint.Y))
                        Dim temp As cPoint2D = GetComponentIntersectionPoints(exLine2, lowerDiaphragmLines)
                        If temp IsNot Nothing Then
                            highPt.Y = temp.Y + (meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamVerticalBarBottomCover)
                            bottomBool = True
                        Else
                            'no more intermediate vertical bars allowed
                            bottomBool = False
                        End If
                    End If
                    If testBool And bottomBool Then
                        ' Both ends use the probe's X, so the bar is vertical and shifted by
                        ' exactly the offset computed above.
                        newTempPoint.X = tempPt.X : newTempPoint.Y = lowPt.Y
                        newTempPoint2.X = newTempPoint.X : newTempPoint2.Y = highPt.Y
                        exLine = oMSApp.CreateLineElement2(Nothing, newTempPoint, newTempPoint2)
                        ' The bar goes on the level named by the diaphragm rebar level setting
                        ' before it is added to the active model.
                        exLine.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                        oMSApp.ActiveModelReference.AddElement(exLine)
                    End If
                End If
            End If
        Catch ex As Exception
            ' An error is reported in a message box, and the Finally block still removes the
            ' temporary cover element.
            MsgBox("Error in MicroStationElements.AttemptExtraVerticalBars routine" & vbLf & ex.Message)
        Finally
            'remove the cell
            If coverGraphicRange1 IsNot Nothing Then oMSApp.ActiveModelReference.RemoveElement(coverGraphicRange1)
        End Try
    End Sub

End Class
