' Keeps the super-section form's tabs consistent with the user's choices and loads the form's
' starting values. The constructor fills the path boxes from saved settings, reads
' SuperSectionData.xml from the application folder into ssData, pushes it into the controls and
' sets the initial screen state. Only then does it clear dataHasChanged and firstRun. After
' start-up, most checkbox and radio handlers call SetSlabTabControls, SetBeamTabControls,
' SetVariableBeamSpacingControls or SetReinforcingTabControls, then set dataHasChanged. Those
' methods enable, disable, show, hide or reset the dependent controls, so the rules in one method
' can override what another set, depending on the order they run.
Partial Public Class frmSuperSection
    Inherits System.Windows.Forms.Form

    Dim AASHTOBeamList As New List(Of String)
    Dim FLBulbTBeamList As New List(Of String)
    Dim TrafficRailingList As New List(Of String)
    Dim PedBikeRailingList As New List(Of String)
    Dim TrafficSeparatorList As New List(Of String)
    Dim MedianBarrierList As New List(Of String)

    Dim fileName As String = ""

    ''' <summary>
    ''' Cleared at the end of the constructor, once loading and the initial control state are done,
    ''' so it marks whether start-up is still in progress.
    ''' </summary>
    Dim firstRun As Boolean = True

    '/// <remarks>frmSuperSection has no knowledge of the settings.xml file.
    '/// This is only read by frmNewSuperSection</remarks>
    Friend dataHasChanged As Boolean = True

    Dim maxVariableBeams As Integer = 15

#Region "Startup and Shutdown Code"
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If My.Settings.UCFPath <> "" Then txtUserConfig.Text = My.Settings.UCFPath
        If My.Settings.UstationLocation <> "" Then txtUstation.Text = My.Settings.UstationLocation
        If My.Settings.SeedFileLocation <> "" Then txtSeedFile.Text = My.Settings.SeedFileLocation

        ' The folder of the running executable; the data file path built below is relative to it.
        appPath = My.Application.Info.DirectoryPath 'This is where the data file should be

        'Load the last values
        ssData = New SuperSectionData
        ' ssSettings and originalData start as fresh objects; ssData is replaced by the file read
        ' two steps later.
        ssSettings = New SuperSectionSettings
        originalData = New SuperSectionData

        loadSSSettings() 'this pulls the last known settings from the user's app.config file

        ' Replaces the empty ssData with the contents of SuperSectionData.xml from the application
        ' folder; what happens when the file is missing depends on SuperSectionData.Read.
        ssData = SuperSectionData.Read(appPath + "\SuperSectionData.xml")

        ' Setting control values here fires their CheckedChanged handlers, which set
        ' dataHasChanged to True, so the flag has to be reset after loading and after the initial
        ' state call, not before.
        loadSSData(ssData)

        'Set the initial screen state
        cbFlatSlab_CheckedChanged()

        'Set the data_has_changed to false - this is the only instance where it
        'is false, because the initial form values were set to the values listed
        'in this code and NOT in the data file. If the user ends up not changing
        'this default data and then cancels, this code will detect a change and
        'ask the user to save the default data to the control data file.
        dataHasChanged = False
        ' Cleared only after dataHasChanged is reset, so both flags reflect the finished start-up
        ' state.
        firstRun = False

        ' Lets queued window messages from the loading steps be processed before the scale is
        ' suggested from the loaded control values.
        Application.DoEvents()

        ' Runs last so it sees the values already loaded into the controls.
        setSuggestedScale()
    End Sub
#End Region

#Region "Tools Control Code"
    'New code used for combo boxes
    Private Sub SetSlabTabControls()
        ' Any exception, such as CDbl failing on non-numeric deck width text or a combo box with
        ' no selected item, is shown in a message box and the remaining steps are skipped, leaving
        ' later controls in their previous state.
        Try
            If cbUniformSlope.Checked = True Then
                txtUniformDeckSlope.Enabled = True
                txtDeckWidth.Enabled = True

                ' With a uniform slope the curb offsets are derived and locked: a deck width of 40
                ' gives 20 for each curb. A negative width leaves both curb boxes with their
                ' previous text and enabled state.
                If CDbl(txtDeckWidth.Text) >= 0 Then
                    Dim halfDeckWidth As Double = CDbl(txtDeckWidth.Text) / 2
                    txtLeftCurb.Text = CStr(halfDeckWidth)
                    txtLeftCurb.Enabled = False
                    txtRightCurb.Text = CStr(halfDeckWidth)
                    txtRightCurb.Enabled = False
                End If

                ' Only the left and right deck slopes are disabled here; the sidewalk slopes keep
                ' whatever state they had, while the non-uniform branch enables all four slopes.
                txtLeftDeckSlope.Enabled = False
                txtRightDeckSlope.Enabled = False
            Else
                txtUniformDeckSlope.Enabled = False
                txtDeckWidth.Enabled = False
                txtLeftCurb.Enabled = True
                txtRightCurb.Enabled = True
                txtLeftDeckSlope.Enabled = True
                txtRightDeckSlope.Enabled = True
                txtLeftSidewalkSlope.Enabled = True
                txtRightSidewalkSlope.Enabled = True
            End If

            ' The median location, barrier and separator inputs follow the median checkbox
            ' together.
            If cbDrawMedian.Checked = True Then
                txtMedianLocation.Enabled = True
                cboxMedianBarrier.Enabled = True
                cboxTrafficSeparator.Enabled = True
            Else
                txtMedianLocation.Enabled = False
                cboxMedianBarrier.Enabled = False
                cboxTrafficSeparator.Enabled = False
            End If

            ' A raised sidewalk is allowed only when that side has no traffic barrier; the
            ' comparison is case-insensitive through ToLower. Choosing a barrier unchecks and
            ' disables the sidewalk checkbox but leaves the sidewalk curb combo as it was.
            If cboxLeftTrafficBarrier.SelectedItem.ToLower = "none" Then
                cbLeftRaisedSidewalk.Enabled = True
                cboxLeftSidewalkCurb.Enabled = True
            Else
                cbLeftRaisedSidewalk.Checked = False
                cbLeftRaisedSidewalk.Enabled = False
            End If

            If cboxRightTrafficBarrier.SelectedItem.ToLower = "none" Then
                cbRightRaisedSidewalk.Enabled = True
                cboxRightSidewalkCurb.Enabled = True
            Else
                cbRightRaisedSidewalk.Checked = False
                cbRightRaisedSidewalk.Enabled = False
            End If

            ' A curb choice of none re-enables the traffic barrier combo on that side; no step in
            ' this method disables that combo.
            If cboxLeftSidewalkCurb.SelectedItem.ToLower = "none" Then
                cboxLeftTrafficBarrier.Enabled = True
            End If

            If cboxRightSidewalkCurb.SelectedItem.ToLower = "none" Then
                cboxRightTrafficBarrier.Enabled = True
            End If

        Catch err As Exception
            MsgBox("Error in frmSuperSection.SetSlabTabControls routine" + vbLf + err.Message)
        End Try
    End Sub

    Private Sub cbUniformSlope_CheckedChanged(sender As Object, e As EventArgs) Handles cbUniformSlope.CheckedChanged
        ' Refreshes the whole slab tab, because the uniform-slope choice decides which curb and
        ' slope boxes are editable.
        SetSlabTabControls()
        dataHasChanged = True
    End Sub

    Private Sub cbDrawMedian_CheckedChanged(sender As Object, e As EventArgs) Handles cbDrawMedian.CheckedChanged
        SetSlabTabControls()
        dataHasChanged = True
    End Sub

    ''' <summary>
    ''' Shows either the steel dimension boxes or the beam combo boxes, depending on the girder
    ''' type. It also enables or disables the beam definition and spacing groups from the flat-slab
    ''' checkbox, and shows a message box on any exception.
    ''' </summary>
    Private Sub SetBeamTabControls()
        Try
            If rbSteelGirder.Checked = True Then
                ' Passing False shows the steel dimension boxes and disables the three beam
                ' combos; the combos' visibility is set separately just below.
                HideSteelInfoBoxes(False)
                cboxMainBeams.Visible = False
                cboxLeftFasciaBeam.Visible = False
                cboxRightFasciaBeam.Visible = False

                'Visible properties of Copy Left/Right buttons
                cmdMainCopyLeft.Visible = True
                cmdRightCopyLeft.Visible = True

                'Visible properties of Labels
                lblLeftFasciaBeam.Visible = False
                lblRightFasciaBeam.Visible = False
                lblMainBeams.Visible = False

                ' Unchecking these fires their CheckedChanged handlers when they were checked, so
                ' the diaphragm-reinforcing handler reruns SetReinforcingTabControls and sets
                ' dataHasChanged.
                cbDrawDiaphragmConcrete.Checked = False
                cbDrawDiaphragmReinforcing.Checked = False
                gbDiaphragmReinforcing.Enabled = False

            Else
                HideSteelInfoBoxes(True)
                cboxMainBeams.Visible = True
                cboxLeftFasciaBeam.Visible = True
                cboxRightFasciaBeam.Visible = True

                'Visible properties of Copy Left/Right buttons
                cmdMainCopyLeft.Visible = False
                cmdRightCopyLeft.Visible = False

                'Visible properties of Labels
                lblLeftFasciaBeam.Visible = True
                lblRightFasciaBeam.Visible = True
                lblMainBeams.Visible = True

                gbDiaphragmReinforcing.Enabled = True
            End If

            ' Applied after the girder-type branch, so a flat slab disables beam definition and
            ' spacing for every beam type.
            If cbFlatSlab.Checked = True Then
                gbBeamDefinition.Enabled = False
                gbBeamSpacing.Enabled = False
            Else
                gbBeamDefinition.Enabled = True
                gbBeamSpacing.Enabled = True

            End If
        Catch err As Exception
            MsgBox("Error in frmSuperSection.SetBeamTabControls routine" + vbLf + err.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hide=True hides the centre, left and right steel dimension text boxes and their labels and
    ''' enables the three beam combos; Hide=False does the reverse. Only the combos' Enabled state
    ''' is changed here; their Visible state is left to the caller.
    ''' </summary>
    Private Sub HideSteelInfoBoxes(ByVal Hide As Boolean)
        If Hide = True Then
            'Make Steel Dimensions not Visible
            'Visible properties of Text Boxes
            txtTopFlangeWidth.Visible = False
            txtTopFlangeThickness.Visible = False
            txtWebHeight.Visible = False
            txtWebThickness.Visible = False
            txtBottomFlangeWidth.Visible = False
            txtBottomFlangeThickness.Visible = False
            txtSlabThicknessAtCL.Visible = False

            'Visible properties of labels
            lblTopFlangeWidth.Visible = False
            lblTopFlangeThickness.Visible = False
            lblWebHeight.Visible = False
            lblWebThickness.Visible = False
            lblBottomFlangeWidth.Visible = False
            lblBottomFlangeThickness.Visible = False
            lblSlabThicknessAtCL.Visible = False

            txtLeftTopFlangeWidth.Visible = False
            txtLeftTopFlangeThickness.Visible = False
            txtLeftWebHeight.Visible = False
            txtLeftWebThickness.Visible = False
            txtLeftBottomFlangeWidth.Visible = False
            txtLeftBottomFlangeThickness.Visible = False
            txtLeftSlabThicknessAtCL.Visible = False

            lblLeftTopFlangeWidth.Visible = False
            lblLeftTopFlangeThickness.Visible = False
            lblLeftWebHeight.Visible = False
            lblLeftWebThickness.Visible = False
            lblLeftBottomFlangeWidth.Visible = False
            lblLeftBottomFlangeThickness.Visible = False
            lblLeftSlabThicknessAtCL.Visible = False

            txtRightTopFlangeWidth.Visible = False
            txtRightTopFlangeThickness.Visible = False
            txtRightWebHeight.Visible = False
            txtRightWebThickness.Visible = False
            txtRightBottomFlangeWidth.Visible = False
            txtRightBottomFlangeThickness.Visible = False
            txtRightSlabThicknessAtCL.Visible = False

            lblRightTopFlangeWidth.Visible = False
            lblRightTopFlangeThickness.Visible = False
            lblRightWebHeight.Visible = False
            lblRightWebThickness.Visible = False
            lblRightBottomFlangeWidth.Visible = False
            lblRightBottomFlangeThickness.Visible = False
            lblRightSlabThicknessAtCL.Visible = False

            cboxMainBeams.Enabled = True
            cboxLeftFasciaBeam.Enabled = True
            cboxRightFasciaBeam.Enabled = True
        Else
            'Make Steel Dimensions Visible
            'Visible properties of Text Boxes
            txtTopFlangeWidth.Visible = True
            txtTopFlangeThickness.Visible = True
            txtWebHeight.Visible = True
            txtWebThickness.Visible = True
            txtBottomFlangeWidth.Visible = True
            txtBottomFlangeThickness.Visible = True
            txtSlabThicknessAtCL.Visible = True

            'Visible properties of labels
            lblTopFlangeWidth.Visible = True
            lblTopFlangeThickness.Visible = True
            lblWebHeight.Visible = True
            lblWebThickness.Visible = True
            lblBottomFlangeWidth.Visible = True
            lblBottomFlangeThickness.Visible = True
            lblSlabThicknessAtCL.Visible = True

            txtLeftTopFlangeWidth.Visible = True
            txtLeftTopFlangeThickness.Visible = True
            txtLeftWebHeight.Visible = True
            txtLeftWebThickness.Visible = True
            txtLeftBottomFlangeWidth.Visible = True
            txtLeftBottomFlangeThickness.Visible = True
            txtLeftSlabThicknessAtCL.Visible = True

            lblLeftTopFlangeWidth.Visible = True
            lblLeftTopFlangeThickness.Visible = True
            lblLeftWebHeight.Visible = True
            lblLeftWebThickness.Visible = True
            lblLeftBottomFlangeWidth.Visible = True
            lblLeftBottomFlangeThickness.Visible = True
            lblLeftSlabThicknessAtCL.Visible = True

            txtRightTopFlangeWidth.Visible = True
            txtRightTopFlangeThickness.Visible = True
            txtRightWebHeight.Visible = True
            txtRightWebThickness.Visible = True
            txtRightBottomFlangeWidth.Visible = True
            txtRightBottomFlangeThickness.Visible = True
            txtRightSlabThicknessAtCL.Visible = True

            lblRightTopFlangeWidth.Visible = True
            lblRightTopFlangeThickness.Visible = True
            lblRightWebHeight.Visible = True
            lblRightWebThickness.Visible = True
            lblRightBottomFlangeWidth.Visible = True
            lblRightBottomFlangeThickness.Visible = True
            lblRightSlabThicknessAtCL.Visible = True

            cboxMainBeams.Enabled = False
            cboxLeftFasciaBeam.Enabled = False
            cboxRightFasciaBeam.Enabled = False

        End If
    End Sub

    Private Sub rbAASHTO_CheckedChanged(sender As Object, e As EventArgs) Handles rbAASHTO.CheckedChanged
        ' The AASHTO choice also decides whether the diaphragm reinforcing group is enabled, but
        ' that rule lives in SetReinforcingTabControls, which this handler does not call.
        SetBeamTabControls()
        dataHasChanged = True
    End Sub

    Private Sub rbFLBulbT_CheckedChanged(sender As Object, e As EventArgs) Handles rbFLBulbT.CheckedChanged
        ' Refreshes the beam tab only; unlike the other handlers it does not set dataHasChanged.
        SetBeamTabControls()
    End Sub

    Private Sub rbSteelGirder_CheckedChanged(sender As Object, e As EventArgs) Handles rbSteelGirder.CheckedChanged
        SetBeamTabControls()
        ' Runs after SetBeamTabControls so its AASHTO and flat-slab rule for the diaphragm group
        ' wins over the Enabled value SetBeamTabControls just set.
        SetReinforcingTabControls()

        dataHasChanged = True
    End Sub

    ''' <summary>
    ''' Handles the constant-spacing checkbox. It passes True, so switching into constant mode
    ''' resets the beam count to 2.
    ''' </summary>
    Private Sub cbVariableBeamSpacing_CheckedChanged(sender As Object, e As EventArgs) Handles cbConstantBeamSpacing.CheckedChanged
        SetVariableBeamSpacingControls(True)
        dataHasChanged = True
    End Sub

    ''' <summary>
    ''' Constant mode keeps only txtNumberOfBeams editable and sets every other text box in
    ''' gbBeamSpacing to "0.00" and disables it. Variable mode does the opposite. Either switch
    ''' discards typed values, and non-TextBox controls in the group are never touched. When bool is
    ''' True, constant mode also recomputes the single spacing.
    ''' </summary>
    Private Sub SetVariableBeamSpacingControls(ByVal bool As Boolean)
        Dim NumberOfVariableBeamSpaceText As Double
        If cbConstantBeamSpacing.Checked = True Then
            For Each ctl As Control In gbBeamSpacing.Controls
                If TypeOf ctl Is TextBox Then
                    ctl = CType(ctl, TextBox)
                    If ctl.Name = "txtNumberOfBeams" Then
                        ctl.Enabled = True
                        If bool = True Then
                            txtNumberOfBeams.Text = "2"

                            If CInt(txtNumberOfBeams.Text) >= 2 Then
                                beamToBeamWidth = GetBeamToBeamWidth()
                                ' n beams leave n-1 equal spaces across the beam-to-beam width: a
                                ' width of 60 with 2 beams gives 60/(2-1) = 60; with 4 beams it
                                ' would give 20.
                                NumberOfVariableBeamSpaceText = beamToBeamWidth / (CDbl(txtNumberOfBeams.Text) - 1)
                                txtBeamSpace1.Text = CStr(NumberOfVariableBeamSpaceText)
                            End If
                        End If
                    Else
                        ctl.Enabled = False
                        ctl.Text = "0.00"
                    End If
                End If
            Next

        Else
            ' Variable spacing takes one value per box, so the beam count box is disabled and
            ' zeroed and each spacing box is enabled and reset to "0.00".
            For Each ctl As Control In gbBeamSpacing.Controls
                If TypeOf ctl Is TextBox Then
                    If ctl.Name = "txtNumberOfBeams" Then
                        ctl.Enabled = False
                        ctl.Text = "0"
                    Else
                        ctl.Enabled = True
                        ctl.Text = "0.00"
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the deck, coping and diaphragm reinforcing inputs, and relabels the
    ''' distribution options for flat slabs. The later blocks run after the deck block and can
    ''' override it, for example the cantilever bar checkbox.
    ''' </summary>
    Private Sub SetReinforcingTabControls()
        ' The deck reinforcing checkbox controls the deck bar inputs and the coping cover inputs
        ' as one set.
        If cbDrawDeckReinforcing.Checked = True Then
            rbTraditional.Enabled = True
            rbEmpirical.Enabled = True
            txtReinforcingTopCover.Enabled = True
            txtReinforcingBottomCover.Enabled = True
            cboxReinforcingContinuity.Enabled = True
            cboxReinforcingMain.Enabled = True
            cboxReinforcingDistribution.Enabled = True
            txtReinforcingTemperature.Enabled = True
            cbCantileverBars.Enabled = True
            cboxLongitudinalBars.Enabled = True
            rbLongitudinalBarSpacing.Enabled = True
            rbLongitudinalNumberOfBars.Enabled = True
            cboxContinuityBarSize.Enabled = True
            txtDistributionSpacing.Enabled = True
            rbDistributionUniformSpacing.Enabled = True
            rbDistributionProportionalSpacing.Enabled = True

            'Coping reinforcing
            txtLeftCopingCover.Enabled = True
            txtRightCopingCover.Enabled = True
            txtLeftCopingSteelCover.Enabled = True
            txtRightCopingSteelCover.Enabled = True
        Else
            rbTraditional.Enabled = False
            rbEmpirical.Enabled = False
            txtReinforcingTopCover.Enabled = False
            txtReinforcingBottomCover.Enabled = False
            cboxReinforcingContinuity.Enabled = False
            txtReinforcingTemperature.Enabled = False
            cboxReinforcingMain.Enabled = False
            cboxReinforcingDistribution.Enabled = False
            cbCantileverBars.Enabled = False
            cboxLongitudinalBars.Enabled = False
            rbLongitudinalBarSpacing.Enabled = False
            rbLongitudinalNumberOfBars.Enabled = False
            cboxContinuityBarSize.Enabled = False
            txtDistributionSpacing.Enabled = False
            rbDistributionUniformSpacing.Enabled = False
            rbDistributionProportionalSpacing.Enabled = False

            'Coping reinforcing
            txtLeftCopingCover.Enabled = False
            txtRightCopingCover.Enabled = False
            txtLeftCopingSteelCover.Enabled = False
            txtRightCopingSteelCover.Enabled = False
        End If

        ' These four inputs follow the diaphragm reinforcing checkbox even when the surrounding
        ' group is disabled below.
        If cbDrawDiaphragmReinforcing.Checked = True Then
            txtDiaphragmHorizontalSpacing.Enabled = True
            txtDiaphragmVerticalSpacing.Enabled = True
            txtSkewAngle.Enabled = True
            txtDiaphragmBottomCover.Enabled = True
        Else
            txtDiaphragmHorizontalSpacing.Enabled = False
            txtDiaphragmVerticalSpacing.Enabled = False
            txtSkewAngle.Enabled = False
            txtDiaphragmBottomCover.Enabled = False
        End If

        ' The diaphragm group is enabled only for AASHTO beams on a slab that is not flat. This
        ' replaces the value SetBeamTabControls gives for non-steel girders, so an FL Bulb-T
        ' choice ends up disabled once this method has run.
        If rbAASHTO.Checked = True And cbFlatSlab.Checked = False Then
            gbDiaphragmReinforcing.Enabled = True
        Else
            gbDiaphragmReinforcing.Enabled = False
        End If

        ' A flat slab has no cantilever bars, so that checkbox is cleared and locked. The two
        ' distribution radio buttons change meaning: the uniform option holds a bar count and the
        ' proportional option holds a bar spacing.
        If cbFlatSlab.Checked = True Then
            gbDiaphragmReinforcing.Enabled = False
            cbCantileverBars.Checked = False
            cbCantileverBars.Enabled = False

            'Longitudinal distribution reinforcing - change labels to default text
            rbDistributionUniformSpacing.Text = "# of Bars"
            rbDistributionProportionalSpacing.Text = "Bar Spacing"

            ' The label tracks which meaning is selected, so the single distribution text box is
            ' read as a count or as a spacing in feet.
            If rbDistributionUniformSpacing.Checked Then 'rbuniform spacing holds # of bars
                lblDistributionSpacing.Text = "# of Bars"
            Else
                lblDistributionSpacing.Text = "Bar Spacing (ft)"
            End If

        Else
            ' Re-enables the cantilever checkbox whenever the slab is not flat, regardless of the
            ' deck reinforcing setting above, and restores the spacing-based labels.
            cbCantileverBars.Enabled = True

            rbDistributionUniformSpacing.Text = "Uniform Spacing"
            rbDistributionProportionalSpacing.Text = "Load Proportional Spacing"
            lblDistributionSpacing.Text = "Bar Spacing (ft)"

        End If

    End Sub
    Private Sub cbDrawDeckReinforcing_CheckedChanged(sender As Object, e As EventArgs) Handles cbDrawDeckReinforcing.CheckedChanged
        ' Refreshes the reinforcing tab so the deck and coping inputs follow the checkbox.
        SetReinforcingTabControls()
        dataHasChanged = True
    End Sub

    Private Sub cbDrawDiaphragmReinforcing_CheckedChanged(sender As Object, e As EventArgs) Handles cbDrawDiaphragmReinforcing.CheckedChanged
        ' Also fires when SetBeamTabControls unchecks this box for a steel girder, so that path
        ' refreshes the reinforcing tab and marks the data as changed too.
        SetReinforcingTabControls()
        dataHasChanged = True
    End Sub

    Private Sub SetLabelTabControls()

    End Sub

#End Region

#Region "Events"

    Private Sub cmdDGNFilename_Click(sender As Object, e As EventArgs) Handles cmdDGNFilename.Click
        ' The destination path is replaced only when the dialog returns OK with a non-empty file
        ' name; cancelling leaves the current text unchanged.
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK And SaveFileDialog1.FileName <> "" Then
            txtDestinationPath.Text = SaveFileDialog1.FileName
        End If
    End Sub

#End Region

End Class
