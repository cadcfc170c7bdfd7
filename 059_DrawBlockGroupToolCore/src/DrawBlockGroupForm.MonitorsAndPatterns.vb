' Fills the form's drop-down lists for the three block slots and their placement, spacing, angle
' and justification options, draws cursor feedback while the user picks on a curve, chooses an
' offset side from the cursor, and saves or restores block patterns. The three block-list fillers
' bind a Blocks collection to a combo box, widen its drop-down to fit the longest text, and return
' the item matching that slot's stored selection. Loading a pattern builds one-item collections
' and passes them through these same fillers. The two point monitors keep pointOnCurve and
' lastCursorPoint current, and DetermineOffsetToUse reads both fields together with CurveEntity to
' pick a side. When the active document is about to be deactivated or destroyed, CleanUpDoc erases
' the curves whose ids are in ExternalCollection and releases CurveEntity, and then the form is
' reset.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Autodesk.Aec.ApplicationServices
Imports Autodesk.Aec.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices.Preferences
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.Filters
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports DrawBlockGroupToolCore.DataObject
Imports DrawBlockGroupToolCore.DrawBlockGroupTool
Imports Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application


Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Binds the given collection and returns the block matching UpstreamSelectedBlock, taken from
    ''' the collection by name. Returns Nothing when nothing is selected, nothing matches, or
    ''' loading fails, after showing a message in that last case. Widths are measured only when a
    ''' selection exists, and every item is measured.
    ''' </summary>
    Private Function FillUpstreamBlockDropDown(ByVal blockCollection As Blocks) As Block
        Try
            Dim selectedBlock As Block
            selectedBlock = Nothing
            ' The drop-down starts at the closed control's width, so measuring can only widen it
            ' and never makes it narrower than the box.
            Dim dropDownWidth As Double = DropDownUpstreamBlock.Width
            UpstreamBlockCollection = New Blocks
            UpstreamBlockCollection = blockCollection
            ' Binding replaces the combo's items with the collection's contents, and DisplayMember
            ' must name a property of Block, or the list shows the default text for each item.
            DropDownUpstreamBlock.DataSource = UpstreamBlockCollection
            DropDownUpstreamBlock.DisplayMember = "BlockDisplayMember"
            If (UpstreamSelectedBlock IsNot Nothing) Then
                ' A Graphics built from the combo's own handle measures text the way that control
                ' draws it, and Using releases it once the loop ends.
                Using GC As Graphics = Graphics.FromHwnd(DropDownUpstreamBlock.Handle)
                    For Each item As Block In DropDownUpstreamBlock.Items
                        'Set width of drop down based on the longest item name, this can impact performance on the UI if we have a long list (loops through the whole list, could probably be a little less intensive but not sure the easy way to determine I want the longest)
                        dropDownWidth = Math.Max(CInt(GC.MeasureString(item.BlockDisplayMember, DropDownUpstreamBlock.Font).Width), dropDownWidth)
                        If item.BlockName IsNot Nothing Then
                            ' On a match the shown item is selected and the returned block is
                            ' fetched by name from the bound collection. If several items match,
                            ' the last one wins, because the loop keeps running.
                            If item.Equals(UpstreamSelectedBlock) Then
                                DropDownUpstreamBlock.SelectedItem = item
                                selectedBlock = UpstreamBlockCollection.GetBlockByBlockName(item.BlockName)
                            End If
                        End If
                    Next
                End Using
            End If
            'Scroll bar should be about 15 pixels wide, so adjust width if more items than can be displayed in window per the MaxDropDownItems property
            If DropDownUpstreamBlock.Items.Count > DropDownUpstreamBlock.MaxDropDownItems Then
                ' For example, with 20 items, MaxDropDownItems of 8, a closed width of 150 and a
                ' longest text of 180 pixels, the drop-down width becomes 195.
                dropDownWidth = dropDownWidth + 15
            End If
            'Now set the width
            DropDownUpstreamBlock.DropDownWidth = CInt(dropDownWidth)
            Return selectedBlock
        Catch ex As System.Exception
            MessageBox.Show("Unable to load upstream blocks: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does the same steps as the upstream filler for the center slot: it binds the collection to
    ''' DropDownCenterBlock, stores it in CenterBlockCollection, and returns the item matching
    ''' CenterSelectedBlock, or Nothing if there is no match or loading fails.
    ''' </summary>
    Private Function FillCenterBlockDropDown(ByVal blockCollection As Blocks) As Block
        Try
            Dim selectedBlock As Block
            selectedBlock = Nothing
            Dim dropDownWidth As Double = DropDownCenterBlock.Width
            CenterBlockCollection = New Blocks
            CenterBlockCollection = blockCollection
            DropDownCenterBlock.DataSource = CenterBlockCollection
            DropDownCenterBlock.DisplayMember = "BlockDisplayMember"
            ' With no stored selection the loop is skipped, so the drop-down keeps the closed
            ' width plus any scroll-bar allowance, whatever the length of the texts.
            If (CenterSelectedBlock IsNot Nothing) Then
                Using GC As Graphics = Graphics.FromHwnd(DropDownCenterBlock.Handle)
                    For Each item As Block In DropDownCenterBlock.Items
                        'Set width of drop down based on the longest item name, this can impact performance on the UI if we have a long list (loops through the whole list, could probably be a little less intensive but not sure the easy way to determine I want the longest)
                        dropDownWidth = Math.Max(CInt(GC.MeasureString(item.BlockDisplayMember, DropDownCenterBlock.Font).Width), dropDownWidth)
                        If item.BlockName IsNot Nothing Then
                            If item.Equals(CenterSelectedBlock) Then
                                DropDownCenterBlock.SelectedItem = item
                                selectedBlock = CenterBlockCollection.GetBlockByBlockName(item.BlockName)
                            End If
                        End If
                    Next
                End Using
            End If
            'Scroll bar should be about 15 pixels wide, so adjust width if more items than can be displayed in window per the MaxDropDownItems property
            If DropDownCenterBlock.Items.Count > DropDownCenterBlock.MaxDropDownItems Then
                dropDownWidth = dropDownWidth + 15
            End If
            'Now set the width
            DropDownCenterBlock.DropDownWidth = CInt(dropDownWidth)
            Return selectedBlock
        Catch ex As System.Exception
            MessageBox.Show("Unable to load center blocks: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does the same steps as the upstream filler for the downstream slot, keyed on
    ''' DownstreamSelectedBlock and DownstreamBlockCollection. On failure it shows its own message
    ''' and returns Nothing.
    ''' </summary>
    Private Function FillDownstreamBlockDropDown(ByVal blockCollection As Blocks) As Block
        Try
            Dim selectedBlock As Block
            selectedBlock = Nothing
            Dim dropDownWidth As Double = DropDownDownstreamBlock.Width
            DownstreamBlockCollection = New Blocks
            DownstreamBlockCollection = blockCollection
            DropDownDownstreamBlock.DataSource = DownstreamBlockCollection
            DropDownDownstreamBlock.DisplayMember = "BlockDisplayMember"
            If (DownstreamSelectedBlock IsNot Nothing) Then
                Using GC As Graphics = Graphics.FromHwnd(DropDownDownstreamBlock.Handle)
                    For Each item As Block In DropDownDownstreamBlock.Items
                        'Set width of drop down based on the longest item name, this can impact performance on the UI if we have a long list (loops through the whole list, could probably be a little less intensive but not sure the easy way to determine I want the longest)
                        dropDownWidth = Math.Max(CInt(GC.MeasureString(item.BlockDisplayMember, DropDownDownstreamBlock.Font).Width), dropDownWidth)
                        If item.BlockName IsNot Nothing Then
                            If item.Equals(DownstreamSelectedBlock) Then
                                DropDownDownstreamBlock.SelectedItem = item
                                selectedBlock = DownstreamBlockCollection.GetBlockByBlockName(item.BlockName)
                            End If
                        End If
                    Next
                End Using
            End If
            'Scroll bar should be about 15 pixels wide, so adjust width if more items than can be displayed in window per the MaxDropDownItems property
            If DropDownDownstreamBlock.Items.Count > DropDownDownstreamBlock.MaxDropDownItems Then
                dropDownWidth = dropDownWidth + 15
            End If
            'Now set the width
            DropDownDownstreamBlock.DropDownWidth = CInt(dropDownWidth)
            Return selectedBlock
        Catch ex As System.Exception
            MessageBox.Show("Unable to load downstream blocks: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears and refills the list, then selects index 0, Origin to Origin. The pattern loader
    ''' later matches saved placement text against these exact strings.
    ''' </summary>
    Private Sub FillUpstreamPlacementDropDown()
        DropDownUpstreamBlockPlacement.Items.Clear()
        DropDownUpstreamBlockPlacement.Items.Add("Origin to Origin")
        DropDownUpstreamBlockPlacement.Items.Add("Edge to Edge")
        DropDownUpstreamBlockPlacement.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Same two choices and default as the upstream placement list; the strings must stay identical
    ''' for saved patterns to match.
    ''' </summary>
    Private Sub FillDownstreamPlacementDropDown()
        DropDownDownstreamBlockPlacement.Items.Clear()
        DropDownDownstreamBlockPlacement.Items.Add("Origin to Origin")
        DropDownDownstreamBlockPlacement.Items.Add("Edge to Edge")
        DropDownDownstreamBlockPlacement.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Unlike the other fillers it adds items without clearing the list first, so it expects to run
    ''' once on an empty combo. Index 0 selects Object.
    ''' </summary>
    Private Sub FillElementDropDown()
        DropDownEntityType.Items.Add("Object")
        DropDownEntityType.Items.Add("Alignment")
        DropDownEntityType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The choices depend on the end-block checkboxes. If upstream or downstream is enabled, only
    ''' Increment, Once and End Points are offered. If neither is enabled, Even, Max Spacing and
    ''' Each Vertex are offered as well.
    ''' </summary>
    Private Sub FillSpacingDropDown()
        DropDownSpacing.Items.Clear()

        If (CheckboxEnableUpstreamBlock.Checked Or CheckboxEnableDownstreamBlock.Checked) Then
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


        ' Index 0 is Increment in both lists, so rebuilding the list after a checkbox change
        ' always falls back to Increment.
        DropDownSpacing.SelectedIndex = 0
    End Sub
    Private Sub FillAngleDropDown()
        DropDownAngleOrientation.Items.Clear()
        DropDownAngleOrientation.Items.Add("Absolute")
        DropDownAngleOrientation.Items.Add("Perpendicular")
        DropDownAngleOrientation.Items.Add("Relative")
        ' Index 2 makes Relative the default orientation.
        DropDownAngleOrientation.SelectedIndex = 2
    End Sub
    ''' <summary>
    ''' Lists only the enabled blocks, in upstream, center, downstream order, and defaults to Center
    ''' Block. Its index is 1 when Upstream Block comes before it and 0 otherwise, so indexes are
    ''' not fixed per block.
    ''' </summary>
    Private Sub FillJustificationBlockDropdownList()
        Dim indexToSelect As Integer = 0
        DropDownBlockToJustify.Items.Clear()
        If CheckboxEnableUpstreamBlock.Checked = True Then
            DropDownBlockToJustify.Items.Add("Upstream Block")
            indexToSelect = 1
        End If
        DropDownBlockToJustify.Items.Add("Center Block")
        If CheckboxEnableDownstreamBlock.Checked = True Then
            DropDownBlockToJustify.Items.Add("Downstream Block")
        End If
        DropDownBlockToJustify.SelectedIndex = indexToSelect
    End Sub

    Private Sub FillJustificationPlacementDropdownList()
        DropDownJustification.Items.Clear()
        DropDownJustification.Items.Add("Upstream Edge")
        DropDownJustification.Items.Add("Origin")
        DropDownJustification.Items.Add("Downstream Edge")
        ' Index 1 makes Origin, the middle of the three choices, the default.
        DropDownJustification.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Returns the preview icon of the block selected in one of the three block combos. The block
    ''' is found by name in that combo's own collection, and the combo is identified by its control
    ''' name. A Nothing selection returns Nothing before any lookup.
    ''' </summary>
    Private Function GetBlockImage(ByVal sender As Object, ByVal SelectedBlock As Object) As Bitmap
        If SelectedBlock Is Nothing Then
            Return Nothing
        Else
            Dim cbo As ComboBox = TryCast(sender, ComboBox)
            Dim item As Block
            ' These strings must match the combos' Name properties exactly for the lookup to reach
            ' the right collection.
            Select Case cbo.Name
                Case "DropDownUpstreamBlock"
                    item = UpstreamBlockCollection.GetBlockByBlockName(CType(cbo.SelectedItem, Block).BlockName)
                Case "DropDownCenterBlock"
                    item = CenterBlockCollection.GetBlockByBlockName(CType(cbo.SelectedItem, Block).BlockName)
                Case "DropDownDownstreamBlock"
                    item = DownstreamBlockCollection.GetBlockByBlockName(CType(cbo.SelectedItem, Block).BlockName)
                Case Else
                    item = Nothing
            End Select
            Return item.BlockPreviewIcon
        End If
    End Function

    ''' <summary>
    ''' Builds offset copies of CurveEntity on both sides at the given distance and returns the copy
    ''' nearer to lastCursorPoint. If the negative side wins, offset is negated through ByRef. The
    ''' returned curve is not disposed here, so disposing it is left to the caller.
    ''' </summary>
    Private Function DetermineOffsetToUse(ByRef offset As Double) As Curve
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim editor As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        If CurveEntity IsNot Nothing Then
            ' This is the distance along the source curve of the last snapped point. The same
            ' distance is used along each offset curve so that both sides are compared at about
            ' the same position.
            Dim dist As Double = CurveEntity.GetDistAtPoint(pointOnCurve)
            Dim allPosOffsets As DBObjectCollection = CurveEntity.GetOffsetCurves(offset)
            Dim allNegOffsets As DBObjectCollection = CurveEntity.GetOffsetCurves(-offset)
            ' Offsetting can split a curve into pieces. If either side gives more than one piece
            ' there is no single curve to return, so every piece is disposed and Nothing comes
            ' back.
            If allPosOffsets.Count > 1 Or allNegOffsets.Count > 1 Then
                editor.WriteMessage(vbCrLf & "More than one positive or negitive offset curve found.")
                For Each extra As Curve In allPosOffsets
                    extra.Dispose()
                Next
                For Each extra As Curve In allNegOffsets
                    extra.Dispose()
                Next
                Return Nothing
            Else
                ' A side may yield no curve at all, which leaves it Nothing and excludes it from
                ' the comparison.
                Dim offsetPos As Curve = If(allPosOffsets.Count > 0, TryCast(allPosOffsets(0), Curve), Nothing)
                Dim offsetNeg As Curve = If(allNegOffsets.Count > 0, TryCast(allNegOffsets(0), Curve), Nothing)
                Dim offsetPosDist As Double = 0
                Dim offsetNegDist As Double = 0
                If offsetPos IsNot Nothing Then
                    Dim closestPointOnOffsetPos As New Autodesk.AutoCAD.Geometry.Point3d
                    ' An offset can be shorter than its source, for example on the inside of an
                    ' arc. A distance past its length is clamped to the end point: a source
                    ' distance of 50 on a 40-long offset uses the point at 40.
                    If dist > offsetPos.GetDistAtPoint(offsetPos.EndPoint) Then
                        closestPointOnOffsetPos = offsetPos.GetPointAtDist(offsetPos.GetDistAtPoint(offsetPos.EndPoint))
                    Else
                        closestPointOnOffsetPos = offsetPos.GetPointAtDist(dist)
                    End If
                    ' Each side's score is the straight-line distance from its point to the last
                    ' raw cursor position.
                    offsetPosDist = closestPointOnOffsetPos.DistanceTo(lastCursorPoint)
                End If
                If offsetNeg IsNot Nothing Then
                    Dim closestPointOnOffsetNeg As New Autodesk.AutoCAD.Geometry.Point3d
                    If dist > offsetNeg.GetDistAtPoint(offsetNeg.EndPoint) Then
                        closestPointOnOffsetNeg = offsetNeg.GetPointAtDist(offsetNeg.GetDistAtPoint(offsetNeg.EndPoint))
                    Else
                        closestPointOnOffsetNeg = offsetNeg.GetPointAtDist(dist)
                    End If
                    offsetNegDist = closestPointOnOffsetNeg.DistanceTo(lastCursorPoint)
                End If
                ' The positive side wins if there is no negative curve or if it is strictly
                ' nearer. Ties, and a missing positive curve, go to the negative side. For
                ' example, scores of 3.2 and 4.1 keep the positive curve and leave offset
                ' unchanged. If neither side exists, Nothing is returned and offset is negated.
                If offsetNeg Is Nothing OrElse (offsetPos IsNot Nothing AndAlso offsetPosDist < offsetNegDist) Then
                    offset = offset
                    ' The losing curve is disposed here, because only the winner leaves the
                    ' method.
                    If offsetNeg IsNot Nothing Then offsetNeg.Dispose()
                    Return offsetPos
                Else
                    offset = -offset
                    If offsetPos IsNot Nothing Then offsetPos.Dispose()
                    Return offsetNeg
                End If
            End If
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Pairs an ObjectId with a document name. An ObjectId only identifies an object within its own
    ''' database, so the name records which drawing it came from.
    ''' </summary>
    Public Structure ExternalElement
        Public id As ObjectId
        Public docName As String
    End Structure

    ''' <summary>
    ''' Erases every curve whose id is in ExternalCollection from the active document and then
    ''' empties the list. If erasing throws, the error is shown and Clear is skipped, so the ids
    ''' stay in the list. On every path CurveEntity is unhighlighted, disposed and set to Nothing.
    ''' </summary>
    Public Sub CleanUpDoc()
        Try
            If ExternalCollection IsNot Nothing Then
                If ExternalCollection.Count > 0 Then
                    Dim doc As Document
                    Dim db As Database
                    doc = Application.DocumentManager.MdiActiveDocument
                    db = doc.Database
                    ' Database writes from a form or document event handler need the document
                    ' locked first.
                    Using doclock As DocumentLock = doc.LockDocument()
                        Using tr As Transaction = doc.TransactionManager.StartTransaction
                            ' Each id is opened for read and then upgraded to write before it is
                            ' erased. Every id must refer to a Curve: otherwise the cast throws,
                            ' the transaction ends without Commit, and none of the erasures are
                            ' kept.
                            For Each e As ObjectId In ExternalCollection
                                Dim cv As Curve
                                cv = CType(tr.GetObject(e, OpenMode.ForRead), Curve)
                                cv.UpgradeOpen()
                                cv.Erase()
                                cv.Dispose()
                            Next
                            ' Commit keeps the erasures; disposing the transaction without it
                            ' would roll them back.
                            tr.Commit()
                        End Using
                    End Using
                End If
                ExternalCollection.Clear()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As System.Exception
            MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs in Finally, so CurveEntity is released even when erasing failed.
            If CurveEntity IsNot Nothing Then
                CurveEntity.Unhighlight()
                CurveEntity.Dispose()
                CurveEntity = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' When the document is about to be deactivated or destroyed, temporary curves are erased and
    ''' the form is reset, because the stored ids and CurveEntity belong to that document.
    ''' </summary>
    Private Sub MonitorDoc_DocumentToBeDeactivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        CleanUpDoc()
        ResetForm()
    End Sub
    Private Sub MonitorDoc_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        CleanUpDoc()
        ResetForm()
    End Sub
    Private Sub MonitorDoc_DocumentActivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        FillAssociatedAlignmentDropDownList()
    End Sub
    ''' <summary>
    ''' Point monitor used while picking a point on CurveEntity. It snaps the cursor's computed
    ''' point to the curve, stores the result in pointOnCurve, and draws transient feedback: a red
    ''' line from the cursor to that point, a red circle there, and a white station label when the
    ''' curve is an alignment.
    ''' </summary>
    Private Sub SelectPointOnCurve_PointMonitor(ByVal sender As Object, ByVal e As PointMonitorEventArgs)
        ' Without a context there is no point or viewport to work with, so the handler does
        ' nothing.
        If Not e.Context Is Nothing Then
            ' A NullReferenceException, for example when CurveEntity is Nothing, is ignored; any
            ' other exception goes back to the caller of the event.
            Try
                Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Editor.Document.Database.TransactionManager.StartTransaction()
                    Dim align As Alignment = TryCast(CurveEntity, Alignment)
                    Dim isAlignment As Boolean = False
                    If Not align Is Nothing Then
                        isAlignment = True
                    End If

                    Dim curPoint As Point3d
                    Try
                        ' If the snap throws, the error is ignored, pointOnCurve keeps its
                        ' previous value, and curPoint stays at its default.
                        curPoint = e.Context.ComputedPoint
                        pointOnCurve = CurveEntity.GetClosestPointTo(curPoint, False)
                    Catch ex As System.Exception

                    End Try
                    ' Pixels per drawing unit at the cursor convert a 10-pixel screen size into
                    ' drawing units, so the markers stay the same size on screen at any zoom. At 5
                    ' pixels per unit, dx is 2 units.
                    Dim vport As Point2d = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(e.Context.RawPoint)
                    Dim dx As Double = 10 / vport.X
                    Dim dy As Double = 10 / vport.Y
                    Try
                        If isAlignment Then
                            Try
                            Dim sta As Double = 0
                            Dim offset As Double = 0
                            ' StationOffset returns station and offset through its ByRef
                            ' arguments. If it throws, the surrounding Catch skips only the label,
                            ' and the line and circle are still drawn.
                            align.StationOffset(curPoint.X, curPoint.Y, sta, offset)
                            ' The plus sign is a literal in this custom format, so station 1234.5
                            ' shows as 12+34.50. The station comes from the cursor point, not the
                            ' point snapped to the curve.
                            Dim s As String = sta.ToString("00+00.00")
                            Dim txt As New DBText
                            txt.SetDatabaseDefaults()
                            txt.Color = Color.FromColor(System.Drawing.Color.White)
                            ' The label sits dx to the right of and dy above the cursor, with a
                            ' height of dy, which is about 10 pixels on screen.
                            txt.Position = curPoint + New Vector3d(dx, dy, 0)
                            txt.TextString = s
                            txt.Height = dy
                            ' Geometry drawn into the monitor's context lasts only until the next
                            ' cursor move. The text is never added to the database, so it is
                            ' disposed immediately.
                            e.Context.DrawContext.Geometry.Draw(txt)
                            txt.Dispose()
                            Catch
                            End Try
                        End If
                        Dim guideLine As New Line(curPoint, pointOnCurve)
                        guideLine.Color = Color.FromColor(System.Drawing.Color.Red)
                        e.Context.DrawContext.Geometry.Draw(guideLine)
                        guideLine.Dispose()
                        ' A radius of dx gives a ring about 10 pixels in radius at the snapped
                        ' point.
                        Dim circ As New Circle(pointOnCurve, Vector3d.ZAxis, dx)
                        circ.Color = Color.FromColor(System.Drawing.Color.Red)
                        e.Context.DrawContext.Geometry.Draw(circ)
                        circ.Dispose()

                    Catch ex As System.Exception

                    End Try
                    ' Nothing is opened through this transaction, so Commit only ends it.
                    tr.Commit()
                End Using
            Catch ex As NullReferenceException

            Catch ex As System.Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lighter monitor used while choosing the offset side. It only records the raw cursor point
    ''' and its nearest point on CurveEntity, and DetermineOffsetToUse later reads both.
    ''' </summary>
    Public Sub selectOffset_PointMonitor(ByVal sender As Object, ByVal e As PointMonitorEventArgs)
        ' Moves of less than 0.001 drawing units are ignored, so holding the cursor still does not
        ' repeat the closest-point search.
        If Not (lastCursorPoint.DistanceTo(e.Context.RawPoint) < 0.001) Then
            lastCursorPoint = e.Context.RawPoint
            If Not CurveEntity = Nothing Then
                Dim rawJigPoint As Point3d
                rawJigPoint = e.Context.RawPoint
                ' The raw point is used rather than the computed one, so object snaps do not pull
                ' the side test toward snap points.
                pointOnCurve = CurveEntity.GetClosestPointTo(rawJigPoint, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The center block is saved whenever its list has items. Upstream and downstream blocks are
    ''' saved only when their checkbox is ticked, and otherwise their Checked flags stay False.
    ''' Blank or non-numeric text boxes leave the pattern's default values in place.
    ''' </summary>
    Private Sub btnSavePattern_Click(sender As System.Object, e As System.EventArgs) Handles btnSavePattern.Click
        Dim savedPattern As New Pattern
        Dim parsedValue As Double
        If CheckboxEnableUpstreamBlock.Checked = True AndAlso DropDownUpstreamBlock.Items.Count > 0 Then

            savedPattern.UpstreamChecked = True
            Dim copiedBlock As Block
            ' The block is looked up by the selected item's name in the slot's collection, and the
            ' result from that collection is what the pattern stores.
            Dim item As Block = UpstreamBlockCollection.GetBlockByBlockName(CType(DropDownUpstreamBlock.SelectedItem, Block).BlockName)
            copiedBlock = item
            savedPattern.UpstreamBlock = copiedBlock
            ' Placement is stored as its display text, which the loader matches back against the
            ' placement combo items.
            savedPattern.UpstreamPlacement = CStr(DropDownUpstreamBlockPlacement.SelectedItem)
            If Double.TryParse(TextBoxUpstreamBlockOffset.Text, parsedValue) Then
                ' TryParse uses the current culture.
                savedPattern.UpstreamOffset = parsedValue
            End If
            If Double.TryParse(TextBoxUpstreamBlockSpacing.Text, parsedValue) Then
                savedPattern.UpstreamSpacing = parsedValue
            End If
        End If
        If DropDownCenterBlock.Items.Count > 0 Then
            Dim copiedBlock As Block
            Dim item As Block = CenterBlockCollection.GetBlockByBlockName(CType(DropDownCenterBlock.SelectedItem, Block).BlockName)
            copiedBlock = item
            savedPattern.CenterBlock = copiedBlock
            If Double.TryParse(TextBoxCenterBlockOffset.Text, parsedValue) Then
                savedPattern.CenterOffset = parsedValue
            End If
        End If
        If CheckboxEnableDownstreamBlock.Checked = True AndAlso DropDownDownstreamBlock.Items.Count > 0 Then
            savedPattern.DownstreamChecked = True
            Dim copiedBlock As Block
            Dim item As Block = DownstreamBlockCollection.GetBlockByBlockName(CType(DropDownDownstreamBlock.SelectedItem, Block).BlockName)
            copiedBlock = item
            savedPattern.DownstreamBlock = copiedBlock
            savedPattern.DownstreamPlacement = CStr(DropDownDownstreamBlockPlacement.SelectedItem)
            If Double.TryParse(TextBoxDownStreamBlockOffset.Text, parsedValue) Then
                savedPattern.DownstreamOffset = parsedValue
            End If
            If Double.TryParse(TextBoxDownstreamBlockSpacing.Text, parsedValue) Then
                savedPattern.DownstreamSpacing = parsedValue
            End If
        End If

        ' Save runs on every click, so a pattern holding only its defaults can be written.
        savedPattern.Save()

    End Sub

    ''' <summary>
    ''' Each slot the pattern fills has its list replaced with the single saved block, and its text
    ''' boxes and placement are restored. A slot the pattern leaves unchecked only has its checkbox
    ''' cleared and keeps its current list.
    ''' </summary>
    Private Sub btnLoadPattern_Click(sender As System.Object, e As System.EventArgs) Handles btnLoadPattern.Click
        Dim loadedPattern As New Pattern
        loadedPattern = Pattern.Open()
        ' A Nothing result from Open leaves the form unchanged.
        If loadedPattern IsNot Nothing Then

            If loadedPattern.UpstreamChecked = True Then
                UpstreamBlockCollection.Clear()
                Dim item As Block = loadedPattern.UpstreamBlock
                ' The block's XData is rebuilt from its PayItem before the block goes into the
                ' list.
                If item.PayItem IsNot Nothing Then item.BlockXData = item.PayItem.ResultBuffer(Nothing)
                UpstreamBlockCollection.Add(item)
                ' Setting the stored selection before the filler runs lets the filler find and
                ' select this block and measure the drop-down width. The filler's return value is
                ' not used here.
                UpstreamSelectedBlock = item
                FillUpstreamBlockDropDown(UpstreamBlockCollection)
                CheckboxEnableUpstreamBlock.Checked = loadedPattern.UpstreamChecked
                TextBoxUpstreamBlockOffset.Text = loadedPattern.UpstreamOffset.ToString
                TextBoxUpstreamBlockSpacing.Text = loadedPattern.UpstreamSpacing.ToString
                ' If the saved placement text matches no item, the placement currently selected
                ' stays selected.
                For Each placement As String In DropDownUpstreamBlockPlacement.Items
                    If placement = loadedPattern.UpstreamPlacement Then
                        DropDownUpstreamBlockPlacement.SelectedItem = placement
                        Exit For
                    End If
                Next

            Else
                CheckboxEnableUpstreamBlock.Checked = loadedPattern.UpstreamChecked
            End If

            ' The center slot has no checkbox, so it is restored whenever the pattern holds a
            ' center block, and its list is left alone otherwise.
            If loadedPattern.CenterBlock IsNot Nothing Then
                CenterBlockCollection.Clear()
                Dim item As Block = loadedPattern.CenterBlock
                If item.PayItem IsNot Nothing Then item.BlockXData = item.PayItem.ResultBuffer(Nothing)
                CenterBlockCollection.Add(item)
                CenterSelectedBlock = item
                FillCenterBlockDropDown(CenterBlockCollection)
                TextBoxCenterBlockOffset.Text = loadedPattern.CenterOffset.ToString
            End If

            ' Mirrors the upstream branch, using the downstream fields, collection and placement
            ' list.
            If loadedPattern.DownstreamChecked = True Then
                DownstreamBlockCollection.Clear()
                Dim item As Block = loadedPattern.DownstreamBlock
                If item.PayItem IsNot Nothing Then item.BlockXData = item.PayItem.ResultBuffer(Nothing)
                DownstreamBlockCollection.Add(item)
                DownstreamSelectedBlock = item
                FillDownstreamBlockDropDown(DownstreamBlockCollection)
                CheckboxEnableDownstreamBlock.Checked = loadedPattern.DownstreamChecked
                TextBoxDownStreamBlockOffset.Text = loadedPattern.DownstreamOffset.ToString
                TextBoxDownstreamBlockSpacing.Text = loadedPattern.DownstreamSpacing.ToString
                For Each placement As String In DropDownDownstreamBlockPlacement.Items
                    If placement = loadedPattern.DownstreamPlacement Then
                        DropDownDownstreamBlockPlacement.SelectedItem = placement
                        Exit For
                    End If
                Next
            Else
                CheckboxEnableDownstreamBlock.Checked = loadedPattern.DownstreamChecked
            End If
        End If
    End Sub

    ''' <summary>
    ''' PICKSTYLE 1 turns on group selection in AutoCAD and 0 turns it off. The checkbox writes the
    ''' system variable directly on every change.
    ''' </summary>
    Private Sub CheckBoxEnablePickStyle_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxEnablePickStyle.CheckedChanged
        If CheckBoxEnablePickStyle.Checked Then
            Application.SetSystemVariable("PICKSTYLE", 1)
        Else
            Application.SetSystemVariable("PICKSTYLE", 0)
        End If
    End Sub
End Class
