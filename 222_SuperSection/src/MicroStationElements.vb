' Computes the geometry of a bridge superstructure cross section inside a running MicroStation
' session. The constructor does the work in a fixed order: it attaches to MicroStation and the
' cell library, sets ByLevel symbology and the annotation scale, then computes separator, left
' deck and right deck key points, slab lines, and concrete beam or steel girder key points. The
' results are stored in fields such as leftElements, rightElements, the slab line arrays, BeamList
' and GirderList. NewError reports whether the whole sequence finished; any early exit leaves it
' True.
Partial Friend Class MicroStationElements
    ''' <summary>
    ''' Input cross-section data; the key-point routines read slab, median, sidewalk, barrier and
    ''' beam values from it.
    ''' </summary>
    Dim meData As SuperSectionData
    Dim meSettings As SuperSectionSettings
    ''' <summary>
    ''' Top-of-deck break point at the centre; CalcLeftDeckKeyPoints sets it to the origin, and left
    ''' deck points are measured leftward (negative X) from it.
    ''' </summary>
    Dim midBreakPt As MicroStationDGN.Point3d
    ''' <summary>
    ''' Same X as midBreakPt but one SlabThickness lower, e.g. thickness 0.75 gives (0, -0.75, 0).
    ''' </summary>
    Dim midLowerBreakPt As MicroStationDGN.Point3d
    ''' <summary>
    ''' Set to midBreakPt by CalcSeparatorKeyPoints when the median has neither a barrier nor a
    ''' separator.
    ''' </summary>
    Dim centerPt As MicroStationDGN.Point3d
    ''' <summary>
    ''' Two profile grade line points filled by CalcPGLPoints.
    ''' </summary>
    Dim pglPts(1) As MicroStationDGN.Point3d

    Friend leftElements As New DeckElements
    Friend rightElements As New DeckElements
    Friend BeamList() As ConcreteBeamItem
    Friend GirderList() As SteelGirderItem
    ''' <summary>
    ''' Set True at the start of the constructor and False only on its last step, so any early Exit
    ''' Sub or caught exception leaves it True for the caller to test.
    ''' </summary>
    Friend NewError As Boolean
    Friend beamToBeamWidth As Double
    Dim leftFasciaBeamCel As MicroStationDGN.CellElement
    Dim centerBeamCel As MicroStationDGN.CellElement
    Dim rightFasciaBeamCel As MicroStationDGN.CellElement

    'rebar parameters
    Dim bottomSlabLines(3) As cLine
    Dim topSlabLines(3) As cLine
    Dim upperSteelLines(3) As cLine
    Dim lowerSteelLines(3) As cLine
    Dim lowerDiaphragmLines() As cLine
    Dim leftLongitudinalBar As New cPoint2D
    Dim rightLongitudinalBar As New cPoint2D
    Dim LongitudinalBarSpacing As Double
    ''' <summary>
    ''' Vertical extent of the SS-Rebar cell's range; it stays 0 if that cell cannot be created.
    ''' </summary>
    Dim BarCellHeight As Double
    Dim rebarCell As MicroStationDGN.CellElement

    Dim ustation, userConfig, seedDgn, dgn As String
    Dim saveConfiguration As Boolean

    Friend drawingScale As Double
    'dimension extension lengths are changed based on scale for the general plan. See routine '"CalcDimCrossSectionScaleExtensions"
    Dim dimBeamExtensionLength As Double = 3
    Dim dimDeckExtensionLength As Double = 0.21
    Dim dimRoadSurfaceExtensionLength As Double = 0.25
    Dim dimBarrierExtensionLength As Double = 9

    Dim oMSAppConnector As MicroStationDGN.ApplicationObjectConnector
    Friend oMSApp As MicroStationDGN.Application
    Dim oMSDgn As MicroStationDGN.DesignFile
    Dim separatorEl As SeparatorElements
    ''' <summary>
    ''' Computed once in the constructor: cos180 is exactly -1, while sin180 is a tiny
    ''' floating-point value (about 1.2e-16), not exactly zero.
    ''' </summary>
    Dim cos180, sin180 As Double
    Dim rotationMatrixZ As MicroStationDGN.Matrix3d
    Dim vw As MicroStationDGN.View

    Public Sub New(ssData As SuperSectionData, ssSettings As SuperSectionSettings, ssBeamToBeamWidth As Double,
            ustationFile As String, ucfFile As String, dgnFile As String, seedFile As String,
            saveConfig As Boolean, scale As Double)
        ' The whole body is wrapped so that any unexpected exception shows a message and leaves
        ' NewError True.
        Try
            drawingScale = scale

            ' Marked as failed first so that each early Exit Sub below reports failure.
            NewError = True
            ustation = ustationFile
            userConfig = ucfFile
            dgn = dgnFile
            seedDgn = seedFile
            saveConfiguration = saveConfig

            ' Nothing else can run without a session, so construction stops here.
            If Me.GetMicroStationApplication = False Then
                MsgBox("Could not attach to MicroStation session" & vbLf & "Processing stopped", MsgBoxStyle.Information)
                Exit Sub
            End If

            'Attach cell library
            Try
                ' The library name is passed without its ".cel" text; String.Replace removes every
                ' occurrence, not only a trailing one.
                Dim TempLst As Object = ssSettings.SuperSectionSettingsSymbologiesField.CellLibrary.Replace(".cel", "")
                Me.oMSApp.AttachCellLibrary(TempLst)
            Catch ex As Exception
                MsgBox("Error attaching cell library" & vbLf & "Drawing Process Stopped")
                Exit Sub
            End Try

            'Set active settings to 'ByLevel' for proper placement of individual elements
            Me.oMSApp.ActiveSettings.Color = Me.oMSAppConnector.Application.ByLevelColor
            Me.oMSApp.ActiveSettings.LineStyle = Me.oMSAppConnector.Application.ByLevelLineStyle
            Me.oMSApp.ActiveSettings.LineWeight = Me.oMSAppConnector.Application.ByLevelLineWeight

            Me.oMSApp.ActiveSettings.AnnotationScaleEnabled = True
            ' Two key-ins set the model annotation scale and then change it to drawingScale; for
            ' example, a scale of 40 sends "model set annotationscale 40" and "annotationscale
            ' change 40".
            Me.oMSApp.CadInputQueue.SendCommand("model set annotationscale " & drawingScale.ToString, False)
            Me.oMSApp.CadInputQueue.SendCommand("annotationscale change " & drawingScale.ToString, False)

            cos180 = Math.Cos(Math.PI)
            sin180 = Math.Sin(Math.PI)

            'Set variables for ss data, rotation, and beam width
            Me.meData = ssData
            Me.meSettings = ssSettings
            Me.beamToBeamWidth = ssBeamToBeamWidth

            'PGL - profile grades line to use as reference for beam/girder vertical placement
            pglPts = CalcPGLPoints()

            'Calculate main line segments from center of bounding rectangle for each item of the cross section
            'The centerPt is a key variable as it is the variable that needs to be pushed horizontally to make out of convention decks work
            CalcSeparatorKeyPoints()
            ' A False result (barrier type not found, or an exception) stops construction with
            ' NewError still True.
            If Not CalcLeftDeckKeyPoints() Then
                Exit Sub
            End If
            If Not CalcRightDeckKeyPoints() Then
                Exit Sub
            End If
            ' Runs only after both deck key-point routines have succeeded.
            CreateBottombottomSlabLines(bottomSlabLines)
            CreateTopSlabLines(topSlabLines)

            'Calculat reference line for rebar
            Dim pt1 As New cPoint2D, pt2 As New cPoint2D, interPt As New cPoint2D
            ' Test line from (-3, -10) to (-1, 20); LinesCross returns its intersection with
            ' bottomSlabLines(3).
            pt1.X = -3 : pt1.Y = -10 : pt2.X = -1 : pt2.Y = 20
            Dim TestLine As New cLine(pt1, pt2)
            interPt = LinesCross(TestLine, bottomSlabLines(3))

            'Get dimentions of rebar cell
            Try
                ' The rebar cell is created at unit scale only to measure its range and is not
                ' added to the model; if it is missing, a message is shown and construction
                ' continues with BarCellHeight at 0.
                rebarCell = Me.oMSApp.CreateCellElement2("SS-Rebar", Me.oMSApp.Point3dFromXYZ(1, 1, 1), Me.oMSApp.Point3dFromXYZ(1, 1, 1), True, Me.oMSApp.Matrix3dIdentity)
                BarCellHeight = rebarCell.Range.High.Y - rebarCell.Range.Low.Y
            Catch ex As Exception
                MessageBox.Show("Could not find cellname: SS-Rebar")
            End Try


            ' Beam type is matched case-insensitively; any value other than "concrete" or "steel
            ' girder" skips both branches, so BeamList and GirderList are never populated.
            If meData.Beams.BeamType.ToLower = "concrete" Then
                PopulateBeamList()
                CalcBeamKeyPoints()
            ElseIf meData.Beams.BeamType.ToLower = "steel girder" Then
                PopulateSteelGirderList()
                CalcSteelGirderKeyPoints()
            End If

            'Place BETA software notice
            PlaceBetaSoftwareNotice()

            ' Reached only when every step above has run.
            NewError = False

        Catch ex As Exception
            MsgBox("Error in MicroStationElements.New routine" & ex.Message, MsgBoxStyle.Critical)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Places the note cell and adds it to the active model; a missing cell only shows a message
    ''' and does not set NewError.
    ''' </summary>
    Private Sub PlaceBetaSoftwareNotice()
        'Place BETA software notice text at -15, 0 in case of problems new software
        Try
            ' Origin is X 0, Y -15, and the cell is scaled uniformly by drawingScale, e.g. 40 in
            ' X, Y and Z at scale 40.
            Dim betaCelloverall As MicroStationDGN.CellElement = Me.oMSApp.CreateCellElement2("Note-BetaProgramResults", Me.oMSApp.Point3dFromXYZ(0, -15, 0), Me.oMSApp.Point3dFromXYZ(drawingScale, drawingScale, drawingScale), True, Me.oMSApp.Matrix3dIdentity)
            Me.oMSApp.ActiveModelReference.AddElement(betaCelloverall)
        Catch ex As Exception
            MessageBox.Show("Could not find cellname: Note-BetaProgramResults")
        End Try
    End Sub

    ''' <summary>
    ''' Returns a vertical two-point segment eight units tall: both points share X = midBreakPt.X +
    ''' Slab.PGL, and the lower point's Y is taken from midBreakPt.X.
    ''' </summary>
    Private Function CalcPGLPoints() As MicroStationDGN.Point3d()
        'Purpose:    Calc the profile grade points of the deck necessary to place the girder cells
        Dim pgl(1) As MicroStationDGN.Point3d

        ' At the constructor's call midBreakPt has not yet been assigned, so it is (0,0,0); with
        ' PGL 5 the points are (5, 0) and (5, 8).
        pgl(0).X = midBreakPt.X + meData.Slab.PGL
        pgl(1).X = pgl(0).X
        pgl(0).Y = midBreakPt.X
        pgl(1).Y = pgl(0).Y + 8

        Return pgl

    End Function

    ''' <summary>
    ''' Looks up the separator and median barrier by lower-cased name; these lookups run outside the
    ''' Try, so their exceptions reach the constructor's handler.
    ''' </summary>
    Private Sub CalcSeparatorKeyPoints()
        'Calculates the key points for separator and deck slope 
        Dim Separator = findSeparator(meData.Slab.Median.Separator.ToLower)
        Dim Barrier As Barrier = findMedianBarrier(meData.Slab.Median.Barrier.ToLower)

        ' Exceptions raised inside this block are swallowed with no message and no change to
        ' NewError.
        Try

            'Determine which items are in median and set centerpt
            If meData.Slab.Median.Barrier.ToLower = "none" And meData.Slab.Median.Separator.ToLower = "none" Then
                'No items in median therefore centerpt is midbreakpoint
                centerPt = midBreakPt
                ' Records on separatorEl that there is no separator.
                separatorEl.location = "none"
            ElseIf meData.Slab.Median.Barrier.ToLower = "none" And meData.Slab.Median.Separator.ToLower <> "none" Then


            ElseIf meData.Slab.Median.Barrier.ToLower <> "none" And meData.Slab.Median.Separator.ToLower = "none" Then

            ElseIf meData.Slab.Median.Barrier.ToLower <> "none" And meData.Slab.Median.Separator.ToLower <> "none" Then

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills leftElements with left deck points, working leftward from midBreakPt; returns True on
    ''' success and False when a barrier type is not found or an exception occurs.
    ''' </summary>
    Private Function CalcLeftDeckKeyPoints() As Boolean
        'Calculates left deck elements key points in convention form. Out of convention form is set at a later step
        Try
            'Initialize midbreak point
            midBreakPt.X = 0
            ' The origin is reset on each call, so every left point is relative to (0,0,0).
            midBreakPt.Y = 0
            midBreakPt.Z = 0
            midLowerBreakPt = midBreakPt
            midLowerBreakPt.Y = midBreakPt.Y - meData.Slab.SlabThickness

            ' A uniform deck slope overrides the left slab's own slope.
            If meData.Slab.UniformSlope Then
                leftElements.deckSlope = meData.Slab.UniformDeckSlope
            Else
                leftElements.deckSlope = meData.Slab.LeftSlab.Slope
            End If
            leftElements.sidewalkSlope = meData.Slab.LeftSlab.SidewalkSlope
            ' Gutter is the horizontal distance from the mid break to the gutter line.
            leftElements.deckLength = meData.Slab.LeftSlab.Gutter
            ' copingLength is only assigned when non-zero; otherwise it keeps whatever value
            ' leftElements already holds.
            If meData.Slab.LeftSlab.Coping <> 0 Then
                leftElements.copingLength = meData.Slab.LeftSlab.Coping
            End If

            ' Four cases are chosen by coping zero or non-zero and barrier none or present; with
            ' zero coping, the "none" test here runs before the second branch's "<> empty" test,
            ' so a barrier of "none" lands in this case.
            If meData.Slab.LeftSlab.Coping = 0 And meData.Slab.LeftSlab.Barrier.ToLower = "none" Then
                'With this scenario the upperbreak, lowerbreak and gutter offset point and  are all in same location
                leftElements.GutterPt.X = midBreakPt.X - leftElements.deckLength
                ' The gutter lies deckLength to the left and drops by deckLength times slope; for
                ' example, gutter 20 and slope 0.02 give (-20, -0.4).
                leftElements.GutterPt.Y = midBreakPt.Y - (leftElements.deckLength * leftElements.deckSlope)

                leftElements.UpperBreakPt.X = leftElements.GutterPt.X
                leftElements.UpperBreakPt.Y = leftElements.GutterPt.Y
                leftElements.LowerBreakPt.X = leftElements.UpperBreakPt.X
                ' The lower break point is directly below the upper one by SlabThickness.
                leftElements.LowerBreakPt.Y = leftElements.UpperBreakPt.Y - meData.Slab.SlabThickness

                leftElements.UpperCopingPt.X = leftElements.UpperBreakPt.X
                leftElements.UpperCopingPt.Y = leftElements.UpperBreakPt.Y

            ElseIf meData.Slab.LeftSlab.Coping = 0 And meData.Slab.LeftSlab.Barrier <> "" Then
                'With this scenario the upperbreak, lowerbreak and gutter offset point are in different locations but copling is zero  Therefore not pointsd
                leftElements.GutterPt.X = midBreakPt.X - leftElements.deckLength
                leftElements.GutterPt.Y = midBreakPt.Y - (leftElements.deckLength * leftElements.deckSlope)

                Dim mbar As Barrier = findTrafficBarrier(meData.Slab.LeftSlab.Barrier)
                If mbar IsNot Nothing Then
                    leftElements.barrier = mbar
                    ' The upper break is one barrier width further left, continuing along the deck
                    ' slope: width 1.5 from (-20, -0.4) at slope 0.02 gives (-21.5, -0.43).
                    leftElements.UpperBreakPt.X = leftElements.GutterPt.X - mbar.Width
                    leftElements.UpperBreakPt.Y = leftElements.GutterPt.Y - (mbar.Width * leftElements.deckSlope)
                    leftElements.LowerBreakPt.X = leftElements.UpperBreakPt.X
                    leftElements.LowerBreakPt.Y = leftElements.UpperBreakPt.Y - meData.Slab.SlabThickness

                    ' The gutter offset point is GutterOffset to the left of the gutter, on the
                    ' deck slope.
                    leftElements.GutterOffsetPt.X = leftElements.GutterPt.X - leftElements.barrier.GutterOffset
                    leftElements.GutterOffsetPt.Y = leftElements.GutterPt.Y - (leftElements.barrier.GutterOffset * leftElements.deckSlope)

                    leftElements.BackHeightBarrierPt.X = leftElements.UpperBreakPt.X
                    ' Back height is measured up from the gutter elevation, not from the upper
                    ' break elevation.
                    leftElements.BackHeightBarrierPt.Y = leftElements.GutterPt.Y + leftElements.barrier.BackHeight

                    ' The coping point is CopingOffset beyond the upper break, still on the deck
                    ' slope.
                    leftElements.UpperCopingPt.X = leftElements.UpperBreakPt.X - mbar.CopingOffset
                    leftElements.UpperCopingPt.Y = leftElements.UpperBreakPt.Y - (mbar.CopingOffset * leftElements.deckSlope)

                Else
                    MsgBox("Error: Left Barrier information can not be found for barrier type: " & meData.Slab.LeftSlab.Barrier & vbLf & "Execution Halted" & vbLf & "This is usually caused by the SuperSectionData.xml file being modified", MsgBoxStyle.Exclamation)
                    ' Returning False makes the constructor stop.
                    Return False
                End If

            ElseIf meData.Slab.LeftSlab.Coping <> 0 And meData.Slab.LeftSlab.Barrier.ToLower = "none" Then
                'With this scenario the upperbreak, lowerbreak and gutter offset point are in different locations and copling is NOT zero  Therefore more points as follows:
                leftElements.GutterPt.X = midBreakPt.X - leftElements.deckLength
                leftElements.GutterPt.Y = midBreakPt.Y - (leftElements.deckLength * leftElements.deckSlope)

                leftElements.UpperBreakPt.X = leftElements.GutterPt.X
                leftElements.UpperBreakPt.Y = leftElements.GutterPt.Y
                leftElements.LowerBreakPt.X = leftElements.UpperBreakPt.X
                leftElements.LowerBreakPt.Y = leftElements.UpperBreakPt.Y - meData.Slab.SlabThickness

                ' Coping is measured from the mid break, and its Y falls from the gutter level at
                ' the sidewalk slope over the extra width; for example, coping 22, gutter 20,
                ' slope 0.02 and break Y -0.4 give (-22, -0.44).
                leftElements.UpperCopingPt.X = midBreakPt.X - leftElements.copingLength
                leftElements.UpperCopingPt.Y = leftElements.UpperBreakPt.Y - ((leftElements.copingLength - leftElements.deckLength) * meData.Slab.LeftSlab.SidewalkSlope)

            ElseIf meData.Slab.LeftSlab.Coping <> 0 And meData.Slab.LeftSlab.Barrier.ToLower <> "none" Then
                'With this scenario the upperbreak, lowerbreak and gutter offset point are in different locations and copling is NOT zero  Therefore more points as follows:
                leftElements.GutterPt.X = midBreakPt.X - leftElements.deckLength
                leftElements.GutterPt.Y = midBreakPt.Y - (leftElements.deckLength * leftElements.deckSlope)

                Dim mbar As Barrier = findTrafficBarrier(meData.Slab.LeftSlab.Barrier)
                If mbar IsNot Nothing Then
                    leftElements.barrier = mbar

                    leftElements.UpperBreakPt.X = leftElements.GutterPt.X - mbar.Width
                    leftElements.UpperBreakPt.Y = leftElements.GutterPt.Y - (mbar.Width * leftElements.deckSlope)
                    leftElements.LowerBreakPt.X = leftElements.UpperBreakPt.X
                    leftElements.LowerBreakPt.Y = leftElements.UpperBreakPt.Y - meData.Slab.SlabThickness

                    leftElements.GutterOffsetPt.X = leftElements.GutterPt.X - leftElements.barrier.GutterOffset
                    leftElements.GutterOffsetPt.Y = leftElements.GutterPt.Y - (leftElements.barrier.GutterOffset * leftElements.deckSlope)

                    leftElements.BackHeightBarrierPt.X = leftElements.UpperBreakPt.X
                    leftElements.BackHeightBarrierPt.Y = leftElements.GutterPt.Y + leftElements.barrier.BackHeight

                    leftElements.UpperCopingPt.X = midBreakPt.X - leftElements.copingLength
                    ' The X difference is negative when the coping lies left of the upper break,
                    ' and the factor -1 turns it into a positive distance; for example, coping 23
                    ' and a break at (-21.5, -0.43) at slope 0.02 give Y = -0.43 - 1.5 * 0.02 =
                    ' -0.46.
                    leftElements.UpperCopingPt.Y = leftElements.UpperBreakPt.Y - (leftElements.UpperCopingPt.X - leftElements.UpperBreakPt.X) * meData.Slab.LeftSlab.SidewalkSlope * -1

                Else
                    MsgBox("Error: Left Barrier information can not be found for barrier type: " & meData.Slab.LeftSlab.Barrier & vbLf & "Execution Halted" & vbLf & "This is usually caused by the SuperSectionData.xml file being modified", MsgBoxStyle.Exclamation)
                    Return False
                End If

            End If

            'Determine if sidewalk is used
            If meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("none") Then
                'No left side-walk so get left ped bike rail if one is present
                If meData.Slab.LeftSlab.PedBikeRailing.ToLower <> "none" Then
                    'PedBike railing is present
                    Dim mbar As Barrier = findPedBikeRailing(meData.Slab.LeftSlab.PedBikeRailing)
                    If mbar IsNot Nothing Then
                        leftElements.pedBikeBarrier = mbar
                        ' The rail point is moved right, toward the centre, from the upper coping
                        ' by width plus coping offset, and rises at the sidewalk slope over that
                        ' distance.
                        leftElements.PedBikeBarrierPt.X = leftElements.UpperCopingPt.X + leftElements.pedBikeBarrier.Width + leftElements.pedBikeBarrier.CopingOffset
                        leftElements.PedBikeBarrierPt.Y = leftElements.UpperCopingPt.Y + (leftElements.pedBikeBarrier.Width + leftElements.pedBikeBarrier.CopingOffset) * leftElements.sidewalkSlope

                        leftElements.RailGutterOffsetPt.X = leftElements.PedBikeBarrierPt.X - leftElements.pedBikeBarrier.GutterOffset
                        leftElements.RailGutterOffsetPt.Y = leftElements.PedBikeBarrierPt.Y + (leftElements.pedBikeBarrier.GutterOffset * leftElements.sidewalkSlope)

                        ' The back-height point is one rail width left of the rail point and
                        ' BackHeight above it.
                        leftElements.RailBackHeightPt.X = leftElements.PedBikeBarrierPt.X - leftElements.pedBikeBarrier.Width
                        leftElements.RailBackHeightPt.Y = leftElements.PedBikeBarrierPt.Y + leftElements.pedBikeBarrier.BackHeight

                        ' The back-bottom point is directly below the back-height point, one
                        ' width's worth of sidewalk slope below the rail point.
                        leftElements.RailBackBottomPt.X = leftElements.RailBackHeightPt.X
                        leftElements.RailBackBottomPt.Y = leftElements.PedBikeBarrierPt.Y - leftElements.pedBikeBarrier.Width * leftElements.sidewalkSlope
                    End If
                End If
            Else
                'Lefts ide walk present so calculate sidewalk points
                leftElements.UpperCopingPt.Y = leftElements.UpperBreakPt.Y - (Math.Abs(leftElements.UpperCopingPt.X - leftElements.UpperBreakPt.X) * leftElements.deckSlope)
                Dim sw As SideWalk = findSideWalk(meData.Slab.LeftSlab.RaisedSidewalk)

                If meData.Slab.LeftSlab.RaisedSidewalk.ToLower.Contains("buildup") Then
                    'Left Side walk is buildup according to elements on SSD dialog
                    'Sidewalk buildup is the same as the slab thickness with the thickness being measured vertically
                    If meData.Slab.LeftSlab.Slope >= 0 And meData.Slab.LeftSlab.Slope <> meData.Slab.LeftSlab.SidewalkSlope Then
                        ' Non-negative deck slope: the gutter and back points sit at the upper
                        ' break, and the coping point falls from there at the sidewalk slope.
                        leftElements.sideWalkGutterPt = leftElements.UpperBreakPt
                        leftElements.sideWalkBackPt = leftElements.sideWalkGutterPt
                        leftElements.sideWalkCopingPt.X = leftElements.UpperCopingPt.X
                        leftElements.sideWalkCopingPt.Y = leftElements.sideWalkBackPt.Y - (Math.Abs(leftElements.UpperCopingPt.X - leftElements.sideWalkBackPt.X) * leftElements.sidewalkSlope)
                    ElseIf meData.Slab.LeftSlab.Slope < 0 And meData.Slab.LeftSlab.Slope <> meData.Slab.LeftSlab.SidewalkSlope Then
                        ' Negative deck slope: the coping point stays at UpperCopingPt, and the
                        ' back point is raised from it at the sidewalk slope.
                        leftElements.sideWalkGutterPt = leftElements.UpperBreakPt
                        leftElements.sideWalkCopingPt = leftElements.UpperCopingPt
                        leftElements.sideWalkBackPt.X = leftElements.sideWalkGutterPt.X
                        leftElements.sideWalkBackPt.Y = leftElements.sideWalkCopingPt.Y + (Math.Abs(leftElements.UpperCopingPt.X - leftElements.sideWalkBackPt.X) * leftElements.sidewalkSlope)
                    Else
                        ' When the two slopes are equal, the sidewalk points coincide with the
                        ' deck's own break and coping points.
                        leftElements.sideWalkGutterPt = leftElements.UpperBreakPt
                        leftElements.sideWalkBackPt = leftElements.sideWalkGutterPt
                        leftElements.sideWalkCopingPt = leftElements.UpperCopingPt
                    End If
                Else
                    'Sidewalk is protruding from slab
                    leftElements.sideWalkGutterPt = leftElements.UpperBreakPt
                    ' A protruding sidewalk steps sw.Width left and sw.Height up from the gutter
                    ' point, then falls at the sidewalk slope to the coping X.
                    leftElements.sideWalkBackPt.X = leftElements.sideWalkGutterPt.X - sw.Width
                    leftElements.sideWalkBackPt.Y = leftElements.sideWalkGutterPt.Y + sw.Height
                    leftElements.sideWalkCopingPt.X = leftElements.UpperCopingPt.X
                    leftElements.sideWalkCopingPt.Y = leftElements.sideWalkBackPt.Y - (Math.Abs(leftElements.UpperCopingPt.X - leftElements.sideWalkBackPt.X) * leftElements.sidewalkSlope)

                    ' Only a warning: the points are still stored and processing continues.
                    If leftElements.UpperCopingPt.Y > leftElements.sideWalkCopingPt.Y Then
                        MsgBox("Left sidewalk cannot be constructed correctly due to slope of sidewalk intersecting deck: See drawing for reference", MsgBoxStyle.Exclamation)
                    End If
                End If

                ' The railing and sidewalkEl are set only when the sidewalk lookup returned an
                ' entry.
                If sw IsNot Nothing Then

                    'Note- We find the ped bike railing if available here because it is basec on the top sidewalk point above
                    If meData.Slab.LeftSlab.PedBikeRailing.ToLower <> "none" Then
                        'PedBike railing is present
                        Dim mbar As Barrier = findPedBikeRailing(meData.Slab.LeftSlab.PedBikeRailing)
                        If mbar IsNot Nothing Then
                            leftElements.pedBikeBarrier = mbar
                            leftElements.PedBikeBarrierPt.X = leftElements.UpperCopingPt.X + leftElements.pedBikeBarrier.Width + leftElements.pedBikeBarrier.CopingOffset
                            ' Same construction as the no-sidewalk case, except that Y starts from
                            ' the sidewalk's top coping point instead of the deck coping.
                            leftElements.PedBikeBarrierPt.Y = leftElements.sideWalkCopingPt.Y + (leftElements.pedBikeBarrier.Width + leftElements.pedBikeBarrier.CopingOffset) * leftElements.sidewalkSlope

                            leftElements.RailGutterOffsetPt.X = leftElements.PedBikeBarrierPt.X - leftElements.pedBikeBarrier.GutterOffset
                            leftElements.RailGutterOffsetPt.Y = leftElements.PedBikeBarrierPt.Y + (leftElements.pedBikeBarrier.GutterOffset * leftElements.sidewalkSlope)

                            leftElements.RailBackHeightPt.X = leftElements.PedBikeBarrierPt.X - leftElements.pedBikeBarrier.Width
                            leftElements.RailBackHeightPt.Y = leftElements.PedBikeBarrierPt.Y + leftElements.pedBikeBarrier.BackHeight

                            leftElements.RailBackBottomPt.X = leftElements.RailBackHeightPt.X
                            leftElements.RailBackBottomPt.Y = leftElements.PedBikeBarrierPt.Y - leftElements.pedBikeBarrier.Width * leftElements.sidewalkSlope

                        End If
                    End If

                    leftElements.sidewalkEl = sw

                End If
            End If

            ' Uses the final UpperCopingPt, after any sidewalk adjustment, and places the lower
            ' coping one slab thickness below it.
            leftElements.LowerCopingPt.X = leftElements.UpperCopingPt.X
            leftElements.LowerCopingPt.Y = leftElements.UpperCopingPt.Y - meData.Slab.SlabThickness
            Return True

        Catch ex As Exception
            ' Any exception shows a message and returns False, which stops the constructor.
            MsgBox("Error in MicroStationElements.CalcLeftDeckKeyPoints routine" & vbLf & ex.Message)
            Return False
        End Try

    End Function

End Class
