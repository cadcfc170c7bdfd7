' Draws diaphragm horizontal reinforcing bars between each adjacent pair of beams in BeamList.
' Each bar is a line element added to the active model on the diaphragm rebar level, and the file
' also holds a dispatcher for dimensions. The end-diaphragm routine builds each bar row from three
' or four segments and trims the outer ends against temporary vertical cover lines that it never
' adds to the model. The intermediate routine instead asks CreateBeamCellCoverElement for an
' offset outline of each beam cell, trims one sloped bar per row against the two outlines, and
' removes those outlines once the pair is done. Both routines place up to eleven rows per pair,
' stepping up by the horizontal spacing, and stop a pair's rows once a row's start would reach
' curBeam.CenterPt.Y.
Imports MicroStationDGN
Imports System.Math
Partial Friend Class MicroStationElements


    ''' <summary>
    ''' Works pair by pair: curBeam is BeamList(n - 1) and nextBeam is BeamList(n), so a list of
    ''' fewer than two beams draws nothing. Each row runs from near curBeam's centre out to its
    ''' bottom right flange, then to nextBeam's bottom left flange, then on to nextBeam's centre. On
    ''' the last pair a further piece is trimmed at endCoverEl. Any failure ends all remaining pairs
    ''' and only shows a message box.
    ''' </summary>
    Function DrawEndDiaprhagmHorizontalBars()

        Dim n As Integer
        Dim curBeam As ConcreteBeamItem
        Dim nextBeam As ConcreteBeamItem

        Dim pt1 As MicroStationDGN.Point3d
        Dim pt2 As MicroStationDGN.Point3d
        Dim normalBarEl As MicroStationDGN.LineElement
        Dim slopeBarEl As MicroStationDGN.LineElement
        Dim intersectPts() As MicroStationDGN.Point3d
        Dim coverPt1 As MicroStationDGN.Point3d
        Dim coverPt2 As MicroStationDGN.Point3d
        ' botCoverEl is set only for the first pair and kept for the pairs after it; endCoverEl is
        ' set for the last pair. They are never added to the model; they only serve as the
        ' intersectors for trimming.
        Dim botCoverEl As MicroStationDGN.Element = Nothing
        Dim endCoverEl As MicroStationDGN.Element = Nothing

        Try
            For n = 1 To BeamList.Length - 1
                curBeam = BeamList(n - 1)
                nextBeam = BeamList(n)

                'If the beam is the first one then create cover along its left flange
                If n = 1 Then
                    ' The line sits inside the first beam's left web face by the bottom cover. A
                    ' row whose Y falls outside CenterPt.Y ± 20 misses it: the trim in the
                    ' first-pair branch then raises an index error, while the trim in the general
                    ' branch falls back to the centre.
                    coverPt1.X = curBeam.CenterPt.X - (curBeam.Beam.WebThickness / 2) + meData.Reinforcing.DiaphragmReinforcing.BottomCover

                    coverPt2.X = coverPt1.X
                    coverPt1.Y = curBeam.CenterPt.Y + 20
                    coverPt2.Y = coverPt1.Y - 40
                    botCoverEl = oMSApp.CreateLineElement2(Nothing, coverPt1, coverPt2)
                End If
                If n = BeamList.Length - 1 Then
                    ' Mirror of the first cover line, set inside the last beam's right web face by
                    ' the same bottom cover.
                    coverPt1.X = nextBeam.CenterPt.X + (nextBeam.Beam.WebThickness / 2) - meData.Reinforcing.DiaphragmReinforcing.BottomCover

                    coverPt2.X = coverPt1.X
                    coverPt1.Y = nextBeam.CenterPt.Y + 20
                    coverPt2.Y = coverPt1.Y - 40
                    endCoverEl = oMSApp.CreateLineElement2(Nothing, coverPt1, coverPt2)
                End If

                ' Up to eleven rows, each raised by HorizontalSpacing * k. Example: CenterPt.Y
                ' 100, Height 54, BottomFlangeHeight 6, bar bottom cover 2 and spacing 6 give rows
                ' at 54, 60 … 96. At k = 8 the row would be at 102, which ends this pair's rows.
                For k = 0 To 10
                    'intialize all points
                    If Not curBeam.Beam.Height = nextBeam.Beam.Height And n = 1 Then
                        If curBeam.Beam.Height > nextBeam.Beam.Height Then
                            'On the first point of the first bar we write code
                            'to draw an extension of the bar into the first beam
                            'rather than starting exactly at the first beams centerline.
                            pt1.X = curBeam.CenterPt.X - 50
                            ' Starting 50 left of the centre makes the line cross botCoverEl, so
                            ' the trim below moves the start to the cover line inside the left web
                            ' face.
                            pt1.Y = curBeam.CenterPt.Y - nextBeam.Beam.Height + nextBeam.Beam.BottomFlangeHeight + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)

                            If pt1.Y >= curBeam.CenterPt.Y Then Exit For

                            pt2.X = curBeam.BottomRightFlangePt.X
                            pt2.Y = pt1.Y
                            normalBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)

                            ' intersectPts(0) is read without a length check, so a row that misses
                            ' botCoverEl raises an index error that ends the whole routine through
                            ' the Catch.
                            intersectPts = normalBarEl.GetIntersectionPointsOnIntersector(botCoverEl, oMSApp.Matrix3dIdentity())
                            ' Here slopeBarEl is the flat first segment, running from the cover
                            ' line to the flange edge.
                            slopeBarEl = oMSApp.CreateLineElement2(Nothing, intersectPts(0), pt2)
                        Else
                            pt1.X = curBeam.CenterPt.X
                            pt1.Y = curBeam.CenterPt.Y - nextBeam.Beam.Height + nextBeam.Beam.BottomFlangeHeight + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)

                            If pt1.Y >= curBeam.CenterPt.Y Then Exit For

                            pt2.X = curBeam.BottomRightFlangePt.X
                            pt2.Y = pt1.Y

                            slopeBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                        End If
                    Else
                        ' Last pair with unequal heights: the depth uses the shallower beam's
                        ' Height and BottomFlangeHeight in both sub-cases.
                        If Not curBeam.Beam.Height = nextBeam.Beam.Height And n = BeamList.Length - 1 Then
                            If curBeam.Beam.Height < nextBeam.Beam.Height Then
                                pt1.X = curBeam.CenterPt.X
                                pt1.Y = curBeam.CenterPt.Y - curBeam.Beam.Height + curBeam.Beam.BottomFlangeHeight + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)

                                If pt1.Y >= curBeam.CenterPt.Y Then Exit For

                                pt2.X = curBeam.BottomRightFlangePt.X
                                pt2.Y = pt1.Y

                                slopeBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                            Else
                                pt1.X = curBeam.CenterPt.X
                                pt1.Y = curBeam.CenterPt.Y - nextBeam.Beam.Height + nextBeam.Beam.BottomFlangeHeight + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)

                                If pt1.Y >= curBeam.CenterPt.Y Then Exit For

                                pt2.X = curBeam.BottomRightFlangePt.X
                                pt2.Y = pt1.Y

                                slopeBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                            End If

                        Else
                            'This code runs on all beams besides the first one
                            'and the last one. This is where most of the horizontal
                            'bars will run through. This code also fixes an issue 
                            'with identifying which corner of the curBeam the bars should
                            'extend from.                   
                            If n = 1 Then
                                'This code runs on the first bar oF the first curBeam
                                pt1.X = curBeam.CenterPt.X - 50
                            Else
                                pt1.X = curBeam.CenterPt.X
                            End If
                            ' Reached for middle pairs, and for the first or last pair when both
                            ' heights are equal; the depth uses curBeam's own Height.
                            pt1.Y = curBeam.CenterPt.Y - curBeam.Beam.Height + curBeam.Beam.BottomFlangeHeight + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)
                            If pt1.Y >= curBeam.CenterPt.Y Then Exit For

                            pt2.X = curBeam.BottomRightFlangePt.X
                            pt2.Y = pt1.Y

                            ' botCoverEl keeps the first beam's cover line for every pair, so only
                            ' rows that actually cross it are trimmed. Otherwise the start falls
                            ' back to curBeam's centre, which is already pt1.X for pairs after the
                            ' first.
                            normalBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                            intersectPts = normalBarEl.GetIntersectionPointsOnIntersector(botCoverEl, oMSApp.Matrix3dIdentity())
                            If intersectPts.Length > 0 Then
                                pt1 = intersectPts(0)
                            Else
                                pt1.X = curBeam.CenterPt.X
                            End If

                            slopeBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                        End If
                    End If

                    ' The level is looked up by its configured name for every segment added.
                    slopeBarEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(slopeBarEl)

                    'Draw the normal horizonta bins here.
                    pt1.X = pt2.X
                    ' The second segment starts where the first ended, at curBeam's bottom right
                    ' flange edge.
                    pt1.Y = pt2.Y


                    ' The far end is measured down from nextBeam.CenterPt.Y by the shallower (or
                    ' equal) beam's depth, so the segment slopes when the two CenterPt.Y values
                    ' differ. Example: shallower Height 54, flange 6, cover 2, spacing 6, k = 1
                    ' and nextBeam.CenterPt.Y 98 give 98 - 54 + 6 + 2 + 6 = 58.
                    If curBeam.Beam.Height >= nextBeam.Beam.Height Then
                        pt2.X = nextBeam.BottomLeftFlangePt.X
                        pt2.Y = nextBeam.CenterPt.Y - nextBeam.Beam.Height + nextBeam.Beam.BottomFlangeHeight + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)
                    Else
                        pt2.X = nextBeam.BottomLeftFlangePt.X
                        pt2.Y = nextBeam.CenterPt.Y - curBeam.Beam.Height + curBeam.Beam.BottomFlangeHeight + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)
                    End If
                    slopeBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                    slopeBarEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(slopeBarEl)

                    pt1.X = pt2.X
                    pt1.Y = pt2.Y
                    ' The third segment stays flat at the sloped segment's end Y and stops at
                    ' nextBeam's centre X, where the next pair's rows begin.
                    pt2.X = nextBeam.CenterPt.X
                    pt2.Y = pt1.Y

                    slopeBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                    slopeBarEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                    oMSApp.ActiveModelReference.AddElement(slopeBarEl)

                    ' pt1 still holds the third segment's start at nextBeam's bottom left flange.
                    ' The added piece therefore runs from there past the centre to the cover line
                    ' inside the right web face, lying over the third segment.
                    If n = BeamList.Length - 1 Then
                        'This code runs on the last beam and draws on extension 
                        'of all its bars.
                        pt2.X = nextBeam.CenterPt.X + 50
                        normalBarEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)

                        ' As with the first trim, a row that misses endCoverEl raises an index
                        ' error that stops the routine.
                        intersectPts = normalBarEl.GetIntersectionPointsOnIntersector(endCoverEl, oMSApp.Matrix3dIdentity())
                        slopeBarEl = oMSApp.CreateLineElement2(Nothing, pt1, intersectPts(0))

                        slopeBarEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                        oMSApp.ActiveModelReference.AddElement(slopeBarEl)

                    End If
                Next

            Next
        Catch ex As Exception
            ' The exception is shown and swallowed, and bars already added stay in the model.
            MsgBox("Error in MicroStationElements.DrawEndDiaphragmHorizontalBars" & vbLf & ex.Message + vbLf + vbLf + _
                "This is usually caused by not being able to add top most horizontal bar without breaking cover rules", MsgBoxStyle.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Draws one straight bar per row between the diaphragm points of each adjacent pair. Each pair
    ''' gets its own offset outlines from CreateBeamCellCoverElement; these are in the model while
    ''' the rows are trimmed and are removed afterwards.
    ''' </summary>
    Function DrawIntermediateDiaprhagmHorizontalBars()

        Dim n As Integer
        Dim k As Integer
        Dim curBeam As ConcreteBeamItem
        Dim nextBeam As ConcreteBeamItem

        Dim pt1 As MicroStationDGN.Point3d
        Dim pt2 As MicroStationDGN.Point3d
        Dim lineEl As MicroStationDGN.LineElement
        Dim slopeBarEl As MicroStationDGN.LineElement
        Dim intersectPts() As MicroStationDGN.Point3d
        Dim intersectPts2() As MicroStationDGN.Point3d
        Dim m As Double
        Dim botCoverEl As MicroStationDGN.Element = Nothing
        Dim topCoverEl As MicroStationDGN.Element = Nothing

        Try
            For n = 1 To BeamList.Length - 1
                curBeam = BeamList(n - 1)
                nextBeam = BeamList(n)

                ' The bar is trimmed so it starts on curBeam's outline and ends on nextBeam's
                ' outline.
                botCoverEl = CreateBeamCellCoverElement(curBeam, 0.1667, "outside")
                topCoverEl = CreateBeamCellCoverElement(nextBeam, 0.1667, "outside")

                For k = 0 To 10
                    'If beam heights are the same

                    If curBeam.Beam.Height = nextBeam.Beam.Height Then
                        'Set point1 on curBeam
                        pt1.X = curBeam.CenterPt.X + curBeam.Beam.RightDiaprhagmXPt
                        ' Equal heights: each end is measured from its own beam's CenterPt.Y using
                        ' that beam's Height and DiaprhagmYPt, so the bar slopes only as much as
                        ' the two CenterPt.Y values differ.
                        pt1.Y = curBeam.CenterPt.Y - curBeam.Beam.Height + curBeam.Beam.DiaprhagmYPt + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)
                        ' Exit For leaves only the row loop, so this pair's outlines are still
                        ' removed below.
                        If pt1.Y >= curBeam.CenterPt.Y Then Exit For
                        pt2.X = nextBeam.CenterPt.X + nextBeam.Beam.LeftDiaprhagmXPt
                        pt2.Y = nextBeam.CenterPt.Y - nextBeam.Beam.Height + nextBeam.Beam.DiaprhagmYPt + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)

                        ' Extends both ends 5 units along the bar's own slope so the line reaches
                        ' past both outlines and crosses them. Example: pt1 (10, 40) and pt2 (110,
                        ' 60) give m = 0.2 and new ends (5, 39) and (115, 61).
                        m = (pt2.Y - pt1.Y) / (pt2.X - pt1.X)
                        pt1.X = pt1.X - 5
                        pt1.Y = pt1.Y - 5 * m
                        pt2.X = pt2.X + 5
                        pt2.Y = pt2.Y + 5 * m

                        lineEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                        intersectPts = lineEl.GetIntersectionPointsOnIntersector(botCoverEl, oMSApp.Matrix3dIdentity())
                        intersectPts2 = lineEl.GetIntersectionPointsOnIntersector(topCoverEl, oMSApp.Matrix3dIdentity())

                        ' If the line crosses curBeam's outline more than once, the second hit is
                        ' used, otherwise the first. nextBeam's outline uses its first hit in
                        ' every branch, and an empty result raises an index error caught below.
                        If intersectPts.Length > 1 Then 'Non of the intersecitions need to be over 10"
                            slopeBarEl = oMSApp.CreateLineElement2(Nothing, intersectPts(1), intersectPts2(0))
                        Else
                            slopeBarEl = oMSApp.CreateLineElement2(Nothing, intersectPts(0), intersectPts2(0))
                        End If

                        slopeBarEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                        oMSApp.ActiveModelReference.AddElement(slopeBarEl)

                    Else
                        'if curBeam has a greater depth than nextBeam
                        If curBeam.Beam.Height > nextBeam.Beam.Height Then
                            'Set point1 at underside of curBeam
                            pt1.X = curBeam.BottomRightFlangePt.X
                            ' curBeam deeper: the start is at its bottom right flange edge, at a
                            ' depth of nextBeam's Height - DiaprhagmYPt below curBeam.CenterPt.Y,
                            ' so both ends sit at the same depth below their own beam's
                            ' CenterPt.Y.
                            pt1.Y = curBeam.CenterPt.Y - (nextBeam.Beam.Height - nextBeam.Beam.DiaprhagmYPt) + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)
                            If pt1.Y >= curBeam.CenterPt.Y Then Exit For
                            pt2.X = nextBeam.CenterPt.X + nextBeam.Beam.LeftDiaprhagmXPt
                            pt2.Y = nextBeam.CenterPt.Y - nextBeam.Beam.Height + nextBeam.Beam.DiaprhagmYPt + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)

                            m = (pt2.Y - pt1.Y) / (pt2.X - pt1.X)
                            pt1.X = pt1.X - 5
                            pt1.Y = pt1.Y - 5 * m
                            pt2.X = pt2.X + 5
                            pt2.Y = pt2.Y + 5 * m

                            lineEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                            intersectPts = lineEl.GetIntersectionPointsOnIntersector(botCoverEl, oMSApp.Matrix3dIdentity())
                            intersectPts2 = lineEl.GetIntersectionPointsOnIntersector(topCoverEl, oMSApp.Matrix3dIdentity())
                            If intersectPts.Length > 1 Then 'Non of the intersecitions need to be over 10"
                                slopeBarEl = oMSApp.CreateLineElement2(Nothing, intersectPts(1), intersectPts2(0))
                            Else
                                slopeBarEl = oMSApp.CreateLineElement2(Nothing, intersectPts(0), intersectPts2(0))
                            End If
                            slopeBarEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                            oMSApp.ActiveModelReference.AddElement(slopeBarEl)
                        Else
                            'if curBeam has a smaller depth than nextBeam
                            If curBeam.Beam.Height < nextBeam.Beam.Height Then
                                'Set point1 on curBeam
                                pt1.X = curBeam.CenterPt.X + curBeam.Beam.RightDiaprhagmXPt
                                pt1.Y = curBeam.CenterPt.Y - curBeam.Beam.Height + curBeam.Beam.DiaprhagmYPt + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)
                                If pt1.Y >= curBeam.CenterPt.Y Then Exit For
                                pt2.X = nextBeam.CenterPt.X + nextBeam.Beam.LeftDiaprhagmXPt
                                ' curBeam shallower: both ends use curBeam's Height - DiaprhagmYPt
                                ' as depth, with the far end measured from nextBeam.CenterPt.Y.
                                pt2.Y = nextBeam.CenterPt.Y - (curBeam.Beam.Height - curBeam.Beam.DiaprhagmYPt) + meSettings.SuperSectionSettingsDiaphragmSettingsField.BeamHorizontalBarBottomCover + (meData.Reinforcing.DiaphragmReinforcing.HorizontalSpacing * k)

                                m = (pt2.Y - pt1.Y) / (pt2.X - pt1.X)
                                pt1.X = pt1.X - 5
                                pt1.Y = pt1.Y - 5 * m
                                pt2.X = pt2.X + 5
                                pt2.Y = pt2.Y + 5 * m

                                lineEl = oMSApp.CreateLineElement2(Nothing, pt1, pt2)
                                intersectPts = lineEl.GetIntersectionPointsOnIntersector(botCoverEl, oMSApp.Matrix3dIdentity())
                                intersectPts2 = lineEl.GetIntersectionPointsOnIntersector(topCoverEl, oMSApp.Matrix3dIdentity())
                                If intersectPts.Length > 1 Then 'Non of the intersecitions need to be over 10"
                                    slopeBarEl = oMSApp.CreateLineElement2(Nothing, intersectPts(1), intersectPts2(0))
                                Else
                                    slopeBarEl = oMSApp.CreateLineElement2(Nothing, intersectPts(0), intersectPts2(0))
                                End If

                                slopeBarEl.Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.DiaphragmRebarLevel)
                                oMSApp.ActiveModelReference.AddElement(slopeBarEl)
                            End If
                        End If
                    End If
                Next
                ' The outlines are removed after every pair and the variables cleared, so the
                ' Finally does not remove them a second time.
                oMSApp.ActiveModelReference.RemoveElement(botCoverEl)
                oMSApp.ActiveModelReference.RemoveElement(topCoverEl)
                botCoverEl = Nothing
                topCoverEl = Nothing
            Next
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.DrawIntermediateDiaphragmHorizontalBars Routine" & vbLf & ex.Message + vbLf + vbLf + _
                "This is usually caused by not being able to add top most horizontal bar without breaking cover rules", MsgBoxStyle.Exclamation)
        Finally
            ' These are non-Nothing here only when an exception interrupted a pair, so that pair's
            ' outlines do not remain in the model.
            If Not botCoverEl Is Nothing Then oMSApp.ActiveModelReference.RemoveElement(botCoverEl)
            If Not topCoverEl Is Nothing Then oMSApp.ActiveModelReference.RemoveElement(topCoverEl)
        End Try
    End Function

    ''' <summary>
    ''' Returns an offset copy of one component of the beam's cell placed at beamEl.CenterPt, or
    ''' Nothing when no component qualifies or placing fails. The copy is made by replaying the
    ''' parallel offset tool through the input queue and is left in the active model, so the caller
    ''' must remove it.
    ''' </summary>
    Function CreateBeamCellCoverElement(ByVal beamEl As ConcreteBeamItem, ByVal cover As Double, ByVal Side As String) As MicroStationDGN.Element

        Dim highLowPt As MicroStationDGN.Point3d
        Dim lowLowPt As MicroStationDGN.Point3d

        ' The locate tolerance is narrowed to 1 for the locate data point and restored in the
        ' Finally on every path.
        Dim tolInit As Integer = oMSApp.ActiveSettings.LocateTolerance
        oMSApp.ActiveSettings.LocateTolerance = 1

        Try
            Dim cellName As String
            cellName = beamEl.Beam.CellName
            ' Lower-casing and removing the fascia/interior markers gives the base cell name; for
            ' example "Fascia_A" becomes "_a".
            cellName = cellName.ToLower.Replace("fascia", "")
            cellName = cellName.ToLower.Replace("interior", "")
            Dim baseEl As MicroStationDGN.CellElement
            Dim elEnum As MicroStationDGN.ElementEnumerator

            Try
                ' A failure here or below is reported as a missing cell name, and the function
                ' then returns Nothing.
                baseEl = oMSApp.CreateCellElement3(cellName, beamEl.CenterPt, True)

                ' Drop breaks the placed cell into its component elements for enumeration.
                elEnum = baseEl.Drop

                highLowPt.X = beamEl.TopLeftPt.X
                ' The side point lies 0.1 below CenterPt.Y at the beam's top-left X. It is nudged
                ' 0.01 right for "inside" (any case) or left for any other value, and the offset
                ' tool uses it to choose which side the copy goes to.
                highLowPt.Y = beamEl.CenterPt.Y - 0.1
                lowLowPt = highLowPt

                If Side.ToLower = "inside" Then
                    lowLowPt.X = highLowPt.X + 0.01
                Else
                    lowLowPt.X = highLowPt.X - 0.01
                End If

                Do While elEnum.MoveNext
                    ' Only the first component whose range does not end exactly at the cell
                    ' origin's X is offset.
                    If Not elEnum.Current.Range.High.X = baseEl.Origin.X Then
                        ' The component is put in the model so the locate data point can pick it,
                        ' and it is removed once the copy exists.
                        oMSApp.ActiveModelReference.AddElement(elEnum.Current)
                        ' Settings for the 3D offset-curve tool: a locked distance of 0.1667
                        ' master units converted to UORs, with makeCopy keeping the original in
                        ' place.
                        oMSAppConnector.Application.SetCExpressionValue("tcb->ms3DToolSettings.offsetCurve.cuspTreatment", 0, "3DMODIFY")
                        oMSAppConnector.Application.SetCExpressionValue("tcb->ms3DToolSettings.offsetCurve.distance.locked", -1, "3DMODIFY")
                        oMSAppConnector.Application.SetCExpressionValue("tcb->ms3DToolSettings.offsetCurve.distance.value", oMSApp.ActiveModelReference.UORsPerMasterUnit * 0.1667, "3DMODIFY")
                        oMSAppConnector.Application.SetCExpressionValue("tcb->ms3DToolSettings.offsetCurve.makeCopy", 1, "3DMODIFY")
                        oMSApp.CadInputQueue.SendKeyin("MOVE PARALLEL OFFSET")
                        ' Locate the element, give the side point, then reset and return to the
                        ' default command so the tool ends.
                        oMSApp.CadInputQueue.SendDataPointForLocate(elEnum.Current, oMSApp.Point3dZero, oMSApp.CommandState.LastView, 0)
                        oMSApp.CadInputQueue.SendDataPoint(lowLowPt, 1)
                        oMSApp.CadInputQueue.SendReset()
                        oMSApp.CommandState.StartDefaultCommand()
                        oMSApp.ActiveModelReference.RemoveElement(elEnum.Current)
                        Dim coverCurveEl As MicroStationDGN.Element
                        ' The copy is read as the last valid element in the graphical element
                        ' cache, so nothing else may be added between the keyin and this read.
                        coverCurveEl = oMSApp.ActiveModelReference.GraphicalElementCache.GetLastValidElement

                        CreateBeamCellCoverElement = coverCurveEl
                        Exit Do
                    End If
                Loop
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("Could not find cellname: " & cellName)
            End Try

        Catch ex As Exception
            ' Reached only for failures outside the inner Try, such as reading or cleaning the
            ' cell name.
            MsgBox("Error in MicroStationElements.CreateBeamCellCoverElement routine" & vbLf & _
                  "Make sure shape of base beam cell is a complex shape" & vbLf & ex.Message, MsgBoxStyle.Exclamation)
            CreateBeamCellCoverElement = Nothing
        Finally
            oMSApp.ActiveSettings.LocateTolerance = tolInit
        End Try


    End Function

    ''' <summary>
    ''' Deck dimensions follow their option. Beam dimensions need their option and a non-flat-slab
    ''' layout. Slope cells are placed every time, but an exception in an earlier step skips the
    ''' later ones.
    ''' </summary>
    Sub DrawDimensions()

        Try
            If meData.Options.DrawDeckDimensions = True Then DimensionDeck()

            If meData.Beams.FlatSlab = False And meData.Options.DrawBeamDimensions = True Then DimensionBeams()

            PlaceSlopeCells()

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.DrawDimensions routine" & vbLf & ex.Message, MsgBoxStyle.Exclamation)

        End Try

    End Sub

End Class
