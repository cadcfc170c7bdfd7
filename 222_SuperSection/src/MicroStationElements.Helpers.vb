' Helper routines for a partial class that drives MicroStation through its COM object model. They
' place a linear dimension by feeding commands and data points to the input queue, then optionally
' overwrite its text. They also build an I-shaped steel girder cell from section dimensions, draw
' lines that bend at the deck break points, look up concrete beam standards by label, set by-level
' symbology, and format decimal feet as feet-inch text. They share the class's oMSApp and
' meSettings fields, and makeline also reads leftElements, rightElements, midBreakPt and
' midLowerBreakPt. The plain classes at the end carry points and settings between routines.
Imports MicroStationDGN

Partial Friend Class MicroStationElements


#Region "Shared Subroutines"

    ''' <summary>
    ''' The style and level are made active first because the dimcreate command draws with the
    ''' active settings. The default text "*" keeps the measured value; any other text replaces it
    ''' once the dimension exists.
    ''' </summary>
    Private Sub CreateDimensionElement1(ByVal startPt As MicroStationDGN.Point3d, ByVal endPt As MicroStationDGN.Point3d, ByVal height As Double, Optional ByVal text As String = "*")
        Try
            Dim dimDef As DimensionStyle
            Dim levelDef As Level
            dimDef = CType(oMSApp.ActiveDesignFile.DimensionStyles, DimensionStyles).Find(meSettings.SuperSectionSettingsSymbologiesField.DimensionStyle)
            levelDef = CType(oMSApp.ActiveDesignFile.Levels, Levels).Find(meSettings.SuperSectionSettingsSymbologiesField.DimensionLevel)
            oMSApp.ActiveSettings.DimensionStyle = dimDef
            oMSApp.ActiveSettings.Level = levelDef
            ' The command is started first, and the key-in then switches it to size mode before
            ' any data points are sent.
            oMSApp.CadInputQueue.SendCommand("dimcreate linear")
            oMSApp.CadInputQueue.SendKeyin("dimcreate linear mode size")
            oMSApp.CadInputQueue.SendDataPoint(startPt)
            oMSApp.CadInputQueue.SendDataPoint(endPt)
            Dim tempPt As MicroStationDGN.Point3d
            tempPt.X = startPt.X
            ' The third point sets where the dimension line sits. Its Y is an absolute height
            ' rather than an offset from the measured points, and its X is taken from startPt.
            tempPt.Y = height
            tempPt.Z = 0
            oMSApp.CadInputQueue.SendDataPoint(tempPt)
            ' Reset ends the dimension command so the new element can be read back below.
            oMSApp.CadInputQueue.SendReset()
            If text = "*" Then Exit Sub

            Dim oDimElement As DimensionElement
            ' The last valid element in the cache is taken to be the dimension just placed. The
            ' IsDimensionElement check stops the text from being written onto any other kind of
            ' element.
            Dim oElement As Element = oMSApp.ActiveModelReference.GraphicalElementCache.GetLastValidElement()
            If oElement.IsDimensionElement Then
                oDimElement = oElement
                oDimElement.PrimaryText(1, 0) = text
                ' Rewrite writes the changed text back to the element in the model.
                oDimElement.Rewrite()
            End If
        Catch ex As Exception
            MsgBox("Error in MicroStationElement.CreateDimensionElement routine" & ControlChars.Lf & ex.Message)
        End Try
    End Sub

#End Region

#Region "Public Subroutines"

    ''' <summary>
    ''' Runs LinesCross against each main line in array order and returns the first crossing point
    ''' found. It returns Nothing when line1 meets none of the segments, or when each pair is
    ''' parallel or both lines are vertical.
    ''' </summary>
    Public Function GetComponentIntersectionPoints(ByVal line1 As cLine, ByVal mainLines As cLine()) As cPoint2D
        Dim ptIntersection As cPoint2D
        Dim mainLine As cLine

        ptIntersection = New cPoint2D()
        For Each mainLine In mainLines
            ptIntersection = LinesCross(line1, mainLine)
            If Not ptIntersection Is Nothing Then Return ptIntersection
        Next mainLine
        Return Nothing
    End Function

    ''' <summary>
    ''' Draws a line on the given level from pt1 to pt2. When drawTopBeamLine contains "break" in
    ''' any case, lower break points lying strictly between pt1.X and pt2.X become extra vertices,
    ''' added in left, middle, right order. For example, with pt1.X=0, pt2.X=50, a left break at
    ''' X=10 and a middle one at X=25, the vertices are pt1, left, middle, pt2.
    ''' </summary>
    Private Function makeline(ByVal pt1 As Point3d, ByVal pt2 As Point3d, ByVal level As Level, ByVal drawTopBeamLine As String) As LineElement
        Try
            Dim newpt(1) As Point3d
            Dim cpt As New List(Of Point3d)

            If leftElements.LowerBreakPt.X > pt1.X And leftElements.LowerBreakPt.X < pt2.X Then
                cpt.Add(leftElements.LowerBreakPt)
            End If
            If midBreakPt.X > pt1.X And midBreakPt.X < pt2.X Then
                cpt.Add(midLowerBreakPt)
            End If
            If rightElements.LowerBreakPt.X > pt1.X And rightElements.LowerBreakPt.X < pt2.X Then
                cpt.Add(rightElements.LowerBreakPt)
            End If
            If drawTopBeamLine.ToLower.Contains("break") Then
                ' Count+1 as the upper bound gives Count+2 slots: both end points plus every break
                ' point in range. With no breaks in range this still yields a two-point line.
                ReDim newpt(cpt.Count + 1)
                newpt(0) = pt1
                For i = 1 To cpt.Count
                    newpt(i) = cpt(i - 1)
                Next i
                newpt(cpt.Count + 1) = pt2
            Else
                newpt(0) = pt1
                newpt(1) = pt2
            End If
            ' The line is added to the model only if its X span overlaps the range between the
            ' left and right upper coping points. Otherwise nothing is drawn and Nothing is
            ' returned.
            If pt1.X < rightElements.UpperCopingPt.X And pt2.X > leftElements.UpperCopingPt.X Then
                Dim linedef As LineElement
                linedef = oMSApp.CreateLineElement1(Nothing, newpt)

                linedef.Level = level
                oMSApp.ActiveModelReference.AddElement(linedef)
                Return linedef
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.makeline routine" & ControlChars.Lf & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Linear search of the concrete beam standards that returns the first beam whose Label equals
    ''' strName, or Nothing when no beam matches.
    ''' </summary>
    Private Function findBeam(ByVal strName As String) As SuperSectionSettingsBeamStandardsConcreteBeamsBeam
        Try
            For Each beam In meSettings.beamstandardsField.ConcreteBeams
                If beam.Label = strName Then Return beam
            Next
            Return Nothing
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.findBeam routne" & vbLf & ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the girder section with its origin at the top centre of the top flange and Y
    ''' decreasing downward. Points 0 to 6 trace the right half of the outline, and points 7 to 11
    ''' mirror them by negating X. For example, a top flange 16 wide and 1 thick gives pt0 (-8,0),
    ''' pt1 (8,0), pt2 (8,-1) and pt11 (-8,-1).
    ''' </summary>
    Private Function CreateGirderCell(ByVal girderDef As SuperSectionDataBeamsSteelGirdersSteelGirder, ByVal cellName As String) As CellElement

        Dim girderElementPts(12) As Point3d
        Dim beamLiftPts(1) As Point3d
        Dim topFlangePts(1) As Point3d
        Dim bottomFlangePts(1) As Point3d
        Dim girderElements(5) As Element
        Dim cellPt As Point3d
        Dim solidPattern As AreaPattern
        Dim hatchPattern As AreaPattern
        Dim shapeEl(2) As ShapeElement

        Try
            cellPt.X = 0
            cellPt.Y = 0
            cellPt.Z = 0

            'Create shape elements
            girderElementPts(0) = oMSApp.Point3dFromXYZ(0 - girderDef.TopFlangeWidth / 2, 0, 0)
            girderElementPts(1) = oMSApp.Point3dFromXYZ(0 + girderDef.TopFlangeWidth / 2, 0, 0)
            girderElementPts(2) = oMSApp.Point3dFromXYZ(girderElementPts(1).X, girderElementPts(1).Y - girderDef.TopFlangeThickness, 0)
            girderElementPts(3) = oMSApp.Point3dFromXYZ(0 + girderDef.WebThickness / 2, girderElementPts(2).Y, 0)
            girderElementPts(4) = oMSApp.Point3dFromXYZ(girderElementPts(3).X, girderElementPts(3).Y - girderDef.WebHeight, 0)
            girderElementPts(5) = oMSApp.Point3dFromXYZ(0 + girderDef.BottomFlangeWidth / 2, girderElementPts(4).Y, 0)
            girderElementPts(6) = oMSApp.Point3dFromXYZ(girderElementPts(5).X, girderElementPts(5).Y - girderDef.BottomFlangeThickness, 0)
            girderElementPts(7) = oMSApp.Point3dFromXYZ(girderElementPts(6).X * -1, girderElementPts(6).Y, 0)
            girderElementPts(8) = oMSApp.Point3dFromXYZ(girderElementPts(5).X * -1, girderElementPts(5).Y, 0)
            girderElementPts(9) = oMSApp.Point3dFromXYZ(girderElementPts(4).X * -1, girderElementPts(4).Y, 0)
            girderElementPts(10) = oMSApp.Point3dFromXYZ(girderElementPts(3).X * -1, girderElementPts(3).Y, 0)
            girderElementPts(11) = oMSApp.Point3dFromXYZ(girderElementPts(0).X, girderElementPts(2).Y, 0)
            girderElementPts(12) = girderElementPts(0)

            ' Each part is a separate four-point shape: the top flange uses points 0, 1, 2 and 11;
            ' the web uses 3, 4, 9 and 10; the bottom flange uses 8, 5, 6 and 7.
            Dim flange1(3) As Point3d
            flange1(0) = girderElementPts(0)
            flange1(1) = girderElementPts(1)
            flange1(2) = girderElementPts(2)
            flange1(3) = girderElementPts(11)

            Dim web(3) As Point3d
            web(0) = girderElementPts(3)
            web(1) = girderElementPts(4)
            web(2) = girderElementPts(9)
            web(3) = girderElementPts(10)

            Dim flange2(3) As Point3d
            flange2(0) = girderElementPts(8)
            flange2(1) = girderElementPts(5)
            flange2(2) = girderElementPts(6)
            flange2(3) = girderElementPts(7)

            topFlangePts(0) = oMSApp.Point3dFromXYZ(0, 0, 0)
            ' This vertical centreline runs from the origin down the full depth, which is top
            ' flange plus web height plus bottom flange.
            topFlangePts(1) = oMSApp.Point3dFromXYZ(0, -(girderDef.TopFlangeThickness + girderDef.WebHeight + girderDef.BottomFlangeThickness), 0)
            ' Both lip segments lie at the Y of pt2, the underside of the top flange. One extends
            ' SteelGirderLip to the left of pt0 and the other to the right of pt1.
            beamLiftPts(0) = oMSApp.Point3dFromXYZ(girderElementPts(0).X - meSettings.beamstandardsField.SteelGirderLip, girderElementPts(2).Y, 0)
            beamLiftPts(1) = oMSApp.Point3dFromXYZ(girderElementPts(0).X, girderElementPts(2).Y, 0)
            bottomFlangePts(0) = oMSApp.Point3dFromXYZ(girderElementPts(1).X, girderElementPts(2).Y, 0)
            bottomFlangePts(1) = oMSApp.Point3dFromXYZ(girderElementPts(1).X + meSettings.beamstandardsField.SteelGirderLip, girderElementPts(2).Y, 0)

            shapeEl(0) = oMSApp.CreateShapeElement1(Nothing, flange1, MsdFillMode.msdFillModeUseActive)
            shapeEl(1) = oMSApp.CreateShapeElement1(Nothing, web, MsdFillMode.msdFillModeUseActive)
            shapeEl(2) = oMSApp.CreateShapeElement1(Nothing, flange2, MsdFillMode.msdFillModeUseActive)

            ' Both flanges get one pattern, and the web gets another that differs only in the
            ' third argument, so the web hatch reads differently from the flanges.
            solidPattern = oMSApp.CreateAreaPattern(0#, 0.008, 0.785, "pat-hatch", 16)
            hatchPattern = oMSApp.CreateAreaPattern(0#, 0.008, 2.356194, "pat-hatch", 16)

            shapeEl(0).SetPattern(solidPattern, oMSApp.Matrix3dIdentity)
            shapeEl(1).SetPattern(hatchPattern, oMSApp.Matrix3dIdentity)
            shapeEl(2).SetPattern(solidPattern, oMSApp.Matrix3dIdentity)

            girderElements(0) = shapeEl(0)
            girderElements(1) = shapeEl(1)
            girderElements(2) = shapeEl(2)
            girderElements(3) = oMSApp.CreateLineElement2(Nothing, topFlangePts(0), topFlangePts(1))
            girderElements(4) = oMSApp.CreateLineElement1(Nothing, beamLiftPts)
            girderElements(5) = oMSApp.CreateLineElement1(Nothing, bottomFlangePts)

            ' The three shapes go on the steel girder level, the centreline on the minor
            ' centreline level, and the two lip lines on the concrete deck level.
            girderElements(0).Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.SteelGirderLevel)
            girderElements(1).Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.SteelGirderLevel)
            girderElements(2).Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.SteelGirderLevel)
            girderElements(3).Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.MinorCenterlineLevel)
            girderElements(4).Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)
            girderElements(5).Level = oMSApp.ActiveDesignFile.Levels.Item(meSettings.SuperSectionSettingsSymbologiesField.ConcreteDeckLevel)

            ' The cell origin is (0,0,0), the top centre of the top flange, so that point lands on
            ' the placement point when the cell is placed.
            Return oMSApp.CreateCellElement1(cellName, girderElements, cellPt, False)
        Catch ex As Exception
            MsgBox("Error in MicroStationElements.CreateGirderCell routine" & vbLf & "Unable to create Girder cell" & vbLf & ex.Message)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Finds the named level in the connector's design file and returns it without making it
    ''' active. It also sets the active colour, line style and weight to their by-level values,
    ''' which are read from the class's oMSAppConnector rather than the parameter. Any exception
    ''' yields Nothing with no message.
    ''' </summary>
    Public Function SetLevel(ByVal levelname As String, ByRef oAppConnector As ApplicationObjectConnector) As Level
        Try
            Dim oLevel As Level

            oLevel = CType(oAppConnector.Application.ActiveDesignFile.Levels, Levels).Find(levelname)
            oAppConnector.Application.ActiveSettings.Color = oMSAppConnector.Application.ByLevelColor
            oAppConnector.Application.ActiveSettings.LineStyle = oMSAppConnector.Application.ByLevelLineStyle
            oAppConnector.Application.ActiveSettings.LineWeight = oMSAppConnector.Application.ByLevelLineWeight
            Return oLevel
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rounds decimal feet to the nearest quarter inch. For example, 5.3 gives feet 5 and inches
    ''' Fix(3.6)=3, leaving 0.05 ft; 0.05 times 48 plus 0.5 is 2.9, so the fraction is 2 and the
    ''' result is 5'-3½".
    ''' </summary>
    Public Function formatFeetInchString(ByVal input As Double) As String
        Dim feet As Integer = CInt(Fix(input))
        Dim inches As Integer = CInt(Fix((input - feet) * 12))
        Dim fraction As Integer = CInt(Fix(((input - (feet + inches / 12)) * 4 * 12) + 0.5))
        ' A rounded fraction of 4 carries into inches, and 12 inches then carries into feet. For
        ' example, 2.999 gives 2 ft, 11 in and fraction Fix(4.45)=4, which becomes 3'-0".
        If fraction = 4 Then
            inches += 1
            fraction = 0
        End If

        If inches = 12 Then
            feet += 1
            inches = 0
        End If
        Dim feetinches As String = ""
        ' The feet part is left out when feet is zero, so 0.5 formats as 6".
        If feet <> 0 Then feetinches = feet.ToString & "'-"
        feetinches += inches.ToString
        If fraction = 0 Then
            feetinches += """"
        ElseIf fraction = 1 Then
            feetinches += "¼"""
        ElseIf fraction = 2 Then
            feetinches += "½"""
        ElseIf fraction = 3 Then
            feetinches += "¾"""
        End If

        Return feetinches

    End Function

#End Region

End Class
#Region "Public classes"
''' <summary>
''' Plain container of deck geometry points, slopes, barrier and sidewalk settings, and reinforcing
''' counts and spacings for one side of the deck. makeline reads LowerBreakPt and UpperCopingPt from
''' the left and right instances.
''' </summary>
Public Class DeckElements

    Friend GutterPt As Point3d
    Friend GutterOffsetPt As Point3d
    Friend UpperBreakPt As Point3d
    Friend LowerBreakPt As Point3d
    Friend UpperCopingPt As Point3d
    Friend LowerCopingPt As Point3d
    Friend BackHeightBarrierPt As Point3d
    Friend PedBikeBarrierPt As Point3d
    Friend RailBackHeightPt As Point3d
    Friend RailBackBottomPt As Point3d
    Friend RailGutterOffsetPt As Point3d
    Friend SeparatorPt1 As Point3d
    Friend SeparatorPt2 As Point3d
    Friend deckSlope As Double
    Friend deckLength As Double
    Friend copingLength As Double
    Friend sidewalkSlope As Double
    Friend barrier As Barrier
    Friend pedBikeBarrier As Barrier
    Friend separator As SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator
    Friend sidewalkEl As SideWalk
    Friend sideWalkGutterPt As Point3d
    Friend sideWalkBackPt As Point3d
    Friend sideWalkCopingPt As Point3d
    Friend mainSteelPt As Point3d
    Friend outerLongitudinalSteelPt As Point3d
    Friend numberLongitudinalBars As Integer
    Friend longitudinalSpacing As Double
    Friend outerContinuitySteelPt As Point3d
    Friend numberContinuityBars As Integer
    Friend continuitySpacing As Double
End Class

''' <summary>
''' Holds the left, right and mid points of a traffic separator along with a location string.
''' </summary>
Public Class SeparatorElements
    Friend location As String
    Friend leftPt As Point3d
    Friend rightPt As Point3d
    Friend midPt As Point3d
End Class

''' <summary>
''' Holds a concrete beam standard with its drop and the points used to place and connect its cell.
''' cellID keeps the element that was placed.
''' </summary>
Public Class ConcreteBeamItem
    Friend Beam As SuperSectionSettingsBeamStandardsConcreteBeamsBeam
    Friend BeamDrop As Double
    Friend CenterPt As Point3d
    Friend TopLeftPt As Point3d
    Friend TopRightPt As Point3d
    Friend TopRightCellPt As Point3d
    Friend TopLeftCellPt As Point3d
    Friend BottomLeftFlangePt As Point3d
    Friend BottomRightFlangePt As Point3d
    Friend cellID As Element
End Class
''' <summary>
''' Holds a steel girder definition with its drop and its centre, top-corner and cell placement
''' points.
''' </summary>
Public Class SteelGirderItem
    Friend Girder As SuperSectionDataBeamsSteelGirdersSteelGirder
    Friend GirderDrop As Double
    Friend CenterPt As Point3d
    Friend TopLeftPt As Point3d
    Friend TopRightPt As Point3d
    Friend TopRightCellPt As Point3d
    Friend TopLeftCellPt As Point3d

End Class
#End Region
