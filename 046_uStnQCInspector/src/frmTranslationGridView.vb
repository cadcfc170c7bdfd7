' Backs a MicroStation dialog that lists QC violations in DataGridView1, one element per row, so
' the user can inspect, fix or excuse them. Selecting or double-clicking a row activates that
' row's model and looks up the element by ID. The context-menu handlers do three jobs: move
' elements to a chosen level, reset color, weight and style to ByLevel, or record a rule
' exception. Each then removes the handled rows and lowers errorEntities, so QCPercent can refresh
' lblStatus. Exceptions are kept in a six-field CSV in an eng_data folder next to the design file;
' loadExceptions reads it and writeExceptionFile rewrites all of it. The constructor captures the
' user's highlight settings and FormClosing writes them back, so anything that changes them in
' between is undone on close.
Imports Bentley.Interop.MicroStationDGN
Imports Bentley.DgnPlatformNET
Imports Bentley.MicroStation
Imports System.Collections.Generic
Imports PELTELIN.CADD.Standards
Imports PELTELIN.CADD.Standards.Domain

Public Class frmTranslationGridView

    ''' <summary>
    ''' Lowered by one for each row that a fix or exception handler removes. Together with
    ''' totalEntities it feeds QCPercent and the status text.
    ''' </summary>
    Public errorEntities As Integer ' count of element exceptions that need corrected
    Public totalEntities As Integer ' count of elements checked
    ''' <summary>
    ''' Appears only in the status line built by menuItemCreateException_Click.
    ''' </summary>
    Public activefilename As String
    Public rulefilename As String
    Public qcyear As String
    ' list of layers found in the meta data composites for the active file
    Public layerList As SortedList(Of String, String)

    ''' <summary>
    ''' Holds the element last opened by a row double-click. Its highlight is cleared before another
    ''' element is picked, after a fix, and when the dialog is cancelled or closed.
    ''' </summary>
    Dim currentSelectedElement As Element ' element currently highlighted via datagrid grid selection
    ''' <summary>
    ''' Cap on exceptions per rule file. It is checked once against the loaded list before anything
    ''' opens, and again against the running count as new exceptions are added.
    ''' </summary>
    Const maxExceptions As Integer = 10

    ''' <summary>
    ''' Filled in New from tcb-&gt;hiliteColor when no override color is in use. FormClosing writes
    ''' it back to tcb-&gt;hiliteColor.
    ''' </summary>
    Public activeHiliteColor As Integer ' Color to Allow for highlight of selected Element -- should be in the uStnUtilities class

    ''' <summary>
    ''' Override flag and raw BBGGRR override color read in New. FormClosing restores only the flag.
    ''' </summary>
    Private userPrefOverrideHiliteColorFlag As Integer
    Private userPrefOverrideHiliteColor As UInt32
    <System.Runtime.InteropServices.DllImportAttribute("user32.dll", EntryPoint:="FindWindow", SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function FindWindowByCaption(ByVal zero As IntPtr, ByVal lpWindowName As String) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32.dll", EntryPoint:="FindWindow", SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function FindWindow(
               ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Clears the detail labels and paints btnColor with the highlight color MicroStation currently
    ''' uses. The user's override setting is read first; when it is off, the indexed highlight color
    ''' is used instead. Any exception shows in a message box and leaves the form partly set up.
    ''' </summary>
    Public Sub New()
        Const MODULE_NAME As String = "New"

        ' This call is required by the Windows Form Designer.
        Try
            Dim frmCaption As String = "QC Translation (v" & My.Application.Info.Version.ToString & ")"
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            currentSelectedElement = Nothing ' initialize element as not selected
            lblModelName.Text = ""
            lblLevel.Text = ""
            lblElementType.Text = ""
            lblColor.Text = ""
            lblWeight.Text = ""
            lblLinestyle.Text = ""
            'save users hilite color settings, restore on close
            Dim colorString As String

            ' A nonzero value means the user has turned on a custom element-highlight color. That
            ' color is then shown on btnColor instead of the indexed highlight color.
            Dim useOverrideColor As Integer = uStnQCInspector.m_App.GetCExpressionValue("userPrefsP->useColorOverrideElementHilite")
            If useOverrideColor <> 0 Then
                Dim originalInput As UInt32 = uStnQCInspector.m_App.GetCExpressionValue("userPrefsP->colorOverrideElementHilite") ' BBGGRR
                ' Worked example: a stored value of 255 gives "ff", which is padded to "0000ff".
                ' Padding only covers two- and four-digit strings; the swap below reads six
                ' characters.
                colorString = Convert.ToString(originalInput, 16)
                If colorString.Length = 2 Then
                    colorString = "0000" + colorString
                End If
                If colorString.Length = 4 Then
                    colorString = "00" + colorString
                End If

                ' Swaps the BB and RR byte pairs to get RRGGBB for .NET. "0000ff" becomes
                ' "ff0000", which parses to 16711680, that is red 255.
                Dim s As String = colorString(4) + colorString(5) + colorString(2) + colorString(3) + colorString(0) + colorString(1)
                Dim i As Integer = Convert.ToInt32(s, 16)
                ' Color.FromArgb(Integer) takes alpha from the top byte, which is zero here. The
                ' next line rebuilds the color with alpha 255 so the button shows it opaque.
                Dim clr As Color = Color.FromArgb(i)
                btnColor.BackColor = Color.FromArgb(255, clr)
                btnColor.Refresh()
                Me.userPrefOverrideHiliteColor = originalInput
                Me.userPrefOverrideHiliteColorFlag = useOverrideColor
            Else
                Dim hilitecolor As Integer
                ' The indexed highlight color is saved in activeHiliteColor so FormClosing can
                ' restore it.
                hilitecolor = uStnQCInspector.m_App.GetCExpressionValue("tcb->hiliteColor")
                activeHiliteColor = hilitecolor
                Dim clr As Color 'default magenta
                ' Maps highlight indexes 0 to 9 to fixed .NET colors. Any other index falls back
                ' to magenta.
                Select Case hilitecolor
                    Case 0
                        clr = Color.Black
                    Case 1
                        clr = Color.Blue
                    Case 2
                        clr = Color.Green
                    Case 3
                        clr = Color.Cyan
                    Case 4
                        clr = Color.Red
                    Case 5
                        clr = Color.Magenta
                    Case 6
                        clr = Color.Yellow
                    Case 7
                        clr = Color.White
                    Case 8
                        clr = Color.LightGray
                    Case 9
                        clr = Color.DarkGray
                    Case Else
                        clr = Color.Magenta
                End Select
                btnColor.BackColor = clr
                btnColor.Refresh()

            End If

            Dim errorCondition As Integer
            errorCondition = 0
        Catch ex As Exception
            ' Errors go to the user rather than up the call stack, so the form still opens.
            MsgBox("Error in Datagrid." & MODULE_NAME & " method" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking a row header selects that row's element and passes it to ZoomExtents. Any
    ''' lookup failure is ignored.
    ''' </summary>
    Private Sub DataGridView1_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDoubleClick
        ' A ColumnIndex of -1 means the row header was clicked. A RowIndex of -1 would be the
        ' column header row, which is excluded.
        If e.ColumnIndex = -1 And e.RowIndex <> -1 Then
            Dim rowIndex As Integer
            Dim s_Model As String
            Dim s_ElementID As String
            Dim r_Element As Element
            rowIndex = e.RowIndex
            ' Cell 0 holds the model name; this handler reads the element ID from cell 3.
            s_Model = DataGridView1.Rows(rowIndex).Cells(0).Value
            s_ElementID = DataGridView1.Rows(rowIndex).Cells(3).Value

            ' The previous element is un-highlighted and redrawn first, so only one element is
            ' ever left highlighted by this form.
            If currentSelectedElement IsNot Nothing Then
                currentSelectedElement.IsHighlighted = False
                currentSelectedElement.Redraw()
            End If
            Try
                ' Model names are compared case-insensitively. The row's model is activated only
                ' when it differs, because GetElementByID searches the active model only.
                If uStnQCInspector.m_App.ActiveModelReference.Name.ToLower <> s_Model.ToLower Then
                    uStnQCInspector.m_App.ActiveDesignFile.Models(s_Model).Activate()

                End If
                ' CLng throws on a non-numeric cell. That exception is caught below and the stored
                ' selection is left unchanged.
                r_Element = uStnQCInspector.m_App.ActiveModelReference.GetElementByID(CLng(s_ElementID))
                currentSelectedElement = r_Element
                ZoomExtents(r_Element, True)
            Catch ex As Exception
                ' model may not exist, or elementid may be bad..no need to highlight anything
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Looks up the element in whichever model is active. Callers must activate the row's model
    ''' first, or the ID may resolve to nothing or to another element.
    ''' </summary>
    Private Shared Function StrToElementID(ByVal str As String) As Element

        ' Deserialize a string ("(### ####)" format) into a MicroStation Element ID. Note that we can cast directly to an Integer because the string is expressed in decimal.
        ' If you'd like to persist your ID differently (decimal, hex, other), just change this code and its counterpart
        Dim trimmed As String = str.Replace("(", "").Replace(")", "")
        Dim mdlref As ModelReference = uStnQCInspector.m_App.ActiveModelReference
        ' DLongFromString parses the ID text once the parentheses have been removed.
        Return mdlref.GetElementByID(uStnQCInspector.m_App.DLongFromString(trimmed))

    End Function

    ' redraw current element brefore closing dialog
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Clears any highlight this form left on screen and redraws the last view before the form
        ' is disposed.
        If currentSelectedElement IsNot Nothing Then
            currentSelectedElement.IsHighlighted = False
            currentSelectedElement.Redraw()
            uStnQCInspector.m_App.CommandState.LastView.Redraw()
        End If
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Returns a field-by-field copy. The parameter and the result are the same interop Point3d
    ''' type, as they are in iPtToPt.
    ''' </summary>
    Private Shared Function PtToiPt(ByVal inPt As Bentley.Interop.MicroStationDGN.Point3d) As Bentley.Interop.MicroStationDGN.Point3d
        Dim ip As Bentley.Interop.MicroStationDGN.Point3d
        ip.X = inPt.X
        ip.Y = inPt.Y
        ip.Z = inPt.Z
        Return ip
    End Function

    Private Shared Function iPtToPt(ByVal inpt As Bentley.Interop.MicroStationDGN.Point3d) As Bentley.Interop.MicroStationDGN.Point3d
        Dim p As Bentley.Interop.MicroStationDGN.Point3d
        p.X = inpt.X
        p.Y = inpt.Y
        p.Z = inpt.Z
        Return p
    End Function

    ''' <summary>
    ''' Context menu action, move the elements of the selected rows to the chosen level
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub menuItemFixLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemFixLayer.Click
        ' Flow: fill the layer picker with legal levels, let the user choose one, then move the
        ' element of each selected row to it. Symbology is set to ByLevel as the chosen level's
        ' standard or cbByLevel requires, and each committed row is removed from the grid.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim o_dlgLayers As New dlgLayers
            Dim lockedEncountered As Boolean = False
            Dim s_fullfilename As String
            Dim s_Filemask As String
            Dim fInfo As System.IO.FileInfo
            Dim s_Filename As String
            Dim s_rulename As String
            If Me.DataGridView1.SelectedRows.Count > 0 Then
                ' If layerlist is undefined, probably because layer meta data is missing, pop up load layer message
                Try
                    ' The legal-level list is built once and then reused by later calls. If
                    ' getLayers throws, layerList stays Nothing and the message below is shown.
                    If Me.layerList Is Nothing Then
                        Dim Loading = New frmLayerLoading
                        Loading.Show()
                        Loading.Refresh()
                        ' getLayers reads the active design file directly and does not use the
                        ' argument passed here.
                        layerList = getLayers(uStnQCInspector.m_App.ActiveDesignFile.FullName)
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        Loading.Dispose()
                    End If
                Catch ex As Exception
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End Try
                ' if meta data file does not exist, layerlist will remain undefined.
                If layerList IsNot Nothing Then
                    ' Each combo item reads "name     (description)". The level lookup below
                    ' relies on this format and cuts the name off at the first "(".
                    For Each kvp As KeyValuePair(Of String, String) In layerList
                        o_dlgLayers.cmbxLayerSelector.Items.Add(kvp.Key & "     (" & kvp.Value & ")")
                    Next
                Else
                    MsgBox("Legal layers for this file could not be determined" & vbLf & "Most likely cause is filename is not valid", MsgBoxStyle.Critical)
                End If
                s_fullfilename = uStnQCInspector.m_App.ActiveDesignFile.FullName
                s_Filename = Utilities.StripToBaseFilename(s_fullfilename)

                ' we need to pass full filname and rule filemask
                fInfo = New System.IO.FileInfo(s_fullfilename)
                s_Filename = fInfo.Name
                s_Filemask = Files.GetFileMask(s_Filename)
                s_rulename = Files.GetRuleName(s_Filemask)

                ' set new layer, then change layer and c/w and s/w to bylevel
                If o_dlgLayers.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' In Visual Basic a Nothing item compares equal to "". Closing with nothing
                    ' picked therefore falls through to the "No layer selected" message.
                    If o_dlgLayers.cmbxLayerSelector.SelectedItem <> "" Then
                        If Me.DataGridView1.SelectedRows.Count > 0 Then
                            Dim deletedRows As New System.Collections.Generic.List(Of Integer)

                            ' Each selected row is handled on its own. A failure on one row is
                            ' swallowed or reported, and the loop goes on to the next row.
                            For Each row As DataGridViewRow In Me.DataGridView1.SelectedRows

                                Dim rowModified As Boolean = False
                                Dim layerNameFixed As Boolean = False
                                Try
                                    Try
                                        Dim currentModelname As String
                                        ' The active model is remembered so it can be reactivated
                                        ' after this row's model has been switched to.
                                        currentModelname = uStnQCInspector.m_App.ActiveModelReference.Name
                                        If uStnQCInspector.m_App.ActiveModelReference.Name.ToLower <> row.Cells(0).Value.ToLower Then
                                            uStnQCInspector.m_App.ActiveDesignFile.Models(row.Cells(0).Value).Activate()
                                        End If

                                        Dim e_Element As Element
                                        ' The element ID comes from cell 3, the same cell the
                                        ' selection and double-click handlers read.
                                        e_Element = uStnQCInspector.m_App.ActiveModelReference.GetElementByID(row.Cells(3).Value)

                                        ' Locked elements are left alone and only raise
                                        ' lockedEncountered, which drives lblLockEncountered after
                                        ' the loop.
                                        If e_Element.IsLocked = True Then
                                            lockedEncountered = True
                                        Else
                                            ' Only rows with text in cell 2 (the layer column) get
                                            ' a new level. The same cell decides whether the
                                            ' context menu enables this item for a single row.
                                            If row.Cells(2).Value <> "" Then
                                                Dim levelToken As String
                                                levelToken = CStr(o_dlgLayers.cmbxLayerSelector.SelectedItem)
                                                ' Example: "WALL     (Walls)" loses every space and
                                                ' becomes "WALL(Walls)". Substring then keeps
                                                ' "WALL", the text before the "(".
                                                levelToken = levelToken.Replace(" ", "")
                                                Dim index As Integer = levelToken.IndexOf("(")
                                                levelToken = levelToken.Substring(0, index)
                                                Try
                                                    ' If the level is not found or cannot be assigned,
                                                    ' the Catch posts a status warning. layerNameFixed
                                                    ' then stays False, so the element is not rewritten.
                                                    Dim newLayer As Bentley.Interop.MicroStationDGN.Level = uStnQCInspector.m_App.ActiveDesignFile.Levels.Find(levelToken, Nothing)
                                                    e_Element.Level = newLayer
                                                    layerNameFixed = True
                                                    ' fix symbology
                                                    Dim levelName = CStr(o_dlgLayers.cmbxLayerSelector.SelectedItem).Trim.ToLower
                                                    ' The standards definition of the chosen level
                                                    ' decides which properties become ByLevel. A Nothing
                                                    ' result leaves color, weight and style as they are.
                                                    Dim levelDef As Domain.LevelData = PELTELIN.CADD.Standards.Levels.GetLevel(levelName)
                                                    If levelDef IsNot Nothing Then
                                                        If levelDef.IsByLevelColor = True Or levelDef.IsByLevelLineStyle = True Or levelDef.IsByLevelWeight = True Or
                                                        cbByLevel.Checked = True Then
                                                            ' A checked cbByLevel forces all three properties to
                                                            ' ByLevel, whatever the definition's flags say.
                                                            If cbByLevel.Checked = True Then
                                                                ' A color or weight of -1 stands for ByLevel; the
                                                                ' detail labels and the exception form read it the
                                                                ' same way.
                                                                e_Element.Color = -1 'ByLevel
                                                                e_Element.LineWeight = -1 'ByLevel 
                                                                e_Element.LineStyle = uStnQCInspector.m_App.ByLevelLineStyle
                                                            Else
                                                                If levelDef.IsByLevelColor = True Then e_Element.Color = -1
                                                                If levelDef.IsByLevelWeight = True Then e_Element.LineWeight = -1
                                                                If levelDef.IsByLevelLineStyle = True Then e_Element.LineStyle = uStnQCInspector.m_App.ByLevelLineStyle
                                                            End If
                                                        End If

                                                    End If
                                                Catch ex As Exception
                                                    ' dont set to bylevel if layer does not exist
                                                    uStnQCInspector.m_App.MessageCenter.StatusWarning = "Attempt to use level: " & levelToken & "failed"

                                                End Try
                                            End If

                                            ' Changes reach the design file only through Rewrite.
                                            ' If Rewrite throws, the row stays in the grid and
                                            ' errorEntities is not lowered.
                                            If layerNameFixed Then
                                                Try
                                                    e_Element.Rewrite()
                                                    rowModified = True
                                                    ' The row is removed and errorEntities is lowered
                                                    ' only after a successful rewrite, so the count
                                                    ' follows the rows left in the grid.
                                                    deletedRows.Add(row.Index)
                                                    Me.DataGridView1.Rows.Remove(row)
                                                    Me.errorEntities = Me.errorEntities - 1
                                                Catch ex As Exception
                                                End Try
                                            End If

                                        End If

                                        ' Reactivates the model that was active before this row.
                                        ' This also runs for locked elements.
                                        uStnQCInspector.m_App.ActiveDesignFile.Models(currentModelname).Activate()

                                    Catch ex As Exception
                                        Dim i As Integer = 0
                                    End Try
                                Catch ex As Exception
                                    MsgBox("Fix Entity Exception: " & ex.Message)
                                End Try
                            Next
                            ' After the loop, the status line is rebuilt from the updated error
                            ' and total counts.
                            Dim qcPercentValue As Integer = QCPercent(Me.errorEntities, Me.totalEntities)
                            Me.lblStatus.Text = "Legacy Levels: " & Me.errorEntities.ToString & " elements found out of " & Me.totalEntities.ToString & _
                                " elements checked" & vbCrLf & "Rule: " & Me.rulefilename

                            ' The lock warning describes the latest run only: it is set or cleared
                            ' each time.
                            If lockedEncountered = True Then
                                lblLockEncountered.Text = "Locked elements were encountered, manually unlock elements before attempting fix"
                            Else
                                lblLockEncountered.Text = ""
                            End If
                        End If
                    Else
                        MsgBox("No layer selected, no entities modified", MsgBoxStyle.Information)
                    End If
                End If
                ' Redraws the view so the moved elements appear with their new level symbology.
                uStnQCInspector.m_App.CommandState.LastView.Redraw()
                ' redraw current element before closing dialog
                If Me.currentSelectedElement IsNot Nothing Then
                    Me.currentSelectedElement.IsHighlighted = False
                    Me.currentSelectedElement.Redraw()
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' get the levels of the active design file that are valid for the file by the standards library.
    ''' </summary>
    ''' <param name="rulefilename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getLayers(ByVal rulefilename As String) As System.Collections.Generic.SortedList(Of String, String)
        ' Builds the picker contents: every level of the active design file that the standards
        ' library accepts for this file's base name. Each entry is keyed by level name with the
        ' level's description as its value, sorted by name.
        Dim layerList As New System.Collections.Generic.SortedList(Of String, String)
        Dim s_Filename As String = Utilities.StripToBaseFilename(uStnQCInspector.m_App.ActiveDesignFile.FullName)
        Dim lineCounter As Integer = 0
        For Each Level As Bentley.Interop.MicroStationDGN.Level In uStnQCInspector.m_App.ActiveDesignFile.Levels
            ' The base filename decides which levels are legal, so the same level can pass for one
            ' file and fail for another.
            If PELTELIN.CADD.Standards.Levels.IsConnectLevelValid(s_Filename, Level.Name) Then
                layerList.Add(Level.Name, Level.Description)
            End If
            lineCounter = lineCounter + 1
        Next
        ' The list is created above and never set to Nothing. When no level passes, an empty list
        ' is returned and the picker shows no items.
        If layerList IsNot Nothing Then
            Return layerList
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Resets color, weight and line style to ByLevel for each selected, unlocked row. This handler
    ''' reads the element ID from cell 6, and cells 3, 4 and 5 flag which properties are out of
    ''' standard.
    ''' </summary>
    Private Sub menuItemFixSymbology_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.DataGridView1.SelectedRows.Count > 0 Then
            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim lockedEncountered As Boolean = False
                Dim deletedRows As New System.Collections.Generic.List(Of Integer)
                ' multi-row delete code
                For Each row As DataGridViewRow In Me.DataGridView1.SelectedRows
                    Dim rowModified As Boolean = False
                    Dim symbologyModified As Boolean = False
                    Try
                        Try
                            Dim currentModelname As String
                            currentModelname = uStnQCInspector.m_App.ActiveModelReference.Name
                            If uStnQCInspector.m_App.ActiveModelReference.Name.ToLower <> row.Cells(0).Value.ToLower Then
                                uStnQCInspector.m_App.ActiveDesignFile.Models(row.Cells(0).Value).Activate()

                            End If
                            Dim e_Element As Element
                            ' The element ID here is read from cell 6, unlike the layer handler,
                            ' which reads cell 3.
                            e_Element = uStnQCInspector.m_App.ActiveModelReference.GetElementByID(row.Cells(6).Value)

                            If e_Element.IsLocked = True Then
                                lockedEncountered = True
                            Else
                                ' A non-empty cell marks that property as failing. Only the
                                ' flagged properties are reset, and each one sets
                                ' symbologyModified.
                                If row.Cells(3).Value <> "" Then
                                    e_Element.Color = -1
                                    symbologyModified = True
                                End If
                                If row.Cells(4).Value <> "" Then
                                    e_Element.LineWeight = -1
                                    symbologyModified = True
                                End If
                                If row.Cells(5).Value <> "" Then
                                    e_Element.LineStyle = uStnQCInspector.m_App.ByLevelLineStyle
                                    symbologyModified = True
                                End If

                                ' Only elements that actually changed are rewritten and removed.
                                ' Rows whose three cells are all empty stay in the grid.
                                If symbologyModified = True Then
                                    Try
                                        e_Element.Rewrite()
                                        rowModified = True
                                        deletedRows.Add(row.Index)
                                        Me.DataGridView1.Rows.Remove(row)

                                        Me.errorEntities = Me.errorEntities - 1
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            ' Puts back the model that was active before this row was processed.
                            uStnQCInspector.m_App.ActiveDesignFile.Models(currentModelname).Activate()

                        Catch ex As Exception
                        End Try
                        ' The last view is redrawn after every row, so each fix shows up as it
                        ' happens.
                        uStnQCInspector.m_App.CommandState.LastView.Redraw()
                    Catch ex As Exception
                        MsgBox("Fix Entity Exception: " & ex.Message)
                    End Try
                Next
                ' The status shows the compliance percentage, error and total counts, rule file
                ' and rule year.
                Dim qcPercentValue As Integer = QCPercent(Me.errorEntities, Me.totalEntities)
                Me.lblStatus.Text = "QC Compliance: " & qcPercentValue.ToString & "%" & "   (" & Me.errorEntities.ToString & " errors out of " & Me.totalEntities.ToString & " elements checked)" &
                    "  Rule:" & Me.rulefilename & "  Rule year: " & Me.qcyear

                If lockedEncountered = True Then
                    lblLockEncountered.Text = "Locked elements were encountered, manually unlock elements before attempting fix"
                Else
                    lblLockEncountered.Text = ""
                End If
                ' redraw current element before closing dialog
                If currentSelectedElement IsNot Nothing Then
                    currentSelectedElement.IsHighlighted = False
                    currentSelectedElement.Redraw()
                End If
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Catch ex As Exception
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the compliance percentage with the fraction cut off, never rounded up. Example: 3
    ''' errors out of 7 gives 3/7 = 0.428571; times 10000 is 4285.71, cut to 4285; divided by 10000
    ''' is 0.4285; 1 - 0.4285 = 0.5715; times 100 is 57.15, and the result is 57.
    ''' </summary>
    Private Function QCPercent(ByVal errorCount As Integer, ByVal entitycount As Integer) As Integer
        ' The general formula is used only when there are some errors but fewer than all. The two
        ' other branches give fixed values.
        If errorCount > 0 And errorCount <> entitycount Then
            Dim calc As Double = (1 - ((Int((errorCount / entitycount) * 10000) / 10000))) * 100
            Dim percentValue As Integer = CInt(Int(calc))
            Return percentValue
        ElseIf errorCount > 0 And errorCount = entitycount Then
            Return 0
        Else
            Return 100
        End If
    End Function

    ''' <summary>
    ''' Un-highlights the last picked element and writes back the saved highlight settings. Color
    ''' changes made through btnColor_Click therefore last only while this form is open.
    ''' </summary>
    Private Sub frmDataGridView_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' redraw current element brefore closing dialog
        If currentSelectedElement IsNot Nothing Then
            currentSelectedElement.IsHighlighted = False
            currentSelectedElement.Redraw()
            uStnQCInspector.m_App.CommandState.LastView.Redraw()
        End If
        ' Restores the override flag read in New. Its field defaults to 0 when no override was
        ' active.
        uStnQCInspector.m_App.SetCExpressionValue("userPrefsP->useColorOverrideElementHilite", userPrefOverrideHiliteColorFlag)
        uStnQCInspector.m_App.SetCExpressionValue("tcb->hiliteColor", activeHiliteColor)

    End Sub

    ''' <summary>
    ''' Right click menu action item, create an exception for the exception data grid
    ''' Limit of 10 exceptions per rule file allowed, based upon standard for single rule file
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuItemCreateException_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Records rule exceptions for the selected rows. Each exception stores the element's
        ' level, color, weight and line style, so later checks can treat matching elements as
        ' allowed. The new exception also clears every other grid row with the same values, and
        ' the full list is saved at the end.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim exceptionCount As Integer = 0
        Dim fileModified As Boolean = False
        Dim s_fullfilename As String = uStnQCInspector.m_App.ActiveDesignFile.FullName
        Dim s_Filename As String = Utilities.StripToBaseFilename(s_fullfilename)
        Dim fInfo As System.IO.FileInfo = New System.IO.FileInfo(s_fullfilename)
        Dim s_file As String = fInfo.Name
        ' The file mask of the design filename gives the rule name. That rule name picks the
        ' exception CSV both for loading and for saving.
        s_Filename = Files.GetFileMask(s_file)
        Dim s_rulename As String = Files.GetRuleName(s_Filename)
        Dim lockedEncountered As Boolean = False
        Me.lblLockEncountered.Text = ""
        Dim exceptions As New List(Of ruleExceptions)
        ' Existing exceptions from eng_data are loaded first, so the limit and duplicate checks
        ' include them.
        loadExceptions(s_rulename, s_fullfilename, exceptions)
        ' When the loaded list is already at the cap, nothing is shown except the limit message.
        If exceptions.Count < maxExceptions Then
            Dim fi As New System.IO.FileInfo(s_fullfilename)
            Dim dir As String = fi.DirectoryName
            Dim ee_dir As String = dir & "\eng_data"

            ' This path is in the design file's own folder. The read-only check below uses it;
            ' writeExceptionFile and loadExceptions use the copy inside eng_data.
            Dim csv_file As String = dir & "\" & s_rulename & "_exception.csv"
            Dim ruleFolderPermissions As System.Security.Permissions.FileIOPermission = New System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Write, dir)
            Dim dgn_dirInfo As New System.IO.DirectoryInfo(dir)
            Dim ee_dirInfo As New System.IO.DirectoryInfo(ee_dir)


            ' if the existing csv file for exceptions has been previously created and is read only
            ' then will prevent future file writes
            fi = New System.IO.FileInfo(csv_file)
            ' A read-only CSV or a folder without write permission stops the whole operation
            ' before any dialog opens.
            If fi.Exists = True AndAlso fi.IsReadOnly = True Then
                MsgBox("Exception File: " & csv_file & " exists and is set to read only" & vbLf & "Exceptions cannot be created", MsgBoxStyle.Exclamation)
            ElseIf System.Security.SecurityManager.IsGranted(ruleFolderPermissions) = False Then
                MsgBox("Exception File: " & csv_file & " cannot be created due to folder permissions" & vbLf & "Exceptions cannot be created", MsgBoxStyle.Exclamation)
            Else

                ' force the eng_data folder check and assume creation and read.write
                Dim isRWEE As Boolean = False
                ' The eng_data folder is created if missing, because writeExceptionFile writes
                ' there and does not create it. A creation failure is swallowed.
                If (ee_dirInfo.Exists = False) Then
                    Try
                        System.IO.Directory.CreateDirectory(ee_dir)
                        ee_dirInfo = New System.IO.DirectoryInfo(ee_dir)
                        If ee_dirInfo.Exists = True Then
                            ' assume eng_data created
                            isRWEE = True
                        End If
                    Catch genExcEE As Exception
                        isRWEE = False
                    End Try
                End If
                ' get current exception count
                exceptionCount = exceptions.Count
                If DataGridView1.SelectedRows.Count > 0 Then
                    Try
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                        For Each row As DataGridViewRow In Me.DataGridView1.SelectedRows
                            ' A row whose level, color, weight and style (cells 2 to 5) already
                            ' match an exception is skipped. It stays in the grid and is not
                            ' counted.
                            If Not (exceptionEntryExists(exceptions, row.Cells(2).Value, row.Cells(3).Value, row.Cells(4).Value, row.Cells(5).Value)) Then
                                Dim percentError As Integer
                                ' The running count includes exceptions added earlier in this
                                ' loop, so one batch cannot go past maxExceptions.
                                If exceptionCount < maxExceptions Then
                                    Dim currentModelname As String
                                    currentModelname = uStnQCInspector.m_App.ActiveModelReference.Name
                                    If uStnQCInspector.m_App.ActiveModelReference.Name.ToLower <> row.Cells(0).Value.ToLower Then
                                        uStnQCInspector.m_App.ActiveDesignFile.Models(row.Cells(0).Value).Activate()
                                    End If

                                    ' The row's model was activated just above, because
                                    ' StrToElementID looks the element up in the active model.
                                    Dim errorElement As Element = StrToElementID(row.Cells(6).Value)
                                    Dim exceptionForm As New frmException
                                    exceptionForm.lblModel.Text = row.Cells(0).Value
                                    exceptionForm.lblElement.Text = row.Cells(1).Value
                                    exceptionForm.lblLevel.Text = errorElement.Level.Name
                                    ' Shows -1 as "ByLevel", as the detail labels do, so the user
                                    ' sees the same terms in both places.
                                    If errorElement.Color = -1 Then
                                        exceptionForm.lblColor.Text = "ByLevel"
                                    Else
                                        exceptionForm.lblColor.Text = errorElement.Color.ToString
                                    End If

                                    If errorElement.LineWeight = -1 Then
                                        exceptionForm.lblWeight.Text = "ByLevel"
                                    Else
                                        exceptionForm.lblWeight.Text = errorElement.LineWeight.ToString
                                    End If

                                    exceptionForm.lblLineStyle.Text = errorElement.LineStyle.Name

                                    exceptionForm.ShowDialog()

                                    ' Only OK records an exception. The stored values come from
                                    ' the element itself, not from the grid cells.
                                    If exceptionForm.DialogResult = Windows.Forms.DialogResult.OK Then
                                        Dim newException As ruleExceptions = New ruleExceptions
                                        newException.name = exceptionForm.txtExceptionName.Text
                                        newException.description = exceptionForm.txtExceptionDescription.Text
                                        newException.level = errorElement.Level.Name
                                        newException.color = errorElement.Color.ToString
                                        newException.weight = errorElement.LineWeight.ToString
                                        newException.linestyle = errorElement.LineStyle.Name
                                        exceptions.Add(newException)
                                        exceptionCount = exceptionCount + 1
                                        fileModified = True
                                        ' The handled row is removed and counted down before the
                                        ' sweep below looks for other rows with the same
                                        ' symbology.
                                        Me.DataGridView1.Rows.Remove(row)
                                        Me.errorEntities = Me.errorEntities - 1

                                        uStnQCInspector.m_App.ActiveDesignFile.Models(currentModelname).Activate()

                                        Try
                                            ' Walks the rows backwards so that RemoveAt does not
                                            ' shift rows that have not been visited yet. Each
                                            ' row's model is activated before its element is
                                            ' looked up.
                                            For i As Integer = Me.DataGridView1.Rows.Count - 1 To 0 Step -1
                                                currentModelname = uStnQCInspector.m_App.ActiveModelReference.Name
                                                If uStnQCInspector.m_App.ActiveModelReference.Name.ToLower <> Me.DataGridView1.Rows(i).Cells(0).Value.ToLower Then
                                                    uStnQCInspector.m_App.ActiveDesignFile.Models(Me.DataGridView1.Rows(i).Cells(0).Value).Activate()
                                                End If
                                                Dim currentElement As Element = StrToElementID(Me.DataGridView1.Rows(i).Cells(6).Value)
                                                ' A row is dropped only if level name, color text,
                                                ' weight text and line style name all equal the new
                                                ' exception exactly.
                                                If currentElement.Level.Name = newException.level AndAlso currentElement.Color.ToString = newException.color AndAlso
                                            currentElement.LineWeight.ToString = newException.weight AndAlso currentElement.LineStyle.Name = newException.linestyle Then
                                                    Me.DataGridView1.Rows.RemoveAt(i)
                                                    Me.errorEntities = Me.errorEntities - 1
                                                End If
                                            Next
                                        Catch ex As Exception
                                            Dim j As Integer = 0
                                        End Try
                                    Else
                                        ' Cancelling the exception form stops the loop, so the
                                        ' remaining selected rows are not processed.
                                        Exit For
                                    End If
                                Else
                                    ' remove entity that has met or exceeded exceptions
                                    ' memory only, not in gridview
                                    DataGridView1.Rows.Remove(row)
                                    ' Once the cap is reached, further selected rows are removed
                                    ' from the grid and counted down without creating an
                                    ' exception.
                                    Me.errorEntities = Me.errorEntities - 1
                                End If
                                ' The status line is rebuilt after each non-duplicate row, so the
                                ' percentage updates during the loop.
                                percentError = QCPercent(Me.errorEntities, Me.totalEntities)
                                Me.lblStatus.Text = "File: " & activefilename & "  QC Compliance: " & percentError.ToString & "%" & "   (" & Me.errorEntities.ToString & " errors out of " & Me.totalEntities.ToString & " elements checked) Rule: " & Me.rulefilename & "  Rule year: " & Me.qcyear

                            End If
                        Next
                    Catch ex As Exception
                    Finally
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    End Try
                End If
                ' The full list, loaded entries included, is always written back, whether or not
                ' anything was added.
                writeExceptionFile(s_rulename, s_fullfilename, exceptions)
            End If
        Else
            MsgBox("Maximum number of exceptions (" & maxExceptions.ToString & ") have been allocated for rule: " & s_rulename, MsgBoxStyle.Exclamation)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Replaces eng_data\&lt;rule&gt;_exception.csv with one line per exception. Every failure,
    ''' including a missing eng_data folder, is swallowed and nothing is reported.
    ''' </summary>
    Private Sub writeExceptionFile(ByVal rule As String, ByVal filepath As String, ByVal exceptionList As List(Of ruleExceptions))
        Dim fi As New System.IO.FileInfo(filepath)
        Dim dir As String = fi.DirectoryName

        Dim csv_file As String = dir & "\eng_data\" & rule & "_exception.csv"
        Try
            fi = New System.IO.FileInfo(csv_file)
            If fi IsNot Nothing Then
                ' The old file is deleted first, so the new file holds only what is in
                ' exceptionList.
                If fi.Exists = True Then fi.Delete()
                Using sw As New System.IO.StreamWriter(fi.FullName)
                    For Each ex As ruleExceptions In exceptionList
                        ' Fields are joined with commas and no quoting. Names and descriptions
                        ' must therefore contain no commas, because loadExceptions splits on every
                        ' comma and reads the first six parts by position.
                        sw.WriteLine(ex.name & "," & ex.description & "," & ex.level & "," & ex.color & "," & ex.weight & "," & ex.linestyle)
                    Next
                    sw.Close()
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Case-insensitive match on level, color, weight and line style. Name and description are
    ''' ignored, so two exceptions with different names but the same symbology count as duplicates.
    ''' </summary>
    Private Function exceptionEntryExists(ByVal exceptionList As List(Of ruleExceptions), ByVal levelName As String,
                                          ByVal color As String, ByVal weight As String, ByVal linetype As String) As Boolean
        For Each ex As ruleExceptions In exceptionList
            If ex.level.ToLower = levelName.ToLower AndAlso
                ex.color.ToLower = color.ToLower AndAlso
                ex.weight.ToLower = weight.ToLower AndAlso
                ex.linestyle.ToLower = linetype.ToLower Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Appends exceptions read from eng_data\&lt;rule&gt;_exception.csv to the caller's list. The
    ''' list is not cleared first, and a missing folder, missing file or read error leaves it as it
    ''' was.
    ''' </summary>
    Public Shared Sub loadExceptions(ByVal rule As String, ByVal filepath As String, ByRef exceptionList As List(Of ruleExceptions))

        Dim fi As New System.IO.FileInfo(filepath)
        Dim dgnBaseFilename As String = fi.DirectoryName

        Dim ee_dirInfo As New System.IO.DirectoryInfo(dgnBaseFilename & "\eng_data") ' lets try eng_data folder for csv file
        Const maxExceptions As Integer = 10 ' limit due to gridview size and time taken for fix-all check per entity
        If ee_dirInfo.Exists Then
            Dim ee_csv As String
            ee_csv = ee_dirInfo.FullName & "\" & rule & "_exception.csv"
            Try
                fi = New System.IO.FileInfo(ee_csv)


                If fi IsNot Nothing Then
                    If fi.Exists Then
                        Dim lineReadString As String
                        Dim workArray As String()
                        Dim newException As New ruleExceptions
                        Dim sr As New System.IO.StreamReader(fi.FullName)
                        Do
                            lineReadString = sr.ReadLine()
                            ' In Visual Basic a Nothing string equals "". Both blank lines and the
                            ' Nothing that ReadLine returns on an empty file are skipped.
                            If lineReadString <> "" Then
                                workArray = lineReadString.Split(New Char() {","c})

                                ' Lines with fewer than six fields, or with any of the first six
                                ' empty, are ignored. Extra fields beyond six are ignored as well.
                                If workArray.Length >= 6 Then
                                    ' 0=name, 1=description, 2=level, 3-5=symbology
                                    If workArray(0) <> "" AndAlso workArray(1) <> "" AndAlso workArray(2) <> "" AndAlso
                                    workArray(3) <> "" AndAlso workArray(4) <> "" AndAlso workArray(5) <> "" Then
                                        newException = New ruleExceptions
                                        Try
                                            newException.name = workArray(0)
                                            newException.description = workArray(1)
                                            newException.level = workArray(2)
                                            newException.color = workArray(3)
                                            newException.weight = workArray(4)
                                            newException.linestyle = workArray(5)
                                            ' When the count test fails, reading stops completely;
                                            ' the remaining lines are never read.
                                            If exceptionList.Count <= maxExceptions Then
                                                exceptionList.Add(newException)
                                            Else
                                                Exit Do
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    Else
                                        ' invalid rule entry detected

                                    End If
                                End If
                            End If
                        Loop Until sr.Peek() = -1
                        ' Reached only when the loop finishes without an exception.
                        sr.Close()
                    End If
                End If


            Catch ex As Exception

            End Try
        Else
            ' folder structure do not exist
        End If
    End Sub

    ''' <summary>
    ''' Sets whether "fix layer" is enabled each time the context menu's visibility changes, based
    ''' on the current selection.
    ''' </summary>
    Private Sub cmsQCFix_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsQCTranslation.VisibleChanged

        ' With no rows or with several rows selected, the item stays enabled. The handler then
        ' checks cell 2 for each row itself.
        If Me.DataGridView1.SelectedRows.Count = 0 Or Me.DataGridView1.SelectedRows.Count > 1 Then
            menuItemFixLayer.Enabled = True
        Else
            ' With exactly one row, the item is enabled only if that row's layer cell (cell 2) has
            ' text.
            menuItemFixLayer.Enabled = False
            If Me.DataGridView1.SelectedRows.Item(0).Cells(2).Value <> "" Then
                menuItemFixLayer.Enabled = True
            End If

        End If

    End Sub

    ' when the selection changes, if exactly one object, populate the details groupbox
    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        ' Detail labels are filled only for a single selected row; any other selection clears
        ' them.
        If DataGridView1.SelectedRows.Count = 1 Then
            Dim s_Model As String
            Dim s_ElementID As String
            Dim r_Element As Element
            Dim rowIndex As Integer
            ' The row is taken from CurrentCell, which is expected to be in the single selected
            ' row.
            rowIndex = DataGridView1.CurrentCell.RowIndex
            s_Model = DataGridView1.Rows(rowIndex).Cells(0).Value
            ' Like the double-click handler, this reads the element ID from cell 3 and activates
            ' the row's model before the lookup.
            s_ElementID = DataGridView1.Rows(rowIndex).Cells(3).Value
            Try
                If uStnQCInspector.m_App.ActiveModelReference.Name.ToLower <> s_Model.ToLower Then
                    uStnQCInspector.m_App.ActiveDesignFile.Models(s_Model).Activate()
                End If
                r_Element = uStnQCInspector.m_App.ActiveModelReference.GetElementByID(CLng(s_ElementID))

                lblModelName.Text = "Modelname   : " & r_Element.ModelReference.Name.ToString
                lblLevel.Text = "Level       : " & r_Element.Level.Name
                ' The element type is shown as its numeric value.
                lblElementType.Text = "Type        : " & CInt(r_Element.Type)

                ' A color or weight of -1 is shown as "ByLevel".
                If r_Element.Color = -1 Then
                    lblColor.Text = "Color       : " & "ByLevel"
                Else
                    lblColor.Text = "Color       : " & r_Element.Color.ToString
                End If
                If r_Element.LineWeight = -1 Then
                    lblWeight.Text = "Line Weight : " & "ByLevel"
                Else
                    lblWeight.Text = "Line Weight : " & r_Element.LineWeight.ToString
                End If
                lblLinestyle.Text = "Line Style  : " & r_Element.LineStyle.Name
            Catch ex As Exception

            End Try
        Else
            ' Empties every detail label when the selection is not exactly one row.
            lblModelName.Text = ""
            lblLevel.Text = ""
            lblElementType.Text = ""
            lblColor.Text = ""
            lblWeight.Text = ""
            lblLinestyle.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Opens the color chooser just below the button. On OK, the chosen color becomes
    ''' MicroStation's highlight color through a key-in.
    ''' </summary>
    Private Sub btnColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnColor.Click
        Dim dlgColor As New frmColorChooser
        dlgColor.Owner = Me
        ' force to default
        uStnQCInspector.m_App.SetCExpressionValue("userPrefsP->useColorOverrideElementHilite", 0)
        Dim result As Windows.Forms.DialogResult
        ' PointToScreen turns the button's position on the form into screen coordinates, so the
        ' dialog opens at the button.
        Dim myloc As Drawing.Point = Me.PointToScreen(Me.btnColor.Location) 'dialog coordinates to screen coordinates
        dlgColor.Location = myloc
        dlgColor.Size = New System.Drawing.Size(207, 140)
        dlgColor.Update()

        result = dlgColor.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Me.btnColor.BackColor = dlgColor.hiliteColor
            uStnQCInspector.m_App.SetCExpressionValue("userPrefsP->useColorOverrideElementHilite", 0)
            ' Sends "Set Hilite" with the .NET color name, for example "Set Hilite Red". The
            ' key-in runs through MicroStation's input queue, and the override is turned off again
            ' so the indexed highlight color is the one used.
            uStnQCInspector.m_App.CadInputQueue.SendCommand("Set Hilite " & dlgColor.hiliteColor.Name, False)
        End If
    End Sub
End Class
