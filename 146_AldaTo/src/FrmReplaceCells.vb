' Rebuilds the border on MicroStation sheet models: it deletes the elements found at fixed sheet
' coordinates, then places a border cell and a sheet-number title cell, using the layout picked
' with the radio buttons. On load the form fills ListBox1 with the .dgn files in the active design
' file's folder, and the two picture-box handlers move paths between ListBox1 and ListBox2, the
' batch list. Button2 edits only the active model, Button5 edits every sheet model of the active
' file, and Button3 opens each file in ListBox2 in turn and applies the Button5 steps to it. All
' edits go through the CAD input queue as typed commands, data points and resets. Each step
' therefore relies on the previous tool having been ended, so that the next data point reaches the
' right command.
Imports System.IO
Imports Bentley.Interop.MicroStationDGN
Imports Bentley.MicroStation
Imports Bentley.MstnPlatformNET.InteropServices.Utilities

Partial Public Class FrmReplaceCells
    Public oFilePath2 As String
    Public strUserInput As String
    Public oReferenceName As String

    Private Sub UserForm_Initialize()

    End Sub

    ''' <summary>
    ''' Moves the selected file paths from the available list (ListBox1) to the batch list
    ''' (ListBox2), which Button3 later processes. A SelectedIndex of -1 means nothing is selected,
    ''' so the user is prompted and nothing moves.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

        If ListBox1.SelectedIndex = -1 Then MsgBox("Please select a Sheet") : Exit Sub

        ' The selection is copied into a separate list first. Removing items from ListBox1 changes
        ' its SelectedItems collection, so looping over that collection directly while removing
        ' would alter it mid-loop.
        Dim arrResults As List(Of Object) = ListBox1.SelectedItems.Cast(Of Object).ToList()

        ' Items are added to the batch list in selection order. Each item is removed from the
        ' source list, so a path sits in only one of the two lists after the move.
        For Each sResult In arrResults
            ListBox2.Items.Add(sResult)
            ListBox1.Items.Remove(sResult)
        Next sResult
    End Sub

    ''' <summary>
    ''' Reverse of the PictureBox1 handler: it moves the selected paths from the batch list back to
    ''' the available list, using the same copy-then-move pattern and the same empty-selection
    ''' prompt.
    ''' </summary>
    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        If ListBox2.SelectedIndex = -1 Then MsgBox("Please select a Sheet") : Exit Sub

        ' The snapshot is needed here for the same reason: removing from ListBox2 changes its
        ' SelectedItems while the loop runs.
        Dim arrResults As List(Of Object) = ListBox2.SelectedItems.Cast(Of Object).ToList()

        For Each sResult In arrResults
            ListBox1.Items.Add(sResult)
            ListBox2.Items.Remove(sResult)
        Next sResult
    End Sub

    ''' <summary>
    ''' Sends an MDL unload key-in for the named application and then closes the form. It has no
    ''' Handles clause, so it runs only if it is wired up elsewhere.
    ''' </summary>
    Private Sub PictureBox3_Click(sender As Object, e As EventArgs)
        ComApp.CadInputQueue.SendCommand("mdl Unload PELTELINReplaceNotes")
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the available-file list when the form opens. The folder comes from the path of the
    ''' design file that is active at that moment.
    ''' </summary>
    Private Sub FrmPlaceNotes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The trailing backslash is added for display in TextBox2. DirectoryInfo accepts the path
        ' with or without it.
        TextBox2.Text = ComApp.ActiveDesignFile.Path & "\"
        ListBox1.Refresh()
        Dim oFile As System.IO.FileInfo
        ' DirectoryInfo is built from the text box contents, so the folder listed is the one shown
        ' to the user when the form loads.
        Dim di2 As New DirectoryInfo(TextBox2.Text)
        Dim oFInfo2() As FileInfo
        ' Only files in that one folder are listed; subfolders are not searched. If the folder has
        ' no .dgn files, ListBox1 stays empty and the batch list can only be filled by dragging
        ' text onto it.
        oFInfo2 = di2.GetFiles("*.dgn")
        For Each oFile In oFInfo2
            ' Full paths are stored, because Button3 passes each batch-list item straight to
            ' OpenDesignFile.
            ListBox1.Items.Add(oFile.FullName)
        Next
        ' AA is the active angle key-in. Setting it to 0 means cells placed later by this form are
        ' not rotated.
        ComApp.CadInputQueue.SendCommand("AA=0")
    End Sub

    ''' <summary>
    ''' Adds whatever text was dropped as a new list entry. No check is made that the text is a file
    ''' path.
    ''' </summary>
    Private Sub ListBox1_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragDrop
        ListBox1.Items.Add(e.Data.GetData(DataFormats.Text))
    End Sub

    ''' <summary>
    ''' Allows a copy drop only when the dragged data offers a string format. For any other data the
    ''' cursor shows that a drop is refused.
    ''' </summary>
    Private Sub ListBox1_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragEnter
        e.Effect = If(e.Data.GetDataPresent(DataFormats.StringFormat), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    ''' <summary>
    ''' Same as the ListBox1 drop handler, but for the batch list. A path dropped here is opened
    ''' directly by Button3.
    ''' </summary>
    Private Sub ListBox2_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles ListBox2.DragDrop
        ListBox2.Items.Add(e.Data.GetData(DataFormats.Text))
    End Sub

    ''' <summary>
    ''' Accepts only string data, matching the ListBox1 drag-enter rule.
    ''' </summary>
    Private Sub ListBox2_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles ListBox2.DragEnter
        e.Effect = If(e.Data.GetDataPresent(DataFormats.StringFormat), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    ''' <summary>
    ''' Applies the chosen layout to every sheet model in the active design file. Models of other
    ''' types are skipped. The two 36-wide choices only show a message here, and with no option
    ''' checked the handler simply exits.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click

        ' Only this branch turns shared cells off and sets the active scale to 1 before placing
        ' cells. The other two branches send only the cell-maintenance command.
        If RadioButton1.Checked = True Then 'RoadWay border
            Dim sOpenFile As String
            sOpenFile = ComApp.ActiveDesignFile.Name 'filename
            ' Turning shared cells off makes the border and title cells that follow go in as
            ' ordinary cells, not shared-cell instances.
            ComApp.CadInputQueue.SendCommand("set sharecell off")
            ' Closes the cell maintenance dialog before the automated key-ins run.
            ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")
            ' Sets the active scale to 1 so the cells are placed at their stored size, with no
            ' stretching from a leftover scale.
            ComApp.CadInputQueue.SendKeyin("active scale = 1")

            Dim dm As ModelReference
            ' Models are visited in the file's own model order. Activating each sheet model makes
            ' it the target of the queued commands below.
            For Each dm In ComApp.ActiveDesignFile.Models
                If dm.Type = MsdModelType.msdModelTypeSheet Then
                    ' Activation has to happen before the queued commands, because data points go
                    ' to the active model.
                    dm.Activate()

                    ' The next three blocks each remove one element. Delete Element is started,
                    ' the same point is sent twice (the first data point identifies the element
                    ' there and the second accepts the deletion), and a reset ends the tool. If no
                    ' element lies at the point, nothing is deleted and the sequence still
                    ' continues.
                    Dim TitleBlockOrig As Point3d
                    TitleBlockOrig.X = 0.04583311
                    TitleBlockOrig.Y = 0.00416661
                    TitleBlockOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                    ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                    ComApp.CadInputQueue.SendReset()
                    ' Returning to the default command clears the delete tool, so the next Delete
                    ' Element starts from a fresh identify step.
                    Call ComApp.CommandState.StartDefaultCommand()

                    Dim CopyRightOrig As Point3d
                    CopyRightOrig.X = 0.56334563
                    CopyRightOrig.Y = 0.02874984
                    CopyRightOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                    ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    Dim PdfOrigin As Point3d
                    PdfOrigin.X = 1.13624099776774
                    PdfOrigin.Y = 0.032738636000613
                    PdfOrigin.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                    ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    ' The Roadway border origin is (-0.02083329, -0.02083329), which sits slightly
                    ' below and left of the sheet origin. The Structures border in the next branch
                    ' is placed at (0, 0).
                    Dim BdrOrigin As Point3d
                    BdrOrigin.X = (-0.02083329)
                    BdrOrigin.Y = (-0.02083329)
                    BdrOrigin.Z = 0.0#
                    ' The placement tool is started, then the active cell is set, then Place Cell
                    ' Icon is sent again. The data point therefore places the newly set cell, not
                    ' whichever cell was active before.
                    ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                    ComApp.CadInputQueue.SendCommand("active cell 11x17 Sheet Border")
                    ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                    ' A single data point places one cell instance at the origin, and the reset
                    ' stops the tool from waiting for a second placement.
                    ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    ' The title cell goes at X 1.3291613, Y 0.00416661. That Y is the same as the
                    ' title-block deletion point's Y, so the cell lines up with the row cleared
                    ' above.
                    Dim TitleNoOrig As Point3d
                    TitleNoOrig.X = 1.3291613
                    TitleNoOrig.Y = 0.00416661
                    TitleNoOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                    ComApp.CadInputQueue.SendCommand("Active Cell Roadway Sheet Number Title")
                    ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                    ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
                    ' No default command follows this reset. The next sheet model starts with a
                    ' new Delete Element command, which takes over from the placement tool.
                    ComApp.CadInputQueue.SendReset()

                End If
            Next
        ElseIf RadioButton2.Checked = True Then 'Structures 11x17 border
            ' The Structures branch runs the same three deletions at the same first two points as
            ' the Roadway branch. Its third point differs: X 1.12306555835238 instead of
            ' 1.13624099776774.
            Dim sOpenFile As String
            sOpenFile = ComApp.ActiveDesignFile.Name 'filename
            ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")


            Dim dm As ModelReference
            For Each dm In ComApp.ActiveDesignFile.Models
                If dm.Type = MsdModelType.msdModelTypeSheet Then
                    dm.Activate()

                    Dim TitleBlockOrig As Point3d
                    TitleBlockOrig.X = 0.04583311
                    TitleBlockOrig.Y = 0.00416661
                    TitleBlockOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                    ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    Dim CopyRightOrig As Point3d
                    CopyRightOrig.X = 0.56334563
                    CopyRightOrig.Y = 0.02874984
                    CopyRightOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                    ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    Dim PdfOrigin As Point3d
                    PdfOrigin.X = 1.12306555835238
                    PdfOrigin.Y = 0.051984769813202
                    PdfOrigin.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                    ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    ' This border is placed at (0, 0), unlike the Roadway and Structures-Rdwy
                    ' borders, which go at about -0.0208 in both X and Y.
                    Dim BdrOrigin As Point3d
                    BdrOrigin.X = 0.0#
                    BdrOrigin.Y = 0.0#
                    BdrOrigin.Z = 0.0#
                    ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                    ComApp.CadInputQueue.SendCommand("Active Cell 11x17 Structures Sheet Border")
                    ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                    ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    Dim TitleNoOrig As Point3d
                    TitleNoOrig.X = 1.3291613
                    TitleNoOrig.Y = 0.00416661
                    TitleNoOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                    ' The Structures title cell name has a hyphen between Number and Title. It
                    ' must match the cell name exactly, or the placement finds no cell.
                    ComApp.CadInputQueue.SendCommand("Active Cell Structures Sheet Number-Title")
                    ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                    ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
                    ComApp.CadInputQueue.SendReset()

                End If
            Next
        ElseIf RadioButton5.Checked = True Then '11x17 Structures-Rdwy Plan Sheet

            ' The Structures-Rdwy branch deletes at X 0.0625, Y 0 for its first point, where the
            ' other two layouts use (0.04583311, 0.00416661). It then uses the Roadway title cell
            ' with its own border cell.
            Dim sOpenFile As String
            sOpenFile = ComApp.ActiveDesignFile.Name 'filename

            ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")

            Dim dm As ModelReference
            For Each dm In ComApp.ActiveDesignFile.Models
                If dm.Type = MsdModelType.msdModelTypeSheet Then
                    dm.Activate()

                    Dim TitleBlockOrig As Point3d
                    TitleBlockOrig.X = 0.0625
                    TitleBlockOrig.Y = 0.0#
                    TitleBlockOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                    ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    Dim CopyRightOrig As Point3d
                    CopyRightOrig.X = 0.56334563
                    CopyRightOrig.Y = 0.02874984
                    CopyRightOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                    ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    ' The third deletion point for this layout is (1.11783811333957,
                    ' 0.0359624381418402), different from both other 11x17 layouts.
                    Dim PdfOrigin As Point3d
                    PdfOrigin.X = 1.11783811333957
                    PdfOrigin.Y = 0.0359624381418402
                    PdfOrigin.Z = 0.0#
                    ComApp.CadInputQueue.SendCommand("Delete Element")
                    ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                    ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    Dim BdrOrigin As Point3d
                    BdrOrigin.X = (-0.02083329)
                    BdrOrigin.Y = (-0.02083329)
                    BdrOrigin.Z = 0.0#
                    ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                    ' The border cell goes at the same offset origin as the Roadway border.
                    ComApp.CadInputQueue.SendCommand("Active Cell 11x17 Structures-Rdwy Border")
                    ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                    ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
                    ComApp.CadInputQueue.SendReset()
                    Call ComApp.CommandState.StartDefaultCommand()

                    Dim TitleNoOrig As Point3d
                    TitleNoOrig.X = 1.3291613
                    TitleNoOrig.Y = 0.00416661
                    TitleNoOrig.Z = 0.0#
                    ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                    ComApp.CadInputQueue.SendCommand("Active Cell Roadway Sheet Number Title")
                    ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                    ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
                    ComApp.CadInputQueue.SendReset()

                End If
            Next
        ElseIf RadioButton3.Checked = True Then '36 x 48 
            ' In this handler the 36x48 and 36x72 choices only report that the function is not
            ' enabled. Button2 does handle them, on the active model.
            MsgBox("This Function is Not Enabled")
        ElseIf RadioButton4.Checked = True Then '36 x 72 
            MsgBox("This Function is Not Enabled")
        Else
            ' Reached when no radio button is checked: nothing is sent to MicroStation.
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Applies the chosen layout to the active model only, so the user must already be in a sheet
    ''' model. Unlike Button5 and Button3, it also handles the 36x48 and 36x72 layouts.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If RadioButton1.Checked = True Then '11x17 RoadWay border
            Dim sOpenFile As String
            sOpenFile = ComApp.ActiveDesignFile.Name 'filename
            ComApp.CadInputQueue.SendCommand("set sharecell off")
            ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")
            ComApp.CadInputQueue.SendKeyin("active scale = 1")

            ' The model-type check comes after the setup key-ins. So if the user is not in a sheet
            ' model, shared-cell, dialog and scale settings have already been sent before the
            ' message appears.
            If ComApp.ActiveModelReference.Type <> MsdModelType.msdModelTypeSheet Then MsgBox("You are not in a Sheet Model") : Exit Sub
            Dim TitleBlockOrig As Point3d
            TitleBlockOrig.X = 0.04583311
            TitleBlockOrig.Y = 0.00416661
            TitleBlockOrig.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
            ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim CopyRightOrig As Point3d
            CopyRightOrig.X = 0.56334563
            CopyRightOrig.Y = 0.02874984
            CopyRightOrig.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
            ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim PdfOrigin As Point3d
            PdfOrigin.X = 1.13624099776774
            PdfOrigin.Y = 0.032738636000613
            PdfOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
            ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim BdrOrigin As Point3d
            BdrOrigin.X = (-0.02083329)
            BdrOrigin.Y = (-0.02083329)
            BdrOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell 11x17 Sheet Border")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim TitleNoOrig As Point3d
            TitleNoOrig.X = 1.3291613 ' if you change to text make sure and address the origin by changing this value
            TitleNoOrig.Y = 0.00416661
            TitleNoOrig.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell Roadway Sheet Number Title")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
            ComApp.CadInputQueue.SendReset()

        ElseIf RadioButton2.Checked = True Then '11x17 Structures border
            Dim sOpenFile As String
            sOpenFile = ComApp.ActiveDesignFile.Name 'filename
            ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")

            ' This check stops the Structures deletions and placements when the active model is
            ' not a sheet, so design models are never edited by this path.
            If ComApp.ActiveModelReference.Type <> MsdModelType.msdModelTypeSheet Then MsgBox("You are not in a Sheet Model") : Exit Sub
            Dim TitleBlockOrig As Point3d
            TitleBlockOrig.X = 0.04583311
            TitleBlockOrig.Y = 0.00416661
            TitleBlockOrig.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
            ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim CopyRightOrig As Point3d
            CopyRightOrig.X = 0.56334563
            CopyRightOrig.Y = 0.02874984
            CopyRightOrig.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
            ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim PdfOrigin As Point3d
            PdfOrigin.X = 1.12306555835238
            PdfOrigin.Y = 0.051984769813202
            PdfOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
            ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim BdrOrigin As Point3d
            BdrOrigin.X = 0.0#
            BdrOrigin.Y = 0.0#
            BdrOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell 11x17 Structures Sheet Border")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim TitleNoOrig As Point3d
            TitleNoOrig.X = 1.3291613
            TitleNoOrig.Y = 0.00416661
            TitleNoOrig.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell Structures Sheet Number-Title")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
            ComApp.CadInputQueue.SendReset()

        ElseIf RadioButton5.Checked = True Then '11x17 Structures-Rdwy Plan Sheet

            Dim sOpenFile As String
            sOpenFile = ComApp.ActiveDesignFile.Name 'filename

            ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")

            ' Same sheet-model check for the Structures-Rdwy layout.
            If ComApp.ActiveModelReference.Type <> MsdModelType.msdModelTypeSheet Then MsgBox("You are not in a Sheet Model") : Exit Sub
            Dim TitleBlockOrig As Point3d
            TitleBlockOrig.X = 0.0625
            TitleBlockOrig.Y = 0.0#
            TitleBlockOrig.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
            ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim PdfOrigin As Point3d
            PdfOrigin.X = 1.11783811333957
            PdfOrigin.Y = 0.0359624381418402
            PdfOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
            ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim CopyRightOrig As Point3d
            CopyRightOrig.X = 0.56334563
            CopyRightOrig.Y = 0.02874984
            CopyRightOrig.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
            ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim BdrOrigin As Point3d
            BdrOrigin.X = (-0.02083329)
            BdrOrigin.Y = (-0.02083329)
            BdrOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell 11x17 Structures-Rdwy Border")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim TitleNoOrig As Point3d
            TitleNoOrig.X = 1.3291613
            TitleNoOrig.Y = 0.00416661
            TitleNoOrig.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell Roadway Sheet Number Title")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
            ComApp.CadInputQueue.SendReset()
        ElseIf RadioButton3.Checked = True Then '36 x 48 
            ' 36x48 layout. It deletes at three points, places the Roadway title cell at
            ' (3.9750995, 0.0250004), and then places the 36x48 border at (0, 0). Here the border
            ' goes in last, after the title.
            Dim sOpenFile As String
            sOpenFile = ComApp.ActiveDesignFile.Name 'filename
            ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")
            If ComApp.ActiveModelReference.Type <> MsdModelType.msdModelTypeSheet Then MsgBox("You are not in a Sheet Model") : Exit Sub
            ' The first deletion point is (0.025, 0.025), not the border placement origin. The new
            ' border is placed later at (0, 0).
            Dim BdrOrigin As Point3d
            BdrOrigin.X = 0.025
            BdrOrigin.Y = 0.025
            BdrOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim PeltelinOrigin As Point3d
            PeltelinOrigin.X = 3.17272315
            PeltelinOrigin.Y = 0.05643591
            PeltelinOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(PeltelinOrigin)
            ComApp.CadInputQueue.SendDataPoint(PeltelinOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim PdfOrigin As Point3d
            PdfOrigin.X = 3.76411907390748
            PdfOrigin.Y = 0.0547235879082213
            PdfOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
            ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim TitleNoOrig As Point3d
            TitleNoOrig.X = 3.9750995
            TitleNoOrig.Y = 0.0250004
            TitleNoOrig.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell Roadway Sheet Number Title")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
            ComApp.CadInputQueue.SendReset()

            ' The border is placed at the sheet origin as its final step, and the default command
            ' is restored afterwards.
            Dim BdrOrigin2 As Point3d
            BdrOrigin2.X = 0.0R
            BdrOrigin2.Y = 0.0R
            BdrOrigin2.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell 36x48 Sheet Border")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin2)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

        ElseIf RadioButton4.Checked = True Then '36 x 72 
            ' 36x72 layout. The title cell is placed first, at the same point as in the 36x48
            ' layout, and only then are the two deletions run, followed by the 36x72 border at (0,
            ' 0). Unlike 36x48, it has no third deletion.
            Dim sOpenFile As String
            sOpenFile = ComApp.ActiveDesignFile.Name
            ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")
            If ComApp.ActiveModelReference.Type <> MsdModelType.msdModelTypeSheet Then MsgBox("You are not in a Sheet Model") : Exit Sub

            Dim TitleNoOrig As Point3d
            TitleNoOrig.X = 3.9750995
            TitleNoOrig.Y = 0.0250004
            TitleNoOrig.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell Roadway Sheet Number Title")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
            ComApp.CadInputQueue.SendReset()

            Dim BdrOrigin As Point3d
            BdrOrigin.X = 0.025
            BdrOrigin.Y = 0.025
            BdrOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            ' This point is (5.17272315, 0.05643591): exactly 2.0 further in X than the matching
            ' 36x48 point (3.17272315), with the same Y.
            Dim PeltelinOrigin As Point3d
            PeltelinOrigin.X = 5.17272315
            PeltelinOrigin.Y = 0.05643591
            PeltelinOrigin.Z = 0.0#
            ComApp.CadInputQueue.SendCommand("Delete Element")
            ComApp.CadInputQueue.SendDataPoint(PeltelinOrigin)
            ComApp.CadInputQueue.SendDataPoint(PeltelinOrigin)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

            Dim BdrOrigin2 As Point3d
            BdrOrigin2.X = 0.0#
            BdrOrigin2.Y = 0.0#
            BdrOrigin2.Z = 0.0#
            ComApp.CadInputQueue.SendKeyin("Place cell Icon")
            ComApp.CadInputQueue.SendCommand("Active Cell 36x72 Sheet Border")
            ComApp.CadInputQueue.SendCommand("Place Cell Icon")
            ComApp.CadInputQueue.SendDataPoint(BdrOrigin2)
            ComApp.CadInputQueue.SendReset()
            Call ComApp.CommandState.StartDefaultCommand()

        End If
    End Sub

    ''' <summary>
    ''' Batch version of Button5. It opens each path in the batch list and edits every sheet model
    ''' in that file. The 36-wide choices only show a message, and with no option checked nothing
    ''' runs. An empty batch list means the loops do nothing.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        If RadioButton1.Checked = True Then 'RoadWay border
            ' Items are processed in list order. Each path must name a design file that can be
            ' opened, because it is passed to OpenDesignFile without checks.
            For Each eItem In ListBox2.Items

                ' Opening a file makes it the active design file, so the model loop below walks
                ' the newly opened file's models. The previously active file is not reopened when
                ' the batch ends.
                ComApp.OpenDesignFile(eItem)
                ' These settings are sent again after each file is opened, so they are in force
                ' for every file in the batch.
                ComApp.CadInputQueue.SendCommand("set sharecell off")
                ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")
                ComApp.CadInputQueue.SendKeyin("active scale = 1")

                Dim dm As ModelReference
                For Each dm In ComApp.ActiveDesignFile.Models
                    If dm.Type = MsdModelType.msdModelTypeSheet Then
                        dm.Activate()

                        Dim TitleBlockOrig As Point3d
                        TitleBlockOrig.X = 0.04583311
                        TitleBlockOrig.Y = 0.00416661
                        TitleBlockOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                        ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        Dim CopyRightOrig As Point3d
                        CopyRightOrig.X = 0.56334563
                        CopyRightOrig.Y = 0.02874984
                        CopyRightOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                        ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        Dim PdfOrigin As Point3d
                        PdfOrigin.X = 1.13624099776774
                        PdfOrigin.Y = 0.032738636000613
                        PdfOrigin.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                        ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        ' In the batch path the title cell is placed before the border. Button5
                        ' and Button2 place the border first. The cell names and origins match
                        ' those handlers.
                        Dim TitleNoOrig As Point3d
                        TitleNoOrig.X = 1.3291613
                        TitleNoOrig.Y = 0.00416661
                        TitleNoOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                        ComApp.CadInputQueue.SendCommand("Active Cell Roadway Sheet Number Title")
                        ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                        ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
                        ComApp.CadInputQueue.SendReset()

                        Dim BdrOrigin As Point3d
                        BdrOrigin.X = (-0.02083329)
                        BdrOrigin.Y = (-0.02083329)
                        BdrOrigin.Z = 0.0#
                        ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                        ComApp.CadInputQueue.SendCommand("active cell 11x17 Sheet Border")
                        ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                        ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                    End If
                Next
            Next eItem
        ElseIf RadioButton2.Checked = True Then '11x17 Structures border
            ' Structures layout applied to every file in the batch list. It uses the same points
            ' and cells as the Structures branch of Button5, with the title placed before the
            ' border.
            For Each eItem In ListBox2.Items

                ComApp.OpenDesignFile(eItem)
                ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")

                Dim dm As ModelReference
                For Each dm In ComApp.ActiveDesignFile.Models
                    If dm.Type = MsdModelType.msdModelTypeSheet Then
                        dm.Activate()

                        Dim TitleBlockOrig As Point3d
                        TitleBlockOrig.X = 0.04583311
                        TitleBlockOrig.Y = 0.00416661
                        TitleBlockOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                        ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        Dim CopyRightOrig As Point3d
                        CopyRightOrig.X = 0.56334563
                        CopyRightOrig.Y = 0.02874984
                        CopyRightOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                        ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        Dim PdfOrigin As Point3d
                        PdfOrigin.X = 1.12306555835238
                        PdfOrigin.Y = 0.051984769813202
                        PdfOrigin.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                        ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        Dim TitleNoOrig As Point3d
                        TitleNoOrig.X = 1.3291613
                        TitleNoOrig.Y = 0.00416661
                        TitleNoOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                        ComApp.CadInputQueue.SendCommand("Active Cell Structures Sheet Number-Title")
                        ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                        ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
                        ComApp.CadInputQueue.SendReset()

                        Dim BdrOrigin As Point3d
                        BdrOrigin.X = 0.0#
                        BdrOrigin.Y = 0.0#
                        BdrOrigin.Z = 0.0#
                        ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                        ComApp.CadInputQueue.SendCommand("Active Cell 11x17 Structures Sheet Border")
                        ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                        ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                    End If
                Next
            Next eItem
        ElseIf RadioButton5.Checked = True Then '11x17 Structures-Rdwy Plan Sheet
            ' Structures-Rdwy layout for every file in the batch list. The deletion points and
            ' cells match Button5's Structures-Rdwy branch.
            For Each eItem In ListBox2.Items

                ComApp.OpenDesignFile(eItem)
                ComApp.CadInputQueue.SendCommand("dialog cellmaintenance off")

                Dim dm As ModelReference
                For Each dm In ComApp.ActiveDesignFile.Models
                    If dm.Type = MsdModelType.msdModelTypeSheet Then
                        dm.Activate()

                        Dim TitleBlockOrig As Point3d
                        TitleBlockOrig.X = 0.0625
                        TitleBlockOrig.Y = 0.0#
                        TitleBlockOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                        ComApp.CadInputQueue.SendDataPoint(TitleBlockOrig)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        Dim CopyRightOrig As Point3d
                        CopyRightOrig.X = 0.56334563
                        CopyRightOrig.Y = 0.02874984
                        CopyRightOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                        ComApp.CadInputQueue.SendDataPoint(CopyRightOrig)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        Dim PdfOrigin As Point3d
                        PdfOrigin.X = 1.11783811333957
                        PdfOrigin.Y = 0.0359624381418402
                        PdfOrigin.Z = 0.0#
                        ComApp.CadInputQueue.SendCommand("Delete Element")
                        ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                        ComApp.CadInputQueue.SendDataPoint(PdfOrigin)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                        Dim TitleNoOrig As Point3d
                        TitleNoOrig.X = 1.3291613
                        TitleNoOrig.Y = 0.00416661
                        TitleNoOrig.Z = 0.0#
                        ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                        ComApp.CadInputQueue.SendCommand("Active Cell Roadway Sheet Number Title")
                        ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                        ComApp.CadInputQueue.SendDataPoint(TitleNoOrig)
                        ComApp.CadInputQueue.SendReset()

                        Dim BdrOrigin As Point3d
                        BdrOrigin.X = (-0.02083329)
                        BdrOrigin.Y = (-0.02083329)
                        BdrOrigin.Z = 0.0#
                        ComApp.CadInputQueue.SendKeyin("Place cell Icon")
                        ComApp.CadInputQueue.SendCommand("Active Cell 11x17 Structures-Rdwy Border")
                        ComApp.CadInputQueue.SendCommand("Place Cell Icon")
                        ComApp.CadInputQueue.SendDataPoint(BdrOrigin)
                        ComApp.CadInputQueue.SendReset()
                        Call ComApp.CommandState.StartDefaultCommand()

                    End If
                Next
            Next eItem
        ElseIf RadioButton3.Checked = True Then '36 x 48 
            ' As in Button5, the large-sheet layouts cannot be run on the batch list.
            MsgBox("This Function is Not Enabled")
        ElseIf RadioButton4.Checked = True Then '36 x 72 
            MsgBox("This Function is Not Enabled")
        Else
            ' With no layout chosen the batch list is left untouched and no file is opened.
            Exit Sub
        End If

    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Closes the form. It has no Handles clause, so it runs only if it is wired up elsewhere.
    ''' </summary>
    Private Sub CmdExit_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes the form without sending any command. The batch list contents are discarded with the
    ''' form.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
