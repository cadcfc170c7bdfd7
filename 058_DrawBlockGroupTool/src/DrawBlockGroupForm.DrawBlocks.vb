' Collects the user's block, offset, scale, spacing, location and angle choices from the form's
' controls into a new Draw object, checks each one, and then calls DrawBlocks to place the group
' along the selected curve entity. Most text boxes follow one convention: a Tag of Nothing means
' the text is valid, and any other Tag holds text that is appended to the error message. The begin
' and end point boxes are the exception, because their Tag holds the Point3d computed by their
' TextChanged handlers. Every failed check switches to the relevant tab, focuses the control and
' throws; a single outer Catch shows the message, and Finally always disposes the alignment and
' shows the form again. The remaining helpers reset the form and rebuild its drop-downs, and the
' spacing and justification lists depend on the upstream and downstream checkboxes.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports DrawBlockGroupTool.DataObject
Imports DrawBlockGroupToolLibrary
Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

#Region " Draw Blocks "

    ''' <summary>
    ''' Order of work: validate the entity, then the upstream, center and downstream settings, then
    ''' location, spacing and angle; ask for an offset side if needed; then draw. The first invalid
    ''' entry stops the run, so the user sees only one error per click.
    ''' </summary>
    Private Sub ButtonDrawBlockGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDrawBlockGroup.Click

        ' Declared outside the Try so that the Finally block can dispose it on every exit path,
        ' including the early Return after a cancelled point prompt.
        Dim selectedAlignment As Alignment = Nothing
        Try
            'Need to make sure and entity is selected - if not give focus to the tab selection portion
            If CurveEntity Is Nothing Then
                'Need to flip the focus to the location tab and select the button
                Me.TabControlDrawBlockGroup.SelectTab(1)
                ' Tab index 1 is the page that holds the entity selection button. The block
                ' settings checked below are on tab 0.
                Me.ButtonSelectEntity.Focus()
                ' The thrown message is not shown from here. It goes to the outer Catch, which
                ' displays it in a message box.
                Throw New System.Exception("There is no object \ alignment selected.")
            End If

            'Create a new instance of the draw object  - and parse the properties
            Dim blockDraw As New Draw

            'Update Xdata for controls which have chosen to associate with an alignment
            ' - After adding new xdata value to Autocad – it will be set when the AutoCAD object data
            'needs to be set for that controls value – if the associate with alignment check box is checked – then set the xdata otherwise leave it alone
            selectedAlignment = GetAlignmentByName(ComboBoxAssociateAlignment.SelectedValue)


            '***** UPSTREAM PROPERTIES *****
            If CheckboxEnableUpstreamBlock.Checked Then

                ' Only the item count is checked. A list with items is treated as having a usable
                ' selection.
                If DropDownUpstreamBlock.Items.Count > 0 Then
                    ' The block is fetched again by name from the bound collection, so Draw
                    ' receives the collection's own Block instance rather than the combo's item
                    ' object.
                    blockDraw.UpStreamBlock = UpstreamBlockCollection.GetBlockByBlockName(DirectCast(DropDownUpstreamBlock.SelectedItem, Block).BlockName)
                    blockDraw.UpstreamBlockPlacement = DropDownUpstreamBlockPlacement.SelectedItem

                    'Associate the information on the control to the correct alignment
                    blockDraw.UpStreamBlock.UpdateXData(selectedAlignment)

                    ' A non-Nothing Tag marks the offset text as invalid. The Tag text completes
                    ' the error message, for example "Upstream block offset " followed by the
                    ' tag's text.
                    If Not Me.TextBoxUpstreamBlockOffset.Tag Is Nothing Then
                        'There is no offset associated with the text box offset - flip the focus to the location portion of the user control
                        Me.TabControlDrawBlockGroup.SelectTab(0)
                        Me.TextBoxUpstreamBlockOffset.Focus()
                        Throw New System.Exception("Upstream block offset " & Me.TextBoxUpstreamBlockOffset.Tag.ToString())


                    Else
                        ' The string is assigned directly and depends on VB's implicit conversion
                        ' to the property's type. The numeric comparisons against 0 further down
                        ' depend on that conversion.
                        blockDraw.UpstreamOffset = Me.TextBoxUpstreamBlockOffset.Text
                    End If

                    Dim scale1 As Scale
                    ' When no annotation scale is chosen, BlockScale is left as the collection's
                    ' block already has it.
                    If Me.DropDownUpstreamBlockScale.SelectedItem IsNot Nothing Then
                        scale1 = Scales.GetAnnotationScaleByName(Me.DropDownUpstreamBlockScale.SelectedItem.ToString())
                        ' The annotation scale is inverted into a uniform X/Y/Z scale. A
                        ' ScaleValue of 0.025 gives 1/0.025 = 40, and 0.5 gives 2.
                        blockDraw.UpStreamBlock.BlockScale = New Scale3d(System.Math.Pow(scale1.ScaleValue, -1))
                    End If

                    ' Same Tag convention as the offset check, written with the branches the other
                    ' way round.
                    If Me.TextBoxUpstreamBlockSpacing.Tag Is Nothing Then
                        blockDraw.UpstreamSpacing = Me.TextBoxUpstreamBlockSpacing.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(0)
                        Me.TextBoxUpstreamBlockSpacing.Focus()
                        Throw New System.Exception("Upstream block spacing " & Me.TextBoxUpstreamBlockSpacing.Tag.ToString())

                    End If

                Else
                    ' Reached when the upstream checkbox is ticked but the drop-down has no blocks
                    ' to choose from.
                    Me.TabControlDrawBlockGroup.SelectTab(0)
                    Me.DropDownUpstreamBlock.Focus()
                    Throw New System.Exception("The checkbox to enable the placement of an upstream " & vbCrLf & "block is enabled.  However, there is not upstream block selected.")
                End If
            End If

            '***** CENTER PROPERTIES *****
            Dim scale2 As Scale
            ' Unlike the upstream and downstream blocks, a center block is always required, so an
            ' empty list always stops the draw.
            If DropDownCenterBlock.Items.Count > 0 Then
                blockDraw.CenterBlock = CenterBlockCollection.GetBlockByBlockName(DirectCast(Me.DropDownCenterBlock.SelectedItem, Block).BlockName)
                'Associate the information on the control to the correct alignment
                blockDraw.CenterBlock.UpdateXData(selectedAlignment)

                ' The center block has an offset but no spacing value, because spacing is set only
                ' for the blocks on either side of it.
                If Me.TextBoxCenterBlockOffset.Tag Is Nothing Then
                    blockDraw.CenterOffset = Me.TextBoxCenterBlockOffset.Text
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(0)
                    Me.TextBoxCenterBlockOffset.Focus()
                    Throw New System.Exception("Center block offset " & Me.TextBoxCenterBlockOffset.Tag.ToString())

                End If

                If Me.DropDownCenterBlockScale.SelectedItem IsNot Nothing Then
                    scale2 = Scales.GetAnnotationScaleByName(Me.DropDownCenterBlockScale.SelectedItem.ToString())
                    ' Same inversion as upstream. With a ScaleValue of 0.1, every axis of the
                    ' center block is scaled by 10.
                    blockDraw.CenterBlock.BlockScale = New Scale3d(System.Math.Pow(scale2.ScaleValue, -1))
                End If

            Else
                Me.TabControlDrawBlockGroup.SelectTab(0)
                Me.DropDownCenterBlock.Focus()
                Throw New System.Exception("There is not center block selected.")
            End If

            '***** DOWNSTREAM VALUES *****
            If Me.CheckboxEnableDownstreamBlock.Checked Then
                ' This mirrors the upstream section: block, placement, XData, offset, scale and
                ' spacing, each checked in that order.
                If Me.DropDownDownstreamBlock.Items.Count > 0 Then
                    blockDraw.DownstreamBlock = DownstreamBlockCollection.GetBlockByBlockName(DirectCast(Me.DropDownDownstreamBlock.SelectedItem, Block).BlockName)
                    blockDraw.DownstreamBlockPlacement = Me.DropDownDownstreamBlockPlacement.SelectedItem
                    'Associate the information on the control to the correct alignment
                    blockDraw.DownstreamBlock.UpdateXData(selectedAlignment)

                    If Me.TextBoxDownStreamBlockOffset.Tag Is Nothing Then
                        blockDraw.DownstreamOffset = Me.TextBoxDownStreamBlockOffset.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(0)
                        Me.TextBoxDownStreamBlockOffset.Focus()
                        Throw New System.Exception("Downstream block offset " & Me.TextBoxDownStreamBlockOffset.Tag.ToString())

                    End If

                    '_____________________________________________________________ADD SCALES___________________________________
                    Dim scale3 As Scale
                    If Me.DropDownDownstreamBlockScale.SelectedItem IsNot Nothing Then
                        scale3 = Scales.GetAnnotationScaleByName(Me.DropDownDownstreamBlockScale.SelectedItem.ToString())
                        ' The downstream block gets the reciprocal of the chosen annotation scale,
                        ' for example 0.25 becomes 4.
                        blockDraw.DownstreamBlock.BlockScale = New Scale3d(System.Math.Pow(scale3.ScaleValue, -1))
                    End If

                    If Me.TextBoxDownstreamBlockSpacing.Tag Is Nothing Then
                        blockDraw.DownstreamSpacing = Me.TextBoxDownstreamBlockSpacing.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(0)
                        Me.TextBoxDownstreamBlockSpacing.Focus()
                        Throw New System.Exception("Downstream block spacing " & Me.TextBoxDownstreamBlockSpacing.Tag.ToString())

                    End If
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(0)
                    Me.DropDownDownstreamBlock.Focus()
                    ' The checkbox is ticked but the list is empty, so the user is sent back to
                    ' tab 0.
                    Throw New System.Exception("The checkbox to enable the placement of an downstream " & vbCrLf & "block is enabled.  However, there is not downstream block selected.")
                End If
            End If

            '*****
            '***** LOCATION TAB *****
            '     DRAW.CURVEENTITY IS THE SELECTED ENTITY
            '*****
            blockDraw.CurveEntity = CurveEntity
            ' The curve's own start and end are passed alongside the user's begin and end points,
            ' so Draw has both the full extent and the chosen range.
            blockDraw.SelectedCurveStartingPoint = CurveEntity.StartPoint
            blockDraw.SelectedCurveEndingPoint = CurveEntity.EndPoint
            ' The Tag holds the Point3d that TextBoxBeginPoint_TextChanged computed. When the text
            ' never produced a valid point, a default Point3d at the origin is passed.
            blockDraw.BeginPoint = If(Me.TextBoxBeginPoint.Tag Is Nothing, New Point3d(), DirectCast(Me.TextBoxBeginPoint.Tag, Point3d))
            blockDraw.EndPoint = If(Me.TextBoxEndPoint.Tag Is Nothing, New Point3d(), DirectCast(Me.TextBoxEndPoint.Tag, Point3d))

            ' A disabled buffer box adds no buffer. The Draw object receives 0.0 instead of
            ' whatever text the box still shows.
            If Me.TextBoxBeginPointBufferDistance.Enabled Then

                If Me.TextBoxBeginPointBufferDistance.Tag Is Nothing Then
                    blockDraw.BeginPointBufferDistance = Me.TextBoxBeginPointBufferDistance.Text
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(1)
                    Me.TextBoxBeginPointBufferDistance.Focus()
                    Throw New System.Exception("Begin point buffer " & Me.TextBoxBeginPointBufferDistance.Tag.ToString())
                End If
            Else
                blockDraw.BeginPointBufferDistance = 0.0
            End If

            ' Same rule for the end buffer: it is validated only while enabled, and 0.0 is used
            ' otherwise.
            If Me.TextBoxEndPointBufferDistance.Enabled Then
                If Me.TextBoxEndPointBufferDistance.Tag Is Nothing Then
                    blockDraw.EndPointBufferDistance = Me.TextBoxEndPointBufferDistance.Text
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(1)
                    Me.TextBoxEndPointBufferDistance.Focus()
                    Throw New System.Exception("End point buffer " & Me.TextBoxEndPointBufferDistance.Tag.ToString())
                End If
            Else
                blockDraw.EndPointBufferDistance = 0.0
            End If

            ' The spacing type is taken from the list built by FillSpacingDropDown, so its
            ' possible values depend on the up/downstream checkboxes.
            blockDraw.SpacingType = Me.DropDownSpacing.SelectedItem

            ' When the amount box is disabled, SpacingAmount is never assigned here, and the Draw
            ' object's own default applies.
            If Me.TextBoxSpacingAmount.Enabled Then
                If Me.TextBoxSpacingAmount.Tag Is Nothing Then
                    ' Zero is rejected explicitly. The reset text "0.00" converts to 0 and fails
                    ' here until the user enters a real amount.
                    If CDbl(Me.TextBoxSpacingAmount.Text) <> 0 Then
                        blockDraw.SpacingAmount = Me.TextBoxSpacingAmount.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(1)
                        Me.TextBoxSpacingAmount.Focus()
                        Throw New System.Exception("Spacing amount cannot be zero.")
                    End If
                Else
                    Me.TabControlDrawBlockGroup.SelectTab(1)
                    Me.TextBoxSpacingAmount.Focus()
                    Throw New System.Exception("Spacing amount " & Me.TextBoxSpacingAmount.Tag.ToString())
                End If
            End If

            ' The orientation is stored as text. The same selection then decides below whether any
            ' angle value is read at all.
            blockDraw.AngleOrientation = Me.DropDownAngleOrientation.SelectedItem.ToString()

            '***** ANGLE VALUES *****
            If DropDownAngleOrientation.SelectedItem.ToString().ToLower() = "relative" Or DropDownAngleOrientation.SelectedItem.ToString().ToLower() = "perpendicular" Then
                ' The comparison is lower-cased, so "Relative" and "Perpendicular" both match and
                ' force an angle of 0. Only "Absolute" reads the text box.
                blockDraw.Angle = 0.0
            Else
                ' For an absolute orientation with the angle box disabled, Angle is left at the
                ' Draw object's default.
                If Me.TextBoxAngle.Enabled Then
                    If Me.TextBoxAngle.Tag Is Nothing Then
                        blockDraw.Angle = Me.TextBoxAngle.Text
                    Else
                        Me.TabControlDrawBlockGroup.SelectTab(1)
                        Me.TextBoxAngle.Focus()
                        Throw New System.Exception("Angle " & Me.TextBoxAngle.Tag.ToString())
                    End If

                End If
            End If
            ' These two selections name which block ("Upstream Block", "Center Block" or
            ' "Downstream Block") is justified and where ("Upstream Edge", "Origin" or "Downstream
            ' Edge").
            blockDraw.JustificationBlock = Me.DropDownBlockToJustify.SelectedItem
            blockDraw.JustificationPlacement = Me.DropDownJustification.SelectedItem

            ' Only ever set to True. A new Draw object is created on every click, so an unchecked
            ' box leaves the object's default.
            If CheckBoxGroupingEnabled.Checked Then
                blockDraw.GroupingEnabled = True
            End If

            Dim AutoCADDrawing As Database
            AutoCADDrawing = HostApplicationServices.WorkingDatabase
            ' The active document's editor is used both for the offset-side point prompt and for
            ' the status messages.
            Dim adDocument As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim adEditor As Editor = adDocument.Editor
            'Changing some parameters for the draw object to reflect if the group is associated with an alignment or not
            'Added the ability for the group to only sit behind the CL.
            If blockDraw.UpstreamOffset > 0 Or blockDraw.CenterOffset > 0 Or blockDraw.DownstreamOffset > 0 Then
                'Try to determine the closest offset to select when creating blocks in the next portion of code. 
                'This is only prompted when there is at least one offset that is greater than the corresponding CL.
                'If none of the blocks are offset on the left hand side compared to the corresponding CL - then don't worry about this.
                Me.Hide()
                'Set the osmode for snapping to 0 - this is to allow use of a mouse click anywhere in the drawing and not just near entities.
                Dim osmodevar = Core.Application.GetSystemVariable("OSMODE")
                ' Running object snaps are switched off so the pick lands exactly where the user
                ' clicks. The value read just before is written back once the prompt returns.
                Core.Application.SetSystemVariable("OSMODE", 0)
                ' The PointMonitor handler is attached only for the duration of this one GetPoint
                ' prompt.
                AddHandler adEditor.PointMonitor, AddressOf Me.selectOffset_PointMonitor
                Dim adResult As PromptPointResult = adEditor.GetPoint(vbCrLf + "Specify point on side to offset")
                ' This echoes lastCursorPoint, the form's field, rather than adResult.Value.
                adEditor.WriteMessage(String.Format("{0}Selected Point: {1}{2}", vbCrLf, lastCursorPoint, vbCrLf))
                ' The handler is detached before the result is examined, so it is not left running
                ' on the editor after this click.
                RemoveHandler adEditor.PointMonitor, AddressOf Me.selectOffset_PointMonitor
                'SET the osmode system variable back to the orginal input value
                Core.Application.SetSystemVariable("OSMODE", osmodevar)
                ' Only an OK pick continues. Cancel or any other status returns at once, and the
                ' Finally block still disposes the alignment and shows the hidden form.
                Select Case adResult.Status
                    Case PromptStatus.OK
                        'Set the offset to use and curve object to offset from
                        If blockDraw.UpstreamOffset > 0 Then
                            ' Only strictly positive offsets get a curve. With offsets of 2, 0 and
                            ' -1, only the upstream block receives one from DetermineOffsetToUse.
                            blockDraw.UpstreamBlockOffsetCurve = DetermineOffsetToUse(blockDraw.UpstreamOffset)
                        End If

                        If blockDraw.CenterOffset > 0 Then
                            blockDraw.CenterBlockOffsetCurve = DetermineOffsetToUse(blockDraw.CenterOffset)
                        End If

                        If blockDraw.DownstreamOffset > 0 Then
                            blockDraw.DownstreamBlockOffsetCurve = DetermineOffsetToUse(blockDraw.DownstreamOffset)
                        End If
                    Case Else
                        Return
                End Select
            Else
                ' No offset is above zero, for example 0, 0 and -3, so no side was asked for and
                ' all three offset curves are cleared.
                blockDraw.UpstreamBlockOffsetCurve = Nothing
                blockDraw.CenterBlockOffsetCurve = Nothing
                blockDraw.DownstreamBlockOffsetCurve = Nothing
            End If

            'If we have made it this far - then there should not be any reason why the group of blocks can not be placed in the drawing.
            '__ Call the routine in the draw class to actually place the group of blocks
            Try
                ' Any failure inside DrawBlocks is rethrown to the outer Catch, so it appears in
                ' the same message box as the validation errors.
                blockDraw.DrawBlocks()
                adEditor.WriteMessage("Blocks Placement Complete." + vbCrLf)
            Catch ex As System.Exception
                'If there is an exception thrown then - get drop through to the cathc section below.
                Throw ex
            End Try

        Catch ex As System.Exception
            ' Every validation error and drawing error ends here. The message is shown after two
            ' line breaks under a fixed heading.
            System.Windows.Forms.MessageBox.Show(String.Format("Problem drawing blocks: {0}{1}{2}", vbCrLf, vbCrLf, ex.Message), _
                                                   "Unable to draw blocks.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            ' This runs on success, error and cancel alike. It disposes the alignment returned by
            ' GetAlignmentByName and calls Show, which also undoes the Hide done before the point
            ' prompt.
            If selectedAlignment IsNot Nothing Then selectedAlignment.Dispose()
            Me.Show()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The information form is shown modeless with this form as its owner.
    ''' </summary>
    Private Sub ButtonInformation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInformation.Click
        Dim frm As New InformationForm
        ' The button is disabled so a second information form cannot be opened. Nothing in this
        ' method enables it again.
        Me.ButtonInformation.Enabled = False
        frm.Show(Me)
    End Sub
#Region " Change Events "
    ''' <summary>
    ''' Runs on every text change, including each keystroke and programmatic clears. It relies on
    ''' the selAlignment field; if that field is Nothing, the member access throws and the Tag is
    ''' cleared.
    ''' </summary>
    Private Sub TextBoxBeginPoint_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxBeginPoint.TextChanged
        Try
            Dim noPlus As String = Me.TextBoxBeginPoint.Text.Replace("+", "")
            ' Station text such as "12+50.00" loses its plus sign to become 1250.00, then the
            ' alignment's starting station is subtracted to get a distance along it. With a
            ' starting station of 1000 the point is 250 units along. Any parse or range failure
            ' clears the Tag, so no earlier point is kept.
            Dim NS As Double = CDbl(noPlus) - selAlignment.StartingStation
            Dim TempP As Point3d = selAlignment.GetPointAtDist(NS)
            ' The stored Point3d is what the draw click reads back through the Tag. A valid Tag
            ' therefore always matches the current text.
            Me.TextBoxBeginPoint.Tag = TempP
        Catch ex As System.Exception
            Me.TextBoxBeginPoint.Tag = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors TextBoxBeginPoint_TextChanged for the end station, and also uses the
    ''' selAlignment field.
    ''' </summary>
    Private Sub TextBoxEndPoint_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxEndPoint.TextChanged
        Try
            Dim noPlus As String = Me.TextBoxEndPoint.Text.Replace("+", "")
            ' Same station-to-distance conversion as the begin box. For example, "15+00" on an
            ' alignment starting at 1000 gives a distance of 500. On failure the Tag is
            ' cleared.
            Dim NS As Double = CDbl(noPlus) - selAlignment.StartingStation
            Dim TempP As Point3d = selAlignment.GetPointAtDist(NS)
            ' The end point is kept in the Tag for the draw click, which falls back to a default
            ' point when the Tag is Nothing.
            Me.TextBoxEndPoint.Tag = TempP
        Catch ex As System.Exception
            Me.TextBoxEndPoint.Tag = Nothing
        End Try
    End Sub

#End Region

#Region " Form Functions "
    ''' <summary>
    ''' Each click creates and shows a new, unowned FormSave window. The form is not reused.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        Dim sd As FormSave = New FormSave()
        sd.Show()
    End Sub

    ''' <summary>
    ''' The entity is unhighlighted before it is disposed, so no highlight is left in the drawing.
    ''' Setting it to Nothing makes the draw click demand a new selection.
    ''' </summary>
    Private Sub ResetForm()
        If CurveEntity IsNot Nothing Then
            CurveEntity.Unhighlight()
            CurveEntity.Dispose()
            CurveEntity = Nothing
        End If

        ' The checkboxes are cleared before the Fill calls below, so FillSpacingDropDown and
        ' FillJustificationBlockDropdownList rebuild their full, no-side-block lists.
        If Me.CheckboxEnableUpstreamBlock.Checked Then
            Me.CheckboxEnableUpstreamBlock.Checked = False
        End If

        If Me.CheckboxEnableDownstreamBlock.Checked Then
            Me.CheckboxEnableDownstreamBlock.Checked = False
        End If
        ' DataSource is removed before Items.Clear, because WinForms does not allow Items to be
        ' changed on a data-bound ComboBox.
        Me.DropDownUpstreamBlock.DataSource = Nothing
        Me.DropDownUpstreamBlock.Items.Clear()
        Me.DropDownCenterBlock.DataSource = Nothing
        Me.DropDownCenterBlock.Items.Clear()
        Me.DropDownDownstreamBlock.DataSource = Nothing
        Me.DropDownDownstreamBlock.Items.Clear()

        ' These are the numeric defaults. Spacing amount "0.00" is rejected by the draw click
        ' until it is changed.
        Me.TextBoxUpstreamBlockOffset.Text = "0.00"
        Me.TextBoxCenterBlockOffset.Text = "0.00"
        Me.TextBoxDownStreamBlockOffset.Text = "0.00"
        Me.TextBoxUpstreamBlockSpacing.Text = "0.00"
        Me.TextBoxDownstreamBlockSpacing.Text = "0.00"
        ResetLocation()
        Me.TextBoxSpacingAmount.Text = "0.00"
        Me.TextBoxAngle.Text = "0.00"
        Me.PictureBoxUpstreamBlock.Image = Nothing
        Me.PictureBoxCenterBlock.Image = Nothing
        Me.PictureBoxDownStreamBlock.Image = Nothing
        ' These calls must follow the checkbox reset above, because the spacing and justification
        ' lists read those checkboxes.
        FillSpacingDropDown()
        FillAngleDropDown()
        FillJustificationBlockDropdownList()
        FillJustificationPlacementDropdownList()
        FillUpstreamPlacementDropDown()
        FillDownstreamPlacementDropDown()
        FillAssociatedAlignmentDropDownList()
    End Sub

    ''' <summary>
    ''' Clears the selected-entity label, both stations and both buffers. The entity itself is
    ''' released in ResetForm.
    ''' </summary>
    Private Sub ResetLocation()
        Me.LabelEntitySelected.Text = ""
        ' Clearing these boxes fires TextChanged, and the empty text fails to parse there. The
        ' stored Tag points are cleared by this call.
        Me.TextBoxBeginPoint.Text = ""
        Me.TextBoxEndPoint.Text = ""
        ' These explicit clears ensure neither point survives, whatever the TextChanged handlers
        ' did with the empty text.
        Me.TextBoxBeginPoint.Tag = Nothing
        Me.TextBoxEndPoint.Tag = Nothing
        Me.TextBoxBeginPointBufferDistance.Text = "0.00"
        Me.TextBoxEndPointBufferDistance.Text = "0.00"
    End Sub

    ''' <summary>
    ''' Binds the given collection to the upstream list and, when a previous upstream block is
    ''' remembered, reselects its match and returns the collection's copy. Otherwise it returns
    ''' Nothing.
    ''' </summary>
    Private Function FillUpstreamBlockDropDown(ByVal blockCollection As Blocks) As Block
        Try
            Dim SelectedBlock As Block = Nothing
            Dim correctWidth As Double = Me.DropDownUpstreamBlock.Width
            'Populate the drop down object
            UpstreamBlockCollection = New Blocks
            ' The field now refers to the caller's collection, and later lookups in the draw click
            ' and GetBlockImage search it by name.
            UpstreamBlockCollection = blockCollection
            Me.DropDownUpstreamBlock.DataSource = UpstreamBlockCollection
            ' Items show their BlockDisplayMember text, and that same text is measured below for
            ' the list width.
            Me.DropDownUpstreamBlock.DisplayMember = "BlockDisplayMember"

            'Check to see if the drop down object has something selected
            If Not Me.UpstreamSelectedBlock Is Nothing Then
                ' The list width is measured only when a selection is being restored. Otherwise
                ' the drop-down keeps the control's own width.
                Using MyGraphics As Graphics = Graphics.FromHwnd(Me.DropDownUpstreamBlock.Handle)
                    For Each tempBlock As Block In DropDownUpstreamBlock.Items
                        ' This keeps the widest display text seen so far. With a 120-pixel control
                        ' and a 164.6-pixel name, the width becomes 165.
                        correctWidth = Math.Max(CInt(MyGraphics.MeasureString(tempBlock.BlockDisplayMember, Me.DropDownUpstreamBlock.Font).Width), correctWidth)
                        If Not tempBlock.BlockName Is Nothing Then
                            ' The match uses whatever Block.Equals defines. Items with no
                            ' BlockName are skipped before comparing.
                            Dim test As Boolean = tempBlock.Equals(Me.UpstreamSelectedBlock)
                            If test Then
                                Me.DropDownUpstreamBlock.SelectedItem = tempBlock
                                SelectedBlock = UpstreamBlockCollection.GetBlockByBlockName(tempBlock.BlockName)
                            End If
                        End If
                    Next
                End Using
            End If

            ' A list longer than MaxDropDownItems shows a vertical scroll bar, so 15 pixels are
            ' added. For example, a width of 165 with 12 items and a maximum of 8 becomes 180.
            If Me.DropDownUpstreamBlock.Items.Count > Me.DropDownUpstreamBlock.MaxDropDownItems Then
                correctWidth += 15
            End If
            Me.DropDownUpstreamBlock.DropDownWidth = CInt(correctWidth)
            Return SelectedBlock

        Catch ex As System.Exception
            ' A failure is reported here and Nothing is returned, so a caller cannot tell a load
            ' error from a simple lack of match.
            MessageBox.Show("Unable to load upstream blocks: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the upstream version, working on the center drop-down and the
    ''' CenterBlockCollection field.
    ''' </summary>
    Private Function FillCenterBlockDropDown(ByVal blockCollection As Blocks) As Block
        Try
            Dim SelectedBlock As Block = Nothing
            Dim correctWidth As Double = Me.DropDownCenterBlock.Width
            'Populate the drop down object
            CenterBlockCollection = New Blocks
            ' Later center-block lookups in the draw click and GetBlockImage search this
            ' collection by name.
            CenterBlockCollection = blockCollection
            Me.DropDownCenterBlock.DataSource = CenterBlockCollection
            Me.DropDownCenterBlock.DisplayMember = "BlockDisplayMember"

            'Check to see if the drop down object has something selected
            If Not Me.CenterSelectedBlock Is Nothing Then
                Using MyGraphics As Graphics = Graphics.FromHwnd(Me.DropDownCenterBlock.Handle)
                    For Each tempBlock As Block In DropDownCenterBlock.Items
                        correctWidth = Math.Max(CInt(MyGraphics.MeasureString(tempBlock.BlockDisplayMember, Me.DropDownCenterBlock.Font).Width), correctWidth)
                        If Not tempBlock.BlockName Is Nothing Then
                            Dim test As Boolean = tempBlock.Equals(Me.CenterSelectedBlock)
                            If test Then
                                Me.DropDownCenterBlock.SelectedItem = tempBlock
                                SelectedBlock = CenterBlockCollection.GetBlockByBlockName(tempBlock.BlockName)
                            End If
                        End If
                    Next
                End Using
            End If

            If Me.DropDownCenterBlock.Items.Count > Me.DropDownCenterBlock.MaxDropDownItems Then
                correctWidth += 15
            End If
            Me.DropDownCenterBlock.DropDownWidth = CInt(correctWidth)
            Return SelectedBlock

        Catch ex As System.Exception
            MessageBox.Show("Unable to load center blocks: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the upstream version, working on the downstream drop-down and the
    ''' DownstreamBlockCollection field.
    ''' </summary>
    Private Function FillDownstreamBlockDropDown(ByVal blockCollection As Blocks) As Block
        Try
            Dim SelectedBlock As Block = Nothing
            Dim correctWidth As Double = Me.DropDownDownstreamBlock.Width
            'Populate the drop down object
            DownstreamBlockCollection = New Blocks
            DownstreamBlockCollection = blockCollection
            Me.DropDownDownstreamBlock.DataSource = DownstreamBlockCollection
            Me.DropDownDownstreamBlock.DisplayMember = "BlockDisplayMember"

            'Check to see if the drop down object has something selected
            If Not Me.DownstreamSelectedBlock Is Nothing Then
                Using MyGraphics As Graphics = Graphics.FromHwnd(Me.DropDownDownstreamBlock.Handle)
                    For Each tempBlock As Block In DropDownDownstreamBlock.Items
                        correctWidth = Math.Max(CInt(MyGraphics.MeasureString(tempBlock.BlockDisplayMember, Me.DropDownDownstreamBlock.Font).Width), correctWidth)
                        If Not tempBlock.BlockName Is Nothing Then
                            Dim test As Boolean = tempBlock.Equals(Me.DownstreamSelectedBlock)
                            If test Then
                                Me.DropDownDownstreamBlock.SelectedItem = tempBlock
                                SelectedBlock = DownstreamBlockCollection.GetBlockByBlockName(tempBlock.BlockName)
                            End If
                        End If
                    Next
                End Using
            End If

            ' The 15-pixel scroll-bar allowance is applied only when the item count exceeds
            ' MaxDropDownItems.
            If Me.DropDownDownstreamBlock.Items.Count > Me.DropDownDownstreamBlock.MaxDropDownItems Then
                correctWidth += 15
            End If
            Me.DropDownDownstreamBlock.DropDownWidth = CInt(correctWidth)
            Return SelectedBlock

        Catch ex As System.Exception
            MessageBox.Show("Unable to load downstream blocks: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The list is rebuilt and defaults to "Origin to Origin". The draw click passes SelectedItem
    ''' straight to UpstreamBlockPlacement.
    ''' </summary>
    Private Sub FillUpstreamPlacementDropDown()
        Me.DropDownUpstreamBlockPlacement.Items.Clear()
        Me.DropDownUpstreamBlockPlacement.Items.Add("Origin to Origin")
        Me.DropDownUpstreamBlockPlacement.Items.Add("Edge to Edge")
        Me.DropDownUpstreamBlockPlacement.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The downstream placement list has the same two choices and also defaults to index 0.
    ''' </summary>
    Private Sub FillDownstreamPlacementDropDown()
        Me.DropDownDownstreamBlockPlacement.Items.Clear()
        Me.DropDownDownstreamBlockPlacement.Items.Add("Origin to Origin")
        Me.DropDownDownstreamBlockPlacement.Items.Add("Edge to Edge")
        Me.DropDownDownstreamBlockPlacement.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Unlike the other fill methods, this one adds its items without clearing the list first.
    ''' "Object" is selected by default.
    ''' </summary>
    Private Sub FillElementDropDown()
        Me.DropDownEntityType.Items.Add("Object")
        Me.DropDownEntityType.Items.Add("Alignment")
        Me.DropDownEntityType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' With either side block enabled, only Increment, Once and End Points are offered. Rebuilding
    ''' resets the selection to Increment, index 0.
    ''' </summary>
    Private Sub FillSpacingDropDown()
        DropDownSpacing.Items.Clear()
        If CheckboxEnableUpstreamBlock.Checked Or CheckboxEnableDownstreamBlock.Checked Then
            DropDownSpacing.Items.Add("Increment")
            DropDownSpacing.Items.Add("Once")
            DropDownSpacing.Items.Add("End Points")
        Else
            DropDownSpacing.Items.Add("Increment")
            DropDownSpacing.Items.Add("Once")
            DropDownSpacing.Items.Add("Even")
            DropDownSpacing.Items.Add("Max Spacing")
            DropDownSpacing.Items.Add("End Points")
            DropDownSpacing.Items.Add("Each Vertex")
        End If
        Me.DropDownSpacing.SelectedIndex = 0
    End Sub

    Private Sub FillAngleDropDown()
        Me.DropDownAngleOrientation.Items.Clear()
        Me.DropDownAngleOrientation.Items.Add("Absolute")
        Me.DropDownAngleOrientation.Items.Add("Perpendicular")
        Me.DropDownAngleOrientation.Items.Add("Relative")
        ' Index 2 is "Relative", so by default the draw click ignores the angle text and uses 0.
        Me.DropDownAngleOrientation.SelectedIndex = 2
    End Sub

    ''' <summary>
    ''' Center Block is always the default. With upstream enabled, Center Block moves to index 1, so
    ''' defaultIndex becomes 1; without it, Center Block is index 0.
    ''' </summary>
    Private Sub FillJustificationBlockDropdownList()
        Dim defaultIndex As Integer = 0
        DropDownBlockToJustify.Items.Clear()
        If CheckboxEnableUpstreamBlock.Checked Then
            DropDownBlockToJustify.Items.Add("Upstream Block")
            defaultIndex = 1
        End If
        DropDownBlockToJustify.Items.Add("Center Block")
        If CheckboxEnableDownstreamBlock.Checked Then
            DropDownBlockToJustify.Items.Add("Downstream Block")
        End If
        DropDownBlockToJustify.SelectedIndex = defaultIndex
    End Sub

    ''' <summary>
    ''' Index 1, "Origin", is the default justification placement.
    ''' </summary>
    Private Sub FillJustificationPlacementDropdownList()
        Me.DropDownJustification.Items.Clear()
        Me.DropDownJustification.Items.Add("Upstream Edge")
        Me.DropDownJustification.Items.Add("Origin")
        Me.DropDownJustification.Items.Add("Downstream Edge")
        Me.DropDownJustification.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Picks the collection by the sending combo's Name and looks up its SelectedItem by block
    ''' name. The SelectedBlock argument is only used to return Nothing early when it is Nothing.
    ''' </summary>
    Private Function GetBlockImage(ByVal sender As Object, ByVal SelectedBlock As Object) As System.Drawing.Bitmap

        If SelectedBlock Is Nothing Then Return Nothing
        Dim ComboControl As ComboBox = TryCast(sender, ComboBox)
        Dim blockWithImage As Block

        Select Case ComboControl.Name
            Case "DropDownUpstreamBlock"
                blockWithImage = UpstreamBlockCollection.GetBlockByBlockName(DirectCast(ComboControl.SelectedItem, Block).BlockName)
            Case "DropDownCenterBlock"
                blockWithImage = CenterBlockCollection.GetBlockByBlockName(DirectCast(ComboControl.SelectedItem, Block).BlockName)
            Case "DropDownDownstreamBlock"
                blockWithImage = DownstreamBlockCollection.GetBlockByBlockName(DirectCast(ComboControl.SelectedItem, Block).BlockName)
            Case Else
                blockWithImage = Nothing
        End Select

        ' The preview icon comes from the collection's Block instance, not from the item object
        ' held by the combo.
        Return blockWithImage.BlockPreviewIcon

    End Function

#End Region

End Class
