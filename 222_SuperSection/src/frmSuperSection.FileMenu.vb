' Runs the form's file handling and moves data between its controls and the SuperSectionData
' object held in ssData. Open, Save, Save As and closing the form all call SaveUncommitedData or
' PopulateDataClass first, so the object holds the current control values before it is written to
' an .ssx file. The shared fields are ssData, fileName (the current path, empty until the first
' save or open) and dataHasChanged (set by change handlers, cleared by SaveDataFile). The
' reinforcing option handlers lock or unlock controls, and the numeric validators check text box
' input before it reaches the data class. Variable beam spacings are collected from a group of
' numbered text boxes.
Partial Public Class frmSuperSection
    Inherits Form

    ''' <summary>
    ''' Opening replaces ssData, so the current edits get a chance to be saved first. Choosing
    ''' Cancel in that prompt ends the handler before the file dialog appears.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenToolStripMenuItem.Click
        Dim fOpen As OpenFileDialog = New OpenFileDialog()
        Try
            ' SaveUncommitedData returns False for Cancel, for a cancelled save dialog or after an
            ' error, so nothing is opened in those cases.
            If SaveUncommitedData(ssData) Then
                fOpen.Title = "Open SuperSection Input"
                fOpen.Filter = "SuperSection File (*.ssx)|*.ssx"
                If fOpen.ShowDialog() = DialogResult.OK Then
                    If IsFile(fOpen.FileName) Then
                        Me.Text = "Super Section Generator - " & fOpen.FileName
                        ' The order matters: ssData and fileName are set before loadSSData, so the
                        ' controls are filled from the new object and a later Save writes back to
                        ' the opened path.
                        ssData = SuperSectionData.Read(fOpen.FileName)
                        fileName = fOpen.FileName
                        Call loadSSData(ssData)

                        ' Runs after loadSSData, so the slab tab's control states match the values
                        ' just loaded.
                        Call SetSlabTabControls()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Error in frmSuperSection.OpenToolStripMenuItem_Click routine" & vbLf & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when the caller may go on (data unchanged, saved, or the user chose No). It
    ''' returns False when the caller must stop (the user chose Cancel or cancelled the save
    ''' dialog). After a caught exception the function keeps its default value of False, so an error
    ''' also stops the caller. data is filled from the controls first, so any write stores what is
    ''' on screen.
    ''' </summary>
    Private Function SaveUncommitedData(ByRef data As SuperSectionData) As Boolean
        Try
            Call PopulateDataClass(data)
            ' dataHasChanged is the only test for unsaved work; PopulateDataClass itself does not
            ' set it.
            If dataHasChanged Then
                Dim result As MsgBoxResult = MsgBox("Current data has been modified." & vbLf &
                                                    "Do you want to save the data before closing?.",
                                                    MsgBoxStyle.YesNoCancel)
                ' 6, 7 and 2 are MsgBoxResult.Yes, No and Cancel.
                If result = 6 Then 'yes
                    If fileName = "" Then
                        Dim sfdLine As SaveFileDialog = New SaveFileDialog
                        sfdLine.Title = "Save As"
                        sfdLine.Filter = "SuperSection File (*.ssx)|*.ssx"
                        ' result still holds Yes (6) and the dialog has no file name yet, so the
                        ' loop body runs. ShowDialog returns a DialogResult, and its OK (1) and
                        ' Cancel (2) match MsgBoxResult.Ok and Cancel. A SaveFileDialog returns
                        ' only OK or Cancel, so the loop ends after one showing.
                        While Not (result = MsgBoxResult.Ok) And
                                sfdLine.FileName = "" And
                                Not (result = MsgBoxResult.Cancel) And
                                Not (result = MsgBoxResult.No)
                            result = sfdLine.ShowDialog()
                        End While
                        ' This path writes to the chosen file but does not store it in fileName. A
                        ' later Save from the menu still goes through the Save As dialog.
                        If result = MsgBoxResult.Ok Then
                            data.Write(sfdLine.FileName)
                            SaveUncommitedData = True
                            Exit Function
                        Else
                            ' Cancelling the save dialog counts as cancelling the whole prompt.
                            If result = 2 Then
                                SaveUncommitedData = False
                                Exit Function
                            End If
                        End If
                    Else
                        ' A file is already open, so Yes writes straight to it without a dialog.
                        data.Write(fileName)
                        SaveUncommitedData = True
                    End If
                ElseIf result = 7 Then 'no

                    ' No throws the edits away and lets the caller go on.
                    SaveUncommitedData = True
                    Exit Function
                ElseIf result = 2 Then 'cancel
                    ' Cancel tells the caller to stop, for example FormClosing keeps the form
                    ' open.
                    SaveUncommitedData = False
                    Exit Function

                End If

            Else
                ' With nothing changed the caller goes on without a prompt.
                SaveUncommitedData = True
                Exit Function
            End If

        Catch ex As Exception
            MsgBox("Error in frmSuperSection.SaveUncommitedData routine" & vbLf & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Switches the reinforcing controls between the two design modes. With traditional chosen they
    ''' are editable. Otherwise (empirical) they are locked to fixed values: bar selections "5",
    ''' temperature spacing "1", and the spacing mode rather than the bar count. PopulateDataClass
    ''' then reads those fixed values into the data object.
    ''' </summary>
    Private Sub SetReinforcingDesignControlOptions()
        If rbTraditional.Checked Then
            cboxReinforcingMain.Enabled = True
            cboxLongitudinalBars.Enabled = True
            rbLongitudinalBarSpacing.Checked = True
            rbLongitudinalBarSpacing.Enabled = True
            rbLongitudinalNumberOfBars.Enabled = True
            cboxReinforcingDistribution.Enabled = True
            txtReinforcingTemperature.Enabled = True
        Else
            ' The value is set before the control is disabled, so the locked combo still shows a
            ' value for PopulateDataClass to read.
            cboxReinforcingMain.SelectedItem = "5"
            cboxReinforcingMain.Enabled = False
            cboxLongitudinalBars.SelectedItem = "5"
            cboxLongitudinalBars.Enabled = False
            rbLongitudinalBarSpacing.Checked = True
            rbLongitudinalBarSpacing.Enabled = False
            rbLongitudinalNumberOfBars.Enabled = False
            cboxReinforcingDistribution.SelectedItem = "5"
            cboxReinforcingDistribution.Enabled = False
            txtReinforcingTemperature.Text = "1"
            txtReinforcingTemperature.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' With no current path, Save acts as Save As. Otherwise the controls are copied into ssData
    ''' and written to fileName.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveToolStripMenuItem.Click
        Try
            If fileName = "" Then
                SaveDataFile(ssData)
            Else
                ' PopulateDataClass must run before Write, or the file would hold the values from
                ' the last load or save.
                Call PopulateDataClass(ssData)
                ssData.Write(fileName)
            End If
        Catch ex As Exception
            MsgBox("Error in frmSuperSection.SaveToolStripMenuItem_Click routine" & vbLf & ex.Message)
        End Try

    End Sub
    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        SaveDataFile(ssData)
    End Sub
    ''' <summary>
    ''' Shows a save dialog, copies the controls into data, writes the file, then records the new
    ''' path in fileName and the form title. Cancelling the dialog leaves data, fileName and
    ''' dataHasChanged unchanged.
    ''' </summary>
    Private Function SaveDataFile(ByRef data As SuperSectionData) As Boolean
        Dim sfdSuperSction As SaveFileDialog = New SaveFileDialog
        Try
            sfdSuperSction.Title = "Save File As"
            sfdSuperSction.Filter = "SuperSection File (*.ssx)|*.ssx"
            If sfdSuperSction.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                If sfdSuperSction.FileName <> "" Then
                    Me.Text = "Super Section Generator - " & sfdSuperSction.FileName
                    ' Populating happens only after a path is chosen, so a cancelled dialog does
                    ' not touch data.
                    Call PopulateDataClass(data)
                    data.Write(sfdSuperSction.FileName)
                    fileName = sfdSuperSction.FileName
                    ' Cleared only after Write returns. If the write throws, the catch skips this
                    ' line and the data still counts as changed.
                    dataHasChanged = False
                End If
            End If

        Catch ex As Exception
            MsgBox("Error in frmSuperSection.SaveDataFile" & vbLf & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies every control value into Data, so the object matches the form. Slab and its LeftSlab,
    ''' RightSlab and Median parts are created when missing. Beams, Reinforcing, Options and a
    ''' SteelGirders list with at least three entries must already exist. If one does not, the
    ''' exception goes to the catch after the earlier fields are written, and the rest keep their
    ''' old values.
    ''' </summary>
    Private Sub PopulateDataClass(ByRef Data As SuperSectionData)
        Try
            ' A newly created SuperSectionData may have no Slab, so one is made here rather than
            ' failing on the first assignment.
            If Data.Slab Is Nothing Then
                Data.Slab = New SuperSection.SuperSectionDataSlab()
            End If
            Data.Slab.UniformDeckSlope = txtUniformDeckSlope.Text
            Data.Slab.UniformSlope = cbUniformSlope.Checked
            Data.Slab.DeckWidth = txtDeckWidth.Text
            Data.Slab.SlabThickness = txtSlabThickness.Text
            Data.Slab.PGL = txtPGL.Text


            If Data.Slab.LeftSlab Is Nothing Then
                Data.Slab.LeftSlab = New SuperSection.SuperSectionDataSlabLeftSlab()
            End If
            Data.Slab.LeftSlab.Slope = txtLeftDeckSlope.Text
            Data.Slab.LeftSlab.Gutter = txtLeftCurb.Text
            Data.Slab.LeftSlab.Barrier = cboxLeftTrafficBarrier.SelectedItem
            Data.Slab.LeftSlab.SidewalkSlope = txtLeftSidewalkSlope.Text

            Data.Slab.LeftSlab.Coping = txtLeftCoping.Text
            Data.Slab.LeftSlab.PedBikeRailing = cboxLeftPedBikeRailing.SelectedItem
            Data.Slab.LeftSlab.RaisedSidewalk = cboxLeftSidewalkCurb.SelectedItem


            If Data.Slab.RightSlab Is Nothing Then
                Data.Slab.RightSlab = New SuperSection.SuperSectionDataSlabRightSlab()
            End If
            Data.Slab.RightSlab.Slope = txtRightDeckSlope.Text
            Data.Slab.RightSlab.Gutter = txtRightCurb.Text
            Data.Slab.RightSlab.Barrier = cboxRightTrafficBarrier.SelectedItem
            Data.Slab.RightSlab.SidewalkSlope = txtRightSidewalkSlope.Text
            Data.Slab.RightSlab.Coping = txtRightCoping.Text
            Data.Slab.RightSlab.PedBikeRailing = cboxRightPedBikeRailing.SelectedItem
            Data.Slab.RightSlab.RaisedSidewalk = cboxRightSidewalkCurb.SelectedItem

            If Data.Slab.Median Is Nothing Then
                Data.Slab.Median = New SuperSection.SuperSectionDataSlabMedian()
            End If
            Data.Slab.Median.DrawMedian = cbDrawMedian.Checked
            Data.Slab.Median.Location = txtMedianLocation.Text
            Data.Slab.Median.Barrier = cboxMedianBarrier.SelectedItem
            Data.Slab.Median.Separator = cboxTrafficSeparator.SelectedItem

            ' BeamType is stored as one of two strings: "Steel Girder" when rbSteelGirder is
            ' checked, otherwise "Concrete".
            If rbSteelGirder.Checked Then
                Data.Beams.BeamType = "Steel Girder"
            Else

                Data.Beams.BeamType = "Concrete"
            End If
            Data.Beams.MainBeams = cboxMainBeams.SelectedItem
            Data.Beams.LeftFasciaBeam = cboxLeftFasciaBeam.SelectedItem
            Data.Beams.RightFasciaBeam = cboxRightFasciaBeam.SelectedItem
            Data.Beams.LeftBeamOffset = txtLeftBeamOffset.Text
            Data.Beams.RightBeamOffset = txtRightBeamOffset.Text

            Data.Beams.ConstantBeamSpacing = cbConstantBeamSpacing.Checked
            ' With constant spacing, BeamSpacings is cleared so a saved file does not keep old
            ' variable spacings. Otherwise the list is rebuilt from the spacing boxes.
            ' NumberOfBeams is copied in both cases.
            If cbConstantBeamSpacing.Checked Then
                Data.Beams.NumberOfBeams = txtNumberOfBeams.Text
                Data.Beams.BeamSpacings = Nothing
            Else
                ' This can be Nothing when no spacing box holds a positive value or the boxes
                ' cannot be read.
                Data.Beams.BeamSpacings = retrieveVariableSpacedBeams()
                Data.Beams.NumberOfBeams = txtNumberOfBeams.Text
            End If

            Data.Beams.DrawBeams = cbDrawBeam.Checked
            Data.Beams.FlatSlab = cbFlatSlab.Checked


            ' Index 0 takes the Left girder boxes, index 1 the unprefixed (middle) boxes and index
            ' 2 the Right boxes.
            Data.Beams.SteelGirders(0).SlabThickness = txtLeftSlabThicknessAtCL.Text
            Data.Beams.SteelGirders(0).TopFlangeWidth = txtLeftTopFlangeWidth.Text
            Data.Beams.SteelGirders(0).TopFlangeThickness = txtLeftTopFlangeThickness.Text
            Data.Beams.SteelGirders(0).WebHeight = txtLeftWebHeight.Text
            Data.Beams.SteelGirders(0).WebThickness = txtLeftWebThickness.Text
            Data.Beams.SteelGirders(0).BottomFlangeThickness = txtLeftBottomFlangeThickness.Text
            Data.Beams.SteelGirders(0).BottomFlangeWidth = txtLeftBottomFlangeWidth.Text

            Data.Beams.SteelGirders(1).SlabThickness = txtSlabThicknessAtCL.Text
            Data.Beams.SteelGirders(1).TopFlangeWidth = txtTopFlangeWidth.Text
            Data.Beams.SteelGirders(1).TopFlangeThickness = txtTopFlangeThickness.Text
            Data.Beams.SteelGirders(1).WebHeight = txtWebHeight.Text
            Data.Beams.SteelGirders(1).WebThickness = txtWebThickness.Text
            Data.Beams.SteelGirders(1).BottomFlangeThickness = txtBottomFlangeThickness.Text
            Data.Beams.SteelGirders(1).BottomFlangeWidth = txtBottomFlangeWidth.Text

            Data.Beams.SteelGirders(2).SlabThickness = txtRightSlabThicknessAtCL.Text
            Data.Beams.SteelGirders(2).TopFlangeWidth = txtRightTopFlangeWidth.Text
            Data.Beams.SteelGirders(2).TopFlangeThickness = txtRightTopFlangeThickness.Text
            Data.Beams.SteelGirders(2).WebHeight = txtRightWebHeight.Text
            Data.Beams.SteelGirders(2).WebThickness = txtRightWebThickness.Text
            Data.Beams.SteelGirders(2).BottomFlangeThickness = txtRightBottomFlangeThickness.Text
            Data.Beams.SteelGirders(2).BottomFlangeWidth = txtRightBottomFlangeWidth.Text

            Data.Reinforcing.SlabReinforcing.DrawReinforcing = cbDrawDeckReinforcing.Checked
            ' Stored as "traditional" whenever rbEmpirical is not checked, and as "empirical" only
            ' when it is.
            If rbEmpirical.Checked = False Then
                Data.Reinforcing.SlabReinforcing.TraditionalEmpirical = "traditional"
            Else
                Data.Reinforcing.SlabReinforcing.TraditionalEmpirical = "empirical"
            End If
            Data.Reinforcing.SlabReinforcing.TopCover = txtReinforcingTopCover.Text
            Data.Reinforcing.SlabReinforcing.MainBars = cboxReinforcingMain.SelectedItem
            Data.Reinforcing.SlabReinforcing.TemperatureSpacing = txtReinforcingTemperature.Text

            Data.Reinforcing.SlabReinforcing.TemperatureBarSize = cboxLongitudinalBars.SelectedItem
            ' "spacing" or "numbers of bars" mode follows the radio button. In empirical mode
            ' SetReinforcingDesignControlOptions forces this to "spacing".
            If rbLongitudinalBarSpacing.Checked = True Then
                Data.Reinforcing.SlabReinforcing.TemperatureSpacingType = "spacing"
            Else
                Data.Reinforcing.SlabReinforcing.TemperatureSpacingType = "numbars"
            End If


            Data.Reinforcing.SlabReinforcing.ContinuityBars = cboxReinforcingContinuity.SelectedItem
            Data.Reinforcing.SlabReinforcing.ContinuityBarSize = cboxContinuityBarSize.SelectedItem
            Data.Reinforcing.SlabReinforcing.DistributionBars = cboxReinforcingDistribution.SelectedItem
            Data.Reinforcing.SlabReinforcing.DistributionSpacing = txtDistributionSpacing.Text


            ' "proportional" only when that radio button is checked; any other state is stored as
            ' "uniform".
            If rbDistributionProportionalSpacing.Checked = True Then
                Data.Reinforcing.SlabReinforcing.DistributionSpacingType = "proportional"
            Else
                Data.Reinforcing.SlabReinforcing.DistributionSpacingType = "uniform"
            End If

            Data.Reinforcing.SlabReinforcing.BottomCover = txtReinforcingBottomCover.Text
            Data.Reinforcing.SlabReinforcing.LeftCopingCover = txtLeftCopingCover.Text
            Data.Reinforcing.SlabReinforcing.RightCopingCover = txtRightCopingCover.Text
            Data.Reinforcing.SlabReinforcing.LeftCopingSteelCover = txtLeftCopingSteelCover.Text
            Data.Reinforcing.SlabReinforcing.RightCopingSteelCover = txtRightCopingSteelCover.Text
            Data.Reinforcing.SlabReinforcing.CantileverBars = cbCantileverBars.Checked

            Data.Reinforcing.DiaphragmReinforcing.DrawReinforcing = cbDrawDiaphragmReinforcing.Checked
            Data.Reinforcing.DiaphragmReinforcing.DrawConcrete = cbDrawDiaphragmConcrete.Checked
            Data.Reinforcing.DiaphragmReinforcing.HorizontalSpacing = txtDiaphragmHorizontalSpacing.Text
            Data.Reinforcing.DiaphragmReinforcing.StirrupSpacing = txtDiaphragmVerticalSpacing.Text
            Data.Reinforcing.DiaphragmReinforcing.SkewAngle = txtSkewAngle.Text
            Data.Reinforcing.DiaphragmReinforcing.BottomCover = txtDiaphragmBottomCover.Text
            Data.Reinforcing.DiaphragmReinforcing.InsertBarLength = txtInsertBarLength.Text

            Data.Options.DrawBeamDimensions = cbBeamDimensions.Checked
            Data.Options.DrawDeckDimensions = cbDeckDimensions.Checked
            ' A checked cbDiaprhagmType means "intermediate"; unchecked means "end".
            If cbDiaprhagmType.Checked Then
                Data.Options.DiaphragmType = "intermediate"
            Else
                Data.Options.DiaphragmType = "end"
            End If
            Data.Options.TitleLabel = txtSectionTitleLabel.Text
            Data.Options.CenterlineLabel = txtCenterlineLabel.Text
            Data.Options.LongitudinalBarQuantityLabel = txtLongBarQty.Text
            Data.Options.ContinuityBarQuantityLabel = txtContinuityBarQty.Text
            Data.Options.ContinuityBarLabel = txtContinuityBarLabel.Text
            Data.Options.TransverseBarLabel = txtTransverseBarLabel.Text
            Data.Options.LongitudinalBarLabel = txtLongitutinalBarLabel.Text
            Data.Options.LongitudinalBarLabel2 = txtLongitutinalBarLabel2.Text
            Data.Options.DistributionBarLabel = txtDistributionBarLabel.Text

        Catch ex As Exception
            ' The message ends the routine. Callers such as Save still write whatever Data holds
            ' at that point.
            MsgBox("Error in frmSuperSection.PopulateDataClass" & vbLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the txtBeamSpace&lt;n&gt; boxes in gbBeamSpacing and returns their positive values
    ''' ordered by n, with zero entries dropped. Example: box 1 = 8.5, box 2 = 0, box 3 = 9 gives
    ''' {8.5, 9}. Empty boxes are skipped. Any other entry that cannot be compared with 0 raises,
    ''' the catch shows the message, and the result is Nothing.
    ''' </summary>
    Private Function retrieveVariableSpacedBeams() As SuperSectionDataBeamsBeamSpacingsSpacing()
        Try
            Dim spacings As New List(Of SuperSectionDataBeamsBeamSpacingsSpacing)
            Dim cnt As Integer = 0
            ' The slots are indexed by box number minus one, so the result comes out in box order
            ' whatever order gbBeamSpacing.Controls lists the boxes in.
            Dim beamSpaceArray(maxVariableBeams - 1) As Double

            Dim ctrl As Control
            For Each ctrl In gbBeamSpacing.Controls
                ' Only text boxes whose name contains txtbeamspace (any case) are read; other
                ' controls in the group are ignored.
                If TypeOf ctrl Is TextBox And ctrl.Name.ToLower.Contains("txtbeamspace") Then
                    ' AndAlso skips blank boxes before the comparison with 0, so an empty box is
                    ' not converted to a number.
                    If ctrl.Text.Trim() <> "" AndAlso ctrl.Text > 0 Then
                        Dim beamName = ctrl.Name.ToLower.Replace("txtbeamspace", "")
                        ' The part of the name after the prefix becomes the box number. For
                        ' example, txtBeamSpace12 gives 12 and fills slot 11.
                        Dim beamnumber As Integer = CInt(beamName)
                        Dim beamspace = CDbl(ctrl.Text)
                        ' Only numbers up to maxVariableBeams are kept. With maxVariableBeams
                        ' = 15, boxes 1 to 15 are stored.
                        If beamnumber <= maxVariableBeams Then
                            beamSpaceArray(beamnumber - 1) = beamspace
                            cnt += 1
                        End If
                    End If
                End If
            Next
            'transfer beamArray to output structure
            If cnt > 0 Then
                ' The output array has exactly cnt entries. Every stored slot is above 0, so the
                ' loop below fills indexes 0 to cnt minus 1 in slot order.
                Dim beamSpacingArray(cnt - 1) As SuperSectionDataBeamsBeamSpacingsSpacing
                Dim j As Integer = 0
                Dim sp As SuperSectionDataBeamsBeamSpacingsSpacing
                For Each s As Double In beamSpaceArray
                    If s > 0 Then
                        sp = New SuperSectionDataBeamsBeamSpacingsSpacing
                        sp.Value = s
                        beamSpacingArray(j) = sp
                        j += 1
                    End If
                Next
                Return beamSpacingArray
            End If

        Catch ex As Exception
            MsgBox("Error in frmSuperSection.retrieveVariableSpacedBeams routine" & vbLf & ex.Message)
            Return Nothing
        End Try
        ' Reached when no box held a positive value, so the caller stores Nothing as the spacing
        ' list.
        Return Nothing
    End Function
    ''' <summary>
    ''' Close raises FormClosing, so the exit button also gets the unsaved-data prompt.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Every way of closing the form passes through here: the exit button, the Exit menu item and
    ''' the window's close box.
    ''' </summary>
    Private Sub frmSuperSection_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Setting e.Cancel keeps the form open when the user cancels the prompt or the save
            ' dialog, or when saving fails.
            If Not SaveUncommitedData(ssData) Then e.Cancel = True
        Catch ex As Exception
            MsgBox("Error in frmSuperSection.cmdExit_Click routine" & vbLf & ex.Message)
        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Committing a left traffic barrier choice enables the left sidewalk curb box. The sidewalk
    ''' handler below does the reverse, and the right side matches.
    ''' </summary>
    Private Sub cboxLeftTrafficBarrier_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cboxLeftTrafficBarrier.SelectionChangeCommitted
        cboxLeftSidewalkCurb.Enabled = True
    End Sub

    Private Sub cboxRightTrafficBarrier_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cboxRightTrafficBarrier.SelectionChangeCommitted
        cboxRightSidewalkCurb.Enabled = True
    End Sub

    Private Sub cboxLeftSidewalkCurb_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cboxLeftSidewalkCurb.SelectionChangeCommitted
        cboxLeftTrafficBarrier.Enabled = True
    End Sub

    Private Sub cboxRightSidewalkCurb_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cboxRightSidewalkCurb.SelectionChangeCommitted

        cboxRightTrafficBarrier.Enabled = True
    End Sub

    ''' <summary>
    ''' Changing the design mode updates the locked or unlocked controls and marks the data as
    ''' changed, so closing will prompt. Both radio buttons raise CheckedChanged on a switch, so
    ''' this runs along with the empirical handler.
    ''' </summary>
    Private Sub rbTraditional_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbTraditional.CheckedChanged
        Call SetReinforcingDesignControlOptions()
        dataHasChanged = True
    End Sub

    Private Sub rbEmpirical_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbEmpirical.CheckedChanged
        Call SetReinforcingDesignControlOptions()
        dataHasChanged = True
    End Sub


    ''' <summary>
    ''' Returns True when the text box text passes IsNumeric. Otherwise it shows a message, selects
    ''' the text so it can be retyped, and returns False. A sender that is not a TextBox returns the
    ''' default False with no message.
    ''' </summary>
    Private Function validateNumeric(ByRef sender As Object) As Boolean
        Try
            If TypeOf sender Is Windows.Forms.TextBox Then
                Dim txtbox As TextBox = CType(sender, TextBox)
                If IsNumeric(sender.text) Then
                    validateNumeric = True
                Else
                    MsgBox("Please enter a numeric value", vbInformation, "Input Validation Error")
                    txtbox.SelectAll()
                    validateNumeric = False
                End If

            End If
        Catch ex As Exception
            MsgBox("Error in frmSuperSection.validateNumeric routine" & vbLf & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Accepts only text that is numeric and greater than 0. For example, "12.5" passes, while "0",
    ''' "-3" and "abc" each show the message and return False. A non-TextBox sender returns the
    ''' default False.
    ''' </summary>
    Private Function validatePositiveNumeric(ByRef sender As Object) As Boolean
        Try
            If TypeOf sender Is Windows.Forms.TextBox Then
                Dim txtbox As TextBox = CType(sender, TextBox)
                If IsNumeric(sender.text) Then
                    ' sender.text is read late-bound, and its comparison with 0 runs only after
                    ' IsNumeric has passed, so the conversion does not fail here.
                    If sender.text > 0 Then
                        ' Valid input resets the box to the normal window colour, clearing any
                        ' highlight set on it before.
                        txtbox.BackColor = System.Drawing.SystemColors.Window
                        validatePositiveNumeric = True
                    Else
                        txtbox.SelectAll()
                        MsgBox("Please enter a positive numeric value", vbInformation, "Input Validation Error")
                        validatePositiveNumeric = False
                    End If
                Else
                    txtbox.SelectAll()
                    MsgBox("Please enter a positive numeric value", vbInformation, "Input Validation Error")
                    validatePositiveNumeric = False
                End If

            End If
        Catch ex As Exception
            MsgBox("Error in frmSuperSection.validateNumeric routine" & vbLf & ex.Message)
            Return False
        End Try
    End Function


End Class
