' Computes where each bridge beam sits in the deck cross-section and writes the profile grade line
' into the active MicroStation model. PopulateSteelGirderList fills the shared BeamList array from
' the three steel girder definitions: left fascia, interior and right fascia. CalcBeamKeyPoints
' and CalcSteelGirderKeyPoints then set each beam's center, top-corner and, for concrete beams,
' bottom-flange points. They work from the beam spacing and from the break and coping points held
' in leftElements, rightElements, midBreakPt and midLowerBreakPt. BeamList must be sized and each
' entry's Beam filled before either key-point routine runs, because both index it from 0 to
' NumberOfBeams - 1 and read Beam.Width or BeamDrop; CalcSteelGirderKeyPoints also casts 45-degree
' rays through GetIntersectionPoints against bottomSlabLines to find girder top corners. Errors
' raised inside each routine's Try block are shown in a message box rather than passed to the
' caller.
Option Strict Off
Option Explicit On

Imports MicroStationDGN

Partial Friend Class MicroStationElements


    'Left and right Deck Element structures that
    'hold points on the deck (i.e. : Breaks, copings) , slopes, etc.

    'Array for Beams list

    'Overall width between
    'left and right copings

    Private Sub PopulateSteelGirderList()

        ' One entry per beam; a beam count of zero gives an empty array and the loop below does
        ' nothing.
        ReDim BeamList(meData.Beams.NumberOfBeams - 1)

        Dim intLoop As Integer = 0
        Dim aBeamData As SuperSectionSettingsBeamStandardsConcreteBeamsBeam

        Try

            'Loop through each girder/beam and populate it's list.
            For intLoop = 0 To meData.Beams.NumberOfBeams - 1


                ' A fresh beam-data object is built on every pass, so no two BeamList entries
                ' share one.
                aBeamData = New SuperSectionSettingsBeamStandardsConcreteBeamsBeam

                ' Index 0 reads SteelGirders(0), interior indexes read SteelGirders(1) and the
                ' last index reads SteelGirders(2). With one beam only this first branch runs, and
                ' with two beams index 1 takes the last-beam branch.
                If intLoop = 0 Then

                    aBeamData.CellName = "leftFasciaGirder"
                    aBeamData.Width = meData.Beams.SteelGirders(0).TopFlangeWidth

                    BeamList(intLoop) = New ConcreteBeamItem
                    BeamList(intLoop).Beam = aBeamData
                    ' BeamDrop is the slab thickness; the key-point routines subtract it from the
                    ' deck elevation to set the girder top below the slab.
                    BeamList(intLoop).BeamDrop = meData.Beams.SteelGirders(0).SlabThickness


                    ' Overall girder height is the sum of both flange thicknesses and the web,
                    ' e.g. 1.0 + 48.0 + 1.5 = 50.5.
                    BeamList(intLoop).Beam.Height = meData.Beams.SteelGirders(0).TopFlangeThickness + _
                        meData.Beams.SteelGirders(0).WebHeight + meData.Beams.SteelGirders(0).BottomFlangeThickness

                ElseIf intLoop > 0 And intLoop < meData.Beams.NumberOfBeams - 1 Then

                    aBeamData.CellName = "centerBeam"
                    aBeamData.Width = meData.Beams.SteelGirders(1).TopFlangeWidth

                    BeamList(intLoop) = New ConcreteBeamItem
                    BeamList(intLoop).Beam = aBeamData
                    BeamList(intLoop).BeamDrop = meData.Beams.SteelGirders(1).SlabThickness

                    BeamList(intLoop).Beam.Height = meData.Beams.SteelGirders(1).TopFlangeThickness + _
                    meData.Beams.SteelGirders(1).WebHeight + meData.Beams.SteelGirders(1).BottomFlangeThickness

                ElseIf intLoop = meData.Beams.NumberOfBeams - 1 Then

                    aBeamData.CellName = "rightFasciaBeam"
                    aBeamData.Width = meData.Beams.SteelGirders(2).TopFlangeWidth

                    BeamList(intLoop) = New ConcreteBeamItem
                    BeamList(intLoop).Beam = aBeamData
                    BeamList(intLoop).BeamDrop = meData.Beams.SteelGirders(2).SlabThickness

                    BeamList(intLoop).Beam.Height = meData.Beams.SteelGirders(2).TopFlangeThickness + _
                        meData.Beams.SteelGirders(2).WebHeight + meData.Beams.SteelGirders(2).BottomFlangeThickness


                End If 'beam position

            Next

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.PopulateGirderList" & vbLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Places every BeamList entry horizontally, then sets its vertical key points from whichever
    ''' deck zone its center falls in. In each zone CenterPt.Y is first taken as deck elevation
    ''' minus slab thickness, then lowered to the lowest top corner so the beam top meets the slab
    ''' underside at its low edge. A final height step adjusts the result by beam type.
    ''' </summary>
    Private Sub CalcBeamKeyPoints()
        ' Holds a horizontal distance measured from a lower break point, used with a slope to get
        ' a corner elevation.
        Dim sidewalkHt As Double

        Try

            Dim beamSpacing As Double

            ' Used only for constant spacing, e.g. beamToBeamWidth 30 with 4 beams gives 10,
            ' placing beams at X0, X0+10, X0+20 and X0+30. With a single beam the divisor is zero,
            ' but no interior beam then reads the value.
            beamSpacing = beamToBeamWidth / (meData.Beams.NumberOfBeams - 1)

            For intLoop As Integer = 0 To meData.Beams.NumberOfBeams - 1

                If intLoop = 0 Then
                    ' The first beam is offset from the left upper coping, e.g. coping X 0.0 with
                    ' LeftBeamOffset 2.5 gives center X 2.5.
                    BeamList(intLoop).CenterPt.X = leftElements.UpperCopingPt.X + meData.Beams.LeftBeamOffset
                Else
                    ' Interior beams: one beam count minus one is the last index, which is handled
                    ' in the Else branch.
                    If intLoop > 0 And intLoop <> meData.Beams.NumberOfBeams - 1 Then
                        'We have other beams than just the first and second ones now

                        'any beam that's not the last one

                        If meData.Beams.ConstantBeamSpacing Then
                            ' Constant spacing measures from beam 0, so rounding does not
                            ' accumulate from beam to beam.
                            BeamList(intLoop).CenterPt.X = BeamList(0).CenterPt.X + (intLoop * beamSpacing)
                        Else
                            ' Variable spacing is cumulative: BeamSpacings(i - 1) is the gap
                            ' between beam i - 1 and beam i, so entries must be listed left to
                            ' right.
                            BeamList(intLoop).CenterPt.X = BeamList(intLoop - 1).CenterPt.X + meData.Beams.BeamSpacings(intLoop - 1).Value
                        End If

                    Else
                        If intLoop = meData.Beams.NumberOfBeams - 1 Then
                            'LAST BEAM (rgt side).  

                            'Constant Spacing between beams
                            If meData.Beams.ConstantBeamSpacing Then
                                ' Ties the last beam to the full beamToBeamWidth, the same value
                                ' (N - 1) * beamSpacing would give.
                                BeamList(intLoop).CenterPt.X = BeamList(0).CenterPt.X + beamToBeamWidth
                            Else
                                BeamList(intLoop).CenterPt.X = BeamList(intLoop - 1).CenterPt.X + meData.Beams.BeamSpacings(intLoop - 1).Value
                            End If

                        End If
                    End If
                End If

                ' Rounding to six places lets the exact comparison with midBreakPt.X further down
                ' match despite small floating-point sums.
                BeamList(intLoop).CenterPt.X = System.Math.Round(BeamList(intLoop).CenterPt.X, 6)

                ' Top corners sit half the beam width either side of the center. Their Y values
                ' are set provisionally from the center's current Y, and the zone branches below
                ' overwrite them.
                BeamList(intLoop).TopLeftPt.X = BeamList(intLoop).CenterPt.X - BeamList(intLoop).Beam.Width / 2
                BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y
                BeamList(intLoop).TopRightPt.X = BeamList(intLoop).CenterPt.X + BeamList(intLoop).Beam.Width / 2
                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).CenterPt.Y


                'Figure beam defs

                If BeamList(intLoop).CenterPt.X < leftElements.UpperBreakPt.X And meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") Then
                    'left sidewalk IS NOT RAISED


                    'Beams on One slope from Coping to and under Left Cant

                    BeamList(intLoop).CenterPt.Y = leftElements.UpperCopingPt.Y + ((BeamList(intLoop).CenterPt.X - leftElements.UpperCopingPt.X) * leftElements.sidewalkSlope) - meData.Slab.SlabThickness

                    'If we're on the 0 Elev. or equal or we sidewalk and deck are on equal slopes
                    If leftElements.sidewalkSlope = 0.0# Then
                        ' Flat sidewalk slope: the left corner sits at the center elevation. This
                        ' zone covers centers left of the left upper break with a non-raised
                        ' sidewalk, where the center elevation is the coping elevation carried
                        ' along the sidewalk slope less slab thickness.
                        BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y

                    ElseIf leftElements.sidewalkSlope > 0.0# Then
                        ' Rising slope: the left corner is lower, e.g. width 2.0 and slope 0.02
                        ' puts it 0.02 below center, and the center drops to it.
                        BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * leftElements.sidewalkSlope)
                        BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y
                    Else
                        ' Falling slope: the left corner is higher than center, so the center is
                        ' kept until the right corner is known.
                        BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * leftElements.sidewalkSlope)
                    End If

                    ' get top right point for place sidewalk beams
                    If BeamList(intLoop).TopRightPt.X <= leftElements.UpperBreakPt.X Then
                        ' The whole beam top lies left of the break, so both corners follow the
                        ' sidewalk slope.
                        If leftElements.sidewalkSlope = 0.0# Then
                            BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).CenterPt.Y
                        ElseIf leftElements.sidewalkSlope > 0.0# Then
                            ' Right corner = left corner + width * slope, e.g. 9.29 + 2.0 * 0.02 =
                            ' 9.33; the center already holds the lower left corner.
                            BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * leftElements.sidewalkSlope)
                        Else
                            ' With a falling slope this right corner is the lower one.
                            BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * leftElements.sidewalkSlope)
                            ' The center takes the lower right corner.
                            BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y
                        End If

                    Else
                        ' The beam straddles the break, so the right corner is measured on the
                        ' deck slope from the left lower break point.
                        sidewalkHt = BeamList(intLoop).TopRightPt.X - leftElements.LowerBreakPt.X
                        ' E.g. lower break (10.0, 9.5), corner X 11.0 and deck slope -0.02 gives
                        ' 9.48.
                        BeamList(intLoop).TopRightPt.Y = leftElements.LowerBreakPt.Y + (sidewalkHt * leftElements.deckSlope)

                        ' The center is never left above the break elevation.
                        If leftElements.LowerBreakPt.Y < BeamList(intLoop).CenterPt.Y Then
                            BeamList(intLoop).CenterPt.Y = leftElements.LowerBreakPt.Y
                        End If

                        ' Finally the center drops to whichever top corner is lower.
                        If BeamList(intLoop).TopRightPt.Y < BeamList(intLoop).CenterPt.Y Or BeamList(intLoop).TopLeftPt.Y < BeamList(intLoop).CenterPt.Y Then

                            If BeamList(intLoop).TopRightPt.Y < BeamList(intLoop).TopLeftPt.Y Then
                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y
                            Else
                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y
                            End If

                        End If

                    End If


                ElseIf BeamList(intLoop).CenterPt.X < leftElements.UpperBreakPt.X And meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") = False Then
                    'Left Sidewalk IS RAISED

                    BeamList(intLoop).CenterPt.Y = leftElements.UpperCopingPt.Y + ((BeamList(intLoop).CenterPt.X - leftElements.UpperCopingPt.X) * leftElements.deckSlope) - meData.Slab.SlabThickness

                    'If we're on the 0 Elev. or equal or we sidewalk and deck are on equal slopes
                    If leftElements.deckSlope = 0.0# Then
                        ' Raised left sidewalk: the center is carried from the coping along the
                        ' deck slope instead of the sidewalk slope. With a flat deck only the left
                        ' corner is refreshed here.
                        BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y

                    ElseIf leftElements.deckSlope > 0.0# Then
                        ' Rising deck slope: both corners are set in this branch, and the center
                        ' takes the lower left corner.
                        BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * leftElements.deckSlope)
                        BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y
                        BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * leftElements.deckSlope)
                    Else

                        ' Falling deck slope: the right corner is lower and becomes the center.
                        BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * leftElements.deckSlope)
                        BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * leftElements.deckSlope)
                        BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y
                    End If

                Else

                    ' For beam between break edge of the pavement to sidewalk
                    If BeamList(intLoop).CenterPt.X > leftElements.UpperBreakPt.X And BeamList(intLoop).CenterPt.X < midBreakPt.X Then

                        ' Centers between the left upper break and the median are measured from
                        ' the left upper break along the left deck slope, e.g. break (5.0, 10.0),
                        ' center X 8.0, slope -0.02, slab 0.75 gives 10.0 - 0.06 - 0.75 = 9.19.
                        BeamList(intLoop).CenterPt.Y = leftElements.UpperBreakPt.Y + ((BeamList(intLoop).CenterPt.X - leftElements.UpperBreakPt.X) * leftElements.deckSlope) - meData.Slab.SlabThickness

                        ' Same three slope cases as the sidewalk zone, here using the left deck
                        ' slope.
                        If leftElements.deckSlope = 0.0# Then
                            BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y

                        ElseIf leftElements.deckSlope > 0.0# Then
                            BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * leftElements.deckSlope)
                            BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y
                        Else
                            BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * leftElements.deckSlope)
                        End If

                        ' The beam top stays left of the median, so a single slope covers both
                        ' corners.
                        If BeamList(intLoop).TopRightPt.X <= midBreakPt.X Then

                            If leftElements.deckSlope = 0.0# Then
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).CenterPt.Y
                            ElseIf leftElements.deckSlope > 0.0# Then
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * leftElements.deckSlope)
                            Else
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * leftElements.deckSlope)
                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y
                            End If

                        Else ' allows slope thru median
                            ' The beam crosses the median, so each corner is measured from
                            ' midLowerBreakPt on its own side's deck slope.
                            BeamList(intLoop).TopLeftPt.Y = midLowerBreakPt.Y - ((midLowerBreakPt.X - BeamList(intLoop).TopLeftPt.X) * leftElements.deckSlope)
                            ' Multiplying by -1 makes this midLowerBreakPt.Y + distance * right
                            ' deck slope.
                            BeamList(intLoop).TopRightPt.Y = midLowerBreakPt.Y - ((BeamList(intLoop).TopRightPt.X - midLowerBreakPt.X) * rightElements.deckSlope * -1)

                            ' The center drops to the lower of the two median-side corners.
                            If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopLeftPt.Y Or BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopRightPt.Y Then

                                If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopRightPt.Y Then

                                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y

                                End If

                                If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopLeftPt.Y Then

                                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y

                                End If

                            End If


                        End If

                        ' The left corner reaches back past the left lower break, so its elevation
                        ' is recomputed on the left sidewalk slope from that break.
                        If BeamList(intLoop).TopLeftPt.X < leftElements.LowerBreakPt.X Then
                            sidewalkHt = leftElements.LowerBreakPt.X - BeamList(intLoop).TopLeftPt.X

                            BeamList(intLoop).TopLeftPt.Y = leftElements.LowerBreakPt.Y - (sidewalkHt * leftElements.sidewalkSlope)

                            ' After the recompute the center is clamped again so it does not sit
                            ' above either corner.
                            If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopRightPt.Y Then

                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y

                            End If

                            If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopLeftPt.Y Then

                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y

                            End If

                        End If


                    ElseIf BeamList(intLoop).CenterPt.X > midBreakPt.X And BeamList(intLoop).CenterPt.X < rightElements.UpperBreakPt.X Then
                        ' for beams  between midbreakpt and rightbreakbreakpt

                        BeamList(intLoop).CenterPt.Y = rightElements.UpperBreakPt.Y - ((rightElements.UpperBreakPt.X - BeamList(intLoop).CenterPt.X) * rightElements.deckSlope) - meData.Slab.SlabThickness

                        ' Centers between the median and the right upper break are measured back
                        ' from the right upper break along the right deck slope; a flat slope puts
                        ' the left corner at center.
                        If rightElements.deckSlope = 0.0# Then
                            BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y

                        ElseIf rightElements.deckSlope > 0.0# Then
                            ' Rising slope: the left corner is lower and the center takes it.
                            BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * rightElements.deckSlope)
                            BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y
                        Else
                            BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * rightElements.deckSlope)
                        End If

                        ' The beam top stays right of the median, so the right deck slope covers
                        ' both corners.
                        If BeamList(intLoop).TopLeftPt.X > midBreakPt.X Then

                            If rightElements.deckSlope = 0.0# Then
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).CenterPt.Y
                            ElseIf rightElements.deckSlope > 0.0# Then
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * rightElements.deckSlope)
                            Else
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * rightElements.deckSlope)
                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y
                            End If

                        Else ' allows sloping thru the median
                            ' The beam crosses the median: horizontal distances are taken from
                            ' midBreakPt.X while elevations start from midLowerBreakPt.Y.
                            BeamList(intLoop).TopLeftPt.Y = midLowerBreakPt.Y - ((midBreakPt.X - BeamList(intLoop).TopLeftPt.X) * leftElements.deckSlope)
                            BeamList(intLoop).TopRightPt.Y = midLowerBreakPt.Y - ((BeamList(intLoop).TopRightPt.X - midBreakPt.X) * rightElements.deckSlope * -1)

                            ' The center drops to the lower of the two corners.
                            If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopLeftPt.Y Or BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopRightPt.Y Then

                                If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopRightPt.Y Then

                                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y

                                End If

                                If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopLeftPt.Y Then

                                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y

                                End If

                            End If

                        End If

                        ' The right corner passes the right lower break, so it is recomputed on
                        ' the right sidewalk slope from that break.
                        If BeamList(intLoop).TopRightPt.X > rightElements.LowerBreakPt.X Then
                            sidewalkHt = BeamList(intLoop).TopRightPt.X - rightElements.LowerBreakPt.X

                            BeamList(intLoop).TopRightPt.Y = rightElements.LowerBreakPt.Y + (sidewalkHt * rightElements.sidewalkSlope)

                            ' The center is clamped again after the right corner changes.
                            If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopRightPt.Y Then

                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y

                            End If

                            If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopLeftPt.Y Then

                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y

                            End If

                        End If

                    Else
                        'Check if center of the beam is between RtBreak and right fascia

                        If BeamList(intLoop).CenterPt.X > rightElements.UpperBreakPt.X And meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") Then
                            'Right sidewalk IS NOT RAISED

                            'Beams on One slope from Coping to and under Right Cant

                            BeamList(intLoop).CenterPt.Y = rightElements.UpperCopingPt.Y - ((rightElements.UpperCopingPt.X - BeamList(intLoop).CenterPt.X) * rightElements.sidewalkSlope) - meData.Slab.SlabThickness

                            'If we're on the 0 Elev. or equal or we sidewalk and deck are on equal slopes
                            If rightElements.sidewalkSlope = 0.0# Then
                                ' Non-raised right sidewalk: the center is carried back from the
                                ' right coping along the right sidewalk slope. The right corner is
                                ' set first, mirroring the left-side logic.
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).CenterPt.Y
                            ElseIf rightElements.sidewalkSlope > 0.0# Then
                                ' Rising slope: the right corner is higher than center, so the
                                ' center waits for the left corner.
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).CenterPt.Y + ((BeamList(intLoop).Beam.Width / 2) * rightElements.sidewalkSlope)
                            Else
                                ' Falling slope: the right corner is the lower one and becomes the
                                ' center.
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).CenterPt.Y + ((BeamList(intLoop).Beam.Width / 2) * rightElements.sidewalkSlope)
                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y
                            End If

                            ' get top left point for place sidewalk beams
                            If BeamList(intLoop).TopLeftPt.X > rightElements.UpperBreakPt.X Then
                                ' The whole beam top lies right of the break, so both corners
                                ' follow the sidewalk slope.
                                If rightElements.sidewalkSlope = 0.0# Then
                                    BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y
                                ElseIf rightElements.sidewalkSlope > 0.0# Then
                                    ' Rising slope: the left corner is lower and becomes the
                                    ' center.
                                    BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).TopRightPt.Y - (BeamList(intLoop).Beam.Width * rightElements.sidewalkSlope)
                                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y
                                Else
                                    BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).TopRightPt.Y - (BeamList(intLoop).Beam.Width * rightElements.sidewalkSlope)
                                End If
                            Else
                                ' The beam straddles the right break, so the left corner is
                                ' measured on the right deck slope from the right lower break.
                                sidewalkHt = rightElements.LowerBreakPt.X - BeamList(intLoop).TopLeftPt.X
                                BeamList(intLoop).TopLeftPt.Y = rightElements.LowerBreakPt.Y - (sidewalkHt * rightElements.deckSlope)

                                ' The center is never left above the right break elevation.
                                If rightElements.LowerBreakPt.Y < BeamList(intLoop).CenterPt.Y Then
                                    BeamList(intLoop).CenterPt.Y = rightElements.LowerBreakPt.Y
                                End If

                                ' The center drops to whichever top corner is lower.
                                If BeamList(intLoop).TopRightPt.Y < BeamList(intLoop).CenterPt.Y Or BeamList(intLoop).TopLeftPt.Y < BeamList(intLoop).CenterPt.Y Then

                                    If BeamList(intLoop).TopRightPt.Y < BeamList(intLoop).TopLeftPt.Y Then
                                        BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y
                                    Else
                                        BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y
                                    End If
                                End If

                            End If

                        ElseIf BeamList(intLoop).CenterPt.X > rightElements.UpperBreakPt.X And meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") = False Then
                            'Right Sidewalk IS RAISED

                            BeamList(intLoop).CenterPt.Y = rightElements.UpperCopingPt.Y + ((BeamList(intLoop).CenterPt.X - rightElements.UpperCopingPt.X) * rightElements.deckSlope) - meData.Slab.SlabThickness

                            'If we're on the 0 Elev. or equal or we sidewalk and deck are on equal slopes
                            If rightElements.deckSlope = 0.0# Then
                                ' Raised right sidewalk: the center follows the right deck slope
                                ' from the right coping; with a flat slope only the left corner is
                                ' refreshed.
                                BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y

                            ElseIf rightElements.deckSlope > 0.0# Then
                                ' Rising slope: both corners are set here, and the center takes
                                ' the lower left corner.
                                BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * rightElements.deckSlope)
                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * rightElements.deckSlope)
                            Else

                                ' Falling slope: the right corner is lower and becomes the center.
                                BeamList(intLoop).TopLeftPt.Y = BeamList(intLoop).CenterPt.Y - ((BeamList(intLoop).Beam.Width / 2) * rightElements.deckSlope)
                                BeamList(intLoop).TopRightPt.Y = BeamList(intLoop).TopLeftPt.Y + (BeamList(intLoop).Beam.Width * rightElements.deckSlope)
                                BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y
                            End If
                        Else

                            'Beams Center     
                            If BeamList(intLoop).CenterPt.X = midBreakPt.X Then
                                'beams on median break from single slope
                                BeamList(intLoop).CenterPt.Y = midLowerBreakPt.Y

                                ' A center exactly on the median break sits at midLowerBreakPt,
                                ' with each corner half a width away on its own side's deck slope.
                                ' A center exactly on either upper break matches no branch here
                                ' and keeps its Y values.
                                BeamList(intLoop).TopLeftPt.Y = midLowerBreakPt.Y - ((BeamList(intLoop).Beam.Width / 2) * leftElements.deckSlope)
                                BeamList(intLoop).TopRightPt.Y = midLowerBreakPt.Y + ((BeamList(intLoop).Beam.Width / 2) * rightElements.deckSlope)

                                ' The center is clamped to the lower corner.
                                If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopLeftPt.Y Then

                                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopLeftPt.Y

                                End If

                                If BeamList(intLoop).CenterPt.Y > BeamList(intLoop).TopRightPt.Y Then

                                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).TopRightPt.Y

                                End If

                            End If
                        End If
                    End If
                End If

                'Figure height
                If meData.Beams.BeamType.ToLower.Contains("concrete") Then


                    'Calculate using data from the Concrete Beam Standards setting sheet.

                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).CenterPt.Y - meSettings.beamstandardsField.BuildUp
                    ' For concrete beams the center is first lowered by the build-up. The bottom
                    ' flange points then sit Height - BottomFlangeHeight below it, e.g. 54 - 8 =
                    ' 46.
                    BeamList(intLoop).BottomLeftFlangePt.Y = BeamList(intLoop).CenterPt.Y - (BeamList(intLoop).Beam.Height - BeamList(intLoop).Beam.BottomFlangeHeight)
                    ' Bottom flange corners sit half the bottom width either side of the center.
                    BeamList(intLoop).BottomLeftFlangePt.X = BeamList(intLoop).CenterPt.X - (BeamList(intLoop).Beam.BottomWidth / 2)
                    BeamList(intLoop).BottomRightFlangePt.Y = BeamList(intLoop).CenterPt.Y - (BeamList(intLoop).Beam.Height - BeamList(intLoop).Beam.BottomFlangeHeight)
                    BeamList(intLoop).BottomRightFlangePt.X = BeamList(intLoop).CenterPt.X + (BeamList(intLoop).Beam.BottomWidth / 2)

                ElseIf meData.Beams.BeamType.ToLower.Contains("steel girder") Then
                    ' Steel girders drop by BeamDrop, the slab thickness set in
                    ' PopulateSteelGirderList. Beam types containing neither text get no height
                    ' adjustment.
                    BeamList(intLoop).CenterPt.Y = BeamList(intLoop).CenterPt.Y - BeamList(intLoop).BeamDrop
                End If

            Next

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.CalcBeamKeyPoints routine" & vbLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Places steel girders: sets center X as CalcBeamKeyPoints does, and sets center Y as deck
    ''' elevation minus BeamDrop. It then builds a level cell top line widened by the girder lip,
    ''' and finds the girder's top corners where 45-degree rays from that line meet bottomSlabLines.
    ''' </summary>
    Private Sub CalcSteelGirderKeyPoints()

        Dim startBcomPt As cPoint2D = New cPoint2D
        Dim endBcomPt As cPoint2D
        Dim rightBcomPt As cPoint2D
        Dim arrayPts(1) As cPoint2D

        Dim intLoop As Integer
        Dim intPos As Integer
        Dim flangeHalf As Double

        Try

            Dim beamSpacing As Double

            ' Same spacing rule as CalcBeamKeyPoints; it is only read for interior beams under
            ' constant spacing.
            beamSpacing = beamToBeamWidth / (meData.Beams.NumberOfBeams - 1)

            For intLoop = 0 To meData.Beams.NumberOfBeams - 1

                If intLoop = 0 Then
                    BeamList(intLoop).CenterPt.X = leftElements.UpperCopingPt.X + meData.Beams.LeftBeamOffset
                    ' intPos picks the SteelGirders entry whose flange thickness is used below: 0
                    ' for the left fascia, 1 for interior beams, 2 for the last beam.
                    intPos = 0
                Else
                    If intLoop > 0 And intLoop <> meData.Beams.NumberOfBeams - 1 Then
                        'We have other beams than just the first and second ones now

                        'any beam that's not the last one

                        If meData.Beams.ConstantBeamSpacing Then
                            BeamList(intLoop).CenterPt.X = BeamList(0).CenterPt.X + (intLoop * beamSpacing)
                        Else
                            BeamList(intLoop).CenterPt.X = BeamList(intLoop - 1).CenterPt.X + meData.Beams.BeamSpacings(intLoop - 1).Value
                        End If
                        intPos = 1

                    Else
                        If intLoop = meData.Beams.NumberOfBeams - 1 Then
                            'LAST BEAM (rgt side).  

                            'Constant Spacing between beams
                            If meData.Beams.ConstantBeamSpacing Then
                                BeamList(intLoop).CenterPt.X = BeamList(0).CenterPt.X + beamToBeamWidth
                            Else
                                BeamList(intLoop).CenterPt.X = BeamList(intLoop - 1).CenterPt.X + meData.Beams.BeamSpacings(intLoop - 1).Value
                            End If

                            intPos = 2

                        End If
                    End If
                End If

                ' BeamList.Length - 1 equals the last index once PopulateSteelGirderList has sized
                ' the array to the beam count.
                If intLoop = 0 Then
                    flangeHalf = meData.Beams.SteelGirders(0).TopFlangeWidth / 2
                ElseIf intLoop > 0 And intLoop < BeamList.Length - 1 Then
                    flangeHalf = meData.Beams.SteelGirders(1).TopFlangeWidth / 2
                Else 'last beam.
                    flangeHalf = meData.Beams.SteelGirders(2).TopFlangeWidth / 2
                End If

                ' Cell points extend past the flange by the lip on each side, e.g. center 10.0,
                ' flange width 1.5, lip 0.25 gives 9.0 and 11.0.
                BeamList(intLoop).TopLeftCellPt.X = (BeamList(intLoop).CenterPt.X - flangeHalf) - meSettings.beamstandardsField.SteelGirderLip
                BeamList(intLoop).TopRightCellPt.X = (BeamList(intLoop).CenterPt.X + flangeHalf) + meSettings.beamstandardsField.SteelGirderLip


                'Figure beam defs

                '-----------------------------------------------------
                'If center of the beam is between Left Fascia and lower break
                If BeamList(intLoop).CenterPt.X < leftElements.UpperBreakPt.X Then

                    ' The strict < and > tests in this chain leave centers exactly on the left
                    ' upper, median or right upper break to the equality tests at its end. A
                    ' center matching none of those keeps its previous Y.
                    If meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") Then
                        'left sidewalk IS NOT RAISED
                        BeamList(intLoop).CenterPt.Y = leftElements.UpperCopingPt.Y + ((BeamList(intLoop).CenterPt.X - leftElements.UpperCopingPt.X) * leftElements.sidewalkSlope) - BeamList(intLoop).BeamDrop

                    Else
                        'Left Sidewalk IS RAISED
                        BeamList(intLoop).CenterPt.Y = leftElements.UpperCopingPt.Y + ((BeamList(intLoop).CenterPt.X - leftElements.UpperCopingPt.X) * leftElements.deckSlope) - BeamList(intLoop).BeamDrop
                    End If

                    '-----------------------------------------------------
                    'If center of the beam is between Upper Break and Med Upper Break
                ElseIf BeamList(intLoop).CenterPt.X > leftElements.UpperBreakPt.X And BeamList(intLoop).CenterPt.X < midBreakPt.X Then
                    ' The center is measured from the left upper break along the left deck slope,
                    ' less BeamDrop.
                    BeamList(intLoop).CenterPt.Y = leftElements.UpperBreakPt.Y + ((BeamList(intLoop).CenterPt.X - leftElements.UpperBreakPt.X) * leftElements.deckSlope) - BeamList(intLoop).BeamDrop

                    'If center of the beam is between Med Upper Break and Right Upper Break
                ElseIf BeamList(intLoop).CenterPt.X > midBreakPt.X And BeamList(intLoop).CenterPt.X < rightElements.UpperBreakPt.X Then
                    'Use Upper break points because girder is vert under Upper Break and is same drop each side of Upper Break 
                    BeamList(intLoop).CenterPt.Y = (rightElements.UpperBreakPt.Y - ((rightElements.UpperBreakPt.X - BeamList(intLoop).CenterPt.X) * rightElements.deckSlope)) - BeamList(intLoop).BeamDrop

                    '-----------------------------------------------------
                    'If center of the beam is between Right Upper Break and Right Fascia
                ElseIf BeamList(intLoop).CenterPt.X > rightElements.UpperBreakPt.X Then
                    If meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") Then
                        'Right sidewalk IS NOT RAISED
                        BeamList(intLoop).CenterPt.Y = rightElements.UpperCopingPt.Y - ((rightElements.UpperCopingPt.X - BeamList(intLoop).CenterPt.X) * rightElements.sidewalkSlope) - BeamList(intLoop).BeamDrop

                    Else
                        'Right Sidewalk IS RAISED
                        BeamList(intLoop).CenterPt.Y = rightElements.UpperCopingPt.Y - ((rightElements.UpperCopingPt.X - BeamList(intLoop).CenterPt.X) * rightElements.deckSlope) - BeamList(intLoop).BeamDrop
                    End If

                ElseIf BeamList(intLoop).CenterPt.X = leftElements.LowerBreakPt.X Then
                    'If center of the beam is at Left Lower Break
                    BeamList(intLoop).CenterPt.Y = leftElements.UpperBreakPt.Y - BeamList(intLoop).BeamDrop

                ElseIf BeamList(intLoop).CenterPt.X = midBreakPt.X Then
                    'If center of the beam is at Median Break
                    BeamList(intLoop).CenterPt.Y = midBreakPt.Y - BeamList(intLoop).BeamDrop

                ElseIf BeamList(intLoop).CenterPt.X = rightElements.LowerBreakPt.X Then
                    'If center of the beam is at Right Lower Break
                    BeamList(intLoop).CenterPt.Y = rightElements.UpperBreakPt.Y - BeamList(intLoop).BeamDrop

                ElseIf BeamList(intLoop).CenterPt.X = leftElements.UpperCopingPt.X Then
                    'If center of the beam is at Upper Coping
                    BeamList(intLoop).CenterPt.Y = leftElements.UpperCopingPt.Y - BeamList(intLoop).BeamDrop

                ElseIf BeamList(intLoop).CenterPt.X = rightElements.UpperCopingPt.X Then
                    'If center of the beam is at Upper Coping
                    BeamList(intLoop).CenterPt.Y = rightElements.UpperCopingPt.Y - BeamList(intLoop).BeamDrop
                End If


                ' The cell line sits one top-flange thickness below the girder center point, using
                ' the girder definition chosen by intPos.
                BeamList(intLoop).TopLeftCellPt.Y = BeamList(intLoop).CenterPt.Y - meData.Beams.SteelGirders(intPos).TopFlangeThickness
                ' Both cell points share one elevation, so the cell top line is level.
                BeamList(intLoop).TopRightCellPt.Y = BeamList(intLoop).TopLeftCellPt.Y


                ' assign left or right grade points for use in the beam standard symbol cell

                'find point on top of the Beam as per Left and Right Grade top of the BeamList(intLoop)

                'Left/Right Top
                'The Grade results are ok - the Presentation of it is not.

                'Reset Array
                ReDim arrayPts(1)
                ' New point objects are built from the cell corners to serve as ray origins.
                startBcomPt = New cPoint2D(BeamList(intLoop).TopLeftCellPt.X, BeamList(intLoop).TopLeftCellPt.Y)
                endBcomPt = New cPoint2D(BeamList(intLoop).TopRightCellPt.X, BeamList(intLoop).TopRightCellPt.Y)

                ' Either returned entry can be Nothing when its ray meets no slab line, or the
                ' whole result can be Nothing after an error.
                arrayPts = GetIntersectionPoints(startBcomPt, endBcomPt, bottomSlabLines)

                'Set the Beam element top left/right points
                If arrayPts IsNot Nothing Then
                    ' The top corners are only overwritten when an intersection was found;
                    ' otherwise they keep their earlier values.
                    If arrayPts(0) IsNot Nothing Then
                        BeamList(intLoop).TopLeftPt.X = CDbl(arrayPts(0).X)
                        BeamList(intLoop).TopLeftPt.Y = CDbl(arrayPts(0).Y)
                    End If
                    If arrayPts(1) IsNot Nothing Then
                        BeamList(intLoop).TopRightPt.X = CDbl(arrayPts(1).X)
                        BeamList(intLoop).TopRightPt.Y = CDbl(arrayPts(1).Y)
                    End If
                End If

            Next intLoop

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.CalcBeamKeyPoints routine" & vbLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Casts one 45-degree ray up-left from leftPt1 and one up-right from rightPt1, and returns the
    ''' first crossing each makes with the given lines as a two-element array {left, right}.
    ''' </summary>
    Private Function GetIntersectionPoints(ByVal leftPt1 As cPoint2D, ByVal rightPt1 As cPoint2D, _
                                   ByRef lines() As cLine) As cPoint2D()

        Dim leftPt2 As New cPoint2D
        Dim rightPt2 As New cPoint2D
        Dim ln1 As New cLine
        Dim ln2 As New cLine

        Dim leftPt As New cPoint2D
        Dim rightPt As New cPoint2D

        Dim leftIntersect As Boolean = False
        Dim rightIntersect As Boolean = False

        Try


            ' The left ray rises 100 units for every 100 units left, e.g. from (10, 5) to (-90,
            ' 105).
            leftPt2.X = leftPt1.X - 100
            leftPt2.Y = leftPt1.Y + 100
            ln1 = New cLine(leftPt1, leftPt2)

            ' The right ray mirrors it, rising while moving right.
            rightPt2.X = rightPt1.X + 100
            rightPt2.Y = rightPt1.Y + 100
            ln2 = New cLine(rightPt1, rightPt2)

            ' Lines are tried in array order and the first crossing on each side is kept, which is
            ' not necessarily the nearest one.
            For Each ln As cLine In lines

                If leftIntersect = False Then
                    ' While no hit has been found, leftPt holds the latest result, so a side that
                    ' never crosses ends as Nothing. If lines is empty the loop never runs and
                    ' both entries stay as the freshly constructed points.
                    leftPt = LinesCross(ln1, ln)
                    If leftPt IsNot Nothing Then
                        leftIntersect = True
                    End If
                End If

                If rightIntersect = False Then
                    rightPt = LinesCross(ln2, ln)
                    If rightPt IsNot Nothing Then
                        rightIntersect = True
                    End If
                End If

                'No 'Exit For' here: every line in the array must be checked,
                'including the last one

            Next

            ReDim GetIntersectionPoints(1)

            'Set functions intersect points
            GetIntersectionPoints = New cPoint2D() {leftPt, rightPt}


        Catch ex As Exception

            MsgBox("Error in MicroStationElements.GetIntersectionPoints routine" & vbLf & ex.Message)
            ' Returning Nothing on failure lets the caller skip setting the top corners.
            GetIntersectionPoints = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Draws the profile grade line through pglPts on the major centerline level of the active
    ''' model. Returns True once the element is added, and False, the function's default, when
    ''' anything throws.
    ''' </summary>
    Friend Function drawPGL() As Boolean
        Dim pgl As LineElement

        Try

            ' No template element is passed, so the line takes its symbology from the active
            ' settings until the level is assigned below.
            pgl = oMSApp.CreateLineElement1(Nothing, pglPts)
            ' The level is looked up in the active design file's Levels collection using the
            ' MajorCenterlineLevel setting; a missing level throws and is reported below.
            pgl.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.MajorCenterlineLevel)
            oMSApp.ActiveModelReference.AddElement(pgl)
            ' Set only after AddElement succeeds.
            drawPGL = True

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.drawPGL routine" & vbLf & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.ApplicationModal, Nothing)

        End Try
    End Function

End Class
