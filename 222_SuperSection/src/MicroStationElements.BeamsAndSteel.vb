' Draws a bridge superstructure cross section into the active MicroStation model: beam or girder
' cells, the deck underside lines that join them, V-groove cells at the two deck ends, and the
' slab's main and longitudinal reinforcing. drawBeams places one cell per BeamList entry.
' connectBeams (concrete beams) or connectGirders (steel girders) then joins the left coping, each
' beam top and the right coping, calling placeVGroove at both outer ends. drawMainSteel builds the
' upper and lower bar polylines, stores their segments in upperSteelLines and lowerSteelLines, and
' records the outer bar points in leftElements and rightElements. drawLongitudinalSteel intersects
' vertical lines with upperSteelLines, so drawMainSteel must run before it.
Option Strict Off
Option Explicit On

Partial Friend Class MicroStationElements

    ''' <summary>
    ''' Walks BeamList in index order, so index 0 is the left beam and the last index the right
    ''' beam. The cell placed for each entry depends on whether meData.Beams.BeamType contains
    ''' "concrete" or "steel girder"; any other type places nothing.
    ''' </summary>
    Friend Function drawBeams() As Boolean


        vw = oMSApp.ActiveDesignFile.Views(1)

        Dim barScale As MicroStationDGN.Point3d
        Dim BeamCell As MicroStationDGN.CellElement
        Dim tempLine As MicroStationDGN.LineElement

        barScale.X = 1.0#
        barScale.Y = 1.0#
        barScale.Z = 1.0#

        BeamCell = Nothing

        Dim i As Integer
        Dim originPt As MicroStationDGN.Point3d
        Dim cellname As String
        Dim rotAng As Double

        For i = 0 To BeamList.Length - 1
            If meData.Beams.BeamType.ToLower.Contains("concrete") = True Then
                cellname = BeamList(i).Beam.CellName
                ' With concrete end diaphragms, the library cell name gets a position suffix. For
                ' four beams, i=0 gives "Fascia" at 0, i=1 and i=2 give "Interior", and i=3 gives
                ' "Fascia" turned by π about Y to mirror it for the right edge. With one beam only
                ' the i=0 branch runs. When this test fails, rotAng keeps its default of zero.
                If meData.Reinforcing.DiaphragmReinforcing.DrawConcrete = True And meData.Options.DiaphragmType.ToLower = "end" Then
                    If i = 0 Then
                        cellname &= "Fascia"
                        rotAng = 0.0#
                    ElseIf i > 0 And i < BeamList.Length - 1 Then
                        cellname &= "Interior"
                        rotAng = 0.0#
                    Else
                        cellname &= "Fascia"
                        rotAng = Math.PI
                    End If
                End If

                Try
                    ' A cell name that is not in the attached library throws here, and the Catch
                    ' reports the name. The cell is stored in BeamList(i).cellID before being
                    ' added to the model.
                    BeamCell = oMSApp.CreateCellElement3(cellname, BeamList(i).CenterPt, True)
                    BeamCell.Rotate(BeamList(i).CenterPt, 0.0#, rotAng, 0.0#)
                    BeamList(i).cellID = BeamCell
                    oMSApp.ActiveModelReference.AddElement(BeamCell)

                    If Not BeamCell Is Nothing Then

                        ' When a beam top corner is above the beam's CenterPt, a vertical
                        ' deck-level line is drawn from the corner's X at CenterPt.Y up to the
                        ' corner. This closes the side of the haunch; each side is tested
                        ' separately.
                        If BeamList(i).TopLeftPt.Y > BeamList(i).CenterPt.Y Then
                            originPt.X = BeamList(i).TopLeftPt.X
                            originPt.Y = BeamList(i).CenterPt.Y
                            tempLine = oMSApp.CreateLineElement2(Nothing, originPt, BeamList(i).TopLeftPt)
                            tempLine.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckLevel)
                            oMSApp.ActiveModelReference.AddElement(tempLine)
                        End If

                        If BeamList(i).TopRightPt.Y > BeamList(i).CenterPt.Y Then
                            originPt.X = BeamList(i).TopRightPt.X
                            originPt.Y = BeamList(i).CenterPt.Y
                            tempLine = oMSApp.CreateLineElement2(Nothing, originPt, BeamList(i).TopRightPt)
                            tempLine.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckLevel)
                            oMSApp.ActiveModelReference.AddElement(tempLine)
                        End If
                    End If

                Catch ex As Exception
                    MessageBox.Show("Could not find cellname: " & cellname)

                End Try
            ElseIf meData.Beams.BeamType.ToLower.Contains("steel girder") = True Then
                '*********************************************************************
                'This is a steel girder concrete deck- turn into cells at beam locations
                '*********************************************************************
                If i = 0 Then
                    'place lh girder
                    Dim leftGirderCell As MicroStationDGN.CellElement = CreateGirderCell(meData.Beams.SteelGirders(0), "leftGirder")
                    ' Move shifts the girder cell by the CenterPt vector. The girder definition
                    ' depends on position: SteelGirders(0) for the first, (1) for interior girders
                    ' and (2) for the last. The generated cell name is written back into
                    ' BeamList(i).Beam.CellName.
                    leftGirderCell.Move(BeamList(i).CenterPt)
                    BeamList(i).Beam.CellName = leftGirderCell.Name
                    oMSApp.ActiveModelReference.AddElement(leftGirderCell)
                ElseIf i > 0 And i < BeamList.Length - 1 Then
                    'place center girder
                    Dim centerGirderCell As MicroStationDGN.CellElement = CreateGirderCell(meData.Beams.SteelGirders(1), "centerGirder")
                    centerGirderCell.Move(BeamList(i).CenterPt)
                    BeamList(i).Beam.CellName = centerGirderCell.Name
                    oMSApp.ActiveModelReference.AddElement(centerGirderCell)
                Else
                    'place rh girder
                    Dim rightGirderCell As MicroStationDGN.CellElement = CreateGirderCell(meData.Beams.SteelGirders(2), "rightGirder")
                    rightGirderCell.Move(BeamList(i).CenterPt)
                    BeamList(i).Beam.CellName = rightGirderCell.Name
                    oMSApp.ActiveModelReference.AddElement(rightGirderCell)
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Draws the deck underside as separate segments: left coping to the first beam, gaps between
    ''' adjacent beams, and last beam to the right coping. It also draws a line across each beam top
    ''' at CenterPt.Y. Because of the loop bound, BeamList needs at least meData.Beams.NumberOfBeams
    ''' entries.
    ''' </summary>
    Friend Function connectBeams() As Boolean
        Dim i As Integer
        Dim conLevel As MicroStationDGN.Level
        Dim hideBeam As Boolean
        Dim conStart, conEnd As MicroStationDGN.Point3d

        Try
            i = 0
            hideBeam = False
            ' With concrete end diaphragms drawn, the between-beam segments go on the hidden deck
            ' level. The two outer coping segments always use the visible deck level.
            If meData.Reinforcing.DiaphragmReinforcing.DrawConcrete = True And meData.Options.DiaphragmType.ToLower = "end" Then
                conLevel = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckHiddenLevel)
            Else
                conLevel = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckLevel)
            End If

            For i = 0 To meData.Beams.NumberOfBeams - 1

                ' The beam-top line runs at the beam's CenterPt height, from its left to its right
                ' top X.
                conStart.X = BeamList(i).TopLeftPt.X
                conStart.Y = BeamList(i).CenterPt.Y
                conEnd.X = BeamList(i).TopRightPt.X
                conEnd.Y = conStart.Y

                ' The first beam also gets the left coping segment and its V-groove. With only one
                ' beam, just this branch runs, so the right coping segment and right V-groove are
                ' not drawn.
                If i = 0 Then
                    makeline(leftElements.LowerCopingPt, BeamList(i).TopLeftPt, oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckLevel), "break")
                    placeVGroove(leftElements.LowerCopingPt, BeamList(i).TopLeftPt, True)

                    If hideBeam = True Then
                        makeline(BeamList(i).TopLeftPt, BeamList(i).TopRightPt, conLevel, "break")
                    Else
                        makeline(conStart, conEnd, oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.beamConcreteHiddenLevel), "beam")
                    End If

                ElseIf i > 0 And i < meData.Beams.NumberOfBeams - 1 Then
                    ' Interior gap segment from the previous beam's top-right corner to this
                    ' beam's top-left corner.
                    makeline(BeamList(i - 1).TopRightPt, BeamList(i).TopLeftPt, conLevel, "break")

                    If hideBeam = True Then
                        makeline(BeamList(i).TopLeftPt, BeamList(i).TopRightPt, conLevel, "break")
                    Else
                        makeline(conStart, conEnd, oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.beamConcreteHiddenLevel), "beam")
                    End If

                ElseIf i = meData.Beams.NumberOfBeams - 1 Then
                    ' The last beam closes the section: gap from the previous beam, then its
                    ' top-right corner to the right lower coping point, with the right V-groove on
                    ' that segment.
                    makeline(BeamList(i - 1).TopRightPt, BeamList(i).TopLeftPt, conLevel, "break")
                    makeline(BeamList(i).TopRightPt, rightElements.LowerCopingPt, oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckLevel), "break")
                    placeVGroove(BeamList(i).TopRightPt, rightElements.LowerCopingPt, False)

                    If hideBeam = True Then
                        makeline(BeamList(i).TopLeftPt, BeamList(i).TopRightPt, conLevel, "break")
                    Else
                        makeline(conStart, conEnd, oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.beamConcreteHiddenLevel), "beam")
                    End If

                End If
            Next

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.connectBeams routine" & vbLf & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Places the V-groove cell on the segment from leftPt to rightPt, at a horizontal distance
    ''' vGroove.Offset in from the coping end, and turns it to the segment slope. Example: leftPt
    ''' (0,0), rightPt (10,-1), Offset 0.5 gives rise -0.1, rotAng ≈ -0.0997 rad and cellPt
    ''' (0.5,-0.05) on the left side. Points sharing X make rise infinite or NaN, because Double
    ''' division does not throw.
    ''' </summary>
    Private Sub placeVGroove(ByVal leftPt As MicroStationDGN.Point3d, ByVal rightPt As MicroStationDGN.Point3d, ByVal leftSide As Boolean)
        Dim vGrooveCell As MicroStationDGN.CellElement
        Dim cellPt As MicroStationDGN.Point3d
        Dim cellname As String
        Try
            Dim xLen As Double = leftPt.X - rightPt.X
            Dim yLen As Double = leftPt.Y - rightPt.Y
            Dim rise As Double = yLen / xLen
            Dim rotAng As Double = System.Math.Atan(rise)
            If leftSide = True Then
                ' Stepping by Offset in X and rise*Offset in Y keeps the cell point on the
                ' segment. The left end moves right from leftPt; the right end moves left from
                ' rightPt.
                cellPt.Y = leftPt.Y + rise * meSettings.SuperSectionSettingsDeckStandardsField.vGroove.Offset
                cellPt.X = leftPt.X + meSettings.SuperSectionSettingsDeckStandardsField.vGroove.Offset
            Else
                cellPt.X = rightPt.X - meSettings.SuperSectionSettingsDeckStandardsField.vGroove.Offset
                cellPt.Y = rightPt.Y - rise * meSettings.SuperSectionSettingsDeckStandardsField.vGroove.Offset
            End If
            cellname = meSettings.SuperSectionSettingsDeckStandardsField.vGroove.CellName
            Try
                vGrooveCell = oMSApp.CreateCellElement3(cellname, cellPt, True)
                ' The right-side cell is first mirrored by π about Y and then turned about Z to
                ' the slope. Reversing these two steps would mirror the slope rotation as well.
                If leftSide = False Then vGrooveCell.Rotate(cellPt, 0, Math.PI, 0)
                vGrooveCell.Rotate(cellPt, 0, 0, rotAng)
                oMSApp.ActiveModelReference.AddElement(vGrooveCell)

            Catch ex As Exception
                MessageBox.Show("Could not find cellname: " & cellname)

            End Try

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.placeVGroove routine" & vbLf & ex.Message, MsgBoxStyle.Exclamation)

        End Try
    End Sub
    ''' <summary>
    ''' The steel-girder form of connectBeams, with every segment on the visible deck level. Each
    ''' girder has a top point (TopLeftPt/TopRightPt) and a cell corner
    ''' (TopLeftCellPt/TopRightCellPt), and short lines join each pair. The outer coping segments
    ''' and V-grooves attach to the cell corners instead.
    ''' </summary>
    Friend Function connectGirders() As Boolean
        Try
            Dim i As Integer = 0
            Dim conLevel As MicroStationDGN.Level
            Dim hideBeam As Boolean = False

            conLevel = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckLevel)

            For i = 0 To meData.Beams.NumberOfBeams - 1

                If i = 0 Then
                    ' The left coping segment ends at the first girder's cell corner, so that
                    ' girder gets no TopLeftPt-to-TopLeftCellPt line.
                    makeline(leftElements.LowerCopingPt, BeamList(i).TopLeftCellPt, oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckLevel), "break")
                    placeVGroove(leftElements.LowerCopingPt, BeamList(i).TopLeftCellPt, True)
                    makeline(BeamList(i).TopRightPt, BeamList(i).TopRightCellPt, conLevel, "break")
                ElseIf i > 0 And i < meData.Beams.NumberOfBeams - 1 Then
                    makeline(BeamList(i - 1).TopRightPt, BeamList(i).TopLeftPt, conLevel, "break")
                    makeline(BeamList(i).TopLeftPt, BeamList(i).TopLeftCellPt, conLevel, "break")
                    makeline(BeamList(i).TopRightPt, BeamList(i).TopRightCellPt, conLevel, "break")
                ElseIf i = meData.Beams.NumberOfBeams - 1 Then
                    makeline(BeamList(i - 1).TopRightPt, BeamList(i).TopLeftPt, conLevel, "break")
                    makeline(BeamList(i).TopLeftPt, BeamList(i).TopLeftCellPt, conLevel, "break")
                    ' The last girder mirrors the first: the right coping segment and V-groove
                    ' start at its TopRightCellPt, with no separate TopRightPt line.
                    placeVGroove(BeamList(i).TopRightCellPt, rightElements.LowerCopingPt, False)
                    makeline(BeamList(i).TopRightCellPt, rightElements.LowerCopingPt, oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.concreteDeckLevel), "break")
                End If
            Next

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.connectBeams routine" & vbLf & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Builds two five-point polylines (upper and lower main bars) through the left coping, left
    ''' break, mid break, right break and right coping points, each offset inward by its cover. When
    ''' drawSteel is False, nothing is drawn, but the segment arrays and mainSteelPt points are
    ''' still filled for later steps.
    ''' </summary>
    Friend Sub drawMainSteel(ByVal drawSteel As Boolean)
        Dim steelPt(4) As MicroStationDGN.Point3d
        Dim mainSteel1 As MicroStationDGN.LineElement

        Dim flatBarCell As Double
        ' On a flat slab the bars move a further BarCellHeight inward: down for the top mat, up
        ' for the bottom mat.
        If meData.Beams.FlatSlab = True Then
            flatBarCell = BarCellHeight
        Else
            flatBarCell = 0
        End If

        'Upper Steel
        steelPt(0).X = leftElements.upperCopingPt.X + meData.Reinforcing.SlabReinforcing.LeftCopingCover
        If meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") Then
            steelPt(0).Y = leftElements.upperCopingPt.Y - meData.Reinforcing.SlabReinforcing.TopCover + meData.Reinforcing.SlabReinforcing.LeftCopingCover * leftElements.sidewalkSlope - flatBarCell
        Else
            steelPt(0).Y = leftElements.upperCopingPt.Y - meData.Reinforcing.SlabReinforcing.TopCover + meData.Reinforcing.SlabReinforcing.LeftCopingCover * leftElements.deckSlope - flatBarCell
        End If
        steelPt(1).X = leftElements.UpperBreakPt.X
        steelPt(1).Y = leftElements.UpperBreakPt.Y - (meData.Reinforcing.SlabReinforcing.TopCover + flatBarCell)
        steelPt(2).X = midBreakPt.X
        steelPt(2).Y = midBreakPt.Y - (meData.Reinforcing.SlabReinforcing.TopCover + flatBarCell)
        steelPt(3).X = rightElements.UpperBreakPt.X
        steelPt(3).Y = rightElements.UpperBreakPt.Y - (meData.Reinforcing.SlabReinforcing.TopCover + flatBarCell)
        ' On the right the cover is measured leftward, so the slope term is subtracted instead of
        ' added.
        steelPt(4).X = rightElements.upperCopingPt.X - meData.Reinforcing.SlabReinforcing.RightCopingCover
        If meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") Then
            steelPt(4).Y = rightElements.upperCopingPt.Y - meData.Reinforcing.SlabReinforcing.TopCover - meData.Reinforcing.SlabReinforcing.RightCopingCover * rightElements.sidewalkSlope - flatBarCell
        Else
            steelPt(4).Y = rightElements.upperCopingPt.Y - meData.Reinforcing.SlabReinforcing.TopCover - meData.Reinforcing.SlabReinforcing.RightCopingCover * rightElements.deckSlope - flatBarCell
        End If

        ' The mainSteelPt values are taken from the upper points before steelPt is reused for the
        ' lower bars.
        leftElements.mainSteelPt = steelPt(0)
        rightElements.mainSteelPt = steelPt(4)

        If drawSteel = True Then
            mainSteel1 = oMSApp.CreateLineElement1(Nothing, steelPt)
            mainSteel1.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.longitudinalRebarLevel)
            oMSApp.ActiveModelReference.AddElement(mainSteel1)
        End If

        ' Segment k joins steelPt(k) and steelPt(k+1), giving four segments per mat.
        ' upperSteelLines is what drawLongitudinalSteel intersects.
        Dim p1, p2 As cPoint2D
        p1 = New cPoint2D(steelPt(0).X, steelPt(0).Y)
        p2 = New cPoint2D(steelPt(1).X, steelPt(1).Y)
        upperSteelLines(0) = New cLine(p1, p2)

        p1.X = steelPt(1).X
        p1.Y = steelPt(1).Y
        p2.X = steelPt(2).X
        p2.Y = steelPt(2).Y
        upperSteelLines(1) = New cLine(p1, p2)

        p1.X = steelPt(2).X
        p1.Y = steelPt(2).Y
        p2.X = steelPt(3).X
        p2.Y = steelPt(3).Y
        upperSteelLines(2) = New cLine(p1, p2)

        p1.X = steelPt(3).X
        p1.Y = steelPt(3).Y
        p2.X = steelPt(4).X
        p2.Y = steelPt(4).Y
        upperSteelLines(3) = New cLine(p1, p2)

        'Lower Steel
        steelPt(0).X = leftElements.lowerCopingPt.X + meData.Reinforcing.SlabReinforcing.LeftCopingCover
        If meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") Then
            steelPt(0).Y = leftElements.lowerCopingPt.Y + meData.Reinforcing.SlabReinforcing.BottomCover + meData.Reinforcing.SlabReinforcing.LeftCopingCover * leftElements.sidewalkSlope + flatBarCell
        Else
            steelPt(0).Y = leftElements.lowerCopingPt.Y + meData.Reinforcing.SlabReinforcing.BottomCover + meData.Reinforcing.SlabReinforcing.LeftCopingCover * leftElements.deckSlope + flatBarCell
        End If
        steelPt(1).X = leftElements.LowerBreakPt.X
        steelPt(1).Y = leftElements.LowerBreakPt.Y + (meData.Reinforcing.SlabReinforcing.BottomCover + flatBarCell)
        steelPt(2).X = midLowerBreakPt.X
        steelPt(2).Y = midLowerBreakPt.Y + (meData.Reinforcing.SlabReinforcing.BottomCover + flatBarCell)
        steelPt(3).X = rightElements.LowerBreakPt.X
        steelPt(3).Y = rightElements.LowerBreakPt.Y + (meData.Reinforcing.SlabReinforcing.BottomCover + flatBarCell)
        steelPt(4).X = rightElements.lowerCopingPt.X - meData.Reinforcing.SlabReinforcing.RightCopingCover
        If meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") Then
            steelPt(4).Y = rightElements.lowerCopingPt.Y + meData.Reinforcing.SlabReinforcing.BottomCover - meData.Reinforcing.SlabReinforcing.RightCopingCover * rightElements.sidewalkSlope + flatBarCell
        Else
            steelPt(4).Y = rightElements.lowerCopingPt.Y + meData.Reinforcing.SlabReinforcing.BottomCover - meData.Reinforcing.SlabReinforcing.RightCopingCover * rightElements.deckSlope + flatBarCell
        End If

        If drawSteel = True Then
            mainSteel1 = oMSApp.CreateLineElement1(Nothing, steelPt)
            mainSteel1.Level = oMSApp.ActiveDesignFile.Levels(meSettings.SuperSectionSettingsSymbologiesField.longitudinalRebarLevel)
            oMSApp.ActiveModelReference.AddElement(mainSteel1)
        End If

        p1 = New cPoint2D(steelPt(0).X, steelPt(0).Y)
        p2 = New cPoint2D(steelPt(1).X, steelPt(1).Y)
        lowerSteelLines(0) = New cLine(p1, p2)
        p1.X = steelPt(1).X
        p1.Y = steelPt(1).Y
        p2.X = steelPt(2).X
        p2.Y = steelPt(2).Y
        lowerSteelLines(1) = New cLine(p1, p2)
        p1.X = steelPt(2).X
        p1.Y = steelPt(2).Y
        p2.X = steelPt(3).X
        p2.Y = steelPt(3).Y
        lowerSteelLines(2) = New cLine(p1, p2)
        p1.X = steelPt(3).X
        p1.Y = steelPt(3).Y
        p2.X = steelPt(4).X
        p2.Y = steelPt(4).Y
        lowerSteelLines(3) = New cLine(p1, p2)
    End Sub
    ''' <summary>
    ''' Places "SS-Rebar" cells across the top mat, from a left bar point to a right bar point. It
    ''' records the spacing and bar count in LongitudinalBarSpacing and in leftElements and
    ''' rightElements. Each cell is placed where a vertical line at the bar's X meets the
    ''' upperSteelLines polyline.
    ''' </summary>
    Friend Sub drawLongitudinalSteel()
        Dim leftSteelPt As MicroStationDGN.Point3d
        ' X is measured from the lower coping point, while Y is measured from the upper coping
        ' point minus TopCover, using the same slope rule as drawMainSteel.
        leftSteelPt.X = leftElements.lowerCopingPt.X + meData.Reinforcing.SlabReinforcing.LeftCopingSteelCover
        If meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") Then
            leftSteelPt.Y = leftElements.upperCopingPt.Y - meData.Reinforcing.SlabReinforcing.TopCover + meData.Reinforcing.SlabReinforcing.LeftCopingSteelCover * leftElements.sidewalkSlope
        Else
            leftSteelPt.Y = leftElements.upperCopingPt.Y - meData.Reinforcing.SlabReinforcing.TopCover + meData.Reinforcing.SlabReinforcing.LeftCopingSteelCover * leftElements.deckSlope
        End If

        Dim rightSteelPt As MicroStationDGN.Point3d
        rightSteelPt.X = rightElements.lowerCopingPt.X - meData.Reinforcing.SlabReinforcing.RightCopingSteelCover
        If meData.Slab.RightSlab.RaisedSidewalk.ToLower.Contains("none") Then
            rightSteelPt.Y = rightElements.upperCopingPt.Y - meData.Reinforcing.SlabReinforcing.TopCover - meData.Reinforcing.SlabReinforcing.RightCopingSteelCover * rightElements.sidewalkSlope
        Else
            rightSteelPt.Y = rightElements.upperCopingPt.Y - meData.Reinforcing.SlabReinforcing.TopCover - meData.Reinforcing.SlabReinforcing.RightCopingSteelCover * rightElements.deckSlope
        End If
        Dim PickPt As MicroStationDGN.Point3d

        Dim rebarCell As MicroStationDGN.CellElement

        Dim BarSpacing As Double

        ' In "numbars" mode, TemperatureSpacing is a bar count and the spacing is width divided by
        ' that count, rounded to a multiple of 1/48 unit. Example: width 30.5 and 20 bars gives
        ' 1.525, then 73.2 + 0.5 = 73.7, CInt gives 74, and 74/48 ≈ 1.5417. The width formula is
        ' correct only when left X ≤ 0 ≤ right X. A count of zero makes CInt throw
        ' OverflowException.
        If meData.Reinforcing.SlabReinforcing.TemperatureSpacingType.ToLower = "numbars" Then
            Dim slabWidth As Double = Math.Abs(leftSteelPt.X) + Math.Abs(rightSteelPt.X)
            Dim actualSpacing As Double = slabWidth / meData.Reinforcing.SlabReinforcing.TemperatureSpacing
            BarSpacing = CInt(actualSpacing * 12.0# * 4.0 + 0.5) / 4 / 12
        Else
            BarSpacing = meData.Reinforcing.SlabReinforcing.TemperatureSpacing
        End If

        LongitudinalBarSpacing = BarSpacing

        leftLongitudinalBar.X = leftSteelPt.X
        leftLongitudinalBar.Y = leftSteelPt.Y
        rightLongitudinalBar.X = rightSteelPt.X
        rightLongitudinalBar.Y = rightSteelPt.Y

        Dim xVal As Double = leftSteelPt.X
        Dim yval As Double = leftSteelPt.Y

        Dim p4, p5 As cPoint2D
        Dim lsIntPt As cPoint2D
        Dim lsPerpLine As cLine


        Dim count
        lsIntPt = New cPoint2D()
        p4 = New cPoint2D()
        p5 = New cPoint2D()

        ' Y values of ±1000 make each probe line vertical and long enough to cross the top mat, as
        ' long as the section lies within that band.
        p4.Y = 1000
        p5.Y = -1000

        count = 0

        ' Bars are placed from left X in steps of BarSpacing while below right X, and then one
        ' more bar sits exactly at right X. Example: -15 to 15 at 1.5 gives 20 loop bars and
        ' count+1 = 21 in total. The last gap is shorter when the width is not a whole multiple of
        ' the spacing. BarSpacing must be positive, because at zero xVal never advances.
        While (xVal >= leftSteelPt.X And xVal < rightSteelPt.X)

            p4.X = xVal         'Setup line through current long. rebar point
            p5.X = p4.X
            lsPerpLine = New cLine(p4, p5)

            lsIntPt = GetComponentIntersectionPoints(lsPerpLine, upperSteelLines)
            PickPt.X = lsIntPt.X
            PickPt.Y = lsIntPt.Y


            Try
                rebarCell = oMSApp.CreateCellElement2("SS-Rebar", PickPt, oMSApp.Point3dFromXYZ(1.0#, 1.0#, 1.0#), True, oMSApp.Matrix3dIdentity)
                ' On a flat slab the rebar cell is flipped by π about X.
                If meData.Beams.FlatSlab = True Then
                    rebarCell.Rotate(PickPt, Math.PI, 0.0#, 0.0#)
                End If

                oMSApp.ActiveModelReference.AddElement(rebarCell)
            Catch ex As Exception
                MessageBox.Show("Could not find cellname: SS-Rebar")

            End Try

            xVal = xVal + BarSpacing
            count = count + 1
        End While
        p4.X = rightSteelPt.X         'Setup line through current long. rebar point
        p5.X = p4.X
        lsPerpLine = New cLine(p4, p5)

        lsIntPt = GetComponentIntersectionPoints(lsPerpLine, upperSteelLines)
        PickPt.X = lsIntPt.X
        PickPt.Y = lsIntPt.Y


        Try
            rebarCell = oMSApp.CreateCellElement2("SS-Rebar", PickPt, oMSApp.Point3dFromXYZ(1.0#, 1.0#, 1.0#), True, oMSApp.Matrix3dIdentity)
            If meData.Beams.FlatSlab = True Then
                rebarCell.Rotate(PickPt, Math.PI, 0.0#, 0.0#)
            End If
            oMSApp.ActiveModelReference.AddElement(rebarCell)
        Catch ex As Exception
            MessageBox.Show("Could not find cellname: SS-Rebar")

        End Try

        ' Both sides receive the same outer point, bar count (loop bars plus the closing bar) and
        ' spacing.
        leftElements.outerLongitudinalSteelPt = leftSteelPt
        leftElements.numberLongitudinalBars = count + 1
        leftElements.longitudinalSpacing = BarSpacing
        rightElements.outerLongitudinalSteelPt = rightSteelPt
        rightElements.numberLongitudinalBars = count + 1
        rightElements.longitudinalSpacing = BarSpacing
    End Sub

End Class
