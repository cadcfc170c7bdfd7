' Toolbar buttons queue named commands on the AutoCAD command line, and each shared command
' handler then passes a native draw command and an expected entity class name to SendDrawCommand.
' Block insertion first makes sure the block exists in the drawing, copying it from a library if
' needed. The alignment section fills a combo box and a tree view with the drawing's alignments
' and with hatches whose ZalroRa XData names each alignment. It picks a default alignment from a
' per-drawing ring of registry slots and zooms to the object behind a clicked node. Dropping pay
' item rows onto the properties list appends them to the current object.
Option Compare Text
Option Strict Off

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.GraphicsInterface

Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DataShortcuts

Imports System.Reflection
Imports System.Windows.Forms

Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

#Region " Draw commands "
    ''' <summary>
    ''' One handler serves all twelve draw buttons and dispatches on the clicked button's Name. It
    ''' needs a selected pay item whose Tag is an EntityAttributes, because the queued commands draw
    ''' for that pay item.
    ''' </summary>
    Private Sub ToolStripButtonDraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonDrawLine.Click,
        ToolStripButtonDrawPolyline.Click, ToolStripButtonDrawPolygon.Click, ToolStripButtonDrawRectangle.Click, ToolStripButtonDrawArc.Click,
        ToolStripButtonDrawCircle.Click, ToolStripButtonDrawSpline.Click, ToolStripButtonDrawEllipse.Click, ToolStripButtonDrawEllipseArc.Click,
        ToolStripButtonInsertBlock.Click, ToolStripButtonOffset.Click, ToolStripButtonMLine.Click

        ' Without a usable pay item, nothing is queued and the user only hears a beep and sees a
        ' message.
        If (SelectedPayitem Is Nothing) OrElse Not (TypeOf (SelectedPayitem.Tag) Is EntityAttributes) Then
            Beep()
            ed_WriteMessage("No pay items selected.")
            Exit Sub
        End If

        ' Global flag to limit user keep field clicking on a combo box or other control
        ps.KeepFocus = False
        ' Both flags are set before any command is queued, so they hold whichever button was
        ' pressed.
        ShowSelectedPayitemsWarningFlag = True
        ' Each command string ends with a space, which submits it on the AutoCAD command line just
        ' like Enter.
        Select Case CType(sender, ToolStripButton).Name
            Case ToolStripButtonDrawLine.Name
                SendStringToExecute("PELTELIN_EMX_Draw_line ", True, False, False)
            Case ToolStripButtonDrawPolyline.Name
                SendStringToExecute("PELTELIN_EMX_Draw_pline ", True, False, False)
            Case ToolStripButtonDrawPolygon.Name
                SendStringToExecute("PELTELIN_EMX_Draw_polygon ", True, False, False)
            Case ToolStripButtonDrawCircle.Name
                SendStringToExecute("PELTELIN_EMX_Draw_circle ", True, False, False)
            Case ToolStripButtonDrawSpline.Name
                SendStringToExecute("PELTELIN_EMX_Draw_spline ", True, False, False)
            Case ToolStripButtonDrawRectangle.Name
                SendStringToExecute("PELTELIN_EMX_Draw_rectangle ", True, False, False)
            Case ToolStripButtonDrawArc.Name
                SendStringToExecute("PELTELIN_EMX_Draw_arc ", True, False, False)
            Case ToolStripButtonDrawEllipse.Name
                SendStringToExecute("PELTELIN_EMX_Draw_ellipse ", True, False, False)
            Case ToolStripButtonDrawEllipseArc.Name
                SendStringToExecute("PELTELIN_EMX_Draw_ellipse_a ", True, False, False)
            Case ToolStripButtonInsertBlock.Name
                ' Only the block button resets LoopBlockCommand, so block insertion starts in
                ' single-insert mode.
                LoopBlockCommand = False
                SendStringToExecute("PELTELIN_EMX_Draw_block ", True, False, False)
            Case ToolStripButtonOffset.Name
                SendStringToExecute("PELTELIN_EMX_Draw_offset ", True, False, False)
            Case ToolStripButtonMLine.Name
                SendStringToExecute("PELTELIN_EMX_Draw_mline ", True, False, False)
        End Select

        ' Runs for every button after the command has been queued.
        UndockedSetFocusToDocument()

    End Sub

    ''' <summary>
    ''' Every draw command follows this pattern. A set isDummyCommand is consumed (cleared) and the
    ''' call does nothing. Otherwise UnderEMXInfluence(False) runs and SendDrawCommand gets the
    ''' global command name (underscore prefix) plus the class name of the entity the command should
    ''' produce.
    ''' </summary>
    Public Shared Sub Draw_line()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        SendDrawCommand("_line ", AC.AcDbLine.ToString)
    End Sub

    Public Shared Sub Draw_pline()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        SendDrawCommand("_pline ", AC.AcDbPolyline.ToString)
    End Sub

    Public Shared Sub Draw_polygon()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        ' POLYGON produces a lightweight polyline, so the expected class is AcDbPolyline rather
        ' than a polygon type.
        SendDrawCommand("_polygon ", AC.AcDbPolyline.ToString)
    End Sub

    Public Shared Sub Draw_circle()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        SendDrawCommand("_circle ", AC.AcDbCircle.ToString)
    End Sub

    Public Shared Sub Draw_spline()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        SendDrawCommand("_spline ", AC.AcDbSpline.ToString)
    End Sub

    Public Shared Sub Draw_retangle()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        ' RECTANG also yields a polyline, hence the same expected class as POLYGON and PLINE.
        SendDrawCommand("_rectangle ", AC.AcDbPolyline.ToString)
    End Sub

    Public Shared Sub Draw_arc()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        SendDrawCommand("_arc ", AC.AcDbArc.ToString)
    End Sub

    Public Shared Sub Draw_ellipse()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        SendDrawCommand("_ellipse ", AC.AcDbEllipse.ToString)
    End Sub

    Public Shared Sub Draw_ellipse_a()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        ' The "_a" option starts ELLIPSE in its arc mode; the result is still an AcDbEllipse, so
        ' the same class name is passed.
        SendDrawCommand("_ellipse _a ", AC.AcDbEllipse.ToString)
    End Sub

    ''' <summary>
    ''' A named block is resolved in this order: already in the drawing, then the library on the pay
    ''' item, then a search of all libraries. Only when it is local is it inserted by name; with no
    ''' block name the interactive insert is used.
    ''' </summary>
    Public Shared Sub Draw_block()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        ' The pay item's own EntityAttributes object is used, so a change to it here stays on the
        ' pay item.
        Dim ea As EntityAttributes = TryCast(SelectedPayitem.Tag, EntityAttributes)
        If ea IsNot Nothing AndAlso Trim(ea.Block) <> "" Then
            If Not isBlockLocal(ea.Block) Then
                If Trim(ea.BlockLibrary) = "" Then
                    ed_WriteMessage("Block library not specified, looking for block """ & ea.Block & """ in ALL PELTELIN block libraries.")
                    ' The library found by the search is stored back on the pay item, so the next
                    ' insert of this pay item skips the search.
                    ea.BlockLibrary = GetBlockLibrary(ea.Block)
                End If

                ' Still empty after the search means no library holds the block, so insertion is
                ' abandoned.
                If Trim(ea.BlockLibrary) = "" Then
                    ed_WriteMessage("Error: Block """ & ea.Block & """ not found in PELTELIN block libraries.")
                    Main.Log.Error("Block """ & ea.Block & """ not found in PELTELIN block libraries.")
                    Beep()
                    Exit Sub
                End If

                ed_WriteMessage("Retrieving block """ & ea.Block & """ from block library """ & ea.BlockLibrary & """.")
                ' A failed copy ends the command before any insert, so the user is never asked to
                ' place a block that isn't in the drawing.
                If Not CopyBlockToLocal(ea.Block, ea.BlockLibrary) Then
                    ed_WriteMessage("Error: Block """ & ea.Block & """ not found in """ & ea.BlockLibrary & """ or failed to copy.")
                    Main.Log.Error("Block """ & ea.Block & """ not found in """ & ea.BlockLibrary & """ or failed to copy.")
                    Beep()
                    Exit Sub
                End If
            End If
            ' The command-line form of INSERT takes the block name as its first answer; vbLf
            ' submits that name, leaving the insertion point and scale prompts to the user.
            SendDrawCommand("_-insert " & ea.Block & vbLf, AC.AcDbBlockReference.ToString)
        Else
            ' Without a block name on the pay item, the standard INSERT command lets the user
            ' choose the block.
            SendDrawCommand("_insert ", AC.AcDbBlockReference.ToString)
        End If
    End Sub

    Public Shared Sub Draw_offset()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        ' OFFSET creates no entity class of its own, so a special marker value is passed in place
        ' of an entity class name.
        SendDrawCommand("_offset ", AC.AcDbOffsetCommand.ToString)
    End Sub

    Public Shared Sub Draw_mline()
        If isDummyCommand Then isDummyCommand = False : Exit Sub
        UnderEMXInfluence(False)

        SendDrawCommand("_mline ", AC.AcDbMLine.ToString)
    End Sub

#End Region

#Region "Loop block code. Added 11/20/2014."
#End Region

#Region "Alignment"
    ''' <summary>
    ''' Rebuilds both alignment controls from scratch. Every AlignmentData goes into the combo box,
    ''' but only named ones get a tree node under a root named after the drawing. Each such node
    ''' carries the alignment's ObjectId and gets child nodes for its hatches. Any exception is
    ''' logged and leaves the controls partly filled.
    ''' </summary>
    Public Sub LoadAlignmentComboBoxes()
        Try
            Dim md As List(Of AlignmentData) = AlignmentUtilities.GetComboBoxAlignmentData()

            Me.ComboBoxAlignmentSelection.Items.Clear()
            Me.TreeViewAlignments.Nodes.Clear()

            Dim drawingNode As TreeNode = Me.TreeViewAlignments.Nodes.Add(doc.Name)

            Dim childNode As TreeNode
            For Each item In md
                Me.ComboBoxAlignmentSelection.Items.Add(item)
                If item IsNot Nothing AndAlso item.Name IsNot Nothing AndAlso
                    item.Name.ToLower <> "<none>" AndAlso item.Name.ToLower <> "" Then
                    childNode = drawingNode.Nodes.Add(item.Name)
                    If childNode IsNot Nothing Then
                        ' Image 1 marks alignment nodes and image 2 marks hatch nodes; the root
                        ' keeps the default image.
                        childNode.ImageIndex = 1
                        childNode.SelectedImageIndex = 1
                        childNode.Tag = item.ObjectId
                        ' Runs once per alignment, so the drawing-wide hatch scan is repeated for
                        ' each alignment.
                        getHatchAreas(item.Name, childNode)
                    End If
                End If
            Next
            drawingNode.Expand()

            ' DisplayMember must be set so that GetItemText and FindStringExact work on the
            ' alignment names rather than on the objects' ToString.
            Me.ComboBoxAlignmentSelection.DisplayMember = "Name"
            ' Setting SelectedIndex raises SelectedIndexChanged, so any default other than index 0
            ' is written back to the registry by setSavedAlignmentName.
            Me.ComboBoxAlignmentSelection.SelectedIndex = getDefaultAlignment()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fill the treeview with any hatches containing the alignment name in the XData
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="tn"></param>
    ''' <remarks></remarks>
    Private Sub getHatchAreas(name As String, tn As TreeNode)
        ' Scans every object that matches the hatch/ZalroRa filter and adds a child of tn for each
        ' whose XData alignment name equals name. The child's text is the ID prefix and handle,
        ' plus the area when it has one, and its Tag is the object's ObjectId.
        Try
            Dim selFilter As SelectionFilter = New SelectionFilter(acTypValArraySelectionFilter_HATCH_and_ZalroRa)

            Dim selRes As PromptSelectionResult = ed.SelectAll(selFilter)

            ' An empty selection or a cancelled selection adds no children and logs nothing.
            If selRes.Status <> PromptStatus.OK Then Exit Sub

            Dim SelSet As SelectionSet = selRes.Value
            Dim ids As ObjectIdCollection = New ObjectIdCollection

            ' The document is locked because this runs from a control outside any command context;
            ' the transaction only reads.
            Using doc.LockDocument
                Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                    ' An exception here stops the scan, but nodes already added stay and the
                    ' transaction is still committed.
                    Try
                        For Each objId As ObjectId In SelSet.GetObjectIds
                            Dim e As Autodesk.AutoCAD.DatabaseServices.Entity = tr.GetObject(objId, OpenMode.ForRead, False)
                            Dim xdata As ResultBuffer = e.GetXDataForApplication("ZalroRa")
                            If xdata IsNot Nothing Then ' Is this object xdata-ed?
                                For Each xrb As TypedValue In xdata
                                    ' Code 1001 marks a registered application name in XData. For
                                    ' each one, the whole buffer is parsed into a throwaway
                                    ' EntityAttributes to get its alignment name.
                                    If xrb.TypeCode = 1001 Then
                                        ' is the name of one of the payitems xdata-ed on this object (fundamental objects can have multiple payitems)
                                        Dim ea As New EntityAttributes(True) ' Temporary ea used to strip data out of the xdata
                                        ea.LoadAttributesFromXData(xdata, "")
                                        ' Option Compare Text makes this match case-insensitive,
                                        ' so "CL-Main" matches "cl-main".
                                        If ea.AlignmentName = name Then
                                            ' extract the id
                                            Dim nds As String = Trim(LabelSettings.IDPrefix) & " " & e.Handle.ToString
                                            Dim entval As Object = Nothing
                                            ' The area is read through HasProperty, and only a
                                            ' positive area is added to the node text; zero or
                                            ' missing leaves just the ID.
                                            If HasProperty(e, "Area", entval) Then
                                                If Val(entval.ToString) > 0 Then
                                                    Dim a As Double = Val(entval)
                                                    Dim units As String = ClassLabelSettings.Units(LabelSettings.Readout)
                                                    ' Drawing areas in English units are in square feet,
                                                    ' so a square-yard readout divides by 9: 180 sq ft
                                                    ' shows as 20. In metric drawings the number is
                                                    ' shown unchanged with the mm² label.
                                                    If ClassLabelSettings.DrawingUnits = Settings.DrawingUnitType.acDrawingUnitEnglish Then
                                                        If LabelSettings.Readout = AreaUnitType.acSquareYards Then a = a / 9
                                                    Else
                                                        ' feet^2 is the same as mm^2. If drawing units is metric display the area units as mm^2
                                                        units = ClassLabelSettings.Units(AreaUnitType.acSquareMilliMeters)
                                                    End If
                                                    ' With Precision 2 and a = 20, the text becomes "<ID
                                                    ' prefix> <handle> (<area prefix> 20.00 <units>)".
                                                    nds = Trim(nds) & " (" & Trim(LabelSettings.AreaPrefix) & " " & a.ToString("F" & LabelSettings.Precision.ToString) & " " & Trim(units) & ")"
                                                End If
                                            End If
                                            Dim childNode As TreeNode = tn.Nodes.Add(nds)
                                            childNode.ImageIndex = 2
                                            childNode.SelectedImageIndex = 2
                                            childNode.Tag = objId
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End Try
                    ' Commit only closes the read-only transaction; nothing was changed.
                    tr.Commit()
                End Using
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Get the default alignment index
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getDefaultAlignment() As Integer
        ' Index 0 holds the placeholder entry, so with two items the only real alignment, at index
        ' 1, is chosen directly.
        Dim cnt As Integer = ComboBoxAlignmentSelection.Items.Count

        If cnt <= 1 Then
            getDefaultAlignment = 0
            Exit Function
        ElseIf cnt = 2 Then
            getDefaultAlignment = 1
            Exit Function
        End If

        ' Next comes the name saved for this drawing; FindStringExact ignores case and returns -1
        ' when the name is no longer listed.
        Dim savedName As String = getSavedAlignmentName()
        If savedName <> "" Then
            Dim i As Integer = ComboBoxAlignmentSelection.FindStringExact(savedName)
            If i <> -1 Then
                getDefaultAlignment = i
                Exit Function
            End If
        End If

        For i As Integer = 0 To ComboBoxAlignmentSelection.Items.Count - 1
            If InStr(ComboBoxAlignmentSelection.Items.Item(i).name, "base", CompareMethod.Text) > 0 Or
                InStr(ComboBoxAlignmentSelection.Items.Item(i).name, "bsl", CompareMethod.Text) > 0 Then
                getDefaultAlignment = i
                Exit Function
            End If
        Next

        ' If you can't find an alignment that sounds like the baseline just select the first one
        getDefaultAlignment = 1
    End Function

    ''' <summary>
    ''' Read the registry for the currently selected baseline
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getSavedAlignmentName() As String

        ' The registry holds MAXSAVED numbered slot pairs, DrawingN and AlignmentN. The first slot
        ' whose drawing equals this document's name (case-insensitive under Option Compare Text)
        ' gives the alignment. Returns "" when no slot matches or reading fails.
        Try
            ' Retrieve setting value from the registry.
            For i As Integer = 1 To MAXSAVED
                If GetSetting(AppName, "Alignments", "Drawing" & i.ToString, "") = doc.Name Then
                    getSavedAlignmentName = GetSetting(AppName, "Alignments", "Alignment" & i.ToString, "")
                    Exit Function
                End If
            Next
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        getSavedAlignmentName = ""
    End Function

    ''' <summary>
    ''' Write the baseline name into a registry
    ''' </summary>
    ''' <param name="name"></param>
    ''' <remarks></remarks>
    Private Sub setSavedAlignmentName(name As Object)
        ' An existing slot for this drawing is overwritten in place. Otherwise the pair goes into
        ' the slot named by Index (default 1), and Index advances and wraps. If MAXSAVED were 10
        ' and Index were 10, slot 10 is written and Index becomes 1, so the oldest drawing's entry
        ' is reused next.
        Try
            ' Retrieve setting value from the registry.

            Dim saved As Integer = Convert.ToInt32(GetSetting(AppName, "Alignments", "Index", "1"))
            For i As Integer = 1 To MAXSAVED
                If GetSetting(AppName, "Alignments", "Drawing" & i.ToString, "") = doc.Name Then
                    SaveSetting(AppName, "Alignments", "Alignment" & i.ToString, CType(name, String))
                    Exit Sub
                End If
            Next

            SaveSetting(AppName, "Alignments", "Drawing" & saved.ToString, doc.Name)
            SaveSetting(AppName, "Alignments", "Alignment" & saved.ToString, CType(name, String))
            ' A non-numeric Index value makes Convert.ToInt32 throw above; the exception is logged
            ' and nothing is saved.
            saved += 1
            If saved > MAXSAVED Then saved = 1
            SaveSetting(AppName, "Alignments", "Index", saved.ToString)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Save the user selected alignment in the registry
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboBoxAlignmentSelection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxAlignmentSelection.SelectedIndexChanged

        Dim ctrl As ComboBox = CType(sender, ComboBox)
        ' Index 0 is the placeholder, so choosing it leaves the saved name as it was; other items
        ' are saved by their displayed Name.
        If ctrl.SelectedIndex <> 0 Then setSavedAlignmentName(ctrl.GetItemText(ctrl.SelectedItem)) ' Don't write off "<none>" state

    End Sub

    ''' <summary>
    ''' Use mouse click to select alignment for browsing hatches.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TreeViewAlignments_MouseClick(sender As Object, e As MouseEventArgs) Handles TreeViewAlignments.MouseClick
        ' A right click only moves the selection to the node under the cursor. Any other click
        ' runs the AfterSelect logic directly, so clicking the already-selected node zooms again
        ' even though AfterSelect itself would not fire.
        If e.Button = MouseButtons.Right Then
            ' Select the clicked node
            Me.TreeViewAlignments.SelectedNode = Me.TreeViewAlignments.GetNodeAt(e.X, e.Y)
        Else
            TreeViewAlignments_AfterSelect(sender, New System.Windows.Forms.TreeViewEventArgs(Me.TreeViewAlignments.GetNodeAt(e.X, e.Y)))
        End If
    End Sub

    Private Sub TreeViewAlignments_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewAlignments.AfterSelect
        Try
            ' The selected node is used and e is ignored, so the manual call from MouseClick
            ' depends on the selection already being on the clicked node.
            Dim tn As TreeNode = Me.TreeViewAlignments.SelectedNode
            If tn Is Nothing Then
                Exit Sub
            End If

            ' Zoom into the extents of the alignment
            If tn.Tag IsNot Nothing Then
                DisplayObjectExtents(CType(tn.Tag, ObjectId))
            End If

            ' Change the displayed alignment to the alignment associated with the node clicked on.
            Dim i As Integer = ComboBoxAlignmentSelection.FindStringExact(tn.Text)
            If i <> -1 Then
                ComboBoxAlignmentSelection.SelectedIndex = i
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The picked alignment is selected in the combo box, and its name is added first if it isn't
    ''' listed.
    ''' </summary>
    Private Sub ButtonSelectAlignment_Click(sender As Object, e As EventArgs) Handles ButtonSelectAlignment.Click
        Try
            Dim selAlign As Alignment = AlignmentUtilities.SelectAlignment()
            If selAlign Is Nothing Then
                Exit Sub
            End If
            Dim index As Integer = Me.ComboBoxAlignmentSelection.FindStringExact(selAlign.Name)
            ' If the aligment has not been selected then add it to the list
            If index < 1 Then
                index = Me.ComboBoxAlignmentSelection.Items.Add(selAlign.Name)
            End If
            ' The alignment object is disposed once its name has been read; the combo box keeps
            ' only the name.
            selAlign.Dispose()
            ' and set the drilist to that alignment.
            Me.ComboBoxAlignmentSelection.SelectedIndex = index

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are caught here, and they are shown in a message box
            ' instead of the log.
            MessageBox.Show("Error Message: " & ex.Message, "btnSelectExtentsAlignment_Click", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub ButtonRefreshAlignments_Click(sender As Object, e As EventArgs) Handles ButtonRefreshAlignments.Click
        LoadAlignmentComboBoxes()
    End Sub

    ''' <summary>
    ''' Reads the entity's geometric extents inside a locked read-only transaction and passes their
    ''' corners and ZoomFactor to classZoom.Zoom. Any exception, such as a null id or an object
    ''' without extents, ends the method silently with no zoom and no log entry.
    ''' </summary>
    Public Sub DisplayObjectExtents(ByVal id As ObjectId, Optional ByVal ZoomFactor As Double = 2.0)
        Try
            ' Pending graphics are flushed first so the zoom works on the current display.
            doc.TransactionManager.FlushGraphics()

            Dim x1 As Double, y1 As Double, z1 As Double
            Dim acDocEd As Editor

            Dim ext As Extents3d
            Dim NewPoint1 As Point3d

            Using doc.LockDocument()
                Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                    Dim entityObject As DBObject = tr.GetObject(id, OpenMode.ForRead)
                    Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = CType(entityObject, Autodesk.AutoCAD.DatabaseServices.Entity)

                    ext = ent.GeometricExtents

                    x1 = ((ext.MaxPoint.X - ext.MinPoint.X) / ZoomFactor) + ext.MinPoint.X
                    y1 = ((ext.MaxPoint.Y - ext.MinPoint.Y) / ZoomFactor) + ext.MinPoint.Y
                    z1 = ((ext.MaxPoint.Z - ext.MinPoint.Z) / ZoomFactor) + ext.MinPoint.Z

                    NewPoint1 = New Point3d(x1, y1, z1)
                    tr.Commit()
                End Using
            End Using

            classZoom.Zoom(ext.MinPoint, ext.MaxPoint, Nothing, ZoomFactor)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As System.Exception
        End Try

    End Sub


#End Region

#Region " properties ListView DragDrop Events "

    ''' <summary>
    ''' The drag data is a comma-separated list of row indexes into lvPayitems. For "3,7," the pay
    ''' items on rows 3 and 7 are appended and the empty trailing entry is skipped. Nothing is
    ''' appended when CurrentObjectID is unset. A non-numeric entry throws, which is logged, and the
    ''' remaining entries are skipped.
    ''' </summary>
    Private Sub ListViewProperties_DragDrop(ByVal sender As Object,
                                            ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewProperties.DragDrop
        ' Handles routine calls due to drop events.

        Try
            If e.Data.GetDataPresent(DataFormats.Text) Then
                Dim rowIndexes() As String

                rowIndexes = Split(e.Data.GetData(DataFormats.Text).ToString, ",")

                For Each rowIndex In rowIndexes
                    If rowIndex <> "" Then
                        Dim ea As EntityAttributes = lvPayitems.Items.Item(CType(rowIndex, Integer)).Tag
                        If CurrentObjectID <> Nothing Then AppendPayItemToObject(ea)
                    End If
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ListViewProperties_DragEnter(ByVal sender As Object,
                                             ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewProperties.DragEnter

        ' Only text data is accepted, as a copy; for any other data the effect stays None and the
        ' drop is refused.
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        End If

    End Sub

#End Region

#Region " undocked processing "
#End Region

End Class
End Namespace
