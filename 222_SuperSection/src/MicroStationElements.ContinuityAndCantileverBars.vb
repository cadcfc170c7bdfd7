' Draws slab reinforcing into the active MicroStation model: continuity bar cells between the
' longitudinal bars, and cantilever bar lines over the two overhangs. Both routines find heights
' the same way. They build a vertical cLine from Y 1000 to Y -1000 at a chosen X and take its
' crossing with upperSteelLines from GetComponentIntersectionPoints. DrawContinuitySteel reads
' leftLongitudinalBar, rightLongitudinalBar, LongitudinalBarSpacing and upperSteelLines, so those
' must be set before it runs. It also writes spacing, bar counts and end points into leftElements
' and rightElements. UpdateView calls Fit with True and then Redraw on vw.
Imports MicroStationDGN
Imports System.Math
Imports SuperSection.ExtensionMethods

Partial Class MicroStationElements



#Region " Subs "

    ''' <summary>
    ''' Walks X from the left longitudinal bar toward the right one in steps of sp. Each step that
    ''' is not a longitudinal bar position gets an SS-RebarFilled cell placed on the upper steel
    ''' line.
    ''' </summary>
    Friend Sub DrawContinuitySteel()
        Dim x As Double
        Dim y As Double
        Dim sp As Double

        Dim elmPt1 As cPoint2D = leftLongitudinalBar
        Dim elmPt2 As cPoint2D = rightLongitudinalBar
        Dim longBarSpacing As Double = LongitudinalBarSpacing

        ' A non-numeric ContinuityBars value shows a message and exits before any cell is drawn or
        ' any leftElements and rightElements field is set.
        If IsNumeric(meData.Reinforcing.SlabReinforcing.ContinuityBars) Then
            ' ContinuityBars bars split each longitudinal gap into n + 1 equal parts. For example,
            ' a spacing of 1.2 with 2 bars gives sp = 1.2 / 3 = 0.4.
            sp = longBarSpacing / (CInt(meData.Reinforcing.SlabReinforcing.ContinuityBars) + 1)
        Else
            MsgBox("Invalid number of Continuity Bars detected, value must be a positive integer" & vbLf & _
                   "Continuity Bars will not be drawn" _
                   , vbInformation)
            Exit Sub
        End If

        ' The bar count as a Double, used further down to total the continuity bars per side.
        Dim iLongSpacing As Double = CDbl(meData.Reinforcing.SlabReinforcing.ContinuityBars)

        Dim ce As CellElement
        Dim swp As Point3d
        Dim firstPoint As Boolean = False

        x = elmPt1.X
        y = elmPt1.Y

        Dim p1 As New cPoint2D
        Dim p2 As New cPoint2D
        Dim p3 As New cPoint2D

        ' Y 1000 and Y -1000 give a vertical probe line that, at any X, is meant to reach above
        ' and below the upper steel lines.
        p2.Y = 1000
        p3.Y = -1000

        Dim l As cLine
        Dim slabSegmentCounter As Integer = 0
        Dim continuitySteelCount As Integer = 0

        ' The loop stops once x reaches the right longitudinal bar, so no cell is tested at that
        ' bar itself. Because x is summed step by step, rounding decides whether a step lands just
        ' before or just past that end.
        While x >= elmPt1.X And x < elmPt2.X

            p2.X = x
            p3.X = p2.X
            l = New cLine(p2, p3)

            ' p1 is the height of the upper steel at this x. The cell is inserted there.
            p1 = GetComponentIntersectionPoints(l, upperSteelLines)


            swp.X = p1.X
            swp.Y = p1.Y


            'rotate cell here as needed

            If slabSegmentCounter <> 0 Then
                ' Only the first cell actually placed sets the left outer point. If ContinuityBars
                ' is 0, no cell is placed and the point stays unset.
                If firstPoint = False Then
                    leftElements.outerContinuitySteelPt = swp
                    firstPoint = True
                End If

                ' Any exception while creating, rotating or adding the cell shows the message and
                ' the loop carries on with the next position.
                Try
                    ' create bar element 

                    ce = oMSApp.CreateCellElement2("SS-RebarFilled", swp, oMSApp.Point3dFromXYZ(1, 1, 1), True, oMSApp.Matrix3dIdentity)

                    ' On a flat slab, the cell is turned by PI radians about its own insertion
                    ' point.
                    If meData.Beams.FlatSlab = True Then
                        ce.Rotate(swp, PI)
                    End If

                    oMSApp.ActiveModelReference.AddElement(ce)
                Catch ex As Exception
                    MessageBox.Show("Could not fine cellname: SS-RebarFilled")
                End Try

                slabSegmentCounter += 1
            Else
                slabSegmentCounter += 1
            End If

            ' The reset after n + 1 steps makes every (n + 1)th position a longitudinal bar slot.
            ' For n = 2 and sp = 0.4, offsets 0, 1.2, 2.4 are skipped and 0.4, 0.8, 1.6, 2.0 get
            ' cells. For n = 0, the counter returns to 0 on every step, so nothing is drawn.
            If slabSegmentCounter = CInt(meData.Reinforcing.SlabReinforcing.ContinuityBars) + 1 Then
                slabSegmentCounter = 0
            End If

            x += sp
            continuitySteelCount += 1
        End While

        '///////////////////////////////////////////////////////////////////////////////////////'
        '   set outerContinuitySteelPt value used to finalize deck miter line/corner geometry   '
        '///////////////////////////////////////////////////////////////////////////////////////'

        Select Case CInt(meData.Reinforcing.SlabReinforcing.ContinuityBars)
            ' With one bar per gap, sp * 2 equals the full longitudinal spacing. Both sides'
            ' spacing is set in either case.
            Case 1
                leftElements.continuitySpacing = sp * 2
                rightElements.continuitySpacing = sp * 2
            Case Else
                leftElements.continuitySpacing = sp
                rightElements.continuitySpacing = sp
        End Select


        ' Each gap between adjacent longitudinal bars holds ContinuityBars bars. For example, 5
        ' longitudinal bars with 2 continuity bars gives (5 - 1) * 2 = 8.
        leftElements.numberContinuityBars = (leftElements.numberLongitudinalBars - 1) * (iLongSpacing)
        rightElements.numberContinuityBars = (rightElements.numberLongitudinalBars - 1) * (iLongSpacing)

        ' swp holds the probe point from the last loop step, whether or not a cell was placed
        ' there.
        rightElements.outerContinuitySteelPt = swp


    End Sub

#End Region

#Region " Functions "

    ''' <summary>
    ''' Draws cantilever bar lines on both overhangs on the CantileverRebarLevel. The traditional
    ''' branch draws one layer per side. Any other setting draws two layers per side: the second
    ''' sits at twice the offset and ends exactly halfway between the outer beams.
    ''' </summary>
    Public Function DrawCantileverBars()

        'PAY ATTENTION TO WHETHER CANTILEVER BARS ARE TRADITIONAL OR EMPIRICAL
        If meData.Reinforcing.SlabReinforcing.TraditionalEmpirical.ToLower.Contains("traditional") Then

            ' Vertical lift of the bar above the upper steel line. The empirical branch uses 0.05
            ' instead.
            Dim yOff As Double = 0.065

            Dim elmPt1, elmPt2, elmPt3 As New Point3d

            ' The left bar starts at the start point of the first upper steel line.
            elmPt1.X = upperSteelLines(0).X
            elmPt1.Y = upperSteelLines(0).Y + yOff

            ' Half the distance between the first two beam centers. For beams at X 0 and 8,
            ' centerDif is 4.
            Dim centerDif = Abs((BeamList(0).CenterPt.X - BeamList(1).CenterPt.X) / 2)

            ' The bar runs 2 past the midpoint between the first two beams. With beams at X 0 and
            ' 8, the end X is 0 + 4 + 2 = 6.
            elmPt3.X = BeamList(0).CenterPt.X + centerDif + 2 'radius


            Dim p1 As New cPoint2D(elmPt3.X, 1000)
            Dim p2 As New cPoint2D(elmPt3.X, -1000)

            Dim l As New cLine(p1, p2)

            ' The bar end takes its height from the upper steel at that X. If no crossing is
            ' returned, nothing is drawn on this side.
            Dim points As cPoint2D = GetComponentIntersectionPoints(l, upperSteelLines)


            If points IsNot Nothing Then
                ' If the end X lies at or left of the left upper break point, the slab is straight
                ' there and a single line is drawn.
                If elmPt3.X <= leftElements.UpperBreakPt.X Then
                    elmPt3.Y = points.Y + yOff
                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)

                    oMSApp.ActiveModelReference.AddElement(li)

                ElseIf elmPt3.X > leftElements.UpperBreakPt.X Then
                    ' Past the break, the bar bends. The first segment follows the first upper
                    ' steel line to its end point, X2 and Y2.
                    elmPt3.X = upperSteelLines(0).X2
                    elmPt3.Y = upperSteelLines(0).Y2 + yOff
                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                    ' The second segment starts where the first ended and runs to the probe point,
                    ' so the two lines meet at the break.
                    elmPt1 = elmPt3
                    elmPt3.X = points.X
                    elmPt3.Y = points.Y + yOff
                    li = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                End If
            End If

            ' The right bar always ends at the end point of the last upper steel line. This
            ' mirrors the left side.
            elmPt3.X = upperSteelLines(upperSteelLines.Length - 1).X2 ' moved these to the beginning of rightside definitions
            elmPt3.Y = upperSteelLines(upperSteelLines.Length - 1).Y2 + yOff

            'get centerpt of longitudinal bar spacing using beamlist 
            centerDif = Abs((BeamList(BeamList.Length - 1).CenterPt.X - BeamList(BeamList.Length - 2).CenterPt.X) / 2)

            ' The start X is mirrored from the left side. It sits 2 inside the midpoint between
            ' the last two beams, measured from the last beam.
            elmPt1.X = BeamList(BeamList.Length - 1).CenterPt.X - (centerDif + 2) 'radius

            p1 = New cPoint2D(elmPt1.X, 1000)
            p2 = New cPoint2D(elmPt1.X, -1000)

            l = New cLine(p1, p2)

            points = GetComponentIntersectionPoints(l, upperSteelLines)

            If points IsNot Nothing Then
                ' If the start X is at or right of the right upper break point, a single straight
                ' line is drawn.
                If elmPt1.X >= rightElements.UpperBreakPt.X Then

                    elmPt1.Y = points.Y + yOff

                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)

                    oMSApp.ActiveModelReference.AddElement(li)

                ElseIf elmPt1.X < rightElements.UpperBreakPt.X Then
                    ' Inside the break, the outer segment runs from the start point of the last
                    ' upper steel line to its end.
                    elmPt1.X = upperSteelLines(upperSteelLines.Length - 1).X
                    elmPt1.Y = upperSteelLines(upperSteelLines.Length - 1).Y + yOff

                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)

                    oMSApp.ActiveModelReference.AddElement(li)

                    ' The inner segment runs from the probe point back to that start point, so the
                    ' two lines meet at the right break.
                    elmPt3 = elmPt1
                    elmPt1.X = points.X
                    elmPt1.Y = points.Y + yOff
                    li = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                End If
            End If
        Else
            '///////////////////////////////////////////////
            'EmPiDiCaL CaNtIlEvEr BaR PrOcEsSiNg SeCtIoN '
            '///////////////////////////////////////////////

            Dim yOff As Double = 0.05

            Dim elmPt1, elmPt2, elmPt3 As New Point3d

            elmPt1.X = upperSteelLines(0).X
            elmPt1.Y = upperSteelLines(0).Y + yOff

            Dim centerDif = Abs((BeamList(0).CenterPt.X - BeamList(1).CenterPt.X) / 2)

            ' The empirical first layer reaches 3 past the beam midpoint, against 2 in the
            ' traditional branch.
            elmPt3.X = BeamList(0).CenterPt.X + centerDif + 3

            Dim p1 As New cPoint2D(elmPt3.X, 1000)
            Dim p2 As New cPoint2D(elmPt3.X, -1000)

            Dim l As New cLine(p1, p2)

            Dim points As cPoint2D = GetComponentIntersectionPoints(l, upperSteelLines)


            If points IsNot Nothing Then
                If elmPt3.X <= leftElements.UpperBreakPt.X Then
                    elmPt3.Y = points.Y + yOff
                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                ElseIf elmPt3.X > leftElements.UpperBreakPt.X Then
                    elmPt3.X = upperSteelLines(0).X2
                    elmPt3.Y = upperSteelLines(0).Y2 + yOff

                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)


                    elmPt1 = elmPt3
                    elmPt3.X = points.X
                    elmPt3.Y = points.Y + yOff
                    li = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)
                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)


                End If
            End If

            elmPt3.X = upperSteelLines(upperSteelLines.Length - 1).X2 ' moved these to the beginning of rightside definitions
            elmPt3.Y = upperSteelLines(upperSteelLines.Length - 1).Y2 + yOff

            'get centerpt of longitudinal bar spacing using beamlist 
            centerDif = Abs((BeamList(BeamList.Length - 1).CenterPt.X - BeamList(BeamList.Length - 2).CenterPt.X) / 2)

            ' Mirror of the left side with the same 3 offset, measured inward from the last beam.
            elmPt1.X = BeamList(BeamList.Length - 1).CenterPt.X - (centerDif + 3)

            p1 = New cPoint2D(elmPt1.X, 1000)
            p2 = New cPoint2D(elmPt1.X, -1000)

            l = New cLine(p1, p2)

            points = GetComponentIntersectionPoints(l, upperSteelLines)

            If points IsNot Nothing Then
                If elmPt1.X >= rightElements.UpperBreakPt.X Then
                    elmPt1.Y = points.Y + yOff
                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                ElseIf elmPt1.X < rightElements.UpperBreakPt.X Then
                    elmPt1.X = upperSteelLines(upperSteelLines.Length - 1).X
                    elmPt1.Y = upperSteelLines(upperSteelLines.Length - 1).Y + yOff
                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                    elmPt3 = elmPt1
                    elmPt1.X = points.X
                    elmPt1.Y = points.Y + yOff
                    li = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                End If
            End If

            '////////////////////////////////////////
            ' BeGiN dRaWiNg CaNtIlEvEr BaR SeCtIoN '
            '////////////////////////////////////////

            elmPt1.X = upperSteelLines(0).X
            ' Second empirical layer: the same left start point, lifted by twice yOff so it sits
            ' above the first layer.
            elmPt1.Y = upperSteelLines(0).Y + (yOff * 2)

            centerDif = Abs((BeamList(0).CenterPt.X - BeamList(1).CenterPt.X) / 2)

            ' This layer ends exactly at the midpoint between the first two beams, with no extra
            ' length added.
            elmPt3.X = BeamList(0).CenterPt.X + centerDif

            p1 = New cPoint2D(elmPt3.X, 1000)
            p2 = New cPoint2D(elmPt3.X, -1000)

            l = New cLine(p1, p2)

            points = GetComponentIntersectionPoints(l, upperSteelLines)

            If points IsNot Nothing Then

                If elmPt3.X <= leftElements.UpperBreakPt.X Then
                    elmPt3.Y = points.Y + (yOff * 2)
                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                ElseIf elmPt3.X > leftElements.UpperBreakPt.X Then
                    elmPt3.X = upperSteelLines(0).X2
                    elmPt3.Y = upperSteelLines(0).Y2 + (yOff * 2)
                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                    elmPt1 = elmPt3
                    elmPt3.X = points.X
                    elmPt3.Y = points.Y + (yOff * 2)
                    li = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(li)

                End If
            End If

            elmPt3.X = upperSteelLines(upperSteelLines.Length - 1).X2
            elmPt3.Y = upperSteelLines(upperSteelLines.Length - 1).Y2 + (yOff * 2)

            'get centerpt of longitudinal bar spacing using beamlist 
            centerDif = Abs((BeamList(BeamList.Length - 1).CenterPt.X - BeamList(BeamList.Length - 2).CenterPt.X) / 2)

            ' The right second layer likewise starts exactly at the midpoint between the last two
            ' beams. It uses the same single-line or bent-line choice against the right break
            ' point.
            elmPt1.X = BeamList(BeamList.Length - 1).CenterPt.X - (centerDif)

            p1 = New cPoint2D(elmPt1.X, 1000)
            p2 = New cPoint2D(elmPt1.X, -1000)

            l = New cLine(p1, p2)

            points = GetComponentIntersectionPoints(l, upperSteelLines)

            If points IsNot Nothing Then

                If elmPt1.X >= rightElements.UpperBreakPt.X Then
                    elmPt1.Y = points.Y + (yOff * 2)
                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)

                    oMSApp.ActiveModelReference.AddElement(li)

                ElseIf elmPt1.X < rightElements.UpperBreakPt.X Then
                    elmPt1.X = upperSteelLines(upperSteelLines.Length - 1).X
                    elmPt1.Y = upperSteelLines(upperSteelLines.Length - 1).Y + (yOff * 2)


                    Dim li As LineElement = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)

                    oMSApp.ActiveModelReference.AddElement(li)

                    elmPt3 = elmPt1
                    elmPt1.X = points.X
                    elmPt1.Y = points.Y + (yOff * 2)
                    li = oMSApp.CreateLineElement2(Nothing, elmPt1, elmPt3)

                    li.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.CantileverRebarLevel)

                    oMSApp.ActiveModelReference.AddElement(li)

                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Fit is called before Redraw, so the redraw follows the fitted view.
    ''' </summary>
    Public Sub UpdateView()
        vw.Fit(True)
        vw.Redraw()
    End Sub

#End Region


End Class
