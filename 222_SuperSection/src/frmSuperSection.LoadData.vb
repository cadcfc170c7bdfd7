' Fills the super-section form's controls in two passes. loadSSSettings reads
' SuperSectionSettings.xml from appPath into the shared ssSettings field, fills each combo box
' list and picks a default for it, and then runs the slab, beam and reinforcing tab setup
' routines. loadSSData then copies a SuperSectionData object into the text boxes, check boxes,
' radio buttons and combo selections. Its combo selections are matched against the items that
' loadSSSettings added, so the settings must be loaded first. The two copy buttons duplicate the
' left girder's dimension boxes into the main or right girder boxes.
Imports System.Windows.Forms.DialogResult
Partial Public Class frmSuperSection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies every field of Data onto its control, working tab by tab: slab, beams, reinforcing,
    ''' diaphragms and drawing options. Data is only read here. All of the work is in one Try block,
    ''' so the first exception stops the copy, and the controls after that point keep their earlier
    ''' values. Numbers and flags are written straight into Text and Checked, which depends on
    ''' Visual Basic's implicit conversions.
    ''' </summary>
    Private Function loadSSData(ByRef Data As SuperSectionData) As Boolean
        Try
            ' The If/Else has the same effect as assigning UniformSlope to Checked directly.
            If Data.Slab.UniformSlope Then
                cbUniformSlope.Checked = True
            Else
                cbUniformSlope.Checked = False
            End If
            ' Numeric slab values become strings through implicit conversion when they are
            ' assigned to Text.
            txtUniformDeckSlope.Text = Data.Slab.UniformDeckSlope
            txtDeckWidth.Text = Data.Slab.DeckWidth
            txtSlabThickness.Text = Data.Slab.SlabThickness
            txtPGL.Text = Data.Slab.PGL
            txtLeftDeckSlope.Text = Data.Slab.LeftSlab.Slope
            txtRightDeckSlope.Text = Data.Slab.RightSlab.Slope
            txtLeftCurb.Text = Data.Slab.LeftSlab.Gutter
            txtRightCurb.Text = Data.Slab.RightSlab.Gutter
            txtLeftSidewalkSlope.Text = Data.Slab.LeftSlab.SidewalkSlope
            txtRightSidewalkSlope.Text = Data.Slab.RightSlab.SidewalkSlope
            txtLeftCoping.Text = Data.Slab.LeftSlab.Coping
            txtRightCoping.Text = Data.Slab.RightSlab.Coping
            ' SelectedItem is matched against the label strings that loadSSSettings put into these
            ' lists, so the stored barrier and railing values have to equal those labels.
            cboxLeftTrafficBarrier.SelectedItem = Data.Slab.LeftSlab.Barrier
            cboxRightTrafficBarrier.SelectedItem = Data.Slab.RightSlab.Barrier
            cboxLeftPedBikeRailing.SelectedItem = Data.Slab.LeftSlab.PedBikeRailing
            cboxRightPedBikeRailing.SelectedItem = Data.Slab.RightSlab.PedBikeRailing
            If Data.Slab.Median.DrawMedian Then
                cbDrawMedian.Checked = True
            Else
                cbDrawMedian.Checked = False
            End If
            txtMedianLocation.Text = Data.Slab.Median.Location
            cboxMedianBarrier.SelectedItem = Data.Slab.Median.Barrier
            cboxTrafficSeparator.SelectedItem = Data.Slab.Median.Separator
            cboxLeftSidewalkCurb.SelectedItem = Data.Slab.LeftSlab.RaisedSidewalk
            cboxRightSidewalkCurb.SelectedItem = Data.Slab.RightSlab.RaisedSidewalk
            'beam tab
            If Data.Beams.BeamType.ToLower = "concrete beam" Then
                ' ToLower makes the comparison case-insensitive, so "Steel Girder" and "steel
                ' girder" both match. Any other beam type leaves both radio buttons as they were.
                ' A Nothing BeamType raises an exception, which sends control to the Catch block.
                rbAASHTO.Checked = True
            ElseIf Data.Beams.BeamType.ToLower = "steel girder" Then
                rbSteelGirder.Checked = True
            End If

            txtLeftBeamOffset.Text = Data.Beams.LeftBeamOffset
            txtRightBeamOffset.Text = Data.Beams.RightBeamOffset
            cboxMainBeams.SelectedItem = Data.Beams.MainBeams
            cboxLeftFasciaBeam.SelectedItem = Data.Beams.LeftFasciaBeam
            cboxRightFasciaBeam.SelectedItem = Data.Beams.RightFasciaBeam
            ' The girder boxes are filled only when there are exactly three entries: index 0 goes
            ' to the left girder, 1 to the main girder and 2 to the right girder. Any other count
            ' leaves all three groups of boxes unchanged.
            If Data.Beams.SteelGirders.Length = 3 Then
                txtLeftSlabThicknessAtCL.Text = Data.Beams.SteelGirders(0).SlabThickness
                txtLeftTopFlangeThickness.Text = Data.Beams.SteelGirders(0).TopFlangeThickness
                txtLeftTopFlangeWidth.Text = Data.Beams.SteelGirders(0).TopFlangeWidth
                txtLeftWebHeight.Text = Data.Beams.SteelGirders(0).WebHeight
                txtLeftWebThickness.Text = Data.Beams.SteelGirders(0).WebThickness
                txtLeftBottomFlangeThickness.Text = Data.Beams.SteelGirders(0).BottomFlangeThickness
                txtLeftBottomFlangeWidth.Text = Data.Beams.SteelGirders(0).BottomFlangeWidth
                txtSlabThicknessAtCL.Text = Data.Beams.SteelGirders(1).SlabThickness
                txtTopFlangeThickness.Text = Data.Beams.SteelGirders(1).TopFlangeThickness
                txtTopFlangeWidth.Text = Data.Beams.SteelGirders(1).TopFlangeWidth
                txtWebHeight.Text = Data.Beams.SteelGirders(1).WebHeight
                txtWebThickness.Text = Data.Beams.SteelGirders(1).WebThickness
                txtBottomFlangeThickness.Text = Data.Beams.SteelGirders(1).BottomFlangeThickness
                txtBottomFlangeWidth.Text = Data.Beams.SteelGirders(1).BottomFlangeWidth
                txtRightSlabThicknessAtCL.Text = Data.Beams.SteelGirders(2).SlabThickness
                txtRightTopFlangeThickness.Text = Data.Beams.SteelGirders(2).TopFlangeThickness
                txtRightTopFlangeWidth.Text = Data.Beams.SteelGirders(2).TopFlangeWidth
                txtRightWebHeight.Text = Data.Beams.SteelGirders(2).WebHeight
                txtRightWebThickness.Text = Data.Beams.SteelGirders(2).WebThickness
                txtRightBottomFlangeThickness.Text = Data.Beams.SteelGirders(2).BottomFlangeThickness
                txtRightBottomFlangeWidth.Text = Data.Beams.SteelGirders(2).BottomFlangeWidth
            End If
            ' This checkbox has to be set before the spacing loop below, because that loop reads
            ' cbConstantBeamSpacing.Checked to decide whether to show stored spacings or zeros.
            cbConstantBeamSpacing.Checked = Data.Beams.ConstantBeamSpacing
            cbDrawBeam.Checked = Data.Beams.DrawBeams
            cbFlatSlab.Checked = Data.Beams.FlatSlab
            txtNumberOfBeams.Text = Data.Beams.NumberOfBeams

            Dim ctrlName As String
            Dim ctrlPtr() As Control
            ' Controls.Find with True searches nested containers as well, such as tab pages. This
            ' lets the numbered spacing boxes txtBeamSpace1, txtBeamSpace2 and so on be found by
            ' name wherever they sit on the form.
            With Controls
                If Data.Beams.BeamSpacings IsNot Nothing Then
                    Dim index As Integer = 1
                    ' Spacings fill the numbered boxes in order. index moves forward only when a
                    ' matching TextBox was found, so the first spacing goes to txtBeamSpace1, the
                    ' second to txtBeamSpace2, and so on.
                    For Each SpacingIn As SuperSectionDataBeamsBeamSpacingsSpacing In Data.Beams.BeamSpacings
                        ctrlName = "txtBeamSpace" & index
                        ctrlPtr = .Find(ctrlName, True)
                        If ctrlPtr IsNot Nothing And TypeOf ctrlPtr(0) Is TextBox Then
                            Dim ctrl As TextBox = ctrlPtr(0)
                            ' With constant spacing, every box visited is set to "0.00" instead of
                            ' the stored value. SetVariableBeamSpacingControls(True) is called
                            ' once for each spacing.
                            If cbConstantBeamSpacing.Checked Then
                                ctrl.Text = "0.00"
                                SetVariableBeamSpacingControls(True)
                            Else
                                ctrl.Text = SpacingIn.Value
                            End If
                            index += 1
                            ' The check comes after the increment. After box maxVariableBeams is
                            ' filled, index becomes maxVariableBeams + 1, the message is shown and
                            ' the loop ends, whether or not more spacings follow. Any spacings
                            ' after that are not loaded.
                            If index > maxVariableBeams Then
                                MsgBox("Maximum number of Variable Spaced beams exceeds program capacity of " & maxVariableBeams & " beams." & vbLf & "Data truncated at 15 beams")
                                Exit For
                            End If
                        End If
                    Next SpacingIn
                Else
                    ' When there is no spacing list, every spacing box from 1 to maxVariableBeams
                    ' is reset to "0.00". The variable-spacing controls are then switched off.
                    For index As Integer = 1 To maxVariableBeams
                        ctrlName = "txtBeamSpace" & index
                        ctrlPtr = .Find(ctrlName, True)
                        If ctrlPtr IsNot Nothing And TypeOf ctrlPtr(0) Is TextBox Then
                            Dim ctrl As TextBox = ctrlPtr(0)
                            ctrl.Text = "0.00"
                        End If
                    Next index
                    txtNumberOfBeams.Text = Data.Beams.NumberOfBeams
                    SetVariableBeamSpacingControls(False)
                End If
            End With
            'reinforcing
            If Data.Reinforcing.SlabReinforcing.DrawReinforcing = 0 Then
                cbDrawDeckReinforcing.Checked = False
            Else
                cbDrawDeckReinforcing.Checked = True
            End If
            ' Only "empirical", in any letter case, selects the empirical method. Every other
            ' value, including an empty string, selects traditional.
            If Data.Reinforcing.SlabReinforcing.TraditionalEmpirical.ToLower = "empirical" Then
                rbEmpirical.Checked = True
            Else
                rbTraditional.Checked = True
            End If
            txtReinforcingTopCover.Text = Data.Reinforcing.SlabReinforcing.TopCover
            txtReinforcingTemperature.Text = Data.Reinforcing.SlabReinforcing.TemperatureSpacing
            cboxLongitudinalBars.SelectedItem = Data.Reinforcing.SlabReinforcing.TemperatureBarSize
            ' Only "numbars", in any letter case, selects the number-of-bars option. Every other
            ' value selects bar spacing.
            If Data.Reinforcing.SlabReinforcing.TemperatureSpacingType.ToLower <> "numbars" Then   'check for "bar spacing"
                rbLongitudinalBarSpacing.Checked = True
            Else
                rbLongitudinalNumberOfBars.Checked = True
            End If
            cboxReinforcingContinuity.SelectedItem = Data.Reinforcing.SlabReinforcing.ContinuityBars
            cboxContinuityBarSize.SelectedItem = Data.Reinforcing.SlabReinforcing.ContinuityBarSize

            cboxReinforcingDistribution.SelectedItem = Data.Reinforcing.SlabReinforcing.DistributionBars     'must come before spacing
            cboxReinforcingDistribution.SelectedItem = Data.Reinforcing.SlabReinforcing.DistributionBars     'must come before spacing
            txtDistributionSpacing.Text = Data.Reinforcing.SlabReinforcing.DistributionSpacing
            ' Only "proportional", in any letter case, selects proportional spacing. Every other
            ' value selects uniform spacing.
            If Data.Reinforcing.SlabReinforcing.DistributionSpacingType.ToLower = "proportional" Then   'check for "computed uniform spacing"
                rbDistributionProportionalSpacing.Checked = True
            Else
                rbDistributionUniformSpacing.Checked = True
            End If

            ' The bar sizes are matched against the BarSize values that loadSSSettings added, so a
            ' size not in the settings list will not be found there.
            cboxReinforcingMain.SelectedItem = Data.Reinforcing.SlabReinforcing.MainBars
            txtReinforcingBottomCover.Text = Data.Reinforcing.SlabReinforcing.BottomCover
            txtLeftCopingCover.Text = Data.Reinforcing.SlabReinforcing.LeftCopingCover
            txtRightCopingCover.Text = Data.Reinforcing.SlabReinforcing.RightCopingCover
            txtLeftCopingSteelCover.Text = Data.Reinforcing.SlabReinforcing.LeftCopingSteelCover
            txtRightCopingSteelCover.Text = Data.Reinforcing.SlabReinforcing.RightCopingSteelCover
            cbCantileverBars.Checked = Data.Reinforcing.SlabReinforcing.CantileverBars

            'Diaphragms
            cbDrawDiaphragmConcrete.Checked = Data.Reinforcing.DiaphragmReinforcing.DrawConcrete
            ' The diaphragm flags go straight into Checked, relying on implicit conversion to
            ' Boolean.
            cbDrawDiaphragmReinforcing.Checked = Data.Reinforcing.DiaphragmReinforcing.DrawReinforcing
            txtDiaphragmHorizontalSpacing.Text = Data.Reinforcing.DiaphragmReinforcing.HorizontalSpacing
            txtDiaphragmVerticalSpacing.Text = Data.Reinforcing.DiaphragmReinforcing.StirrupSpacing
            txtSkewAngle.Text = Data.Reinforcing.DiaphragmReinforcing.SkewAngle
            txtDiaphragmBottomCover.Text = Data.Reinforcing.DiaphragmReinforcing.BottomCover
            txtInsertBarLength.Text = Data.Reinforcing.DiaphragmReinforcing.InsertBarLength

            'Drawing Options
            If Data.Options.DrawDeckDimensions Then
                cbDeckDimensions.Checked = True
            Else
                cbDeckDimensions.Checked = False
            End If
            If Data.Options.DrawBeamDimensions Then
                cbBeamDimensions.Checked = True
            Else
                cbBeamDimensions.Checked = False
            End If
            ' The checkbox is inverted against the stored text: "end", in any letter case, clears
            ' it, and every other diaphragm type sets it.
            If Data.Options.DiaphragmType.ToLower = "end" Then
                cbDiaprhagmType.Checked = False
            Else
                cbDiaprhagmType.Checked = True
            End If
            'titles
            If Data.Options.TitleLabel IsNot Nothing Then
                ' Each label overwrites its text box only when the data holds one. A data set
                ' without a label keeps whatever text the box already had.
                txtSectionTitleLabel.Text = Data.Options.TitleLabel
            End If
            If Data.Options.CenterlineLabel IsNot Nothing Then
                txtCenterlineLabel.Text = Data.Options.CenterlineLabel
            End If
            If Data.Options.LongitudinalBarQuantityLabel IsNot Nothing Then
                txtLongBarQty.Text = Data.Options.LongitudinalBarQuantityLabel
            End If
            If Data.Options.ContinuityBarQuantityLabel IsNot Nothing Then
                txtContinuityBarQty.Text = Data.Options.ContinuityBarQuantityLabel
            End If
            If Data.Options.ContinuityBarLabel IsNot Nothing Then
                txtContinuityBarLabel.Text = Data.Options.ContinuityBarLabel
            End If
            If Data.Options.TransverseBarLabel IsNot Nothing Then
                txtTransverseBarLabel.Text = Data.Options.TransverseBarLabel
            End If
            If Data.Options.LongitudinalBarLabel IsNot Nothing Then
                txtLongitutinalBarLabel.Text = Data.Options.LongitudinalBarLabel
            End If

            If Data.Options.LongitudinalBarLabel2 IsNot Nothing Then
                txtLongitutinalBarLabel2.Text = Data.Options.LongitudinalBarLabel2
            End If
            If Data.Options.DistributionBarLabel IsNot Nothing Then
                txtDistributionBarLabel.Text = Data.Options.DistributionBarLabel
            End If
        Catch ex As Exception
            ' The message names the routine and gives the exception text. No exception is passed
            ' on to the caller.
            MsgBox("Error in frmSuperSection.loadSSData" & vbLf & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds every settings-driven list from the XML file. Each list is cleared, filled from the
    ''' settings, and then given the configured default index if that index is smaller than the item
    ''' count, or index 0 if it is not. If a list comes out empty, setting index 0 throws, and the
    ''' Catch reports it, so the lists after it stay unfilled.
    ''' </summary>
    Private Function loadSSSettings() As Boolean
        Try
            ' The settings object is kept in the form's ssSettings field, so other form code sees
            ' the same settings that were loaded here.
            ssSettings = SuperSectionSettings.Read(appPath & "\SuperSectionSettings.xml")
            'deck standards tab
            'ped bike railing
            cboxLeftPedBikeRailing.Items.Clear()
            cboxRightPedBikeRailing.Items.Clear()
            ' The left and right lists get the same labels in the same order. That is why one
            ' default index, checked against the left list's count, can be applied to both.
            For Each location As Barrier In ssSettings.SuperSectionSettingsDeckStandardsField.PedBikeRailings
                cboxLeftPedBikeRailing.Items.Add(location.Label)
                cboxRightPedBikeRailing.Items.Add(location.Label)
            Next location
            ' Example: with three railings and a default of 2, both lists select the third label.
            ' With a default of 5, the check fails and both select the first label.
            If ssSettings.SuperSectionSettingsDeckStandardsField.DefaultPedBikeRailing < cboxLeftPedBikeRailing.Items.Count Then
                cboxLeftPedBikeRailing.SelectedIndex = ssSettings.SuperSectionSettingsDeckStandardsField.DefaultPedBikeRailing
                cboxRightPedBikeRailing.SelectedIndex = ssSettings.SuperSectionSettingsDeckStandardsField.DefaultPedBikeRailing
            Else
                cboxLeftPedBikeRailing.SelectedIndex = 0
                cboxRightPedBikeRailing.SelectedIndex = 0
            End If

            'Traffic Barriers
            cboxLeftTrafficBarrier.Items.Clear()
            cboxRightTrafficBarrier.Items.Clear()
            For Each location As Barrier In ssSettings.SuperSectionSettingsDeckStandardsField.TrafficBarriers
                cboxLeftTrafficBarrier.Items.Add(location.Label)
                cboxRightTrafficBarrier.Items.Add(location.Label)
            Next location
            If ssSettings.SuperSectionSettingsDeckStandardsField.DefaultTrafficBarrier < cboxLeftTrafficBarrier.Items.Count Then
                cboxLeftTrafficBarrier.SelectedIndex = ssSettings.SuperSectionSettingsDeckStandardsField.DefaultTrafficBarrier
                cboxRightTrafficBarrier.SelectedIndex = ssSettings.SuperSectionSettingsDeckStandardsField.DefaultTrafficBarrier
            Else
                cboxLeftTrafficBarrier.SelectedIndex = 0
                cboxRightTrafficBarrier.SelectedIndex = 0
            End If

            'Traffic separators
            cboxTrafficSeparator.Items.Clear()
            ' Separators use a different item type but the same label-and-default pattern as the
            ' barrier lists.
            For Each location As SuperSectionSettingsDeckStandardsTrafficSeparatorsSeparator In ssSettings.SuperSectionSettingsDeckStandardsField.TrafficSeparators
                cboxTrafficSeparator.Items.Add(location.Label)
            Next location
            If ssSettings.SuperSectionSettingsDeckStandardsField.DefaultTrafficSeparator < cboxTrafficSeparator.Items.Count Then
                cboxTrafficSeparator.SelectedIndex = ssSettings.SuperSectionSettingsDeckStandardsField.DefaultTrafficSeparator
            Else
                cboxTrafficSeparator.SelectedIndex = 0
            End If

            'Median Barriers
            cboxMedianBarrier.Items.Clear()
            For Each location As Barrier In ssSettings.SuperSectionSettingsDeckStandardsField.MedianBarriers
                cboxMedianBarrier.Items.Add(location.Label)
            Next location
            If ssSettings.SuperSectionSettingsDeckStandardsField.DefaultMedianBarrier < cboxMedianBarrier.Items.Count Then
                cboxMedianBarrier.SelectedIndex = ssSettings.SuperSectionSettingsDeckStandardsField.DefaultMedianBarrier
            Else
                cboxMedianBarrier.SelectedIndex = 0
            End If

            'Sidewalk/Curbs
            cboxLeftSidewalkCurb.Items.Clear()
            cboxRightSidewalkCurb.Items.Clear()
            For Each location As SideWalk In ssSettings.SuperSectionSettingsDeckStandardsField.SideWalks
                cboxLeftSidewalkCurb.Items.Add(location.Label)
                cboxRightSidewalkCurb.Items.Add(location.Label)
            Next location
            If ssSettings.SuperSectionSettingsDeckStandardsField.DefaultSideWalk < cboxLeftSidewalkCurb.Items.Count Then
                cboxLeftSidewalkCurb.SelectedIndex = ssSettings.SuperSectionSettingsDeckStandardsField.DefaultSideWalk
                cboxRightSidewalkCurb.SelectedIndex = ssSettings.SuperSectionSettingsDeckStandardsField.DefaultSideWalk
            Else
                cboxLeftSidewalkCurb.SelectedIndex = 0
                cboxRightSidewalkCurb.SelectedIndex = 0
            End If
            ' The slab tab setup runs only after all deck lists hold their items and default
            ' selections.
            SetSlabTabControls()
            'beam tab
            cboxMainBeams.Items.Clear()
            cboxLeftFasciaBeam.Items.Clear()
            cboxRightFasciaBeam.Items.Clear()
            ' The main beam list and both fascia beam lists are filled from the same concrete beam
            ' labels, so the one default index is valid for all three.
            For Each beamIn As SuperSectionSettingsBeamStandardsConcreteBeamsBeam In ssSettings.beamstandardsField.ConcreteBeams
                cboxMainBeams.Items.Add(beamIn.Label)
                cboxLeftFasciaBeam.Items.Add(beamIn.Label)
                cboxRightFasciaBeam.Items.Add(beamIn.Label)
            Next beamIn
            If ssSettings.beamstandardsField.DefaultConcreteBeam < cboxMainBeams.Items.Count Then
                cboxMainBeams.SelectedIndex = ssSettings.beamstandardsField.DefaultConcreteBeam
                cboxLeftFasciaBeam.SelectedIndex = ssSettings.beamstandardsField.DefaultConcreteBeam
                cboxRightFasciaBeam.SelectedIndex = ssSettings.beamstandardsField.DefaultConcreteBeam
            Else
                ' The fallback to the first item depends on AASHTOBeamList rather than on these
                ' lists. When AASHTOBeamList is empty and the default is out of range, the three
                ' beam lists are left with no selection.
                If AASHTOBeamList.Count > 0 Then
                    cboxMainBeams.SelectedIndex = 0
                    cboxLeftFasciaBeam.SelectedIndex = 0
                    cboxRightFasciaBeam.SelectedIndex = 0
                End If
            End If
            ' The beam tab setup runs after the beam lists have their items and selections.
            SetBeamTabControls()
            'reinforcing tab
            cboxReinforcingDistribution.Items.Clear()
            ' Only the BarSize values are added, not the Bar objects. Later SelectedItem
            ' assignments in loadSSData therefore have to supply those same BarSize values.
            For Each distributionBar As Bar In ssSettings.SuperSectionSettingsReinforcingStandardsField.DistributionSteelList
                cboxReinforcingDistribution.Items.Add(distributionBar.BarSize)
            Next distributionBar
            If ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultDistributionBarSize < cboxReinforcingDistribution.Items.Count Then
                cboxReinforcingDistribution.SelectedIndex = ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultDistributionBarSize
            Else
                cboxReinforcingDistribution.SelectedIndex = 0
            End If
            'temperature bar sizes
            cboxLongitudinalBars.Items.Clear()
            For Each distributionBar As Bar In ssSettings.SuperSectionSettingsReinforcingStandardsField.TemperatureSteelList
                cboxLongitudinalBars.Items.Add(distributionBar.BarSize)
            Next distributionBar
            If ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultTemperatureBarSize < cboxLongitudinalBars.Items.Count Then
                cboxLongitudinalBars.SelectedIndex = ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultTemperatureBarSize
            Else
                cboxLongitudinalBars.SelectedIndex = 0
            End If
            'continuity bar number
            cboxReinforcingContinuity.Items.Clear()
            ' The continuity quantity list holds each entry's Value, with the same
            ' default-or-first selection rule as the other lists.
            For Each value As SuperSectionSettingsReinforcingStandardsContinuityBarQuantity In ssSettings.SuperSectionSettingsReinforcingStandardsField.ContinuityBarQuantity
                cboxReinforcingContinuity.Items.Add(value.Value)
            Next value
            If ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultContinuityBarQuantity < cboxReinforcingContinuity.Items.Count Then
                cboxReinforcingContinuity.SelectedIndex = ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultContinuityBarQuantity
            Else
                cboxReinforcingContinuity.SelectedIndex = 0
            End If
            'continuity bar size
            cboxContinuityBarSize.Items.Clear()
            For Each continuityBar As Bar In ssSettings.SuperSectionSettingsReinforcingStandardsField.ContinuitySteelList
                cboxContinuityBarSize.Items.Add(continuityBar.BarSize)
            Next continuityBar
            If ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultContinuityBarSize < cboxContinuityBarSize.Items.Count Then
                cboxContinuityBarSize.SelectedIndex = ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultContinuityBarSize
            Else
                cboxContinuityBarSize.SelectedIndex = 0
            End If
            'main steel rebar
            cboxReinforcingMain.Items.Clear()
            For Each mainSteelBar As Bar In ssSettings.SuperSectionSettingsReinforcingStandardsField.MainSteelList
                cboxReinforcingMain.Items.Add(mainSteelBar.BarSize)
            Next mainSteelBar
            If ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultMainSteelBarSize < cboxReinforcingMain.Items.Count Then
                cboxReinforcingMain.SelectedIndex = ssSettings.SuperSectionSettingsReinforcingStandardsField.DefaultMainSteelBarSize
            Else
                cboxReinforcingMain.SelectedIndex = 0
            End If
            ' The reinforcing tab setup runs only after all five reinforcing lists are filled and
            ' selected.
            SetReinforcingTabControls()
            'drawing options
            'scale
            cboxScale.DataSource = ssSettings.SuperSectionSettingsDrawingOptionsField.TextScales
            cboxScale.DisplayMember = "Label"


        Catch ex As Exception
            ' Any failure while reading or filling is reported here. The lists that were filled
            ' before the failure keep their contents.
            MsgBox("Error in frmSuperSection.loadSSSettings routine" & vbLf & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the left girder's seven dimension boxes into the right girder's boxes as plain text,
    ''' without any validation.
    ''' </summary>
    Private Sub cmdRightCopyLeft_Click(sender As Object, e As EventArgs) Handles cmdRightCopyLeft.Click
        txtRightSlabThicknessAtCL.Text = txtLeftSlabThicknessAtCL.Text
        txtRightTopFlangeWidth.Text = txtLeftTopFlangeWidth.Text
        txtRightTopFlangeThickness.Text = txtLeftTopFlangeThickness.Text
        txtRightWebHeight.Text = txtLeftWebHeight.Text
        txtRightWebThickness.Text = txtLeftWebThickness.Text
        txtRightBottomFlangeThickness.Text = txtLeftBottomFlangeThickness.Text
        txtRightBottomFlangeWidth.Text = txtLeftBottomFlangeWidth.Text
    End Sub
    ''' <summary>
    ''' Copies the same seven left girder boxes into the main girder's boxes, also as plain text.
    ''' </summary>
    Private Sub cmdMainCopyLeft_Click(sender As Object, e As EventArgs) Handles cmdMainCopyLeft.Click
        txtSlabThicknessAtCL.Text = txtLeftSlabThicknessAtCL.Text
        txtTopFlangeWidth.Text = txtLeftTopFlangeWidth.Text
        txtTopFlangeThickness.Text = txtLeftTopFlangeThickness.Text
        txtWebHeight.Text = txtLeftWebHeight.Text
        txtWebThickness.Text = txtLeftWebThickness.Text
        txtBottomFlangeThickness.Text = txtLeftBottomFlangeThickness.Text
        txtBottomFlangeWidth.Text = txtLeftBottomFlangeWidth.Text
    End Sub


End Class
