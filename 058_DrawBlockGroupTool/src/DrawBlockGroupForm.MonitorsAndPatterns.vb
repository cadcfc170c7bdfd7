Imports Autodesk.AutoCAD.EditorInput
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports AcadDB = Autodesk.AutoCAD.DatabaseServices
Imports AcadGeo = Autodesk.AutoCAD.Geometry
Imports AcadGi = Autodesk.AutoCAD.GraphicsInterface
Imports AcadBrx = Autodesk.AutoCAD.Runtime
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.Runtime.ImportExport
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports AcadCiv = Autodesk.Civil
Imports AcadCivPlatBase = Autodesk.Civil.ApplicationServices.Base
Imports AcadCivPlatBaseRoadway = Autodesk.Civil.ApplicationServices.Base.Roadway
Imports AcadCivPlatRoadway = Autodesk.Civil.ApplicationServices.Roadway
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports DrawBlockGroupTool.DataObject
Imports Autodesk.AutoCAD.Colors
Imports System.Threading
Imports System.Xml.XPath


Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

    ' Create global blocks to hold the block defs provided by the comboxes
    ' Create a global block to hold the block reference created in the CreateBlock part of this module
    ' Create a global attribute to hold the value of the location on the curve from where we check for the offset
    ' Create a global attribute to hold the value of the mouse position so we test the disatnce that it has moved
    'create a public collection ofr items to delete at the close of the window
    ' create a global variable for the entity that is used as the curves for offsets

    ' function to determine if the point selected is on the left or right of the curve and return the appropriate offset
    ' and offset entity.
    Private Function DetermineOffsetToUse(ByRef offset As Double) As AcadDB.Curve


        ' Get the active database
        Dim db As AcadDB.Database
        ' Relies on pointOnCurve and lastCursorPoint having been set by the point monitors while
        ' picking. This function only reads them, so calling it before any mouse movement measures
        ' against their default values.
        db = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase

        ' get the active editor
        Dim ed As Editor = AcadApp.DocumentManager.MdiActiveDocument.Editor

        'Get distance along curve of the point selected on the curve
        Dim distanceAlongCurve As Double
        ' define a place to hold the value of the offset curve on the positive and negitive side of the curve
        Dim positiveOffset As AcadDB.DBObjectCollection
        ' GetOffsetCurves can return several pieces when offsetting splits the curve. A negative
        ' distance gives the curve on the other side.
        Dim negitiveOffset As AcadDB.DBObjectCollection
        ' define a place to store the actual curve if we find it 
        Dim positiveCurve As AcadDB.Curve
        Dim negitiveCurve As AcadDB.Curve

        positiveCurve = Nothing
        negitiveCurve = Nothing


        'test to make sure we actually have something to process
        If CurveEntity IsNot Nothing Then

            'get the distance from the start of hte curve at the point originally chosen for the curve
            distanceAlongCurve = CurveEntity.GetDistAtPoint(pointOnCurve)

            ' draw a a positive side offset
            positiveOffset = CurveEntity.GetOffsetCurves(offset)
            ' get a negitive-side offset
            negitiveOffset = CurveEntity.GetOffsetCurves(-offset)

            ' check if we actually found an offset curve on both sides
            If positiveOffset.Count > 1 Or negitiveOffset.Count > 1 Then
                ' notify that something went wrong
                ed.WriteMessage(vbNewLine & "More than one positive or negitive offset curve found.")
                For Each extra As AcadDB.DBObject In positiveOffset
                    extra.Dispose()
                Next
                For Each extra As AcadDB.DBObject In negitiveOffset
                    extra.Dispose()
                Next
                ' Split offsets are rejected outright. Nothing is returned and the ByRef offset is
                ' left with its incoming value and sign.
                DetermineOffsetToUse = Nothing
            Else
                ' try getting the one curve in each of the positive and negitive collections
                If positiveOffset.Count > 0 Then positiveCurve = TryCast(positiveOffset(0), AcadDB.Curve)
                ' TryCast gives Nothing for any piece that is not a Curve. That side is then
                ' skipped and its distance stays 0.0.
                If negitiveOffset.Count > 0 Then negitiveCurve = TryCast(negitiveOffset(0), AcadDB.Curve)


                ' find the closest point on hte curve to the cursor location and get the distance betewwen that point 
                ' and the cursor location on both the positive and negitive curves
                Dim pdx As Double = 0.0
                Dim ndx As Double = 0.0
                If positiveCurve IsNot Nothing Then
                    Dim pp As New AcadGeo.Point3d
                    pp = Nothing
                    ' An offset curve can be shorter than the original, for example on the inside
                    ' of an arc. The original's distance is clamped to the offset curve's end.
                    ' Worked example: original distance 95, inner offset length 80, so the point
                    ' is taken at 80.
                    If distanceAlongCurve > positiveCurve.GetDistAtPoint(positiveCurve.EndPoint) Then
                        pp = positiveCurve.GetPointAtDist(positiveCurve.GetDistAtPoint(positiveCurve.EndPoint))
                    Else
                        pp = positiveCurve.GetPointAtDist(distanceAlongCurve)
                    End If
                    ' The comparison is against the cursor position, not against pointOnCurve.
                    ' That is what lets the side nearer the mouse win.
                    pdx = pp.DistanceTo(lastCursorPoint)
                End If
                If negitiveCurve IsNot Nothing Then
                    Dim pn As New AcadGeo.Point3d
                    pn = Nothing
                    If distanceAlongCurve > negitiveCurve.GetDistAtPoint(negitiveCurve.EndPoint) Then
                        pn = negitiveCurve.GetPointAtDist(negitiveCurve.GetDistAtPoint(negitiveCurve.EndPoint))
                    Else
                        pn = negitiveCurve.GetPointAtDist(distanceAlongCurve)
                    End If

                    ndx = pn.DistanceTo(lastCursorPoint)
                End If

                ' choose the one that is closer at the end of the procedure and return it.

                If pdx < ndx Then
                    ' The ByRef offset comes back signed. It is unchanged for the positive side.
                    offset = offset
                    DetermineOffsetToUse = positiveCurve
                    If negitiveCurve IsNot Nothing Then negitiveCurve.Dispose()
                Else
                    ' This branch also runs on equal distances, so a tie goes to the negative side
                    ' and the returned offset is negated.
                    offset = -offset
                    DetermineOffsetToUse = negitiveCurve
                    If positiveCurve IsNot Nothing Then positiveCurve.Dispose()
                End If

            End If
        Else
            ' subject is nothing and we need to stop...
            DetermineOffsetToUse = Nothing
        End If

    End Function

    ' cleale up the doc if someting goes wrong and we want to abotr.
    Public Sub CleanUpDoc()

        ' Erases every temporary object listed in ExternalCollection. The Finally block releases
        ' CurveEntity even when erasing fails.
        Try
            ' check to see if we have a database of itmes to delete
            If ExternalCollection IsNot Nothing Then
                ' check to make sure we actually added something
                If ExternalCollection.Count > 0 Then
                    ' Get the active document and database
                    Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = AcadApp.DocumentManager.MdiActiveDocument
                    ' Runs from form and document events rather than inside a command, so the
                    ' document is locked before the transaction writes to it.
                    Dim db As AcadDB.Database = doc.Database

                    ' Begin a transaction
                    ' get a lock oon the document - it its already locked by something otehr than this program we will wait
                    Using docLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = doc.LockDocument
                        Using trans As AcadDB.Transaction = doc.TransactionManager.StartTransaction

                            ' deleate all the itmese in the collection we built

                            For Each id As AcadDB.ObjectId In ExternalCollection
                                ' Every id in ExternalCollection must open as a Curve. Any other
                                ' type throws here, and the error is reported by the Catch blocks
                                ' below.
                                Dim curveToErase As AcadDB.Curve = DirectCast(trans.GetObject(id, AcadDB.OpenMode.ForRead), AcadDB.Curve)
                                ' upgrade the open to start changes to hte object
                                curveToErase.UpgradeOpen()
                                curveToErase.Erase()
                                curveToErase.Dispose()
                            Next

                            ' Commit happens only after every id is erased. An exception on any
                            ' one leaves the transaction uncommitted, so nothing is erased. The
                            ' Clear below is then skipped and ExternalCollection keeps its ids.
                            trans.Commit()

                        End Using
                    End Using
                End If
                ' either way we just cean hte collection and move on
                ExternalCollection.Clear()
            End If

        Catch ex As AcadBrx.Exception
            ' output the error
            Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Error trying to clean up document: " & ex.Message, "ERROR", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally

            ' check to see if we are still monitoring the external entity
            If CurveEntity IsNot Nothing Then
                'remove hte highighitng
                CurveEntity.Unhighlight()
                ' Dispose of the entity
                CurveEntity.Dispose()
                ' Setting this to Nothing lets CleanUpDoc run again from the next document event
                ' without disposing the same curve twice. The point monitors also stop tracking
                ' it.
                CurveEntity = Nothing
            End If

        End Try
    End Sub

    Private Sub MonitorDoc_DocumentToBeDeactivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        ' if this event is triggered take this as a alternate fail-safe -- can interfer with other ctivities in other docuemntst/drawings??
        CleanUpDoc()

        ' Cleanup runs before the reset, while CurveEntity and ExternalCollection still refer to
        ' this document's objects.
        ResetForm()
    End Sub

    Private Sub MonitorDoc_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        ' if this event is triggered take this as a alternate fail-safe -- can interfer with other ctivities in other docuemntst/drawings??
        CleanUpDoc()

        ' Same order as on deactivation: erase temporary geometry first, then reset the form.
        Call ResetForm()
    End Sub

    ''' <summary>
    ''' A newly activated drawing has its own alignments, so only the drop-down is refilled and
    ''' nothing is erased.
    ''' </summary>
    Private Sub MonitorDoc_DocumentActivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        ' nothing on change doens't clean up anything - only on the change away from the active document - hence the dactivate signal stuff
        FillAssociatedAlignmentDropDownList()
    End Sub

    'This callback is invoked by 
    ' Editor when mouse moves in graphic window during point selection or Dynamic Input. 
    ' ed.PointMonitor event has to be used for Dynamic Input to work.
    Private Sub SelectPointOnCurve_PointMonitor(ByVal sender As Object, ByVal e As PointMonitorEventArgs)

        If e.Context Is Nothing Then
            Return
        End If

        ' A NullReferenceException, for example while CurveEntity is Nothing, only skips this
        ' mouse move. Any other exception is rethrown to the editor.
        Try
            ' Start  a transaction
            Using trans As AcadDB.Transaction = AcadApp.DocumentManager.MdiActiveDocument.Editor.Document.Database.TransactionManager.StartTransaction
                'test to see if we have an allignment
                Dim pointOnAlign As Double = 0.0
                Dim stationOfPoint As Double = 0.0
                Dim enableSTationOffset As Boolean
                Dim alignment As AcadCiv.DatabaseServices.Alignment
                alignment = TryCast(CurveEntity, AcadCiv.DatabaseServices.Alignment)
                enableSTationOffset = False
                If alignment IsNot Nothing Then
                    enableSTationOffset = True
                End If

                ' Get the raw cursor location
                Dim cursorLocation As AcadGeo.Point3d

                ' If the cursor or closest point cannot be computed, pointOnCurve keeps the value
                ' from the previous move.
                Try

                    cursorLocation = e.Context.ComputedPoint

                    ' Get the closest point the curve from the cursor location
                    pointOnCurve = CurveEntity.GetClosestPointTo(cursorLocation, False)

                Catch ex As Exception
                End Try


                ' This gives pixels per drawing unit in X and Y at the cursor. 10 divided by that
                ' value is the size of 10 pixels in drawing units. Worked example: 4 pixels per
                ' unit gives 2.5 units, so labels and markers keep their screen size at any zoom.
                Dim pixelUnitInWCS As AcadGeo.Point2d = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(e.Context.RawPoint)

                ' I'd rather this be coming from a gui end user setting
                ' also need to figure out a way to move the text away from hte cursorpoint
                ' relative to the UCS
                ' Preferred size is 10 pixels
                ' - a good FE setting
                Dim xOffset As Double = 10 / (pixelUnitInWCS.X)
                Dim yOffset As Double = 10 / (pixelUnitInWCS.Y)

                'Draw some transient graphics
                Try

                    ' draw the text label if we have an alignment
                    If enableSTationOffset Then
                        Try

                        ' get the station of the aligment for the selected location - cursorLocation is the point, pointOnAlign is being Returned 
                        alignment.StationOffset(cursorLocation.X, cursorLocation.Y, pointOnAlign, stationOfPoint)

                        ' StationOffset fills its third argument with the station and its fourth
                        ' with the offset, so pointOnAlign holds the station shown here. The "+"
                        ' is a literal in the format. Worked example: 1234.5 becomes "12+34.50" and
                        ' 56.78 becomes "00+56.78".
                        Dim labelText As String = pointOnAlign.ToString("00+00.00")
                        Dim txt As New AcadDB.DBText
                        txt.SetDatabaseDefaults()
                        ' update the temp text color
                        txt.Color = Color.FromColor(System.Drawing.Color.White)

                        ' The label sits 10 pixels right of and above the cursor, so it does not
                        ' cover the pick point.
                        txt.Position = cursorLocation + New AcadGeo.Vector3d(xOffset, yOffset, 0)

                        txt.TextString = labelText
                        txt.Height = yOffset
                        ' draw the text on the screen 
                        e.Context.DrawContext.Geometry.Draw(txt)
                        ' The text is only drawn as transient graphics and never added to the
                        ' database. It is disposed after each draw because a new one is built on
                        ' every mouse move.
                        txt.Dispose()
                        Catch
                        End Try

                    End If
                    ' draw a line from the cursor point to the location tha will be offset
                    Dim guideLine As New AcadDB.Line(cursorLocation, pointOnCurve)
                    guideLine.Color = Color.FromColor(System.Drawing.Color.Red)
                    e.Context.DrawContext.Geometry.Draw(guideLine)
                    guideLine.Dispose()

                    ' circle around the point on the curve
                    Dim lCircle As New AcadDB.Circle(pointOnCurve, AcadGeo.Vector3d.ZAxis, xOffset)
                    lCircle.Color = Color.FromColor(System.Drawing.Color.Red)
                    e.Context.DrawContext.Geometry.Draw(lCircle)
                    lCircle.Dispose()


                Catch ex As Exception
                End Try

                trans.Commit()
            End Using

        Catch ex As NullReferenceException
            ' do nothing skip this itteration
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ' this monitors the name fo the object that the cursor moves over in the drawing editor
    ' we ened to solve for this to give up the ability to offset to the left or the right of teh curve - 
    ' or search both sides nad go with the closer target
    Public Sub selectOffset_PointMonitor(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.EditorInput.PointMonitorEventArgs)
        ' use the point monitor to watch the point and use that to determin what side of the curv to offset from
        ' if the mouse hasn'moved a fracton of an inch stop hte calculations
        If Not lastCursorPoint.DistanceTo(e.Context.RawPoint) < 0.001 Then
            ' reset the last cursor point
            lastCursorPoint = e.Context.RawPoint
            'make sure we are actively monitoring a curveEntity
            If Not CurveEntity = Nothing Then
                ' get the point as is - not on the curve
                Dim subjectPoint As AcadGeo.Point3d = e.Context.RawPoint
                ' get the closest point on the curve to the given poinst - supress the extend curve
                pointOnCurve = CurveEntity.GetClosestPointTo(subjectPoint, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' TryParse uses the current culture. Empty or non-numeric text is skipped by the
    ''' TryParse checks, leaving that field at its default.
    ''' </summary>
    Private Sub btnSavePattern_Click(Sender As Object, e As EventArgs) Handles btnSavePattern.Click

        ' get anytypoe of block info
        Dim pattern As New Pattern
        Dim parsedValue As Double

        ' if the upstream is checked then the drop down and text of textboxes will redflect the settings
        ' for the upstream and downstream
        If CheckboxEnableUpstreamBlock.Checked Then
            If Me.DropDownUpstreamBlock.Items.Count > 0 Then
                ' if this hs changed every from the initial state from form load then we know
                ' we have an up-stream block    
                pattern.UpstreamChecked = True
                Dim BlockName As String = CType(DropDownUpstreamBlock.SelectedItem, DataObject.Block).BlockName
                Dim upBlock As DataObject.Block = Me.UpstreamBlockCollection.GetBlockByBlockName(BlockName)
                pattern.UpstreamBlock = upBlock
                ' get the placment type
                pattern.UpstreamPlacement = CStr(DropDownUpstreamBlockPlacement.SelectedItem)
                ' get the offset value
                If Double.TryParse(Me.TextBoxUpstreamBlockOffset.Text, parsedValue) Then
                    pattern.UpstreamOffset = parsedValue
                End If
                ' get the spacing
                If Double.TryParse(Me.TextBoxUpstreamBlockSpacing.Text, parsedValue) Then
                    pattern.UpstreamSpacing = parsedValue
                End If

            End If

        End If
        ' The centre block has no enable checkbox. It is saved whenever the drop-down has items.
        If Me.DropDownCenterBlock.Items.Count > 0 Then
            ' if this hs changed every from the initial state from form load then we know
            ' we have a center block 
            Dim BlockName As String = CType(Me.DropDownCenterBlock.SelectedItem, DataObject.Block).BlockName

            Dim cBlock As DataObject.Block = Me.CenterBlockCollection.GetBlockByBlockName(BlockName)
            pattern.CenterBlock = cBlock

            If Double.TryParse(Me.TextBoxCenterBlockOffset.Text, parsedValue) Then
                pattern.CenterOffset = parsedValue
            End If

        End If


        ' An unchecked upstream or downstream section leaves its pattern fields at their defaults,
        ' with the Checked flag False.
        If Me.CheckboxEnableDownstreamBlock.Checked Then
            If Me.DropDownDownstreamBlock.Items.Count > 0 Then
                ' if this hs changed every from the initial state from form load then we know
                ' we have a down-stream block
                pattern.DownstreamChecked = True
                Dim BlockName As String = CType(Me.DropDownDownstreamBlock.SelectedItem, DataObject.Block).BlockName
                Dim dBlock As DataObject.Block = Me.DownstreamBlockCollection.GetBlockByBlockName(BlockName)
                pattern.DownstreamBlock = dBlock
                ' get the placemnt type
                pattern.DownstreamPlacement = CStr(DropDownDownstreamBlockPlacement.SelectedItem)
                ' get the offset value
                If Double.TryParse(Me.TextBoxDownStreamBlockOffset.Text, parsedValue) Then
                    pattern.DownstreamOffset = parsedValue
                End If
                ' get the spacing
                If Double.TryParse(Me.TextBoxDownstreamBlockSpacing.Text, parsedValue) Then
                    pattern.DownstreamSpacing = parsedValue
                End If


            End If

        End If
        pattern.Save()

    End Sub

    Private Sub btnLoadPattern_Click(Sender As Object, e As EventArgs) Handles btnLoadPattern.Click
        ' Open replaces this instance. A Nothing result leaves the form unchanged.
        Dim pattern As New Pattern

        ' load a pattern from xml
        pattern = pattern.Open
        'test if a pattern was passed back
        If pattern IsNot Nothing Then
            'load items for form from the pattern
            'upstreamblock
            If pattern.UpstreamChecked = True Then
                ' The collection is emptied so the loaded block is its only entry and becomes the
                ' item the drop-down shows.
                Me.UpstreamBlockCollection.Clear()
                Dim upblock As DataObject.Block = pattern.UpstreamBlock
                ' BlockXData is rebuilt from PayItem after loading. A block without a PayItem
                ' keeps the BlockXData it was loaded with.
                If upblock.PayItem IsNot Nothing Then
                    ' now get the xdata from the user - this is now what we will use to tag the inserted block
                    upblock.BlockXData = upblock.PayItem.ResultBuffer(Nothing)
                End If

                Me.UpstreamBlockCollection.Add(upblock)
                Me.UpstreamSelectedBlock = upblock
                ' make sure its first in the collection so the insert from this form uses the select block correctly
                ' - this collection may have morethan one block in it for other purposes -lik eplace block
                FillUpstreamBlockDropDown(Me.UpstreamBlockCollection)
                CheckboxEnableUpstreamBlock.Checked = pattern.UpstreamChecked
                Me.TextBoxUpstreamBlockOffset.Text = pattern.UpstreamOffset.ToString
                Me.TextBoxUpstreamBlockSpacing.Text = pattern.UpstreamSpacing.ToString
                ' need to set the combobox or list box for placement
                For Each st As String In DropDownUpstreamBlockPlacement.Items
                    ' The placement is selected only on an exact string match with an existing
                    ' item. Otherwise the current selection stays.
                    If st = pattern.UpstreamPlacement Then
                        DropDownUpstreamBlockPlacement.SelectedItem = st
                        Exit For
                    End If
                Next

            Else
                CheckboxEnableUpstreamBlock.Checked = pattern.UpstreamChecked
            End If

            ' centerblock
            If pattern.CenterBlock IsNot Nothing Then
                ' The centre section loads whenever the pattern holds a centre block, since it has
                ' no Checked flag.
                Me.CenterBlockCollection.Clear()
                Dim cblock As DataObject.Block = pattern.CenterBlock
                If cblock.PayItem IsNot Nothing Then
                    ' now get the xdata from the user - this is now what we will use to tag the inserted block
                    cblock.BlockXData = cblock.PayItem.ResultBuffer(Nothing)
                End If

                Me.CenterBlockCollection.Add(cblock)
                Me.CenterSelectedBlock = cblock
                ' make sure its first in the collection so the insert from this form uses the select block correctly
                ' - this collection may have morethan one block in it for other purposes -lik eplace block
                FillCenterBlockDropDown(Me.CenterBlockCollection)
                ' no placement or spacing for center blocks ;
                Me.TextBoxCenterBlockOffset.Text = pattern.CenterOffset.ToString

            End If
            'downstreamblock
            If pattern.DownstreamChecked Then
                ' Same replacement as upstream: the loaded block becomes the only entry, so the
                ' drop-down and the insert use it.
                Me.DownstreamBlockCollection.Clear()
                Dim dblock As DataObject.Block = pattern.DownstreamBlock
                If dblock.PayItem IsNot Nothing Then
                    ' now get the xdata from the user - this is now what we will use to tag the inserted block
                    dblock.BlockXData = dblock.PayItem.ResultBuffer(Nothing)


                End If

                Me.DownstreamBlockCollection.Add(dblock)
                DownstreamSelectedBlock = dblock
                ' make sure its first in the collection so the insert from this form uses the select block correctly
                ' - this collection may have morethan one block in it for other purposes -lik eplace block
                FillDownstreamBlockDropDown(Me.DownstreamBlockCollection)
                CheckboxEnableDownstreamBlock.Checked = pattern.DownstreamChecked
                Me.TextBoxDownStreamBlockOffset.Text = pattern.DownstreamOffset.ToString
                Me.TextBoxDownstreamBlockSpacing.Text = pattern.DownstreamSpacing.ToString
                ' need to set the combobox or list box for placement
                For Each st As String In DropDownDownstreamBlockPlacement.Items
                    If st = pattern.DownstreamPlacement Then
                        DropDownDownstreamBlockPlacement.SelectedItem = st
                        Exit For
                    End If
                Next
            Else
                CheckboxEnableDownstreamBlock.Checked = pattern.DownstreamChecked
            End If
        End If
    End Sub

    ' structor to holdup to monitor mulitple docs - use a collection - but this works for kwwow
    ' if we monitor mutioble documents simutaneously woudl need to use a collection of these
    Public Structure ExternalElement
        Public id As AcadDB.ObjectId
        Public docName As String
    End Structure

    Private Sub CheckBoxEnablePickStyle_CheckedChanged(Sender As Object, e As EventArgs) Handles CheckBoxEnablePickStyle.CheckedChanged
        If Me.CheckBoxEnablePickStyle.Checked Then
            ' turn the pick sytle to supress grouping
            AcadApp.SetSystemVariable("PICKSTYLE", 1)
        Else

            AcadApp.SetSystemVariable("PICKSTYLE", 0)
        End If
    End Sub
End Class
