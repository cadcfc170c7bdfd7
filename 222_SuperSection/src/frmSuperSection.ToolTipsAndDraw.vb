' Drives the two picture-and-caption help panels on the super-section form and runs the drawing
' sequence behind the Draw button. Each hover handler passes its control to showToolTip, which
' picks an image and caption by the control's Name and shows them in either the slab panel
' (pbSlab, lblToolTip) or the beam panel (pbBeams, lblBeamTooltip); each leave handler calls
' clearToolTip, which empties both panels. cmdDraw_Click checks the input with ValidateData,
' copies the form into the shared ssData and builds a MicroStationElements object from it and the
' settings. It then calls that object's drawing methods in a fixed order, from drawPGL through
' deck, beams, reinforcing, diaphragms and dimensions. Any exception in that sequence is reported
' in a message box, and the busy cursor is released.
Partial Public Class frmSuperSection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the help picture and caption for one control, chosen by the control's Name rather than
    ''' its type, so text boxes and combo boxes share one path. Deck, curb, railing and slope inputs
    ''' write to the slab panel, and girder and beam-offset inputs write to the beam panel, so the
    ''' other panel keeps whatever it last showed.
    ''' </summary>
    Private Sub showToolTip(ByVal ctr As System.Windows.Forms.Control)
        ' Matching is on the exact Name string, so renaming a control in the designer stops its
        ' help from appearing without any error. A name not listed here falls through the Select
        ' and changes nothing.
        Select Case ctr.Name
            Case "txtLeftCurb"
                pbSlab.Image = My.Resources.LeftGutter
                lblToolTip.Text = "Distance from PGL to Left Gutter (feet)"
            Case "txtLeftCoping"
                pbSlab.Image = My.Resources.LeftCoping
                lblToolTip.Text = "Distance from PGL to Left Coping (feet)"
            Case "cboxLeftTrafficBarrier"
                pbSlab.Image = My.Resources.GutterBarriers
                lblToolTip.Text = "Select Type of Traffic Railing left of PGL"
            Case "cboxLeftPedBikeRailing"
                pbSlab.Image = My.Resources.PedBikeBarriers
                lblToolTip.Text = "Select Type of Pedestrian/Bike Railing left of PGL"
            Case "txtLeftDeckSlope"
                pbSlab.Image = My.Resources.LeftDeckSlope
                lblToolTip.Text = "Slope of Deck left of Breakpoint (feet/feet)"
            Case "txtLeftSidewalkSlope"
                pbSlab.Image = My.Resources.SidewalkSlope
                lblToolTip.Text = "Slope of Sidewalk left of Breakpoint (feet/feet)"
            Case "txtRightCurb"
                pbSlab.Image = My.Resources.RightGutter
                lblToolTip.Text = "Distance from PGL to Right Gutter (feet)"
            Case "txtRightCoping"
                pbSlab.Image = My.Resources.RightCoping
                lblToolTip.Text = "Distance from PGL to Right Coping (feet)"
            Case "cboxRightTrafficBarrier"
                pbSlab.Image = My.Resources.GutterBarriers
                lblToolTip.Text = "Select Type of Traffic Railing Right of PGL"
            Case "cboxRightPedBikeRailing"
                pbSlab.Image = My.Resources.PedBikeBarriers
                lblToolTip.Text = "Select Type of Pedestrian/Bike Railing Right of PGL"
            Case "txtRightDeckSlope"
                pbSlab.Image = My.Resources.RightDeckSlope
                lblToolTip.Text = "Slope of Deck Right of Breakpoint (feet/feet)"
            Case "txtRightSidewalkSlope"
                pbSlab.Image = My.Resources.SidewalkSlope
                lblToolTip.Text = "Slope of Sidewalk right of Breakpoint (feet/feet)"
            Case "cbUniformSlope"
                pbSlab.Image = My.Resources.UniformSlope2
                lblToolTip.Text = "Deck has uniform slope between gutters"
            Case "cboxLeftSidewalkCurb"
                pbSlab.Image = My.Resources.SidewalkCurb
                lblToolTip.Text = "Select curb type if raised sidewalk is present"
            Case "cboxRightSidewalkCurb"
                pbSlab.Image = My.Resources.SidewalkCurb
                lblToolTip.Text = "Select curb type if raised sidewalk is present"
            Case "txtDeckWidth"
                pbSlab.Image = My.Resources.DeckWidth
                lblToolTip.Text = "Input width of travel deck"
            Case "txtUniformDeckSlope"
                pbSlab.Image = My.Resources.DeckSlope
                lblToolTip.Text = "Slope of Deck along vehicle surface"


            ' All girder dimension boxes for the left, right and single sets share one picture and
            ' one caption, so adding a girder input only needs its name added to this list.
            Case "txtRightSlabThicknessAtCL", "txtRightTopFlangeWidth", "txtRightTopFlangeThickness", "txtRightWebHeight", "txtRightWebThickness",
                "txtRightBottomFlangeWidth", "txtRightBottomFlangeThickness", "txtLeftSlabThicknessAtCL", "txtLeftTopFlangeWidth", "txtLeftTopFlangeThickness",
                "txtLeftWebHeight", "txtLeftWebThickness", "txtLeftBottomFlangeWidth", "txtLeftBottomFlangeThickness", "txtSlabThicknessAtCL",
                "txtTopFlangeWidth", "txtTopFlangeThickness", "txtWebHeight", "txtWebThickness", "txtBottomFlangeWidth", "txtBottomFlangeThickness"
                pbBeams.Image = My.Resources.SteelGirder
                lblBeamTooltip.Text = "Enter steel girder properties"
            ' Both beam offsets share the BeamOffset picture, because the caption describes the
            ' same measurement on either side.
            Case "txtLeftBeamOffset", "txtRightBeamOffset"
                pbBeams.Image = My.Resources.BeamOffset
                lblBeamTooltip.Text = "Enter distance from coping to center of beam/girder"

        End Select
    End Sub

    ''' <summary>
    ''' Clears both panels, not just the one a control wrote to, so a single leave handler works for
    ''' every control whichever group it belongs to.
    ''' </summary>
    Private Sub clearToolTip()
        pbSlab.Image = Nothing
        lblToolTip.Text = ""
        pbBeams.Image = Nothing
        lblBeamTooltip.Text = ""
    End Sub

    ''' <summary>
    ''' Each input has a MouseHover and MouseLeave pair: hover passes the control itself to
    ''' showToolTip, and leave always resets both panels through clearToolTip.
    ''' </summary>
    Private Sub txtLeftCurb_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftCurb.MouseHover
        showToolTip(txtLeftCurb)
    End Sub

    Private Sub txtLeftCurb_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftCurb.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtLeftCoping_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftCoping.MouseHover
        showToolTip(txtLeftCoping)
    End Sub

    Private Sub txtLeftCoping_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftCoping.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cboxLeftPedBikeRailing_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxLeftPedBikeRailing.MouseHover
        showToolTip(cboxLeftPedBikeRailing)
    End Sub

    Private Sub cboxLeftPedBikeRailing_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxLeftPedBikeRailing.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cboxLeftTrafficBarrier_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxLeftTrafficBarrier.MouseHover
        showToolTip(cboxLeftTrafficBarrier)
    End Sub

    Private Sub cboxLeftTrafficBarrier_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxLeftTrafficBarrier.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtLeftDeckSlope_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftDeckSlope.MouseHover
        showToolTip(txtLeftDeckSlope)
    End Sub

    Private Sub txtLeftDeckSlope_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftDeckSlope.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtLeftSidewalkSlope_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftSidewalkSlope.MouseHover
        showToolTip(txtLeftSidewalkSlope)
    End Sub

    Private Sub txtLeftSidewalkSlope_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftSidewalkSlope.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtRightCurb_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightCurb.MouseHover
        showToolTip(txtRightCurb)
    End Sub

    Private Sub txtRightCurb_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightCurb.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtRightCoping_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightCoping.MouseHover
        showToolTip(txtRightCoping)
    End Sub

    Private Sub txtRightCoping_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightCoping.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cboxRightPedBikeRailing_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxRightPedBikeRailing.MouseHover
        showToolTip(cboxRightPedBikeRailing)
    End Sub

    Private Sub cboxRightPedBikeRailing_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxRightPedBikeRailing.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cboxRightTrafficBarrier_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxRightTrafficBarrier.MouseHover
        showToolTip(cboxRightTrafficBarrier)
    End Sub

    Private Sub cboxRightTrafficBarrier_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxRightTrafficBarrier.MouseLeave
        clearToolTip()
    End Sub


    Private Sub txtRightDeckSlope_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightDeckSlope.MouseHover
        showToolTip(txtRightDeckSlope)
    End Sub

    Private Sub txtRightDeckSlope_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightDeckSlope.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtRightSidewalkSlope_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightSidewalkSlope.MouseHover
        showToolTip(txtRightSidewalkSlope)
    End Sub

    Private Sub txtRightSidewalkSlope_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightSidewalkSlope.MouseLeave
        clearToolTip()
    End Sub

    ''' <summary>
    ''' Although named for a mid breakpoint, this pair is wired to txtPGL's events. showToolTip has
    ''' no Case for "txtPGL", so hovering here leaves the panels unchanged.
    ''' </summary>
    Private Sub txtMidBreakPoint_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPGL.MouseHover
        showToolTip(txtPGL)
    End Sub

    Private Sub txtMidBreakPoint_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPGL.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cbUniformSlope_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbUniformSlope.MouseHover
        showToolTip(cbUniformSlope)
    End Sub

    Private Sub cbUniformSlope_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbUniformSlope.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtUniformDeckSlope_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUniformDeckSlope.MouseHover
        showToolTip(txtUniformDeckSlope)
    End Sub

    Private Sub txtUniformDeckSlope_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUniformDeckSlope.MouseLeave
        clearToolTip()
    End Sub

    ''' <summary>
    ''' cbDrawMedian, txtMedianLocation, cboxMedianBarrier and cboxTrafficSeparator have no Case in
    ''' showToolTip either, so their hover does nothing and their leave still clears both panels.
    ''' </summary>
    Private Sub cbDrawMedian_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDrawMedian.MouseHover
        showToolTip(cbDrawMedian)
    End Sub

    Private Sub cbDrawMedian_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDrawMedian.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtMedianLocation_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMedianLocation.MouseHover
        showToolTip(txtMedianLocation)
    End Sub

    Private Sub txtMedianLocation_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMedianLocation.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cboxMedianBarrier_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxMedianBarrier.MouseHover
        showToolTip(cboxMedianBarrier)
    End Sub

    Private Sub cboxMedianBarrier_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxMedianBarrier.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cboxTrafficSeparator_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxTrafficSeparator.MouseHover
        showToolTip(cboxTrafficSeparator)
    End Sub

    Private Sub cboxTrafficSeparator_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxTrafficSeparator.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cboxLeftSidewalkCurb_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxLeftSidewalkCurb.MouseHover
        showToolTip(cboxLeftSidewalkCurb)
    End Sub

    Private Sub cboxLeftSidewalkCurb_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxLeftSidewalkCurb.MouseLeave
        clearToolTip()
    End Sub

    Private Sub cboxRightSidewalkCurb_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxRightSidewalkCurb.MouseHover
        showToolTip(cboxRightSidewalkCurb)
    End Sub

    Private Sub cboxRightSidewalkCurb_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxRightSidewalkCurb.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtDeckWidth_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDeckWidth.MouseHover
        showToolTip(txtDeckWidth)
    End Sub

    Private Sub txtDeckWidth_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDeckWidth.MouseLeave
        clearToolTip()
    End Sub


    ''' <summary>
    ''' The beam offset handlers follow the same pattern, but their help lands in the beam panel, so
    ''' a leave here also clears the slab panel.
    ''' </summary>
    Private Sub txtLeftBeamOffset_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftBeamOffset.MouseHover
        showToolTip(txtLeftBeamOffset)
    End Sub

    Private Sub txtLeftBeamOffset_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftBeamOffset.MouseLeave
        clearToolTip()
    End Sub

    Private Sub txtRightBeamOffset_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightBeamOffset.MouseHover
        showToolTip(txtRightBeamOffset)
    End Sub

    Private Sub txtRightBeamOffset_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRightBeamOffset.MouseLeave
        clearToolTip()
    End Sub

    ''' <summary>
    ''' Runs the whole drawing: validate, copy form data into ssData, build the MicroStation element
    ''' builder, then draw in order. Declared Friend, so other code in the assembly can trigger a
    ''' draw as if the button were pressed.
    ''' </summary>
    Friend Sub cmdDraw_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDraw.Click

        ' No initializer, so the reference stays Nothing until the constructor returns, and the
        ' Catch block uses that to tell whether a builder exists.
        Dim MSElements As MicroStationElements
        Try

            ' A False result has already shown its own message and moved focus, so the click ends
            ' quietly.
            If ValidateData() Then

                ' ssData has to be filled from the form first, because the constructor below reads
                ' its values.
                Call PopulateDataClass(ssData)

                beamToBeamWidth = GetBeamToBeamWidth()
                ' SelectedItem is cast to the settings scale type. If no scale is selected, scale
                ' is Nothing, and reading ScaleFactor raises an exception that the Catch reports.
                Dim scale As SuperSectionSettingsDrawingOptionsTextScalesScale = cboxScale.SelectedItem

                MSElements = New MicroStationElements(ssData, ssSettings, beamToBeamWidth, txtUstation.Text, txtUserConfig.Text, txtDestinationPath.Text,
                                                      txtSeedFile.Text, cbSaveConfiguration.Checked, scale.ScaleFactor)

                ' Drawing goes ahead only when the builder reached a MicroStation application and
                ' set no error flag. Otherwise the click ends with no drawing and no completion
                ' message.
                If MSElements.oMSApp IsNot Nothing And Not MSElements.NewError Then
                    MSElements.oMSApp.StartBusyCursor()
                    MSElements.drawPGL()
                    ' The same method draws both halves of the deck, and the Boolean marks the
                    ' left side (True) or the right side (False).
                    MSElements.drawTopDeck(MSElements.leftElements, True)
                    MSElements.drawTopDeck(MSElements.rightElements, False)

                    ' A flat slab replaces the beam path completely: no beams are drawn or
                    ' connected, and the diaphragm step below is skipped as well.
                    If ssData.Beams.FlatSlab Then
                        MSElements.drawFlatSlabBottom()
                    Else
                        If ssData.Beams.DrawBeams Then MSElements.drawBeams()

                        ' Beam type is matched by lower-case substring, so any type containing
                        ' "concrete" uses connectBeams and any containing "steel girder" uses
                        ' connectGirders. A type containing neither gets no connection geometry.
                        If ssData.Beams.BeamType.ToLower.Contains("concrete") Then
                            MSElements.connectBeams()
                        ElseIf ssData.Beams.BeamType.ToLower.Contains("steel girder") Then
                            MSElements.connectGirders()
                        End If
                    End If

                    ' Main steel is always drawn, and the reinforcing checkbox is passed in, so
                    ' the method itself decides what to draw when reinforcing is off.
                    MSElements.drawMainSteel(cbDrawDeckReinforcing.Checked)

                    ' The remaining slab steel is drawn only when deck reinforcing is checked, and
                    ' distribution steel comes after the optional continuity and cantilever bars.
                    If cbDrawDeckReinforcing.Checked Then
                        MSElements.drawLongitudinalSteel()


                        ' Any continuity bar setting whose text contains "none" in any letter case
                        ' skips continuity steel.
                        If Not ssData.Reinforcing.SlabReinforcing.ContinuityBars.ToLower.Contains("none") Then
                            MSElements.DrawContinuitySteel()
                        End If

                        If ssData.Reinforcing.SlabReinforcing.CantileverBars Then
                            MSElements.DrawCantileverBars()
                        End If

                        MSElements.DrawDistributionSteel()


                    End If


                    ' Diaphragms apply only to concrete beams on a non-flat deck, and concrete and
                    ' reinforcing are switched on separately.
                    If ssData.Beams.BeamType.ToLower.Contains("concrete") And Not ssData.Beams.FlatSlab Then

                        If ssData.Reinforcing.DiaphragmReinforcing.DrawConcrete Then MSElements.DrawDiaprhagmConcrete()
                        If ssData.Reinforcing.DiaphragmReinforcing.DrawReinforcing Then MSElements.DrawDiaphragmReinforcing()
                    End If

                    ' Dimensions come after all geometry, then the view is refreshed so the new
                    ' elements appear before the busy cursor ends.
                    MSElements.DrawDimensions()

                    MSElements.UpdateView()


                    MSElements.oMSApp.EndBusyCursor()

                    MsgBox("Drawing Complete")
                End If
            End If

        Catch ex As Exception

            ' Reports the exception text for any failure in validation, data copying, construction
            ' or any drawing step. Elements drawn before the failure are not removed here.
            MsgBox("Error in frmSuperSection.cmdDraw_Click routine" & vbLf &
                   ex.Message)
            ' The busy cursor is ended only if a builder and its application exist, which covers a
            ' failure partway through drawing after StartBusyCursor.
            If MSElements IsNot Nothing Then
                If MSElements.oMSApp IsNot Nothing Then MSElements.oMSApp.EndBusyCursor()
            End If
        End Try

    End Sub



    ''' <summary>
    ''' Checks the form before drawing and returns False after telling the user what to correct.
    ''' Only the beam count is checked here.
    ''' </summary>
    Private Function ValidateData() As Boolean

        ' The minimum passed is 2, and a failure of validateMinInteger is reported as fewer than
        ' two beams.
        If Not validateMinInteger(txtNumberOfBeams, 2) Then
            MsgBox("Number of Beams must be atleast 2", vbOKOnly + vbExclamation, "Input Error")
            ' tabPageDraw is the tab control: switching to the beams page before Focus puts the
            ' cursor in the offending box where the user can see it.
            tabPageDraw.SelectedTab = tbPageBeams
            txtNumberOfBeams.Focus()
            Return False
        End If

        Return True

    End Function


End Class
