' Draws boring logs into the active MicroStation model from the borings that
' GeotechClass.getProjectData returns. Dialog first has checkResources confirm the plot scale,
' cell library, text and dimension styles and levels. It then hands the borings to
' DrawSoilInformation, which splits them into sheets and calls ProcessSheets once per sheet. A
' shared X position is passed by reference, so each sheet starts to the right of the one before.
' ProcessSheets draws each bore's strata column, blow counts, labels, casing, termination and
' header notes, water marks and lab-test notes, then a vertical elevation scale and a soil pattern
' legend. Lab notes are placed by sending key-ins and data points through the CAD input queue,
' while everything else is created as elements directly.
Imports NorteVan.TorsaLia.GeotechClass
Imports Bentley.Interop.MicroStationDGN
Imports NorteVan.TorsaLia


''' <summary>
''' Holds only Shared members and constants, so no state survives between runs; the only value
''' carried from one sheet to the next is the X position threaded through DrawSoilInformation.
''' </summary>
Public Class KeyinCommands
    ''' <summary>
    ''' These are the resource names the drawing depends on. checkResources verifies each one before
    ''' any drawing, and ProcessSheets looks most of them up again by the same names, so changing
    ''' one here changes both the check and the placement.
    ''' </summary>
    Const geotechCellLibraryDefault As String = "geotech.cel"
    Const textStyleDefault As String = "PELTELIN (Small)"
    Const dimensionStyleDefault As String = "PELTELIN_GeoLab"
    Const dimensionTextStyleDefault As String = "Text GeoDimensions (CB)"
    Const textLevelDefault As String = "TextGeotech"
    Const scaleLevelDefault As String = "GeotechMisc"
    Const soilBoxLevelDefault As String = "Soilboxes_dp"

    ''' <summary>
    ''' Runs the whole job. If checkResources reports problems it returns quietly, because that
    ''' function has already shown its own message; otherwise it loads the borings and draws them.
    ''' </summary>
    Public Shared Sub Dialog(ByVal unparsed As String)

        Try
            Dim errorStrings As New List(Of String)
            Dim oApp As UstnBoringSheets = UstnBoringSheets.GetApp
            Dim msApp As Bentley.Interop.MicroStationDGN.Application = UstnBoringSheets.GetComApp
            Dim oTextLevel As Level = Nothing
            Dim oScaleLevel As Level = Nothing
            Dim oSoilBoxLevel As Level = Nothing
            Dim plotScale As Double
            ' The three levels are filled through the ByRef arguments, and plotScale comes back
            ' from the Plot_Scale configuration variable.
            If Not checkResources(msApp, plotScale, oTextLevel, oScaleLevel, oSoilBoxLevel) Then
                Return
            End If
            ' getProjectData supplies the borings. The boresPerSheet, yscale and two plot flags
            ' read from the same object control paging, vertical exaggeration and which lab notes
            ' are drawn.
            Dim oGeotechXML As New NorteVan.TorsaLia.GeotechClass
            Dim plotSuccess As Boolean = False
            Dim borings As List(Of SPTBore)
            borings = oGeotechXML.getProjectData
            ' A Nothing list and an empty list are both reported as having no SPT data, and
            ' nothing is drawn in either case.
            If Not borings Is Nothing AndAlso borings.Count > 0 Then
                plotSuccess = DrawSoilInformation(msApp, borings, oGeotechXML.boresPerSheet, plotScale, oGeotechXML.yscale, oGeotechXML.plotRockResults, oGeotechXML.plotSoilResults)
            Else
                MsgBox("Project XML file contains no SPT data", vbExclamation)
            End If
        Catch ex As Exception
            ' Any exception not handled further down ends here in a single message box with the
            ' exception text; elements already added to the model before the failure remain in it.
            MsgBox("Error in UstnBoringSheets.Dialog""" & ex.Message, vbExclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Tries each resource in its own block and collects a message for every failure, so the user
    ''' sees all problems in one box rather than one per run. It returns True only when the list is
    ''' empty. The text and dimension styles are looked up only to prove they exist, while the
    ''' levels found are handed back through the ByRef parameters.
    ''' </summary>
    Private Shared Function checkResources(ByRef msApp As Bentley.Interop.MicroStationDGN.Application, ByRef plotscale As Double, ByRef oTextLevel As Bentley.Interop.MicroStationDGN.Level, ByRef oScaleLevel As Bentley.Interop.MicroStationDGN.Level, ByVal oSoilBoxLevel As Bentley.Interop.MicroStationDGN.Level) As Boolean
        Dim pErrorList As New List(Of String)
        Try
            ' A missing configuration variable raises a COMException, which is caught below. A
            ' value CDbl cannot convert throws an InvalidCastException that is not caught here and
            ' reaches the handler in Dialog. Only negative values are rejected, so zero passes
            ' this check.
            plotscale = CDbl(msApp.ActiveWorkspace.ConfigurationVariableValue("Plot_Scale"))
            If plotscale < 0 Then
                pErrorList.Add("Plot Scale must be a positive value")
            End If
        Catch ex As System.Runtime.InteropServices.COMException
            pErrorList.Add("Plot Scale must be set before running application")
        End Try
        Try
            ' The library is attached by bare file name, so it is found through the cell-list
            ' search named in the message; the WaterElev and 24hr-WaterElev cells placed later are
            ' looked up in the attached library.
            msApp.AttachCellLibrary(geotechCellLibraryDefault)
        Catch ex As System.Runtime.InteropServices.COMException
            pErrorList.Add("geotech.cel cell library could not be attached, make sure Geotech.cel file exists and is listed in the MS_CELLLIST variable")
        End Try

        Try
            ' Each of these blocks treats an ArgumentException from the lookup by name as the
            ' resource being absent and records it instead of stopping.
            Dim oTextstyle As TextStyle = msApp.ActiveDesignFile.TextStyles.Item(textStyleDefault)
        Catch ex As ArgumentException
            pErrorList.Add("Textstyle: " & textStyleDefault & " not found, make sure correct dgnlib is attached")
        End Try
        Try
            Dim oTextstyle As Bentley.Interop.MicroStationDGN.TextStyle = msApp.ActiveDesignFile.TextStyles.Item(dimensionTextStyleDefault)
        Catch ex As ArgumentException
            pErrorList.Add("Textstyle: " & dimensionTextStyleDefault & " not found, make sure correct dgnlib is attached")
        End Try
        Try
            Dim oDimstyle As Bentley.Interop.MicroStationDGN.DimensionStyle = msApp.ActiveDesignFile.DimensionStyles.Item(dimensionStyleDefault)
        Catch ex As ArgumentException
            pErrorList.Add("Dimensionstyle: " & dimensionStyleDefault & " not found, make sure correct dgnlib is attached")
        End Try
        Try
            oTextLevel = msApp.ActiveDesignFile.Levels.Item(textLevelDefault)
        Catch ex As ArgumentException
            pErrorList.Add("Level: " & textLevelDefault & " not found, make sure correct dgnlib is attached")
        End Try
        Try
            oScaleLevel = msApp.ActiveDesignFile.Levels.Item(scaleLevelDefault)
        Catch ex As ArgumentException
            pErrorList.Add("Level: " & scaleLevelDefault & " not found, make sure correct dgnlib is attached")
        End Try
        Try
            oSoilBoxLevel = msApp.ActiveDesignFile.Levels.Item(soilBoxLevelDefault)
        Catch ex As ArgumentException
            pErrorList.Add("Level: " & soilBoxLevelDefault & " not found, make sure correct dgnlib is attached")
        End Try

        ' On failure the messages are joined with carriage returns under a fixed heading; the
        ' caller only sees False and reports nothing further.
        If pErrorList.Count = 0 Then
            Return True
        Else
            Dim strMsgBox As String = "MicroStation resources errors detected: "
            For Each pstring As String In pErrorList
                strMsgBox &= ControlChars.Cr & pstring
            Next
            MsgBox(strMsgBox, MsgBoxStyle.Exclamation, "MicroStation Resource Errors")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Splits the borings into consecutive groups of boresPerSheet and draws each group as one
    ''' sheet. Example: 7 borings at 3 per sheet give Ceiling(7 / 3) = 3 sheets covering indices
    ''' 0-2, 3-5 and 6, because the last upper bound of 8 is clamped to 6. x0 goes in ByRef and
    ''' ProcessSheets sets it to the right-most X it drew, so the next sheet begins past the
    ''' previous legend. A boresPerSheet of zero makes the division infinite and CInt throws, which
    ''' Dialog reports.
    ''' </summary>
    Private Shared Function DrawSoilInformation(ByRef msApp As Bentley.Interop.MicroStationDGN.Application, ByRef borings As List(Of SPTBore), ByVal boresPerSheet As Integer, ByVal plotScale As Double, ByVal yScale As Double, ByVal plotRockResults As Boolean, ByVal plotSoilResults As Boolean) As Boolean

        Dim oView As View = msApp.CommandState.LastView
        Dim x0 As Double = 0 'boringXValue

        Dim firstBoreNum As Integer
        Dim lastBoreNum As Integer
        Dim numSheets As Integer
        ' When all borings fit on one sheet the count is fixed at 1, which is also what the
        ' ceiling formula gives for any count up to boresPerSheet.
        If borings.Count > boresPerSheet Then
            numSheets = CInt(Math.Ceiling(borings.Count / boresPerSheet))
        Else
            numSheets = 1
        End If
        For idx As Integer = 0 To numSheets - 1
            firstBoreNum = idx * boresPerSheet
            lastBoreNum = firstBoreNum + boresPerSheet - 1
            If lastBoreNum > borings.Count - 1 Then lastBoreNum = borings.Count - 1
            ProcessSheets(msApp, borings, firstBoreNum, lastBoreNum, idx, plotScale, yScale, x0, plotRockResults, plotSoilResults)
        Next

    End Function


    ''' <summary>
    ''' Draws one sheet for borings firstBoreNum through lastBoreNum, using the highest ground
    ''' elevation among them (maxNElevation) as the vertical datum for every column and for the
    ''' scale. On a normal finish boringXValue holds the right-most X reached, including labels,
    ''' scale text and legend. If a required text or dimension style cannot be found, it returns a
    ''' list with that message at once and leaves the sheet partly drawn.
    ''' </summary>
    Private Shared Function ProcessSheets(ByRef msApp As Bentley.Interop.MicroStationDGN.Application, ByRef borings As List(Of SPTBore), ByVal firstBoreNum As Integer, ByVal lastBoreNum As Integer, ByVal sheetNum As Integer, ByVal plotScale As Double, ByVal yScale As Double, ByRef boringXValue As Double, ByVal plotRockResults As Boolean, ByVal plotSoilResults As Boolean) As List(Of String)
        Dim errorList As New List(Of String)
        ' labelX is the running right edge of what has been drawn. It starts 0.5 * plotScale * 12
        ' right of the incoming X and grows as ticks, labels and scale text are placed. Example:
        ' boringXValue 0 and plotScale 10 give labelX 60.
        Dim labelX As Double = boringXValue + (0.5 * plotScale) * 12
        Dim lowLabelPoint As Point3d
        Dim lowLabelY As Double = 0
        Dim lowestPointY As Double
        ' labelOffset is the width of each strata column and of each legend box, and is also the
        ' spacing for the casing lines; with plotScale 10 it is 2.5.
        Dim labelOffset As Double = 0.25 * plotScale

        Dim soilsFound As New List(Of String)

        Dim cellPoint As Point3d
        ' The left scale line is measured from the starting labelX, and it is moved a further
        ' plotScale left when the scale is drawn; with the numbers above it ends at X 40.
        lowLabelPoint.X = labelX - plotScale
        ' These are sentinels. maxNElevation is replaced by the first bore's elevation in the loop
        ' below. minNElevation is lowered only by a termination elevation that parses, and if none
        ' does, the scale falls back to maxNElevation.
        Dim maxNElevation As Double = -9999999999999
        Dim minNElevation As Double = 9999999999999

        ' Get the maximum elevation
        For idx As Integer = firstBoreNum To lastBoreNum
            If borings(idx).Elevation > maxNElevation Then maxNElevation = borings(idx).Elevation
        Next

        ' The default text style is made active before any text is created here. Its height and
        ' node line spacing are read once below, and textHeight * plotScale is the unit for most
        ' offsets on the sheet.
        Dim oTextstyle As TextStyle
        Try
            oTextstyle = msApp.ActiveDesignFile.TextStyles.Item(textStyleDefault)
            msApp.ActiveSettings.TextStyle = oTextstyle
        Catch ex As ArgumentException
            errorList.Add("Textstyle: " & textStyleDefault & " not found, make sure correct dgnlib is attached")
            Return errorList
        End Try
        Try
            Dim oDimstyle As DimensionStyle = msApp.ActiveDesignFile.DimensionStyles.Item(dimensionStyleDefault)
            msApp.ActiveSettings.DimensionStyle = oDimstyle
        Catch ex As ArgumentException
            errorList.Add("Dimensionstyle: " & dimensionStyleDefault & " not found, make sure correct dgnlib is attached")
            Return errorList
        End Try
        ' These lookups have no handler because checkResources has already confirmed that the
        ' levels exist.
        Dim oTextLevel As Bentley.Interop.MicroStationDGN.Level = msApp.ActiveDesignFile.Levels.Item(textLevelDefault)
        Dim oScaleLevel As Bentley.Interop.MicroStationDGN.Level = msApp.ActiveDesignFile.Levels.Item(scaleLevelDefault)
        Dim oSoilBoxLevel As Bentley.Interop.MicroStationDGN.Level = msApp.ActiveDesignFile.Levels.Item(soilBoxLevelDefault)

        msApp.ActiveSettings.AnnotationScaleEnabled = True

        Dim lowTextPoint As Point3d
        Dim textHeight As Double = oTextstyle.Height
        Dim lineSpacing As Double = oTextstyle.NodeLineSpacing
        For idx As Integer = firstBoreNum To lastBoreNum
            Dim pPoint(3) As Point3d
            ' The first bore sits 0.75 * plotScale right of the start. Each later bore sits 2 *
            ' plotScale right of labelX, which by then has been pushed past the previous bore's
            ' right tick and labels.
            If idx = firstBoreNum Then
                cellPoint.X = labelX + (0.75 * plotScale)
            Else
                cellPoint.X = labelX + (2 * plotScale)
            End If
            ' Sets the column top. The highest bore on the sheet sits at its own elevation, and
            ' lower bores drop by their elevation difference times yScale. Example: maxNElevation
            ' 47.3, bore elevation 42.3 and yScale 2 give Y 37.3.
            cellPoint.Y = maxNElevation - ((maxNElevation - borings(idx).Elevation) * yScale)
            ' Column drawing, the termination and header notes and the water marks all sit inside
            ' this check, so a bore with no strata gets only its lab notes.
            If borings(idx).Material.Count > 0 Then
                lowestPointY = 9999999999999

                ' Each stratum becomes a rectangle labelOffset wide, running from TopOfStrata down
                ' to BottomOfStrata below the column top; these depths are subtracted as given,
                ' without yScale. lowestPointY keeps the lowest bottom for the termination note.
                For idx2 As Integer = 0 To borings(idx).Material.Count - 1
                    pPoint(0).X = cellPoint.X
                    pPoint(0).Y = cellPoint.Y - (borings(idx).Material(idx2).TopOfStrata)
                    pPoint(1).X = pPoint(0).X + labelOffset
                    pPoint(1).Y = pPoint(0).Y
                    pPoint(2).X = pPoint(1).X
                    pPoint(2).Y = cellPoint.Y - (borings(idx).Material(idx2).BottomOfStrata)
                    pPoint(3).X = pPoint(0).X
                    pPoint(3).Y = pPoint(2).Y

                    If pPoint(2).Y < lowestPointY Then lowestPointY = pPoint(2).Y
                    ' create soil boxes
                    Dim boxElement As ShapeElement = msApp.CreateShapeElement1(Nothing, pPoint, MsdFillMode.msdFillModeNotFilled)
                    boxElement.Level = oSoilBoxLevel
                    msApp.ActiveModelReference.AddElement(boxElement)
                    boxElement.Redraw()

                    Dim isPatternBore As Boolean = False
                    ' getPatternCellname sets isPatternBore through its ByRef argument. Blank
                    ' soils and None (Cavity) leave the box empty and keep the soil out of the
                    ' legend.
                    Dim patCellName As String = getPatternCellname(borings(idx).Material(idx2).Soil, isPatternBore)

                    Dim oPattern As Pattern = Nothing
                    If isPatternBore Then
                        If Not soilsFound.Contains(borings(idx).Material(idx2).Soil) Then 'create a list of unique soil types for the legend
                            soilsFound.Add(borings(idx).Material(idx2).Soil)
                        End If

                        ' pat-Asphalt is drawn as a solid fill instead of a pattern, and an empty
                        ' cell name leaves the box plain. The pattern scale is half of plotScale *
                        ' 12, and any failure to create or apply the pattern is ignored, so the
                        ' box stays unpatterned.
                        If Not patCellName = "pat-Asphalt" Then
                            If Not patCellName = "" Then
                                Try
                                    oPattern = msApp.CreateAreaPattern(0, 0.0005, 0, patCellName, (plotScale * 12) / 2)
                                    boxElement.SetPattern(oPattern, msApp.Matrix3dIdentity())
                                Catch ex As Exception
                                    'failed to place pattern, continue
                                End Try
                            End If
                        Else
                            boxElement.FillMode = MsdFillMode.msdFillModeFilled
                            boxElement.FillColor = 0 ' black for now
                        End If
                        boxElement.Rewrite()
                        boxElement.Redraw()

                    End If
                    ' The scale marks use only the column point, so only the first layer draws them.
                    If idx2 > 0 Then Continue For
                    ' Two horizontal ticks, each 2 * textHeight * plotScale long, mark the column
                    ' top: one goes left with an N above its end, the other goes right from the
                    ' column's right edge. labelX moves to the end of the right tick, and a
                    ' vertical centre line then rises from the column top to just above the
                    ' rounded-up top elevation.
                    Dim lineArray(1) As Point3d
                    lineArray(0).X = cellPoint.X
                    lineArray(0).Y = cellPoint.Y
                    lineArray(1).X = lineArray(0).X - (2 * textHeight * plotScale)
                    lineArray(1).Y = lineArray(0).Y
                    Dim oLine As LineElement = msApp.CreateLineElement1(Nothing, lineArray)
                    oLine.Level = oScaleLevel
                    msApp.ActiveModelReference.AddElement(oLine)
                    Dim linePoint As Point3d = lineArray(1)
                    linePoint.Y = linePoint.Y + 3 * textHeight
                    Dim oText As TextElement = msApp.CreateTextElement1(Nothing, "N", linePoint, msApp.Matrix3dIdentity)
                    oText.TextStyle = oTextstyle
                    oText.TextStyle.Justification = MsdTextJustification.msdTextJustificationLeftBottom
                    msApp.ActiveModelReference.AddElement(oText)
                    lineArray(0).X = cellPoint.X + (labelOffset)
                    lineArray(0).Y = cellPoint.Y
                    lineArray(1).X = lineArray(0).X + (2 * textHeight * plotScale)
                    lineArray(1).Y = lineArray(0).Y
                    oLine = msApp.CreateLineElement1(Nothing, lineArray)
                    oLine.Level = oScaleLevel
                    msApp.ActiveModelReference.AddElement(oLine)
                    labelX = lineArray(1).X

                    ' The top elevation is rounded up to a multiple of 5, the same top the scale
                    ' uses, so the centre line passes the scale's first labelled tick. Example:
                    ' 47.3 rounds to 50, and with yScale 2 the line reaches 47.3 + 2.7 * 2 = 52.7
                    ' plus 1.5 scaled text heights.
                    Dim maxNRoundedUp As Double = RND_TO_NEAREST(maxNElevation, 5, "UP")
                    lineArray(0).X = cellPoint.X + labelOffset / 2
                    lineArray(0).Y = cellPoint.Y
                    lineArray(1).X = lineArray(0).X
                    lineArray(1).Y = maxNElevation + ((maxNRoundedUp - maxNElevation) * yScale) + (textHeight * 1.5 * plotScale)
                    oLine = msApp.CreateLineElement1(Nothing, lineArray)
                    oLine.Level = oScaleLevel
                    msApp.ActiveModelReference.AddElement(oLine)
                Next

                ' Blow-count entries that are Nothing or have a blank Count are skipped. The rest
                ' get a tick of textHeight * plotScale left of the column at their depth, with
                ' right-justified text a further half text height to the left.
                If Not borings(idx).BlowData Is Nothing AndAlso borings(idx).BlowData.Count > 0 Then 'print blowcounts

                    Dim linePts(1) As Point3d
                    For idx3 As Integer = 0 To borings(idx).BlowData.Count - 1
                        If Not borings(idx).BlowData(idx3) Is Nothing AndAlso Not borings(idx).BlowData(idx3).Count = "" Then
                            linePts(0).X = cellPoint.X
                            linePts(0).Y = cellPoint.Y - borings(idx).BlowData(idx3).Depth
                            linePts(1).X = linePts(0).X - (textHeight * plotScale)
                            linePts(1).Y = linePts(0).Y
                            Dim oLine As LineElement = msApp.CreateLineElement1(Nothing, linePts)
                            oLine.Level = oScaleLevel
                            msApp.ActiveModelReference.AddElement(oLine)
                            Dim txtPt As Point3d = linePts(1)
                            txtPt.X = txtPt.X - (((textHeight) / 2) * plotScale)
                            Dim oText As TextElement = msApp.CreateTextElement1(Nothing, borings(idx).BlowData(idx3).Count, txtPt, msApp.Matrix3dIdentity)
                            oText.Level = oTextLevel
                            oText.TextStyle = oTextstyle
                            oText.TextStyle.Justification = MsdTextJustification.msdTextJustificationRightCenter
                            msApp.ActiveModelReference.AddElement(oText)
                        End If

                    Next

                End If

                ' Runs of consecutive entries with the same label text are merged into one range,
                ' so the label is printed once at the midpoint of that range. Example: A at 2, A
                ' at 4, B at 6, A at 8 give A at 3, B at 6 and A at 8. The list is used in the
                ' order given, not sorted by depth.
                If Not borings(idx).Labels Is Nothing AndAlso borings(idx).Labels.Count > 0 Then  'bore has labels

                    Dim labels As New List(Of Label)
                    Dim aLabel As New Label
                    aLabel.minDepth = borings(idx).Labels(0).Depth
                    aLabel.maxDepth = aLabel.minDepth
                    aLabel.labelString = borings(idx).Labels(0).Label
                    'group labels of the same type that are adjacent
                    For idx3 As Integer = 1 To borings(idx).Labels.Count - 1 'first one is already stored in adjacency object

                        If borings(idx).Labels(idx3).Label = aLabel.labelString Then
                            aLabel.maxDepth = borings(idx).Labels(idx3).Depth
                        Else
                            labels.Add(aLabel)
                            aLabel = New Label
                            aLabel.minDepth = borings(idx).Labels(idx3).Depth
                            aLabel.maxDepth = aLabel.minDepth
                            aLabel.labelString = borings(idx).Labels(idx3).Label
                        End If

                    Next

                    ' The group still open when the loop ends has not been added yet, so it is
                    ' added here; this also covers a bore with a single label.
                    labels.Add(aLabel)
                    For Each labelAtElev As Label In labels
                        Dim txtPt As Point3d
                        ' Labels are left-justified just past the right tick, and labelX grows to
                        ' each label's right edge so the next bore starts clear of them.
                        txtPt.X = cellPoint.X + labelOffset + (2 * textHeight * plotScale)
                        txtPt.Y = cellPoint.Y - ((labelAtElev.maxDepth + labelAtElev.minDepth) / 2)
                        Dim oText As TextElement = msApp.CreateTextElement1(Nothing, labelAtElev.labelString, txtPt, msApp.Matrix3dIdentity)
                        oText.Level = oTextLevel
                        oText.TextStyle = oTextstyle
                        oText.TextStyle.Justification = MsdTextJustification.msdTextJustificationLeftCenter
                        msApp.ActiveModelReference.AddElement(oText)
                        ' get the max x of this set of labels
                        If oText.Range.High.X > labelX Then labelX = oText.Range.High.X
                    Next
                End If

                ' Casing lines are drawn only when the text parses as a number: two weight-6
                ' vertical lines run down both sides of the column for the casing length times
                ' yScale. A non-numeric casing value still appears in the termination note below.
                If Not borings(idx).Casing Is Nothing AndAlso Not borings(idx).Casing = "" Then
                    Dim lineArray(1) As Point3d
                    Dim rslt As Double
                    If Double.TryParse(borings(idx).Casing, rslt) Then
                        lineArray(0).X = cellPoint.X
                        lineArray(0).Y = cellPoint.Y
                        lineArray(1).X = cellPoint.X
                        lineArray(1).Y = cellPoint.Y - ((rslt) * yScale)
                        Dim cLine As LineElement = msApp.CreateLineElement1(Nothing, lineArray)
                        cLine.Level = oSoilBoxLevel
                        cLine.LineWeight = 6
                        msApp.ActiveModelReference.AddElement(cLine)

                        lineArray(0).X = cellPoint.X + labelOffset
                        lineArray(0).Y = cellPoint.Y
                        lineArray(1).X = cellPoint.X + labelOffset
                        lineArray(1).Y = cellPoint.Y - ((rslt) * yScale)
                        cLine = msApp.CreateLineElement1(Nothing, lineArray)
                        cLine.Level = oSoilBoxLevel
                        cLine.LineWeight = 6
                        msApp.ActiveModelReference.AddElement(cLine)
                    End If
                End If

                ' The termination note is centred under the column, two scaled text heights below
                ' the lowest stratum.
                Dim terminationPT As Point3d
                terminationPT.X = cellPoint.X + labelOffset / 2
                terminationPT.Y = lowestPointY - (textHeight * plotScale * 2)

                ' The active style's node justification is set just before each text node is
                ' created: top-centre for this note, then right-bottom and left-bottom for the two
                ' header nodes, so the order of setting and creating matters.
                msApp.ActiveSettings.TextStyle.NodeJustification = MsdTextJustification.msdTextJustificationCenterTop

                Dim terminationTxt As TextNodeElement = msApp.CreateTextNodeElement1(Nothing, terminationPT, msApp.Matrix3dIdentity)
                terminationTxt.AddTextLine("Boring Terminated" & ControlChars.Lf)
                ' Only a termination elevation that parses can lower minNElevation, and that value
                ' sets the bottom of the sheet's scale.
                terminationTxt.AddTextLine("at Elev. " & borings(idx).BoreTerminated & "ft")
                Dim rslt2 As Double
                If Double.TryParse(borings(idx).BoreTerminated, rslt2) Then
                    If rslt2 < minNElevation Then
                        minNElevation = rslt2
                    End If
                End If

                If Not borings(idx).Casing Is Nothing AndAlso Not borings(idx).Casing = "" Then
                    ' The casing and grout rows are each preceded by a blank line, which separates
                    ' them from the termination elevation.
                    terminationTxt.AddTextLine(" ")
                    terminationTxt.AddTextLine("Casing Length " & borings(idx).Casing & "ft")
                End If
                If Not borings(idx).GroutQuantity Is Nothing AndAlso Not borings(idx).GroutQuantity = "" Then
                    terminationTxt.AddTextLine(" ")
                    terminationTxt.AddTextLine("Grout Qty. " & borings(idx).GroutQuantity)
                End If

                terminationTxt.Level = oTextLevel
                msApp.ActiveModelReference.AddElement(terminationTxt)

                ' The header is two text nodes side by side. The captions are right-justified,
                ' ending labelOffset / 4 left of the column centre, and the values are
                ' left-justified, starting labelOffset / 4 right of it. Both nodes sit two scaled
                ' text heights above the rounded-up top elevation.
                Dim nodeJustifyPt As Point3d
                nodeJustifyPt.X = cellPoint.X + (labelOffset / 2) - (labelOffset / 4)
                Dim labelRoundedUp As Double = RND_TO_NEAREST(maxNElevation, 5, "UP")
                nodeJustifyPt.Y = maxNElevation + ((labelRoundedUp - maxNElevation) * yScale) + (textHeight * 2 * plotScale)
                ' place node points
                Dim nodeJustifyPt2 As Point3d
                nodeJustifyPt2.X = cellPoint.X + (labelOffset / 2) + (labelOffset / 4)
                nodeJustifyPt2.Y = nodeJustifyPt.Y
                'place boring info, bore number, station, offset, elevation
                msApp.ActiveSettings.TextStyle.NodeJustification = MsdTextJustification.msdTextJustificationRightBottom
                Dim boreInfoNode As TextNodeElement = msApp.CreateTextNodeElement1(Nothing, nodeJustifyPt, msApp.Matrix3dIdentity)

                msApp.ActiveSettings.TextStyle.NodeJustification = MsdTextJustification.msdTextJustificationLeftBottom
                Dim boreInfoNodeData As TextNodeElement = msApp.CreateTextNodeElement1(Nothing, nodeJustifyPt2, msApp.Matrix3dIdentity)
                ' Each optional field adds one line to both nodes or to neither, which keeps the
                ' captions and values on matching rows while the row count varies by bore.
                If Not borings(idx).BoreNum Is Nothing AndAlso Not borings(idx).BoreNum = "" Then
                    boreInfoNode.AddTextLine("BOR #")
                    boreInfoNodeData.AddTextLine(borings(idx).BoreNum)
                End If
                If Not borings(idx).Station Is Nothing AndAlso Not borings(idx).Station = "" Then
                    boreInfoNode.AddTextLine("STA.")
                    boreInfoNodeData.AddTextLine(borings(idx).Station)
                End If
                If Not borings(idx).Offset Is Nothing AndAlso Not borings(idx).Offset = "" Then
                    ' An offset whose text, spaces ignored, starts with a minus sign is written
                    ' with every minus sign removed and marked LT; all other offsets are marked
                    ' RT. Example: -12.5 becomes 12.5ft. LT, and 8 becomes 8ft. RT.
                    Dim offsetStr As String = borings(idx).Offset
                    If offsetStr.Replace(" ", "").StartsWith("-") Then
                        offsetStr = offsetStr.Replace("-", "") & "ft. LT"
                    Else : offsetStr &= "ft. RT"
                    End If
                    ' The reference is matched case-insensitively against baseline, construction,
                    ' survey and project in that order, so the first keyword found wins; text
                    ' containing none of them is appended as given.
                    If Not borings(idx).CLReference Is Nothing AndAlso Not borings(idx).CLReference = "" Then
                        If borings(idx).CLReference.ToLower.Contains("baseline") Then
                            offsetStr &= " CL Baseline"
                        ElseIf borings(idx).CLReference.ToLower.Contains("construction") Then
                            offsetStr &= " CL Construction"
                        ElseIf borings(idx).CLReference.ToLower.Contains("survey") Then
                            offsetStr &= " CL Survey"
                        ElseIf borings(idx).CLReference.ToLower.Contains("project") Then
                            offsetStr &= " CL Project"
                        Else : offsetStr &= " " & borings(idx).CLReference
                        End If
                    End If

                    boreInfoNode.AddTextLine("OFF.")
                    boreInfoNodeData.AddTextLine(offsetStr)
                End If
                ' ELEV. is the only row that is always written, because Elevation is numeric and
                ' has no blank check.
                boreInfoNode.AddTextLine("ELEV.")
                boreInfoNodeData.AddTextLine(borings(idx).Elevation.ToString & " ft.")
                If Not borings(idx).BoreDate Is Nothing AndAlso Not borings(idx).BoreDate = "" Then
                    boreInfoNode.AddTextLine("DATE")
                    boreInfoNodeData.AddTextLine(borings(idx).BoreDate)
                End If
                If Not borings(idx).Driller Is Nothing AndAlso Not borings(idx).Driller = "" Then
                    Dim drillername As String
                    ' Driller names longer than 40 characters are cut to their first 39
                    ' characters.
                    If borings(idx).Driller.Length > 40 Then
                        drillername = borings(idx).Driller.Substring(0, 39)
                    Else
                        drillername = borings(idx).Driller
                    End If
                    boreInfoNode.AddTextLine("DRILLER")
                    boreInfoNodeData.AddTextLine(drillername)
                End If
                If Not borings(idx).Hammer Is Nothing AndAlso Not borings(idx).Hammer = "" Then
                    boreInfoNode.AddTextLine("HAMMER")
                    boreInfoNodeData.AddTextLine(borings(idx).Hammer)
                End If

                boreInfoNode.Level = oTextLevel
                msApp.ActiveModelReference.AddElement(boreInfoNode)
                boreInfoNodeData.Level = oTextLevel
                msApp.ActiveModelReference.AddElement(boreInfoNodeData)
                'place water level marks
                Dim cellScale As New Point3d
                cellScale.X = plotScale * 12
                cellScale.Y = plotScale * 12
                If Not borings(idx).WaterSeasonal Is Nothing AndAlso Not borings(idx).WaterSeasonal = "" Then
                    Dim waterPt As Point3d
                    Dim rslt As Double
                    If Double.TryParse(borings(idx).WaterSeasonal, rslt) Then
                        Try
                            waterPt.X = cellPoint.X - (6 * textHeight * plotScale)
                            ' Both branches work out to cellPoint.Y + (water - Elevation) *
                            ' yScale, so a water level above ground sits above the column top.
                            ' Example: elevation 47.3, water 44.3 and yScale 2 put the mark 6
                            ' units below the column top. A failure while placing the cell is
                            ' ignored.
                            If CDbl(borings(idx).WaterSeasonal) > borings(idx).Elevation Then
                                waterPt.Y = cellPoint.Y + (Math.Abs(borings(idx).Elevation - CDbl(borings(idx).WaterSeasonal)) * yScale)
                            Else
                                waterPt.Y = cellPoint.Y - (Math.Abs(borings(idx).Elevation - CDbl(borings(idx).WaterSeasonal)) * yScale)
                            End If
                            Dim waterCell As CellElement = msApp.CreateCellElement2("WaterElev", waterPt, cellScale, True, msApp.Matrix3dIdentity)
                            msApp.ActiveModelReference.AddElement(waterCell)
                        Catch ex As Exception
                            'error placing water level element
                        End Try
                    End If
                End If

                ' The 24-hour reading uses the same placement rule as the seasonal reading, with
                ' the 24hr-WaterElev cell.
                If Not borings(idx).Water24Hour Is Nothing AndAlso Not borings(idx).Water24Hour = "" Then
                    Dim water24HrPt As Point3d
                    Dim rslt As Double
                    If Double.TryParse(borings(idx).Water24Hour, rslt) Then
                        Try
                            water24HrPt.X = cellPoint.X - (6 * textHeight * plotScale)
                            If CDbl(borings(idx).Water24Hour) > borings(idx).Elevation Then
                                water24HrPt.Y = cellPoint.Y + (Math.Abs(borings(idx).Elevation - CDbl(borings(idx).Water24Hour)) * yScale)
                            Else
                                water24HrPt.Y = cellPoint.Y - (Math.Abs(borings(idx).Elevation - CDbl(borings(idx).Water24Hour)) * yScale)
                            End If
                            Dim waterCell As CellElement = msApp.CreateCellElement2("24hr-WaterElev", water24HrPt, cellScale, True, msApp.Matrix3dIdentity)

                            msApp.ActiveModelReference.AddElement(waterCell)
                        Catch ex As Exception
                            'error placing cell
                        End Try
                    End If
                End If

            End If


            ' place lab test notes
            Dim linePtArray(1) As Point3d
            Dim textPtArray(1) As Point3d
            Dim nodeLocaitons(4) As Point3d


            ' Lab notes use the dimension text style, which is made active here for each bore and
            ' switched back to the default at the end of the bore. If that style is missing, the
            ' method returns at once and the later bores, the scale and the legend are not drawn.
            Try
                oTextstyle = msApp.ActiveDesignFile.TextStyles.Item(dimensionTextStyleDefault)
                msApp.ActiveSettings.TextStyle = oTextstyle
            Catch ex As ArgumentException
                errorList.Add("Textstyle: " & dimensionTextStyleDefault & " not found, make sure correct dgnlib is attached")
                Return errorList
            End Try


            ' Each rock note gets a bracket left of the column: horizontal ticks at topOfPlot and
            ' bottomOfPlot joined by a vertical line. The note itself is then placed through
            ' key-ins, and the active level is set first because the key-in notes are not given a
            ' level afterwards.
            If plotRockResults AndAlso Not borings(idx).LabRockData Is Nothing AndAlso borings(idx).LabRockData.Count > 0 Then
                msApp.ActiveSettings.Level = oTextLevel
                'place rock core notes
                Dim noteText As String
                For idx4 As Integer = 0 To borings(idx).LabRockData.Count - 1
                    ' buildRockNote always returns text, because it adds the elevation lines
                    ' unconditionally, so every rock entry gets a note.
                    noteText = buildRockNote(borings(idx).LabRockData(idx4))
                    If Not noteText = "" Then
                        linePtArray(0).X = cellPoint.X - (textHeight) * 6 * plotScale
                        linePtArray(0).Y = cellPoint.Y - borings(idx).LabRockData(idx4).topOfPlot
                        linePtArray(1).X = linePtArray(0).X - (textHeight * plotScale)
                        linePtArray(1).Y = linePtArray(0).Y
                        ' place out leader line for arrow
                        Dim lline As LineElement = msApp.CreateLineElement1(Nothing, linePtArray)
                        lline.Level = oScaleLevel
                        msApp.ActiveModelReference.AddElement(lline)
                        'place lower leader point
                        textPtArray(0).X = linePtArray(0).X
                        textPtArray(0).Y = cellPoint.Y - borings(idx).LabRockData(idx4).bottomOfPlot
                        textPtArray(1).X = linePtArray(1).X
                        textPtArray(1).Y = textPtArray(0).Y
                        lline = msApp.CreateLineElement1(Nothing, textPtArray)
                        lline.Level = oScaleLevel
                        msApp.ActiveModelReference.AddElement(lline)
                        ' place the vert line
                        lline = msApp.CreateLineElement2(Nothing, linePtArray(1), textPtArray(1))
                        lline.Level = oScaleLevel
                        msApp.ActiveModelReference.AddElement(lline)
                        'place node location points
                        nodeLocaitons(0).X = linePtArray(1).X
                        nodeLocaitons(0).Y = linePtArray(0).Y - ((linePtArray(0).Y - textPtArray(0).Y) / 2)
                        nodeLocaitons(1).X = nodeLocaitons(0).X - (3 * textHeight * plotScale)
                        nodeLocaitons(1).Y = nodeLocaitons(0).Y
                        nodeLocaitons(2).X = nodeLocaitons(1).X - (3 * textHeight * plotScale)
                        nodeLocaitons(2).Y = nodeLocaitons(0).Y
                        nodeLocaitons(3).X = nodeLocaitons(2).X - (3 * textHeight * plotScale)
                        nodeLocaitons(3).Y = nodeLocaitons(0).Y
                        nodeLocaitons(4).X = nodeLocaitons(3).X - (3 * textHeight * plotScale)
                        nodeLocaitons(4).Y = nodeLocaitons(0).Y

                        ' The order matters: load the tool, mark, start the note command, send the
                        ' note text to the word processor, give the data points, then reset and
                        ' send NULL before the next element is created.
                        msApp.CadInputQueue.SendCommand("MDL LOAD DIMTOOL")
                        msApp.CadInputQueue.SendCommand("MARK")

                        msApp.CadInputQueue.SendCommand("WORDPROCESSOR PLACE NOTE ICON", True)
                        msApp.CadInputQueue.SendMessageToApplication("WORDPROC", noteText)
                        msApp.CadInputQueue.SendDataPoint(nodeLocaitons(0), msApp.CommandState.LastView)
                        msApp.CadInputQueue.SendDataPoint(nodeLocaitons(1), msApp.CommandState.LastView)
                        msApp.CadInputQueue.SendDataPoint(nodeLocaitons(2), msApp.CommandState.LastView)
                        msApp.CadInputQueue.SendDataPoint(nodeLocaitons(3), msApp.CommandState.LastView)
                        msApp.CadInputQueue.SendReset()
                        msApp.CadInputQueue.SendCommand("NULL")

                        If idx = 0 Then
                            Dim ele As Element = msApp.ActiveModelReference.GraphicalElementCache.GetLastValidElement
                            lowLabelY = ele.Range.Low.X
                        End If
                    End If


                Next

            End If

            ' Soil notes repeat the rock-note bracket and key-in sequence for every tube of every
            ' soil entry. buildSoilNote returns an empty string when no value is present, and
            ' those tubes get no note.
            If plotSoilResults AndAlso Not borings(idx).LabSoilData Is Nothing AndAlso borings(idx).LabSoilData.Count > 0 Then
                msApp.ActiveSettings.Level = oTextLevel

                For idx4 As Integer = 0 To borings(idx).LabSoilData.Count - 1
                    ' A soil entry whose tube list is Nothing or empty is skipped.
                    If Not borings(idx).LabSoilData(idx4).tube Is Nothing AndAlso borings(idx).LabSoilData(idx4).tube.Count > 0 Then
                        For idx2 As Integer = 0 To borings(idx).LabSoilData(idx4).tube.Count - 1
                            Dim noteText As String = ""
                            noteText = buildSoilNote(borings(idx).LabSoilData(idx4).tube(idx2))
                            If Not noteText = "" Then
                                linePtArray(0).X = cellPoint.X - (textHeight) * 6 * plotScale
                                linePtArray(0).Y = cellPoint.Y - borings(idx).LabSoilData(idx4).tube(idx2).topOfPlot
                                linePtArray(1).X = linePtArray(0).X - (textHeight * plotScale)
                                linePtArray(1).Y = linePtArray(0).Y
                                ' place out leader line for arrow
                                Dim lline As LineElement = msApp.CreateLineElement1(Nothing, linePtArray)
                                lline.Level = oScaleLevel
                                msApp.ActiveModelReference.AddElement(lline)
                                'place lower leader point
                                textPtArray(0).X = linePtArray(0).X
                                textPtArray(0).Y = cellPoint.Y - borings(idx).LabSoilData(idx4).tube(idx2).bottomOfPlot
                                textPtArray(1).X = linePtArray(1).X
                                textPtArray(1).Y = textPtArray(0).Y
                                lline = msApp.CreateLineElement1(Nothing, textPtArray)
                                lline.Level = oScaleLevel
                                msApp.ActiveModelReference.AddElement(lline)
                                ' place the vert line
                                lline = msApp.CreateLineElement2(Nothing, linePtArray(1), textPtArray(1))
                                lline.Level = oScaleLevel
                                msApp.ActiveModelReference.AddElement(lline)
                                'place node location points
                                nodeLocaitons(0).X = linePtArray(1).X
                                nodeLocaitons(0).Y = linePtArray(0).Y - ((linePtArray(0).Y - textPtArray(0).Y) / 2)
                                nodeLocaitons(1).X = nodeLocaitons(0).X - (3 * textHeight * plotScale)
                                nodeLocaitons(1).Y = nodeLocaitons(0).Y
                                nodeLocaitons(2).X = nodeLocaitons(1).X - (3 * textHeight * plotScale)
                                nodeLocaitons(2).Y = nodeLocaitons(0).Y
                                nodeLocaitons(3).X = nodeLocaitons(2).X - (3 * textHeight * plotScale)
                                nodeLocaitons(3).Y = nodeLocaitons(0).Y
                                nodeLocaitons(4).X = nodeLocaitons(3).X - (3 * textHeight * plotScale)
                                nodeLocaitons(4).Y = nodeLocaitons(0).Y

                                msApp.CadInputQueue.SendCommand("MDL LOAD DIMTOOL")
                                msApp.CadInputQueue.SendCommand("MARK")

                                msApp.CadInputQueue.SendCommand("WORDPROCESSOR PLACE NOTE ICON", True)
                                msApp.CadInputQueue.SendMessageToApplication("WORDPROC", noteText)
                                msApp.CadInputQueue.SendDataPoint(nodeLocaitons(0), msApp.CommandState.LastView)
                                msApp.CadInputQueue.SendDataPoint(nodeLocaitons(1), msApp.CommandState.LastView)
                                msApp.CadInputQueue.SendDataPoint(nodeLocaitons(2), msApp.CommandState.LastView)
                                msApp.CadInputQueue.SendDataPoint(nodeLocaitons(3), msApp.CommandState.LastView)
                                msApp.CadInputQueue.SendReset()
                                msApp.CadInputQueue.SendCommand("NULL")

                                If idx = 0 Then
                                    Dim ele As Element = msApp.ActiveModelReference.GraphicalElementCache.GetLastValidElement
                                    lowLabelY = ele.Range.Low.X
                                End If

                            End If


                        Next
                    End If
                Next
            End If
            ' Switches back to the default text style so the next bore's header and termination
            ' nodes are built with it.
            oTextstyle = msApp.ActiveDesignFile.TextStyles.Item(textStyleDefault)
            msApp.ActiveSettings.TextStyle = oTextstyle
        Next

        ' After the last bore the default style is made active again for the scale and legend
        ' text, and a failure here also returns before the scale is drawn.
        Try
            oTextstyle = msApp.ActiveDesignFile.TextStyles.Item(textStyleDefault)
            msApp.ActiveSettings.TextStyle = oTextstyle
        Catch ex As ArgumentException
            errorList.Add("Textstyle: " & textStyleDefault & " not found, make sure correct dgnlib is attached")
            Return errorList
        End Try

        ' draw left, vert scale for this sheet
        Dim yNRoundedUp As Double = RND_TO_NEAREST(maxNElevation, 5, "UP")
        lowLabelPoint.X = lowLabelPoint.X - plotScale
        lowLabelPoint.Y = maxNElevation + ((yNRoundedUp - maxNElevation) * yScale)
        If minNElevation = 9999999999999 Then minNElevation = maxNElevation
        Dim yNRoundedDown As Double = RND_TO_NEAREST(minNElevation, 5, "DOWN")
        lowTextPoint.X = lowLabelPoint.X
        lowTextPoint.Y = lowLabelPoint.Y - ((yNRoundedUp - yNRoundedDown) * yScale)
        ' The left scale line runs from the scale top down to the rounded-down bottom elevation.
        Dim scaleLine As LineElement = msApp.CreateLineElement2(Nothing, lowLabelPoint, lowTextPoint)
        scaleLine.Level = oScaleLevel
        msApp.ActiveModelReference.AddElement(scaleLine)
        ' A matching vertical line is drawn one plotScale past labelX, the right-most extent of
        ' the bores, so the scale frames the sheet on both sides. The copies suffixed 2 are points
        ' on the left and right lines, and those suffixed 3 are the inner ends of their ticks.
        Dim lowLabelPoint2 As Point3d = lowLabelPoint
        lowLabelPoint.X = labelX + (plotScale)
        lowTextPoint.X = lowLabelPoint.X
        scaleLine = msApp.CreateLineElement2(Nothing, lowLabelPoint, lowTextPoint)
        scaleLine.Level = oScaleLevel
        msApp.ActiveModelReference.AddElement(scaleLine)
        Dim lowTextPoint2 As Point3d = lowLabelPoint
        Dim lowLabelPoint3 As Point3d = lowLabelPoint2
        lowLabelPoint3.X = lowLabelPoint3.X + (2 * textHeight * plotScale)
        Dim lowTextPoint3 As Point3d = lowTextPoint2
        lowTextPoint3.X = lowTextPoint3.X - (2 * textHeight * plotScale)

        ' Minor ticks come one per elevation unit, yScale apart, each 2 * textHeight * plotScale
        ' long and pointing inward from both lines. With the example values the loop runs 41
        ' times, for idx 0 to 40.
        For idx As Integer = 0 To CInt(yNRoundedUp - yNRoundedDown)
            lowLabelPoint2.Y = lowLabelPoint.Y - (idx * yScale)
            lowLabelPoint3.Y = lowLabelPoint2.Y
            scaleLine = msApp.CreateLineElement2(Nothing, lowLabelPoint2, lowLabelPoint3)
            scaleLine.Level = oScaleLevel
            msApp.ActiveModelReference.AddElement(scaleLine)

            lowTextPoint2.Y = lowLabelPoint.Y - (idx * yScale)
            lowTextPoint3.Y = lowLabelPoint2.Y
            scaleLine = msApp.CreateLineElement2(Nothing, lowTextPoint2, lowTextPoint3)
            scaleLine.Level = oScaleLevel
            msApp.ActiveModelReference.AddElement(scaleLine)
        Next
        lowLabelPoint3 = lowLabelPoint2
        lowLabelPoint3.X = lowLabelPoint3.X + (4 * textHeight * plotScale)
        lowTextPoint3 = lowTextPoint2
        lowTextPoint3.X = lowTextPoint3.X - (4 * textHeight * plotScale)
        'place ticks and text
        For idx As Integer = 0 To CInt(yNRoundedUp - yNRoundedDown) Step 5
            lowLabelPoint2.Y = lowLabelPoint.Y - (idx * yScale)
            lowLabelPoint3.Y = lowLabelPoint2.Y
            scaleLine = msApp.CreateLineElement2(Nothing, lowLabelPoint2, lowLabelPoint3)
            scaleLine.Level = oScaleLevel
            msApp.ActiveModelReference.AddElement(scaleLine)

            lowTextPoint2.Y = lowLabelPoint.Y - (idx * yScale)
            lowTextPoint3.Y = lowLabelPoint2.Y
            scaleLine = msApp.CreateLineElement2(Nothing, lowTextPoint2, lowTextPoint3)
            scaleLine.Level = oScaleLevel
            msApp.ActiveModelReference.AddElement(scaleLine)

            Dim txtPoint3 As Point3d = lowLabelPoint2
            txtPoint3.X = txtPoint3.X - textHeight * plotScale
            Dim oText As TextElement = msApp.CreateTextElement1(Nothing, (yNRoundedUp - idx).ToString, txtPoint3, msApp.Matrix3dIdentity)
            oText.Level = oTextLevel
            oText.TextStyle = oTextstyle
            oText.TextStyle.Justification = MsdTextJustification.msdTextJustificationRightCenter
            msApp.ActiveModelReference.AddElement(oText)
            Dim txtPoint4 As Point3d = lowTextPoint2
            txtPoint4.X = txtPoint4.X + textHeight * plotScale
            oText = msApp.CreateTextElement1(Nothing, (yNRoundedUp - idx).ToString, txtPoint4, msApp.Matrix3dIdentity)
            oText.Level = oTextLevel
            oText.TextStyle = oTextstyle
            oText.TextStyle.Justification = MsdTextJustification.msdTextJustificationLeftCenter
            msApp.ActiveModelReference.AddElement(oText)
            ' Only the right-hand number can widen labelX, so the legend starts past the scale
            ' text.
            If oText.Range.High.X > labelX Then labelX = oText.Range.High.X

            ' add major line that extends to the label
            scaleLine = msApp.CreateLineElement2(Nothing, lowLabelPoint3, lowTextPoint3)
            scaleLine.Level = oScaleLevel
            scaleLine.LineWeight = 0
            scaleLine.LineStyle = msApp.ActiveDesignFile.LineStyles("1")
            msApp.ActiveModelReference.AddElement(scaleLine)
            Dim lineProperties As PropertyHandler = msApp.CreatePropertyHandler(scaleLine)
            If lineProperties.SelectByAccessString("Priority") Then
                lineProperties.SetValue(-200) 'sets the priority to -200 on the element
            End If
        Next

        ' place color patch legend
        If Not soilsFound Is Nothing Then
            Dim pPoint(3) As Point3d
            Dim oPattern As Pattern = Nothing
            Dim colorCount As Integer = 0
            ' The legend has one box labelOffset square for each patterned soil, in the order
            ' first met. The boxes start ten scaled text heights right of the scale text at
            ' maxNElevation and step down by 1.2 * labelOffset. Example: with labelOffset 2.5 the
            ' third box's top is at maxNElevation - 6.
            Dim lowLeftX As Double = labelX
            For Each str As String In soilsFound

                Dim isPatternBore As Boolean = False
                ' The cell name is looked up again from the stored soil text, so each legend box
                ' gets the same pattern or fill as the boxes in the columns.
                Dim patCellName As String = getPatternCellname(str, isPatternBore)
                oPattern = Nothing

                pPoint(0).X = lowLeftX + (10 * textHeight * plotScale)
                pPoint(0).Y = maxNElevation - ((labelOffset + (labelOffset / 5)) * colorCount)
                pPoint(1).X = pPoint(0).X + labelOffset
                pPoint(1).Y = pPoint(0).Y
                pPoint(2).X = pPoint(1).X
                pPoint(2).Y = pPoint(1).Y - labelOffset
                pPoint(3).X = pPoint(0).X
                pPoint(3).Y = pPoint(2).Y

                ' create soil boxes
                Dim boxElement As ShapeElement = msApp.CreateShapeElement1(Nothing, pPoint, MsdFillMode.msdFillModeNotFilled)
                boxElement.Level = oSoilBoxLevel
                msApp.ActiveModelReference.AddElement(boxElement)
                If Not patCellName = "pat-Asphalt" Then

                    If Not patCellName = "" Then

                        Try
                            oPattern = msApp.CreateAreaPattern(0, 0.0005, 0, patCellName, (plotScale * 12) / 2)
                            boxElement.SetPattern(oPattern, msApp.Matrix3dIdentity())
                        Catch ex As Exception
                            'failed to place pattern, continue
                        End Try
                    End If
                Else
                    boxElement.FillMode = MsdFillMode.msdFillModeFilled
                    boxElement.FillColor = 0 ' black for now
                End If
                boxElement.Rewrite()
                boxElement.Redraw()

                Dim txtPoint3 As New Point3d
                txtPoint3.X = pPoint(1).X + (4 * textHeight * plotScale)
                txtPoint3.Y = pPoint(0).Y - ((pPoint(0).Y - pPoint(3).Y) / 2)
                'place text at this point and let it expand
                Dim oText As TextElement = msApp.CreateTextElement1(Nothing, str, txtPoint3, msApp.Matrix3dIdentity)
                oText.Level = oTextLevel
                oText.TextStyle = oTextstyle
                oText.TextStyle.Justification = MsdTextJustification.msdTextJustificationLeftCenter
                ' Legend text can widen labelX, and the final labelX is returned through
                ' boringXValue so the next sheet starts to its right.
                If oText.Range.High.X > labelX Then labelX = oText.Range.High.X
                msApp.ActiveModelReference.AddElement(oText)

                colorCount += 1

            Next

        End If
        boringXValue = labelX
        Return Nothing

    End Function

    ''' <summary>
    ''' Builds the note text with lines separated by carriage returns, the separator the
    ''' CreateMultilineNote helpers split on. The elevation block is always added, so the result is
    ''' never empty and always gets the firstline prefix. Example: core_run R1, elevations 40 and 35
    ''' and rec 95 give firstline Core: R1, Elevation:, From: 40ft, To: 35ft and REC: 95% on
    ''' separate lines. With no core_run, the text after the prefix starts with a carriage return.
    ''' </summary>
    Private Shared Function buildRockNote(ByVal data As NorteVan.TorsaLia.LabRock) As String
        Dim testString As String = ""
        If Not data.core_run Is Nothing AndAlso Not data.core_run = "" Then
            testString = "Core: " & data.core_run
        End If
        testString &= ControlChars.Cr & "Elevation: " & ControlChars.Cr & "From: " & data.topElev.ToString & "ft" & ControlChars.Cr & "To: " & data.bottomElev.ToString & "ft"

        If Not data.rec Is Nothing AndAlso Not data.rec = "" Then
            testString &= ControlChars.Cr & "REC: " & data.rec & "%"
        End If
        If Not data.rqd Is Nothing AndAlso Not data.rqd = "" Then
            testString &= ControlChars.Cr & "RQD: " & data.rqd & "%"
        End If

        ' Each qu and qt value gets its own line with psi appended, in list order.
        If Not data.quData Is Nothing AndAlso data.quData.Count > 0 Then
            For idx As Integer = 0 To data.quData.Count - 1
                testString &= ControlChars.Cr & "qu: " & data.quData(idx) & "psi"
            Next
        End If
        If Not data.qtData Is Nothing AndAlso data.qtData.Count > 0 Then
            For idx As Integer = 0 To data.qtData.Count - 1
                testString &= ControlChars.Cr & "qt: " & data.qtData(idx) & "psi"
            Next
        End If
        If Not testString = "" Then testString = "firstline " & testString
        Return testString

    End Function

    ''' <summary>
    ''' Adds -200, LL and PI lines only for values that are present and are not the text 0 once
    ''' spaces are removed, so a value such as 0.0 still passes. A numeric -200 value is rounded to
    ''' two decimals, so 12.3456 becomes 12.35, while text that does not parse is used as is. With
    ''' no lines the result stays empty, and the callers then skip the note.
    ''' </summary>
    Private Shared Function buildSoilNote(ByVal data As SoilSpecimenData) As String
        Dim testString As String = ""
        If Not data.Percent200 Is Nothing AndAlso Not data.Percent200 = "" AndAlso Not data.Percent200.Replace(" ", "") = "0" Then
            Dim rslt3 As Double
            If Double.TryParse(data.Percent200, rslt3) Then
                rslt3 = Math.Round(rslt3, 2)
                testString = "-200=" & rslt3.ToString
            Else
                testString = "-200=" & data.Percent200
            End If
        End If
        If Not data.LL Is Nothing AndAlso Not data.LL = "" AndAlso Not data.LL.Replace(" ", "") = "0" Then
            If Not testString = "" Then
                testString &= ControlChars.Cr & "LL=" & data.LL
            Else
                testString = "LL=" & data.LL
            End If
        End If
        If Not data.PI Is Nothing AndAlso Not data.PI = "" AndAlso Not data.PI.Replace(" ", "") = "0" Then
            If Not testString = "" Then
                testString &= ControlChars.Cr & "PI=" & data.PI
            Else
                testString = "PI=" & data.PI
            End If
        End If
        If Not testString = "" Then testString = "firstline " & testString
        Return testString
    End Function

    ''' <summary>
    ''' Creates a note dimension through the given points with a fixed placeholder as primary text,
    ''' adds it, then reads the last valid element back from the model cache. When that element is a
    ''' cell, each text node inside gets one line per carriage-return-separated piece of str, and
    ''' the cell is rewritten.
    ''' </summary>
    Private Shared Function CreateMultilineNoteElement(ByVal str As String, ByRef msApp As Bentley.Interop.MicroStationDGN.Application, ByVal points As Point3d()) As Bentley.Interop.MicroStationDGN.DimensionElement
        Dim dimElement As DimensionElement = msApp.CreateDimensionElement1(Nothing, msApp.Matrix3dIdentity, MsdDimType.msdDimTypeNote, Nothing)

        For i As Integer = 0 To points.Length - 1
            dimElement.AddReferencePoint(msApp.ActiveModelReference, points(i))
        Next

        dimElement.PrimaryText(1, MsdDimTextField.msdDimTextFieldPrimaryValue) = "lkjljk"

        msApp.ActiveModelReference.AddElement(dimElement)

        ' The text changes apply to whichever element the cache reports as last after the add.
        Dim el As Element = msApp.ActiveModelReference.GraphicalElementCache.GetLastValidElement

        If el.IsCellElement Then
            Dim cell As CellElement = el
            Dim subEl As ElementEnumerator = cell.GetSubElements

            While subEl.MoveNext
                If subEl.Current.IsTextNodeElement Then
                    Dim textEl As TextNodeElement = subEl.Current
                    Dim stringSplit() As String = str.Split(ControlChars.Cr)

                    For i As Integer = 0 To stringSplit.Length - 1
                        textEl.AddTextLine(stringSplit(i))
                    Next
                End If
            End While

            cell.Rewrite()
        End If

        dimElement.Rewrite()

        Return dimElement
    End Function

    ''' <summary>
    ''' Works like CreateMultilineNoteElement, except that an empty str returns Nothing without
    ''' creating anything, the primary text is cleared, and the dimension element itself is examined
    ''' instead of one read back from the cache.
    ''' </summary>
    Private Shared Function CreateMultilineNoteElement1(ByVal str As String, ByRef msApp As Bentley.Interop.MicroStationDGN.Application, ByVal points As Point3d()) As Bentley.Interop.MicroStationDGN.DimensionElement
        If Not str = "" Then
            Dim dimElement As DimensionElement = msApp.CreateDimensionElement1(Nothing, msApp.Matrix3dIdentity, MsdDimType.msdDimTypeNote, Nothing)
            dimElement.PrimaryText(0, MsdDimTextField.msdDimTextFieldPrimaryValue) = ""
            For Each point As Point3d In points
                dimElement.AddReferencePoint(msApp.ActiveModelReference, point)
            Next

            msApp.ActiveModelReference.AddElement(dimElement)

            Dim el As Element = dimElement

            If el.IsCellElement Then
                Dim cell As CellElement = el
                Dim subEl As ElementEnumerator = cell.GetSubElements

                While subEl.MoveNext
                    If subEl.Current.IsTextNodeElement Then
                        Dim textEl As TextNodeElement = subEl.Current
                        Dim stringSplit() As String = str.Split(ControlChars.Cr)

                        For i As Integer = 0 To stringSplit.Length - 1
                            textEl.AddTextLine(stringSplit(i))
                        Next
                    End If
                End While

                cell.Rewrite()
            End If

            dimElement.Rewrite()

            Return dimElement

        End If

        Return Nothing

    End Function


    ''' <summary>
    ''' Acts only on a cell that holds at least one shape, one text node and one dimension. In that
    ''' case every shape child is filled with colour 255, written back into the cell, and given the
    ''' requested priority where that property exists. Any exception ends the method silently.
    ''' </summary>
    Private Shared Sub MaskNoteTextBox(ByRef msApp As Bentley.Interop.MicroStationDGN.Application, ByRef el As Element, ByVal priority As Integer)
        Dim hasText As Boolean = False
        Dim hasDimension As Boolean = False
        Dim hasShape As Boolean = False
        Try
            If el.IsCellElement Then
                Dim cell As CellElement = el
                Dim subEl As ElementEnumerator = cell.GetSubElements

                While subEl.MoveNext
                    If subEl.Current.IsShapeElement Then
                        hasShape = True
                    End If
                    If subEl.Current.IsTextNodeElement Then
                        hasText = True
                    End If
                    If subEl.Current.IsDimensionElement Then
                        hasDimension = True
                    End If
                End While

                If hasShape Then
                    If hasDimension Then
                        If hasText Then
                            ' The first pass only detects child types; this second pass walks the
                            ' cell again and replaces each shape with a modified copy, rewriting
                            ' the cell after each replacement.
                            While cell.MoveToNextElement(True)
                                Dim copiedEl As Element = cell.CopyCurrentElement

                                If copiedEl.IsShapeElement Then
                                    Dim shapeEl As ShapeElement = copiedEl
                                    Dim prop As PropertyHandler = msApp.CreatePropertyHandler(shapeEl)
                                    shapeEl.FillMode = MsdFillMode.msdFillModeFilled
                                    shapeEl.FillColor = 255
                                    shapeEl.Redraw()
                                    cell.ReplaceCurrentElement(copiedEl)
                                    cell.Rewrite()

                                    If prop.SelectByAccessString("Priority") Then
                                        prop.SetValue(priority)
                                    End If
                                End If
                            End While
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps a soil description to a pattern cell name, removing spaces first so that None (Cavity)
    ''' and Debris Trash match their cases. Muck and Peat share pat-muck, and any other non-blank
    ''' soil becomes pat- plus the spaceless name, so Silty Sand gives pat-SiltySand. Blank or
    ''' Nothing input and None(Cavity) set the flag False and return Nothing, which the callers'
    ''' comparisons with an empty string treat as empty.
    ''' </summary>
    Private Shared Function getPatternCellname(ByVal soilType As String, ByRef patternBore As Boolean) As String
        Dim cellname As String = Nothing
        If Not soilType = "" Then soilType = soilType.Replace(" ", "")
        Select Case soilType
            Case "None(Cavity)"
                patternBore = False
            Case "Muck"
                patternBore = True
                cellname = "pat-muck"
            Case "Peat"
                patternBore = True
                cellname = "pat-muck"
            Case "DebrisTrash"
                patternBore = True
                cellname = "pat-debris"
            Case ""
                patternBore = False
            Case Else
                cellname = "pat-" & soilType
                patternBore = True
        End Select
        Return cellname
    End Function

    ''' <summary>
    ''' Rounds Amount to a multiple of divisor in the direction named by DIR_UP_NEAREST, compared
    ''' case-insensitively; a value already on a multiple comes back unchanged. Example with divisor
    ''' 5: 47.3 gives 50 up, 45 down and 45 nearest, and -3 gives 0 up and -5 down. An unrecognised
    ''' direction, or a quotient too large for CInt, returns 1.0E+16.
    ''' </summary>
    Private Shared Function RND_TO_NEAREST(ByVal Amount As Double, ByVal divisor As Double, ByVal DIR_UP_NEAREST As String) As Double

        Try
            ' Returns Amount rounded to Whole or you can use DIR_UP_NEAREST
            '   to indicate round up or round down.
            '
            ' DIR_UP_NEAREST:
            '   UP = Round UP to closest integer (30.1 --> 31.0)
            '   DOWN = Round DOWN to closest integer (30.1 --> 30.0)
            '   NEAREST = Round to NEAREST integer ( 30.1 --> 30.0, 30.5 --> 31.0, 30.9 --> 31.0)
            Dim retVal As Double
            Dim wholeNum As Integer
            retVal = Amount / divisor
            wholeNum = CInt(Math.Floor(Amount / divisor))


            ' Equality between the Integer floor and the Double quotient means Amount is already
            ' an exact multiple of divisor.
            If wholeNum = retVal Then 'no need to round
                Return Amount
            End If

            Select Case DIR_UP_NEAREST.ToLower
                Case Is = "up"
                    retVal = (wholeNum + 1) * divisor
                    Return retVal
                Case Is = "down"
                    retVal = (wholeNum) * divisor
                    Return retVal
                Case Is = "nearest"
                    retVal = Math.Round(Amount / divisor) * divisor
                    Return retVal
            End Select

            Return 1.0E+16

        Catch ex As Exception
            Return 1.0E+16
        End Try

    End Function
End Class
