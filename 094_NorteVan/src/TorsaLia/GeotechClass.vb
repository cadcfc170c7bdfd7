' Collects plotting options from a dialog and turns the subsurface data it loads into a list of
' SPTBore objects, with every depth multiplied by a vertical scale for plotting. getProjectData
' shows the dialog, stores the scale, bores-per-sheet and plot flags in public fields, then hands
' the loaded data to convertGMLtoSPT. convertGMLtoSPT walks each subsurface entry and hole, and
' calls getBoreData for each hole that has SPT records. getBoreData builds the strata, blow
' counts, labels, rock cores and lab soil specimens, and uses GetPercent200 for each specimen's
' fines value. The public fields hold valid values only after getProjectData has run, and failures
' return Nothing rather than raising.
Namespace TorsaLia
    Public Class GeotechClass
        ''' <summary>
        ''' Raw project data from the most recent dialog run, kept so later calls can reach it after
        ''' getProjectData returns.
        ''' </summary>
        Private ProjectData As GML
        ''' <summary>
        ''' Bore list built by the most recent getProjectData call; it is Nothing if that call
        ''' failed.
        ''' </summary>
        Private HoleData As List(Of SPTBore)
        Public yscale As Double 'scale (e.g. .25 = 4 ft. vert. scale on plots)
        Public boresPerSheet As Integer 'number of bores to plot per sheet
        Public plotRockResults As Boolean 'flag to indicate if SSL's (Rock bearing capacity values) are to be plotted
        Public plotSoilResults As Boolean 'flag to indicate if back calculated soil strength parameters (lookup table results) are to be plotted

#Region "   Read Input Data and assign values to a Bore specific data class"
        'read project information form GML file and convert a List(of soilparameters) in order to plot data in SPT log
        Public frmBrowse As frmSPT
        ''' <summary>
        ''' Entry point for loading. It blocks on the dialog, reads the options, then converts the
        ''' loaded data. Any exception, whether from the form or the conversion, gives Nothing with
        ''' no message, so callers must test the result before plotting.
        ''' </summary>
        Public Function getProjectData() As List(Of SPTBore)
            Try
                ' A new form is created on every call, so earlier choices are not carried into the
                ' next dialog.
                frmBrowse = New frmSPT
                ' ShowDialog is modal, so the control values read below are those left when the
                ' user closes the form.
                frmBrowse.ShowDialog()
                ' The up-down value is a percentage. For example, 25 gives 0.25, and a 10 ft depth
                ' then plots at 2.5 units.
                yscale = CDbl(frmBrowse.nudScale.Value / 100) 'dimensionless value such as .6667 = 1.5 feet/1 inch
                ' Text that does not parse, as well as zero or a negative number, falls back to 4
                ' bores per sheet after a warning.
                If Integer.TryParse(frmBrowse.txtNumBoresPerSheet.Text, boresPerSheet) = False OrElse boresPerSheet <= 0 Then
                    MsgBox("Number of Bores per Sheet must be positive integer value " & _
                           " Program will default to 4 bores per sheet", MsgBoxStyle.Exclamation)
                    boresPerSheet = 4
                End If
                ' Both flags are cleared first, so an unchecked box always leaves its flag False
                ' even when this method is called again.
                plotRockResults = False
                plotSoilResults = False
                If frmBrowse.cbRockResults.Checked = True Then plotRockResults = True
                If frmBrowse.cbSoilResults.Checked = True Then plotSoilResults = True
                ProjectData = frmBrowse.gmlData
                ' The scale stored above is passed in, so every depth produced by the conversion
                ' is already scaled.
                HoleData = convertGMLtoSPT(ProjectData, yscale) 'this is the real work.
                Return HoleData
            Catch ex As Exception
                ' The error is dropped without a message and the caller receives Nothing.
                Return Nothing
            End Try
        End Function

        'Function to populate data class with GML data
        Private Function convertGMLtoSPT(ByVal gmlData As GML, ByVal scale As Double) As List(Of SPTBore)
            ' Collects one SPTBore per hole that has at least one SPT record. Holes that
            ' getBoreData rejects (it returns Nothing) are left out without notice. If
            ' SubsurfaceEntries itself is Nothing, reading its Length throws and the method
            ' returns Nothing.
            Dim BoreData As New List(Of SPTBore)
            Dim SptData As New SPTBore
            Try
                If gmlData.GMLProject.SubsurfaceEntries.Length > 0 Then
                    For Each sc As GML.Subsurface In gmlData.GMLProject.SubsurfaceEntries
                        ' A subsurface entry without holes is skipped so that its Length is not
                        ' read.
                        If sc.HoleEntries Is Nothing Then Continue For
                        For i As Integer = 0 To sc.HoleEntries.Length - 1
                            ' Holes with no SPT array, or an empty one, never reach getBoreData.
                            If Not sc.HoleEntries Is Nothing AndAlso Not sc.HoleEntries(i).SPT Is Nothing AndAlso sc.HoleEntries(i).SPT.Length > 0 Then
                                SptData = getBoreData(sc.HoleEntries(i), scale)
                                ' getBoreData returns Nothing for a hole whose first SPT entry has
                                ' no data rows, and also on any exception inside it.
                                If Not SptData Is Nothing Then
                                    BoreData.Add(SptData)
                                End If
                            End If
                        Next
                    Next
                End If
                Return BoreData
            Catch ex As Exception
                ' The whole list is lost on an exception here, not just the hole that caused it.
                Return Nothing
            End Try
        End Function

        'convert gml hole data to SPTBore class
        Private Function getBoreData(ByVal hole As GML.Hole, ByVal scale As Double) As SPTBore
            ' Builds one bore from the first SPT entry of the hole only; any later SPT entries are
            ' ignored. It returns Nothing when that entry has no data rows. Soil layers come from
            ' "stratum change" rows and the last row. Blow counts and labels are built per row,
            ' and rock and soil lab results follow afterwards.
            Try
                If hole.SPT.Length > 0 Then
                    If hole.SPT(0).SPT_Data.Length > 0 Then
                        ' All five lists are created before anything is added, so a returned bore
                        ' never has a Nothing list, even when it has no blow counts or lab data.
                        Dim bore As New SPTBore
                        bore.Material = New List(Of SPTMaterial)
                        bore.BlowData = New List(Of SPTBlowData)
                        bore.Labels = New List(Of SPTSoilDescription)
                        bore.LabRockData = New List(Of LabRock)
                        bore.LabSoilData = New List(Of LabSoil)
                        bore.BoreDate = hole.SPT(0).Test_Date
                        bore.BoreNum = hole.Hole_Name
                        bore.Casing = hole.SPT(0).Casing_Length
                        bore.Driller = hole.SPT(0).Company
                        ' CDbl throws on a top-of-boring value that is not numeric, and the catch
                        ' below then drops the whole bore.
                        bore.Elevation = CDbl(hole.Top_of_Boring)
                        bore.GroutQuantity = hole.SPT(0).Grout_Quantity
                        bore.Hammer = hole.SPT(0).Hammer_Type
                        bore.Latitude = hole.Latitude
                        bore.Longitude = hole.Longitude
                        bore.Offset = hole.Offset
                        bore.Station = hole.Station
                        bore.CLReference = hole.CL_Reference
                        bore.Water24Hour = hole.SPT(0).Water_24hr
                        bore.WaterSeasonal = hole.SPT(0).Seasonal_High_Water
                        Dim material As New SPTMaterial
                        Dim rockMaterial As New LabRock
                        Dim soilMaterial As New LabSoil
                        ' set all elevations to elevation of celevation
                        Dim strataTop As Double = bore.Elevation
                        Dim data As New GML.SPTData
                        Dim createMaterialLayer As Boolean = True
                        Dim layerName As String = ""
                        ' One pass over the rows. The variable material is the currently open
                        ' layer: it is added to bore.Material and replaced only at a stratum
                        ' change or at the last row.
                        For i As Integer = 0 To hole.SPT(0).SPT_Data.Length - 1
                            Dim createLabel As Boolean = False
                            createMaterialLayer = False
                            ' create labels for soil layers                            
                            Dim s As New SPTSoilDescription
                            ' create blowcounts for soil layers on log
                            Dim blowdata As New SPTBlowData
                            ' create materials for soil layers on log
                            ' add limits, LL, PL, PI if they exist
                            If i = 0 Then
                                ' The first layer always starts at plot depth 0, whatever the
                                ' depth of the first row.
                                material.TopOfStrata = 0
                                If hole.SPT(0).SPT_Data(i).Soil Is Nothing Then
                                    material.Soil = ""
                                ElseIf hole.SPT(0).SPT_Data(i).Soil.ToLower <> "stratum change" Then
                                    ' A non-blank first row that is not a stratum change names the
                                    ' first layer.
                                    material.Soil = hole.SPT(0).SPT_Data(i).Soil
                                ElseIf hole.SPT(0).SPT_Data(i).Soil.ToLower = "stratum change" Then
                                    ' If the first row is itself a stratum change, the first layer
                                    ' closes at once at that row's depth, and its name is left as
                                    ' the new SPTMaterial left it.
                                    material.BottomOfStrata = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale 'End this material at the first stratum change
                                    bore.Material.Add(material)
                                    ' set up next stratus
                                    material = New SPTMaterial
                                    ' The new layer starts exactly where the previous one ended,
                                    ' so adjacent layers share a boundary with no gap.
                                    material.TopOfStrata = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale  ' start next stratum at current stratum change
                                    ' The lookahead is needed because the row after a stratum
                                    ' change may be blank. The test on i being the last index runs
                                    ' first, which keeps i + 1 in range.
                                    If i = hole.SPT(0).SPT_Data.Length - 1 OrElse hole.SPT(0).SPT_Data(i + 1).Soil Is Nothing OrElse hole.SPT(0).SPT_Data(i + 1).Soil = "" Then
                                        ' if the next one is blank, find the next one that isn't blank or stratum change
                                        For x As Integer = i + 1 To hole.SPT(0).SPT_Data.Length - 1
                                            ' The scan takes the first later row that has a real
                                            ' soil name. For example, after a stratum change at 8
                                            ' ft followed by a blank row at 9 ft and "Clay" at 10
                                            ' ft, the new layer is named "Clay".
                                            If Not hole.SPT(0).SPT_Data(x).Soil Is Nothing AndAlso _
                                                hole.SPT(0).SPT_Data(x).Soil.ToLower <> "stratum change" AndAlso _
                                                hole.SPT(0).SPT_Data(x).Soil <> "" Then
                                                material.Soil = hole.SPT(0).SPT_Data(x).Soil
                                                layerName = material.Soil
                                                Exit For
                                            ElseIf Not hole.SPT(0).SPT_Data(x).Soil Is Nothing AndAlso _
                                                hole.SPT(0).SPT_Data(x).Soil.ToLower = "stratum change" Then
                                                ' Reaching another stratum change first leaves the
                                                ' layer unnamed, so one layer's scan never borrows
                                                ' the name of a later layer.
                                                material.Soil = ""
                                                Exit For
                                            Else
                                                ' A blank or Nothing row clears the name and the
                                                ' scan keeps going, so if no named row follows, the
                                                ' layer ends up with an empty name.
                                                material.Soil = ""
                                            End If
                                        Next
                                    Else
                                        ' The row right after the change supplies the name
                                        ' directly. That row is only checked for blank, so even
                                        ' "stratum change" text would become the name.
                                        material.Soil = hole.SPT(0).SPT_Data(i + 1).Soil
                                    End If
                                End If
                                ' layerName follows the current layer name after the first row.
                                layerName = material.Soil
                            Else
                                ' A later row with a non-blank soil name that is not a stratum
                                ' change does nothing here: it neither starts nor renames a layer.
                                ' Only stratum change rows split layers after the first row.
                                If Not hole.SPT(0).SPT_Data(i).Soil Is Nothing AndAlso _
                                 hole.SPT(0).SPT_Data(i).Soil.ToLower <> "stratum change" Then
                                Else
                                    If Not hole.SPT(0).SPT_Data(i).Soil Is Nothing AndAlso _
                                        hole.SPT(0).SPT_Data(i).Soil.ToLower = "stratum change" Then
                                        ' Same closing step as for the first row. For example,
                                        ' with a scale of 0.25, a change at 8 ft closes the layer
                                        ' at 2.0 and opens the next at 2.0.
                                        material.BottomOfStrata = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale 'End this material at the first stratum change
                                        bore.Material.Add(material)
                                        ' set up next stratus
                                        material = New SPTMaterial
                                        material.TopOfStrata = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale  ' start next stratum at current stratum change
                                        ' The name is cleared before the lookahead, so a change on
                                        ' the last row, where the scan loop does not run, still
                                        ' leaves a defined empty name.
                                        material.Soil = ""
                                        If i = hole.SPT(0).SPT_Data.Length - 1 OrElse hole.SPT(0).SPT_Data(i + 1).Soil Is Nothing OrElse hole.SPT(0).SPT_Data(i + 1).Soil = "" Then
                                            ' if the next one is blank, find the next one that isn't blank or stratum change
                                            For x As Integer = i + 1 To hole.SPT(0).SPT_Data.Length - 1
                                                If Not hole.SPT(0).SPT_Data(x).Soil Is Nothing AndAlso _
                                                    hole.SPT(0).SPT_Data(x).Soil.ToLower <> "stratum change" AndAlso _
                                                    hole.SPT(0).SPT_Data(x).Soil <> "" Then
                                                    material.Soil = hole.SPT(0).SPT_Data(x).Soil
                                                    layerName = material.Soil
                                                    Exit For
                                                ElseIf Not hole.SPT(0).SPT_Data(x).Soil Is Nothing AndAlso _
                                                    hole.SPT(0).SPT_Data(x).Soil.ToLower = "stratum change" Then
                                                    material.Soil = ""
                                                    Exit For
                                                Else
                                                    material.Soil = ""
                                                End If
                                            Next
                                        Else
                                            material.Soil = hole.SPT(0).SPT_Data(i + 1).Soil
                                        End If
                                    End If
                                End If
                            End If

                            'add blowcounts
                            If Not hole.SPT(0).SPT_Data(i).reportedTestResult Is Nothing AndAlso hole.SPT(0).SPT_Data(i).reportedTestResult <> "" Then
                                'alter display of results to indicate unit usef for testing. i.e. 25/ 3"
                                If Not hole.SPT(0).SPT_Data(i).Interval Is Nothing AndAlso hole.SPT(0).SPT_Data(i).Interval.ToLower <> "" AndAlso Not hole.SPT(0).SPT_Data(i).Interval.Contains("12") Then
                                    ' A result taken over an interval other than 12 in. shows that
                                    ' interval, so "50" over "3" becomes 50/3 followed by a
                                    ' double-quote mark. Any interval text that contains "12"
                                    ' shows the count alone.
                                    blowdata.Count = hole.SPT(0).SPT_Data(i).reportedTestResult & "/" & hole.SPT(0).SPT_Data(i).Interval & Chr(34)
                                Else
                                    ' A standard 12 in. interval, or a missing interval, shows the
                                    ' reported value unchanged.
                                    blowdata.Count = hole.SPT(0).SPT_Data(i).reportedTestResult
                                End If
                                ' Blow counts are added only for rows with a reported result, so
                                ' bore.BlowData can have fewer entries than there are rows.
                                blowdata.Depth = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale
                                bore.BlowData.Add(blowdata)
                            End If

                            ' Assign soil labels
                            ' REF: Soil labels will be in the following format: "Pre-Descriptor Soil (Post-Descriptor) (USCS)"
                            If Not hole.SPT(0).SPT_Data(i).Predescript Is Nothing AndAlso hole.SPT(0).SPT_Data(i).Predescript <> "" Then
                                ' A pre-descriptor starts the label for this row and sets its plot
                                ' depth.
                                s.Depth = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale
                                ' This test matches only the exact text "Stratum Change" or a soil
                                ' value that is blank after trimming spaces. Such rows get the
                                ' pre-descriptor alone.
                                If Not hole.SPT(0).SPT_Data(i).Soil Is Nothing AndAlso (hole.SPT(0).SPT_Data(i).Soil = "Stratum Change" Or hole.SPT(0).SPT_Data(i).Soil.Trim(" "c) = "") Then
                                    s.Label = hole.SPT(0).SPT_Data(i).Predescript
                                ElseIf Not hole.SPT(0).SPT_Data(i).Soil Is Nothing Then
                                    ' The current layer's name is used here, not this row's soil
                                    ' text. For example, "Loose" on a row inside a "Sand" layer
                                    ' gives "Loose Sand".
                                    s.Label = hole.SPT(0).SPT_Data(i).Predescript & " " & material.Soil
                                ElseIf hole.SPT(0).SPT_Data(i).Soil Is Nothing And (Not hole.SPT(0).SPT_Data(i).Predescript Is Nothing And hole.SPT(0).SPT_Data(i).Predescript <> "") Then
                                    ' A row with no soil value gets the pre-descriptor alone.
                                    s.Label = hole.SPT(0).SPT_Data(i).Predescript
                                End If
                                ' createLabel tells the post-descriptor and USCS steps whether to
                                ' append to this label or to start a new one.
                                createLabel = True
                            End If
                            ' if soil is descriptor add it to the previous soilname
                            If Not hole.SPT(0).SPT_Data(i).PostDescript Is Nothing AndAlso hole.SPT(0).SPT_Data(i).PostDescript <> "" Then
                                ' Appending keeps the documented order. For example, "Loose Sand"
                                ' with "with silt" becomes "Loose Sand with silt".
                                If createLabel = True Then
                                    s.Label = s.Label & " " & hole.SPT(0).SPT_Data(i).PostDescript
                                    createLabel = True
                                Else
                                    If Not hole.SPT(0).SPT_Data(i).Soil Is Nothing AndAlso (hole.SPT(0).SPT_Data(i).Soil = "Stratum Change" Or hole.SPT(0).SPT_Data(i).Soil.Trim(" "c) = "") Then
                                        ' Without a pre-descriptor, a stratum-change or blank row
                                        ' takes the current layer name alone and leaves out the
                                        ' post-descriptor.
                                        s.Label = material.Soil
                                    ElseIf Not hole.SPT(0).SPT_Data(i).Soil Is Nothing Then
                                        s.Label = material.Soil & " " & hole.SPT(0).SPT_Data(i).PostDescript
                                    ElseIf hole.SPT(0).SPT_Data(i).Soil Is Nothing And (Not hole.SPT(0).SPT_Data(i).PostDescript Is Nothing And hole.SPT(0).SPT_Data(i).PostDescript <> "") Then
                                        s.Label = hole.SPT(0).SPT_Data(i).PostDescript
                                    End If
                                    ' The depth is set here because no pre-descriptor set it
                                    ' earlier for this row.
                                    s.Depth = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale
                                    createLabel = True
                                End If
                            End If
                            ' if soil is and USCS label add it to the previous soilname
                            If Not hole.SPT(0).SPT_Data(i).USCS Is Nothing AndAlso hole.SPT(0).SPT_Data(i).USCS <> "" Then
                                ' USCS always comes last, in parentheses. For example, "Loose Sand
                                ' with silt" with "SP" becomes "Loose Sand with silt (SP)".
                                If createLabel = True Then
                                    s.Label = s.Label & " (" & hole.SPT(0).SPT_Data(i).USCS & ")"
                                    createLabel = True
                                Else
                                    ' With no earlier label part, the USCS code in parentheses is
                                    ' the entire label.
                                    s.Label = "(" & hole.SPT(0).SPT_Data(i).USCS & ")"
                                    s.Depth = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale
                                    createLabel = True
                                End If
                            End If

                            ' A label is stored only if at least one of the three descriptor
                            ' fields had text, so rows with no description add nothing.
                            If createLabel = True Then
                                bore.Labels.Add(s)
                            End If

                            ' The last row always closes the open layer at its depth, so every
                            ' returned bore's final layer ends at the deepest row.
                            If i = hole.SPT(0).SPT_Data.Length - 1 Then
                                'End this material at the first stratum change
                                material.BottomOfStrata = CDbl(hole.SPT(0).SPT_Data(i).Depth) * scale
                                bore.Material.Add(material)
                                ' Save elevation of bottom of bore to test results

                                Dim hole_TopOfBoring As Double
                                Dim hole_BottomOfLayer As Double
                                ' The termination elevation is set only when both values parse.
                                ' For example, a top of 100.5 and a last depth of 40 give "60.5";
                                ' otherwise it is left unset.
                                If Double.TryParse(hole.Top_of_Boring, hole_TopOfBoring) AndAlso _
                                    Double.TryParse(hole.SPT(0).SPT_Data(i).Depth, hole_BottomOfLayer) Then
                                    ' The stored value is an elevation, not a scaled plot depth.
                                    bore.BoreTerminated = (hole_TopOfBoring - hole_BottomOfLayer).ToString()
                                End If
                            End If
                        Next

                        'Add rock data
                        If Not hole.Lab_Rock Is Nothing AndAlso Not hole.Lab_Rock(0).Core Is Nothing AndAlso hole.Lab_Rock(0).Core.Length > 0 Then
                            ' Only the first rock lab entry is read, and it produces one LabRock
                            ' per core run.
                            For i As Integer = 0 To hole.Lab_Rock(0).Core.Length - 1
                                rockMaterial = New LabRock
                                ' Each of these three values is copied only when present, so a
                                ' missing value keeps whatever a new LabRock holds.
                                If Not hole.Lab_Rock(0).Core(i).Core_Run Is Nothing Then rockMaterial.core_run = hole.Lab_Rock(0).Core(i).Core_Run
                                If Not hole.Lab_Rock(0).Core(i).Recovery Is Nothing Then rockMaterial.rec = hole.Lab_Rock(0).Core(i).Recovery
                                If Not hole.Lab_Rock(0).Core(i).RQD Is Nothing Then rockMaterial.rqd = hole.Lab_Rock(0).Core(i).RQD
                                'initialize top and bottom elevations of rock seam
                                rockMaterial.topElev = 999999
                                ' Each run starts with large placeholder values so that a parsed
                                ' depth below them passes the less-than tests that follow. A run
                                ' with no specimens keeps these placeholders, and has no scaled
                                ' plot positions.
                                rockMaterial.bottomElev = 99999
                                Dim tempRockDepth As Double 'temporary place holder for input depth data
                                Dim tempTop_of_boring As Double 'temporary place holder for top of boring elevation

                                ' Elevations and test results are filled in only for runs that
                                ' have at least one specimen, but the run is still added below in
                                ' either case.
                                If Not hole.Lab_Rock(0).Core(i).Rock_Specimen Is Nothing AndAlso hole.Lab_Rock(0).Core(i).Rock_Specimen.Length > 0 Then
                                    'Check the top of run depth
                                    If Not hole.Lab_Rock(0).Core(i).StartDepth Is Nothing AndAlso Double.TryParse(hole.Lab_Rock(0).Core(i).StartDepth, tempRockDepth) Then
                                        ' Elevation is top of boring minus depth, rounded to one
                                        ' decimal. For example, a top of 100.0 and a start depth
                                        ' of 32.4 give 67.6, and with a scale of 0.25 the plot
                                        ' position is 8.1.
                                        If tempRockDepth < rockMaterial.topElev Then
                                            If Not hole.Top_of_Boring Is Nothing AndAlso Double.TryParse(hole.Top_of_Boring, tempTop_of_boring) Then
                                                'convert depth data to elevation and save it if it is controlling for top of rock seam elevation
                                                rockMaterial.topElev = Math.Round(tempTop_of_boring - tempRockDepth, 1)
                                                ' Each rock value therefore appears in two forms:
                                                ' the unscaled elevation for display and the scaled
                                                ' depth for position.
                                                rockMaterial.topOfPlot = tempRockDepth * scale  ' this is done in order to scale the rock data while keeping the
                                                'original elevation intact
                                            End If
                                        End If
                                    End If
                                    'Check the bottom of the run depth
                                    If Not hole.Lab_Rock(0).Core(i).EndDepth Is Nothing AndAlso Double.TryParse(hole.Lab_Rock(0).Core(i).EndDepth, tempRockDepth) Then
                                        ' The same conversion is applied to the bottom of the run,
                                        ' using its end depth.
                                        If tempRockDepth < rockMaterial.bottomElev Then
                                            If Not hole.Top_of_Boring Is Nothing AndAlso Double.TryParse(hole.Top_of_Boring, tempTop_of_boring) Then
                                                'convert depth data to elevation and save it if it is controlling for bottom of rock seam elevation
                                                rockMaterial.bottomElev = Math.Round(tempTop_of_boring - tempRockDepth, 1)
                                                rockMaterial.bottomOfPlot = tempRockDepth * scale  ' this is done in order to scale the rock data while keeping the
                                                'original elevation intact
                                            End If
                                        End If
                                    End If

                                    'get results of the rock testing
                                    rockMaterial.quData = New List(Of String)
                                    ' Strength results stay as text, and blank entries are
                                    ' skipped, so the two lists can have different lengths.
                                    rockMaterial.qtData = New List(Of String)
                                    For j As Integer = 0 To hole.Lab_Rock(0).Core(i).Rock_Specimen.Length - 1
                                        ' qu and qt are tested separately, so a specimen can add
                                        ' to one list and not the other.
                                        If Not hole.Lab_Rock(0).Core(i).Rock_Specimen(j).qu Is Nothing AndAlso hole.Lab_Rock(0).Core(i).Rock_Specimen(j).qu <> "" Then
                                            rockMaterial.quData.Add((hole.Lab_Rock(0).Core(i).Rock_Specimen(j).qu))
                                        End If
                                        If Not hole.Lab_Rock(0).Core(i).Rock_Specimen(j).qt Is Nothing AndAlso hole.Lab_Rock(0).Core(i).Rock_Specimen(j).qt <> "" Then
                                            rockMaterial.qtData.Add((hole.Lab_Rock(0).Core(i).Rock_Specimen(j).qt))
                                        End If
                                    Next
                                End If
                                ' The run is added even when no depths parsed, so the count of
                                ' LabRock entries always equals the number of core runs.
                                bore.LabRockData.Add(rockMaterial)
                            Next
                        End If

                        'Add soil data
                        If Not hole.Lab_Soil Is Nothing AndAlso hole.Lab_Soil.Length > 0 Then
                            ' Each lab soil entry yields one LabSoil per tube, or a single empty
                            ' LabSoil when the entry has no tubes.
                            For i As Integer = 0 To hole.Lab_Soil.Length - 1
                                soilMaterial = New LabSoil
                                ' An entry with no tube array, or an empty one, skips the tube
                                ' loop, and the line after it adds the blank LabSoil.
                                If Not hole.Lab_Soil(i).Tube Is Nothing AndAlso hole.Lab_Soil(i).Tube.Length > 0 Then
                                    For j As Integer = 0 To hole.Lab_Soil(i).Tube.Length - 1
                                        ' The tube filled on the previous pass is stored before a
                                        ' new one is started. The last tube is stored after the
                                        ' loop, which avoids adding it twice.
                                        If j > 0 Then
                                            bore.LabSoilData.Add(soilMaterial)
                                            soilMaterial = New LabSoil
                                        End If
                                        ' The tube name is copied even when the tube has no
                                        ' specimens. In that case the tube list stays as the new
                                        ' LabSoil left it.
                                        soilMaterial.tubeName = hole.Lab_Soil(i).Tube(j).Tube_Name
                                        If Not hole.Lab_Soil(i).Tube(j).Soil_Speciman Is Nothing AndAlso hole.Lab_Soil(i).Tube(j).Soil_Speciman.Length > 0 Then
                                            soilMaterial.tube = New List(Of SoilSpecimenData)
                                            Dim tempSoilDepth As Double 'temporary place holder for input elevation data
                                            ' Each specimen is checked on its own, and only those
                                            ' with lab data are kept.
                                            For k As Integer = 0 To hole.Lab_Soil(i).Tube(j).Soil_Speciman.Length - 1
                                                Dim sand As New SoilSpecimenData
                                                Dim hasData As Boolean = False ' This boolean variable prevents empty soil specimen/sandbox elevations from showing up on the plot
                                                If Not hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).LL Is Nothing AndAlso hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).LL <> "" Then
                                                    sand.LL = hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).LL
                                                    hasData = True
                                                End If
                                                If Not hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).PL Is Nothing AndAlso hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).PL <> "" Then
                                                    sand.PL = hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).PL
                                                    hasData = True
                                                End If
                                                If Not hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).PI Is Nothing AndAlso hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).PI <> "" Then
                                                    sand.PI = hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).PI
                                                    hasData = True
                                                End If

                                                ' Unlike rock data, topElev here holds the depth as
                                                ' read, not top of boring minus depth. Only the plot
                                                ' position is scaled.
                                                If Not hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).StartDepth Is Nothing AndAlso Double.TryParse(hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).StartDepth, tempSoilDepth) Then
                                                    sand.topElev = CDbl(hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).StartDepth)
                                                    sand.topOfPlot = tempSoilDepth * scale  ' this is done in order to scale the soil data while keeping the
                                                    'original elevation intact
                                                End If
                                                If Not hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).EndDepth Is Nothing AndAlso Double.TryParse(hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).EndDepth, tempSoilDepth) Then
                                                    ' The bottom depth is stored the same way, raw in
                                                    ' bottomElev and scaled in bottomOfPlot.
                                                    sand.bottomElev = CDbl(hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).EndDepth)
                                                    sand.bottomOfPlot = tempSoilDepth * scale  ' this is done in order to scale the soil data while keeping the
                                                    'original elevation intact
                                                End If

                                                ' Sieve_Analysis.Percentage is read for every
                                                ' specimen. If it is missing, the exception drops
                                                ' the whole bore through the catch below.
                                                Dim Percent200 As String = GetPercent200(hole.Lab_Soil(i).Tube(j).Soil_Speciman(k).Sieve_Analysis.Percentage)
                                                If Percent200 <> "" Then
                                                    sand.Percent200 = Percent200
                                                End If

                                                ' A fines value alone does not set hasData, so a
                                                ' specimen with only a Percent200 value is not kept.
                                                If hasData = True Then
                                                    soilMaterial.tube.Add(sand)
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                                ' This stores the last tube of the entry, or the blank LabSoil
                                ' when the entry had no tubes.
                                bore.LabSoilData.Add(soilMaterial)
                            Next
                        End If


                        ' The bore is returned only from inside both length checks. Otherwise
                        ' control falls through to Nothing.
                        Return bore

                    End If
                End If
                ' This is reached when the first SPT entry has no data rows. A hole with an empty
                ' SPT array never gets here from convertGMLtoSPT.
                Return Nothing
            Catch ex As Exception
                ' Unlike the other two methods, a failure here is shown to the user, but it still
                ' only drops this one bore.
                MsgBox("Exception in GeotechClass.getBoreData routine" & Chr(34) & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the last non-empty value among the 24 sieve fields, taken in order from 1 to 24.
        ''' For example, if Sieve1 is "98", Sieve5 is "12" and the rest are empty, it returns "12".
        ''' VB string comparison treats Nothing as equal to "", so a missing field is skipped. It
        ''' returns "" when every field is empty, and the caller then leaves Percent200 unset.
        ''' </summary>
        Private Function GetPercent200(percent As GML.PercentageData) As String
            Dim strReturn As String = ""

            'Since the XSD file can contain infinite passing sieves data, we look at which one should be used
            'for the passing of the 0.075mm (#200) sieve. This routine chooses the highst one that contains valid data.
            If percent.Passing_Sieve1 <> "" Then
                ' Each later check can overwrite this, so the highest-numbered field that has data
                ' wins.
                strReturn = percent.Passing_Sieve1
            End If
            If percent.Passing_Sieve2 <> "" Then
                strReturn = percent.Passing_Sieve2
            End If
            If percent.Passing_Sieve3 <> "" Then
                strReturn = percent.Passing_Sieve3
            End If
            If percent.Passing_Sieve4 <> "" Then
                strReturn = percent.Passing_Sieve4
            End If
            If percent.Passing_Sieve5 <> "" Then
                strReturn = percent.Passing_Sieve5
            End If
            If percent.Passing_Sieve6 <> "" Then
                strReturn = percent.Passing_Sieve6
            End If
            If percent.Passing_Sieve7 <> "" Then
                strReturn = percent.Passing_Sieve7
            End If
            If percent.Passing_Sieve8 <> "" Then
                strReturn = percent.Passing_Sieve8
            End If
            If percent.Passing_Sieve9 <> "" Then
                strReturn = percent.Passing_Sieve9
            End If
            If percent.Passing_Sieve10 <> "" Then
                strReturn = percent.Passing_Sieve10
            End If
            If percent.Passing_Sieve11 <> "" Then
                strReturn = percent.Passing_Sieve11
            End If
            If percent.Passing_Sieve12 <> "" Then
                strReturn = percent.Passing_Sieve12
            End If
            If percent.Passing_Sieve13 <> "" Then
                strReturn = percent.Passing_Sieve13
            End If
            If percent.Passing_Sieve14 <> "" Then
                strReturn = percent.Passing_Sieve14
            End If
            If percent.Passing_Sieve15 <> "" Then
                strReturn = percent.Passing_Sieve15
            End If
            If percent.Passing_Sieve16 <> "" Then
                strReturn = percent.Passing_Sieve16
            End If
            If percent.Passing_Sieve17 <> "" Then
                strReturn = percent.Passing_Sieve17
            End If
            If percent.Passing_Sieve18 <> "" Then
                strReturn = percent.Passing_Sieve18
            End If
            If percent.Passing_Sieve19 <> "" Then
                strReturn = percent.Passing_Sieve19
            End If
            If percent.Passing_Sieve20 <> "" Then
                strReturn = percent.Passing_Sieve20
            End If
            If percent.Passing_Sieve21 <> "" Then
                strReturn = percent.Passing_Sieve21
            End If
            If percent.Passing_Sieve22 <> "" Then
                strReturn = percent.Passing_Sieve22
            End If
            If percent.Passing_Sieve23 <> "" Then
                strReturn = percent.Passing_Sieve23
            End If
            If percent.Passing_Sieve24 <> "" Then
                strReturn = percent.Passing_Sieve24
            End If


            ' The value is returned as text, without checking that it is numeric.
            Return strReturn
        End Function
#End Region

    End Class
End Namespace
