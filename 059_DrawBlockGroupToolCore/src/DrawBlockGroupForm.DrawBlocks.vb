' Handles the block-group drawing form: it enables inputs to suit the chosen spacing type, checks
' numeric text boxes, turns station text into alignment points, and on the draw button gathers
' every setting into a Draw object and calls DrawBlocks. The Tag of each numeric box is shared
' state: Nothing means the text passed the check, and any other value is the error text that the
' draw handler adds to its message. The begin and end station boxes use their Tag differently,
' holding the resolved Point3d that the draw handler passes on. The draw handler also reads each
' box's Enabled flag, so the spacing drop-down handler decides which values are checked and which
' fall back to zero. ResetForm and ResetLocation return these controls and Tags to their starting
' state.
Imports System.Windows

Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports DrawBlockGroupToolCore.DataObject
Imports DrawBlockGroupToolLibraryCore
Imports DrawBlockToolUserControlsCore

Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sets which location and spacing inputs can be used for the chosen spacing type. The draw
    ''' handler reads these Enabled flags: a disabled buffer box sends 0 and a disabled spacing box
    ''' is skipped without checking, so changing a case here changes what gets drawn.
    ''' </summary>
    Private Sub DropDownSpacing_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownSpacing.SelectedIndexChanged

        ' The cases compare SelectedItem with exact strings, so the drop-down items must match
        ' this text exactly; any other value falls to Case Else, which disables only the spacing
        ' amount.
        Select Case DropDownSpacing.SelectedItem

            Case "Increment"
                TextBoxSpacingAmount.Enabled = True
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = True
                TextBoxEndPoint.Enabled = True
                TextBoxEndPointBufferDistance.Enabled = True
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = True
                DropDownJustification.Enabled = True
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = True
            ' With both buffer boxes disabled, the draw handler sends a buffer distance of 0 for
            ' each end, whatever text they hold.
            Case "Even"
                TextBoxSpacingAmount.Enabled = True
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = False
                TextBoxEndPoint.Enabled = True
                TextBoxEndPointBufferDistance.Enabled = False
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = False
                DropDownJustification.Enabled = False
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = True
            Case "Max Spacing"
                TextBoxSpacingAmount.Enabled = True
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = True
                TextBoxEndPoint.Enabled = True
                TextBoxEndPointBufferDistance.Enabled = True
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = False
                DropDownJustification.Enabled = False
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = True
            ' Only a begin point is used, so the end point controls and spacing amount are turned
            ' off, and the draw handler does not check the spacing amount.
            Case "Once"
                TextBoxSpacingAmount.Enabled = False
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = True
                TextBoxEndPoint.Enabled = False
                TextBoxEndPointBufferDistance.Enabled = False
                TextBoxAngle.Enabled = True
                DropDownAngleOrientation.Enabled = True
                DropDownBlockToJustify.Enabled = True
                DropDownJustification.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = False
            ' All station, buffer and point-pick inputs are turned off. The angle box ends up
            ' enabled because the second assignment to it replaces the first.
            Case "Each Vertex"
                TextBoxSpacingAmount.Enabled = False
                TextBoxBeginPoint.Enabled = False
                TextBoxBeginPointBufferDistance.Enabled = False
                TextBoxEndPoint.Enabled = False
                TextBoxEndPointBufferDistance.Enabled = False
                TextBoxAngle.Enabled = False
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = False
                DropDownJustification.Enabled = False
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = False
                ButtonSelectEndPoint.Enabled = False
            Case "End Points"
                TextBoxSpacingAmount.Enabled = False
                TextBoxBeginPoint.Enabled = False
                TextBoxBeginPointBufferDistance.Enabled = False
                TextBoxEndPoint.Enabled = False
                TextBoxEndPointBufferDistance.Enabled = False
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = False
                DropDownJustification.Enabled = False
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = False
                ButtonSelectEndPoint.Enabled = False
            Case Else
                TextBoxSpacingAmount.Enabled = False
                TextBoxBeginPoint.Enabled = True
                TextBoxBeginPointBufferDistance.Enabled = True
                TextBoxEndPoint.Enabled = True
                TextBoxEndPointBufferDistance.Enabled = True
                TextBoxAngle.Enabled = True
                DropDownBlockToJustify.Enabled = True
                DropDownJustification.Enabled = True
                DropDownAngleOrientation.Enabled = True
                ButtonSelectBeginPoint.Enabled = True
                ButtonSelectEndPoint.Enabled = True
        End Select

    End Sub

    ''' <summary>
    ''' Shared check for every numeric box listed after Handles. Bad text is shown in bold red on
    ''' light yellow and the error text is stored in Tag. Valid text restores the default look and
    ''' sets Tag to Nothing. The draw handler only uses a box's Text when its Tag is Nothing.
    ''' </summary>
    Private Sub NumericTextBoxChanged(sender As Object, e As EventArgs) Handles TextBoxSpacingAmount.TextChanged, TextBoxAngle.TextChanged, TextBoxEndPointBufferDistance.TextChanged, TextBoxBeginPointBufferDistance.TextChanged, TextBoxUpstreamBlockOffset.TextChanged, TextBoxUpstreamBlockSpacing.TextChanged, TextBoxCenterBlockOffset.TextChanged, TextBoxDownstreamBlockSpacing.TextChanged, TextBoxDownStreamBlockOffset.TextChanged

        Dim obj_tb As TextBox = TryCast(sender, TextBox)

        If obj_tb IsNot Nothing Then
            Dim text As String = obj_tb.Text

            ' IsNumeric is False for empty text and letters, so a box cleared by the user is
            ' marked until a number is entered.
            If Not IsNumeric(text) Then

                ' A new Font is built from the current one with only the style changed, because
                ' Font objects cannot be edited in place.
                obj_tb.Font = New Drawing.Font(obj_tb.Font, FontStyle.Bold)
                obj_tb.ForeColor = Drawing.Color.Red
                obj_tb.BackColor = Drawing.Color.LightYellow
                obj_tb.Tag = "value must be a positive number"
            Else
                ' Zero passes this test and only negatives fail, so "0.00" counts as valid. For
                ' example, "-2" gets the error Tag and "0" does not.
                If CDbl(text) < 0 Then
                    obj_tb.Font = New Drawing.Font(obj_tb.Font, FontStyle.Bold)
                    obj_tb.ForeColor = Drawing.Color.Red
                    obj_tb.BackColor = Drawing.Color.LightYellow
                    obj_tb.Tag = "value must be greater than zero"
                Else
                    ' defaultTextBoxForeColor and defaultTextBoxBackColor are form fields holding
                    ' the normal colours that this branch puts back.
                    obj_tb.Font = New Drawing.Font(obj_tb.Font, FontStyle.Regular)
                    obj_tb.ForeColor = defaultTextBoxForeColor
                    obj_tb.BackColor = defaultTextBoxBackColor
                    obj_tb.Tag = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the Draw object from the form. Each check throws on the first bad value after
    ''' selecting the right tab (0 for block settings, 1 for location and spacing) and focusing the
    ''' control. The outer Catch shows the message, and Finally disposes the alignment and shows the
    ''' form again.
    ''' </summary>
    Private Sub ButtonDrawBlockGroup_Click(sender As Object, e As EventArgs) Handles ButtonDrawBlockGroup.Click
        Dim curAlign As Autodesk.Civil.DatabaseServices.Alignment = Nothing
        Try
            ' Without a selected curve nothing else is read, and the user is sent to the selection
            ' button on tab 1.
            If CurveEntity Is Nothing Then
                Me.TabControlDrawBlockGroup.SelectTab(1)
                Me.ButtonSelectEntity.Focus()
                Throw New System.Exception("There is no object \ alignment selected.")
            End If


            Dim blocks As New Draw

            ' The alignment chosen in the associate drop-down is passed to each block's
            ' UpdateXData and disposed in Finally on every path.
            curAlign = GetAlignmentByName(ComboBoxAssociateAlignment.SelectedValue)

            Dim acDatabase = HostApplicationServices.WorkingDatabase
            Dim acEd = Application.DocumentManager.MdiActiveDocument.Editor
            Dim scaleValue As Scale

            ' The upstream block is optional and is only read and checked when its checkbox is
            ' ticked.
            If CheckboxEnableUpstreamBlock.Checked Then
                ' Items.Count only checks that the list is not empty. SelectedItem is then read
                ' late-bound for BlockName, so the item type must expose that member.
                If DropDownUpstreamBlock.Items.Count > 0 Then
                    blocks.UpStreamBlock = UpstreamBlockCollection.GetBlockByBlockName(DropDownUpstreamBlock.SelectedItem.BlockName)
                    blocks.UpstreamBlockPlacement = DropDownUpstreamBlockPlacement.SelectedItem
                    ' The block's XData is updated from the alignment before drawing, so every
                    ' placed copy carries the same alignment data.
                    blocks.UpStreamBlock.UpdateXData(curAlign)

                    If TextBoxUpstreamBlockOffset.Tag Is Nothing Then
                        ' Text is given to the numeric property through implicit conversion. A
                        ' Nothing Tag means the text parsed and is not negative.
                        blocks.UpstreamOffset = TextBoxUpstreamBlockOffset.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(0)
                        Me.TextBoxUpstreamBlockOffset.Focus()
                        Throw New System.Exception("Upstream block offset " & TextBoxUpstreamBlockOffset.Tag.ToString)
                    End If

                    If DropDownUpstreamBlockScale.SelectedItem IsNot Nothing Then
                        ' An annotation scale name is looked up, and its reciprocal becomes a
                        ' uniform block scale. For example, a ScaleValue of 0.025 gives 0.025 ^ -1
                        ' = 40 on X, Y and Z. With no scale selected, the block keeps its current
                        ' BlockScale.
                        scaleValue = Scales.GetAnnotationScaleByName(DropDownUpstreamBlockScale.SelectedItem.ToString)
                        blocks.UpStreamBlock.BlockScale = New Scale3d(scaleValue.ScaleValue ^ -1)
                    End If

                    If TextBoxUpstreamBlockSpacing.Tag Is Nothing Then
                        blocks.UpstreamSpacing = TextBoxUpstreamBlockSpacing.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(0)
                        Me.TextBoxUpstreamBlockSpacing.Focus()
                        Throw New System.Exception("Upstream block spacing " & TextBoxUpstreamBlockSpacing.Tag.ToString)
                    End If
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(0)
                    Me.DropDownUpstreamBlock.Focus()
                    Throw New System.Exception("The checkbox to enable the placement of an upstream " &
                                       vbCrLf & "block is enabled.  However, there is not upstream block selected.")
                End If

            End If

            ' Unlike the upstream and downstream blocks, the center block is required: an empty
            ' list stops the draw.
            If DropDownCenterBlock.Items.Count > 0 Then
                blocks.CenterBlock = CenterBlockCollection.GetBlockByBlockName(DropDownCenterBlock.SelectedItem.BlockName)
                blocks.CenterBlock.UpdateXData(curAlign)

                If TextBoxCenterBlockOffset.Tag Is Nothing Then
                    blocks.CenterOffset = TextBoxCenterBlockOffset.Text
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(0)
                    Me.TextBoxCenterBlockOffset.Focus()
                    Throw New System.Exception("Center block offset " & TextBoxCenterBlockOffset.Tag.ToString)
                End If

                If DropDownCenterBlockScale.SelectedItem IsNot Nothing Then
                    scaleValue = Scales.GetAnnotationScaleByName(DropDownCenterBlockScale.SelectedItem.ToString)
                    ' Same reciprocal scale rule as the upstream block.
                    blocks.CenterBlock.BlockScale = New Scale3d(scaleValue.ScaleValue ^ -1)
                End If
            Else
                Me.TabControlDrawBlockGroup.SelectTab(0)
                Me.DropDownCenterBlock.Focus()
                Throw New System.Exception("There is not center block selected.")

            End If

            ' The downstream block follows the same rules as the upstream block: it is optional
            ' and needs a list entry, a valid offset and a valid spacing.
            If CheckboxEnableDownstreamBlock.Checked Then
                If DropDownDownstreamBlock.Items.Count > 0 Then
                    blocks.DownstreamBlock = DownstreamBlockCollection.GetBlockByBlockName(DropDownDownstreamBlock.SelectedItem.BlockName)
                    blocks.DownstreamBlockPlacement = DropDownDownstreamBlockPlacement.SelectedItem
                    blocks.DownstreamBlock.UpdateXData(curAlign)

                    If TextBoxDownStreamBlockOffset.Tag Is Nothing Then
                        blocks.DownstreamOffset = TextBoxDownStreamBlockOffset.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(0)
                        Me.TextBoxDownStreamBlockOffset.Focus()
                        Throw New System.Exception("Downstream block offset " & TextBoxDownStreamBlockOffset.Tag.ToString)
                    End If

                    If DropDownDownstreamBlockScale.SelectedItem IsNot Nothing Then
                        scaleValue = Scales.GetAnnotationScaleByName(DropDownDownstreamBlockScale.SelectedItem.ToString)
                        blocks.DownstreamBlock.BlockScale = New Scale3d(scaleValue.ScaleValue ^ -1)
                    End If

                    If TextBoxDownstreamBlockSpacing.Tag Is Nothing Then
                        blocks.DownstreamSpacing = TextBoxDownstreamBlockSpacing.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(0)
                        Me.TextBoxDownstreamBlockSpacing.Focus()
                        Throw New System.Exception("Downstream block spacing " & TextBoxDownstreamBlockSpacing.Tag.ToString)
                    End If
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(0)
                    Me.DropDownDownstreamBlock.Focus()
                    Throw New System.Exception("The checkbox to enable the placement of an downstream " &
                                       vbCrLf & "block is enabled.  However, there is not downstream block selected.")
                End If
            End If

            ' The curve and its end points are copied onto the Draw object, so drawing does not
            ' read back from the form.
            blocks.CurveEntity = CurveEntity
            blocks.SelectedCurveStartingPoint = CurveEntity.StartPoint
            blocks.SelectedCurveEndingPoint = CurveEntity.EndPoint
            ' These Tags hold the Point3d set by the station TextChanged handlers, or Nothing when
            ' the station text did not resolve. They are passed on as they are.
            blocks.BeginPoint = TextBoxBeginPoint.Tag
            blocks.EndPoint = TextBoxEndPoint.Tag

            ' A disabled buffer box, for the Even, Each Vertex and End Points types, gives a
            ' buffer of 0 without checking its text.
            If TextBoxBeginPointBufferDistance.Enabled = True Then
                If TextBoxBeginPointBufferDistance.Tag Is Nothing Then
                    blocks.BeginPointBufferDistance = TextBoxBeginPointBufferDistance.Text
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(1)
                    Me.TextBoxBeginPointBufferDistance.Focus()
                    Throw New System.Exception("Begin point buffer " & Me.TextBoxBeginPointBufferDistance.Tag.ToString)
                End If
            Else
                blocks.BeginPointBufferDistance = 0
            End If
            If TextBoxEndPointBufferDistance.Enabled = True Then
                If TextBoxEndPointBufferDistance.Tag Is Nothing Then
                    blocks.EndPointBufferDistance = TextBoxEndPointBufferDistance.Text
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(1)
                    Me.TextBoxEndPointBufferDistance.Focus()
                    Throw New System.Exception("End point buffer " & Me.TextBoxEndPointBufferDistance.Tag.ToString)
                End If
            Else
                blocks.EndPointBufferDistance = 0
            End If

            ' The spacing type text is passed as is; it matches the cases in
            ' DropDownSpacing_SelectedIndexChanged.
            blocks.SpacingType = DropDownSpacing.SelectedItem

            ' The numeric check already rejects negatives, and zero is rejected here, so an
            ' enabled spacing amount reaches Draw as a positive number.
            If Me.TextBoxSpacingAmount.Enabled = True Then
                If TextBoxSpacingAmount.Tag Is Nothing Then
                    If CDbl(TextBoxSpacingAmount.Text) <> 0 Then
                        blocks.SpacingAmount = TextBoxSpacingAmount.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(1)
                        Me.TextBoxSpacingAmount.Focus()
                        Throw New System.Exception("Spacing amount cannot be zero.")
                    End If
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(1)
                    Me.TextBoxSpacingAmount.Focus()
                    Throw New System.Exception("Spacing amount " & TextBoxSpacingAmount.Tag.ToString)
                End If
            End If

            blocks.AngleOrientation = Me.DropDownAngleOrientation.SelectedItem.ToString

            ' The comparison ignores case. For Relative or Perpendicular the angle is always 0 and
            ' the angle text is ignored. For other orientations with the angle box disabled, the
            ' Draw object's own Angle value is kept.
            If DropDownAngleOrientation.SelectedItem.ToString.ToLower = "relative" Or
                DropDownAngleOrientation.SelectedItem.ToString.ToLower = "perpendicular" Then
                blocks.Angle = 0
            ElseIf Me.TextBoxAngle.Enabled = True Then
                If Me.TextBoxAngle.Tag Is Nothing Then

                    blocks.Angle = TextBoxAngle.Text

                Else
                    Me.TabControlDrawBlockGroup.SelectTab(1)
                    Me.TextBoxAngle.Focus()
                    Throw New System.Exception("Angle " & TextBoxAngle.Tag.ToString)
                End If
            End If

            ' The justification selections are passed even when their drop-downs are disabled for
            ' the current spacing type.
            blocks.JustificationBlock = DropDownBlockToJustify.SelectedItem
            blocks.JustificationPlacement = DropDownJustification.SelectedItem

            ' GroupingEnabled is only ever set to True here; when unchecked, the Draw object's
            ' default stays.
            If CheckBoxGroupingEnabled.Checked Then
                blocks.GroupingEnabled = True
            End If

            ' Any positive offset needs the user to pick which side of the curve to offset toward.
            ' The form is hidden so the drawing can be clicked. OSMODE is set to 0 to turn off
            ' object snaps during the pick, and the old value is saved so it can be put back.
            If blocks.UpstreamOffset > 0 Or blocks.CenterOffset > 0 Or blocks.DownstreamOffset > 0 Then
                Me.Hide()
                Dim oldOSmode = Application.GetSystemVariable("OSMODE")
                Application.SetSystemVariable("OSMODE", 0)
                ' The point monitor is attached only for this one prompt and removed straight
                ' after GetPoint returns, before the status is checked, so a cancelled pick also
                ' removes it.
                AddHandler acEd.PointMonitor, AddressOf selectOffset_PointMonitor

                Dim acPosEntry As PromptPointResult = acEd.GetPoint(vbCrLf & "Specify point on side to offset")
                acEd.WriteMessage(String.Format("{0}Selected Point: {1}{2}", vbCrLf, lastCursorPoint, vbCrLf))

                RemoveHandler acEd.PointMonitor, AddressOf selectOffset_PointMonitor
                Application.SetSystemVariable("OSMODE", oldOSmode)

                ' On cancel or any other non-OK status, Exit Try skips the drawing without an
                ' error box. Finally still disposes the alignment and shows the form.
                If acPosEntry.Status <> PromptStatus.OK Then Exit Try

                ' An offset curve is found only for blocks with a positive offset; a zero offset
                ' leaves that block's offset curve unset.
                If blocks.UpstreamOffset > 0 Then
                    blocks.UpstreamBlockOffsetCurve = DetermineOffsetToUse(blocks.UpstreamOffset)
                End If

                If blocks.CenterOffset > 0 Then
                    blocks.CenterBlockOffsetCurve = DetermineOffsetToUse(blocks.CenterOffset)
                End If

                If blocks.DownstreamOffset > 0 Then
                    blocks.DownstreamBlockOffsetCurve = DetermineOffsetToUse(blocks.DownstreamOffset)
                End If
            Else
                ' With no positive offsets, all three offset curves are cleared so the blocks are
                ' placed on the selected curve.
                blocks.UpstreamBlockOffsetCurve = Nothing
                blocks.CenterBlockOffsetCurve = Nothing
                blocks.DownstreamBlockOffsetCurve = Nothing
            End If

            Try

                ' DrawBlocks places the blocks. Any exception it raises goes to the outer Catch
                ' and is shown in the message box.
                blocks.DrawBlocks()

                acEd.WriteMessage("Blocks Placement Complete." & vbCrLf)

            Catch ex As System.Exception
                Throw ex

            End Try

        Catch ex As System.Exception
            ' Validation errors and drawing errors both end here, and the user sees only the
            ' exception message.
            MessageBox.Show("Problem drawing blocks: " & vbCrLf & vbCrLf & ex.Message,
                            "Unable to draw blocks.",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        Finally
            ' The associated alignment was opened outside a transaction; disposing closes it.
            If curAlign IsNot Nothing Then curAlign.Dispose()
            ' Show is in Finally, so the form comes back after the offset pick whether drawing
            ' worked, failed or was cancelled.
            Me.Show()
        End Try
    End Sub

    ''' <summary>
    ''' The information form opens modeless and owned by this form. The button is disabled first, so
    ''' clicking it again cannot open a second copy from here.
    ''' </summary>
    Private Sub ButtonInformation_Click(sender As Object, e As EventArgs) Handles ButtonInformation.Click
        Dim infoForm As New InformationForm
        Me.ButtonInformation.Enabled = False
        infoForm.Show(Me)
    End Sub

    ''' <summary>
    ''' Turns station text into a point on the selected alignment. "+" is removed and the starting
    ''' station is subtracted to get a distance along the alignment. For example, "12+50" becomes
    ''' 1250; with a starting station of 1000, GetPointAtDist(250) gives the point stored in Tag.
    ''' </summary>
    Private Sub TextBoxBeginPoint_TextChanged(sender As Object, e As EventArgs) Handles TextBoxBeginPoint.TextChanged
        Try
            Dim numericVal As Double
            numericVal = CDbl(TextBoxBeginPoint.Text.Replace("+", "")) - selAlignment.StartingStation

            Dim ptOnAlignment As Point3d = selAlignment.GetPointAtDist(numericVal)
            ' The Tag keeps the resolved point for ButtonDrawBlockGroup. Any failure clears the
            ' point so an earlier one is not reused. That includes unparsable
            ' text, a station off the alignment, or no alignment.
            TextBoxBeginPoint.Tag = ptOnAlignment
        Catch ex As Exception
            TextBoxBeginPoint.Tag = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Same conversion as the begin station. For example, "15+00" with a starting station of 1000
    ''' looks up the point at distance 500.
    ''' </summary>
    Private Sub TextBoxEndPoint_TextChanged(sender As Object, e As EventArgs) Handles TextBoxEndPoint.TextChanged
        Try
            Dim numericVal As Double
            numericVal = CDbl(TextBoxEndPoint.Text.Replace("+", "")) - selAlignment.StartingStation

            Dim ptOnAlignment As Point3d = selAlignment.GetPointAtDist(numericVal)
            ' The Tag is cleared when parsing or the lookup fails.
            TextBoxEndPoint.Tag = ptOnAlignment
        Catch ex As Exception
            ' Parse failures and lookup failures both leave Tag as Nothing, which the draw handler
            ' passes on as the end point.
            TextBoxEndPoint.Tag = Nothing

        End Try
    End Sub


    ''' <summary>
    ''' A new save form opens modeless on each click, so repeated clicks open more than one.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
        Dim saveForm As New FormSave
        saveForm.Show()
    End Sub

    ''' <summary>
    ''' Returns the form to its starting state. The curve is unhighlighted and disposed, the block
    ''' lists are unbound and emptied, numeric boxes are set to valid defaults, and every drop-down
    ''' is filled again.
    ''' </summary>
    Private Sub ResetForm()
        If CurveEntity IsNot Nothing Then
            CurveEntity.Unhighlight()
            CurveEntity.Dispose()
            CurveEntity = Nothing
        End If

        If CheckboxEnableUpstreamBlock.Checked Then
            CheckboxEnableUpstreamBlock.Checked = False
        End If

        If CheckboxEnableDownstreamBlock.Checked Then
            CheckboxEnableDownstreamBlock.Checked = False
        End If

        ' DataSource is set to Nothing before Items.Clear because a bound ComboBox does not allow
        ' its Items to be changed directly.
        DropDownUpstreamBlock.DataSource = Nothing
        DropDownUpstreamBlock.Items.Clear()

        DropDownCenterBlock.DataSource = Nothing
        DropDownCenterBlock.Items.Clear()

        DropDownDownstreamBlock.DataSource = Nothing
        DropDownDownstreamBlock.Items.Clear()

        ' "0.00" passes NumericTextBoxChanged, so setting it clears any error Tag and style left
        ' on these boxes.
        TextBoxUpstreamBlockOffset.Text = "0.00"
        TextBoxCenterBlockOffset.Text = "0.00"
        TextBoxDownStreamBlockOffset.Text = "0.00"
        TextBoxUpstreamBlockSpacing.Text = "0.00"
        TextBoxDownstreamBlockSpacing.Text = "0.00"

        ' The station and buffer fields are cleared before the spacing and angle defaults are set.
        ResetLocation()

        TextBoxSpacingAmount.Text = "0.00"
        TextBoxAngle.Text = "0.00"

        PictureBoxUpstreamBlock.Image = Nothing
        PictureBoxCenterBlock.Image = Nothing
        PictureBoxDownStreamBlock.Image = Nothing

        ' The lists are filled again after the clearing above, so each drop-down starts from fresh
        ' items.
        FillSpacingDropDown()
        FillAngleDropDown()
        FillJustificationBlockDropdownList()
        FillJustificationPlacementDropdownList()
        FillUpstreamPlacementDropDown()
        FillDownstreamPlacementDropDown()
        FillAssociatedAlignmentDropDownList()
    End Sub


    ''' <summary>
    ''' Resets only the location fields. Setting the station boxes to empty text fails the parse in
    ''' their TextChanged handlers, and their Tags are cleared so no earlier point is kept.
    ''' </summary>
    Private Sub ResetLocation()
        LabelEntitySelected.Text = ""
        TextBoxBeginPoint.Text = ""
        TextBoxEndPoint.Text = ""
        TextBoxBeginPoint.Tag = Nothing
        TextBoxEndPoint.Tag = Nothing
        ' "0.00" is valid to NumericTextBoxChanged, which clears any error Tag and red style on
        ' the buffer boxes.
        TextBoxBeginPointBufferDistance.Text = "0.00"
        TextBoxEndPointBufferDistance.Text = "0.00"
    End Sub
End Class
