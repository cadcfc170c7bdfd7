Imports Bentley.Interop
Imports Bentley.Interop.MicroStationDGN
Imports PELTELIN.CADD.Standards
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

''' <summary>
''' Results window for one QC run. The caller sets errorEntities, totalEntities and rulefilename
''' before showing it. Each fix or exception that removes a row lowers errorEntities by one, and the
''' compliance percentage is recomputed from these two counts.
''' </summary>
Public Class frmDataGridView
    Public errorEntities As Integer
    Public totalEntities As Integer
    Public activefilename As String
    Public rulefilename As String
    Public qcyear As String
    Public layerList As SortedList(Of String, String)
    ''' <summary>
    ''' Element last zoomed to from a row header double-click. The close handlers and fix menus
    ''' clear its highlight.
    ''' </summary>
    Dim currentSelectedElement As Element
    ''' <summary>
    ''' Limit on stored exceptions per rule file.
    ''' </summary>
    Private Const maxExceptions As Integer = 10
    Public activeHiliteColor As Integer 'MS active hilite color settings

    Private userPrefOverrideHiliteColorFlag As Integer 'MS user preference settings
    Private userPrefOverrideHiliteColor As UInteger
    ''' <summary>
    ''' True until the context menu's first paint after it opens; cmsQCFix_Closed sets it back.
    ''' </summary>
    Public repaintContextMenu As Boolean = True

    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function FindWindowByCaption(ByVal zero As IntPtr, ByVal lpWindowName As String) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    Public Sub New()
        Try
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Set the Text of the form to the version of the assembly
            Dim version As String = GetType(frmDataGridView).Assembly.GetName().Version.ToString()
            Me.Text = "QC Inspector (v" + version + ")"

            ' Clear the Labels
            currentSelectedElement = Nothing
            lblLevel.Text = ""
            lblColor.Text = ""
            lblWeight.Text = ""
            lblLinestyle.Text = ""

            ' Get hilite color settings from MS for form
            Dim msActiveHiliteColor As Integer
            ' The raw hilite color index is read as a MicroStation C expression and kept in
            ' activeHiliteColor.
            msActiveHiliteColor = m_App.GetCExpressionValue("tcb->hiliteColor")
            Me.activeHiliteColor = msActiveHiliteColor

            Dim hiliteColorValue As System.Drawing.Color

            Select msActiveHiliteColor

                ' Indexes 0 to 9 map to matching system colors. Any other value falls back to
                ' magenta, the button's designer color.
                Case 0 'black
                    hiliteColorValue = System.Drawing.Color.Black
                Case 1 'blue
                    hiliteColorValue = System.Drawing.Color.Blue
                Case 2 'green
                    hiliteColorValue = System.Drawing.Color.Green
                Case 3 'cyan
                    hiliteColorValue = System.Drawing.Color.Cyan
                Case 4 'red
                    hiliteColorValue = System.Drawing.Color.Red
                Case 5 'magenta
                    hiliteColorValue = System.Drawing.Color.Magenta
                Case 6 'yellow
                    hiliteColorValue = System.Drawing.Color.Yellow
                Case 7 'white
                    hiliteColorValue = System.Drawing.Color.White
                Case 8 'light gray
                    hiliteColorValue = System.Drawing.Color.LightGray
                Case 9 'dark gray
                    hiliteColorValue = System.Drawing.Color.DarkGray
                Case Else
                    hiliteColorValue = System.Drawing.Color.Magenta
            End Select

            Me.btnColor.BackColor = hiliteColorValue
            Me.btnColor.Refresh()

            '### start move to Form module ###
            Dim intUseHLMATFlag = 0

        Catch ex As Exception
            ' An exception here is only reported. The form is still created, with whatever was set
            ' before the failure.
            MsgBox("Error in Datagrid.New method" & vbCrLf & ex.Message)
        End Try

    End Sub

    Private Sub DataGridView1_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDoubleClick

        ' ColumnIndex -1 is the row header and RowIndex -1 is the column header, so only a
        ' double-click on a row header zooms to the element.
        If e.ColumnIndex = -1 And e.RowIndex <> -1 Then

            Dim entityRow As Integer
            Dim modelName As String
            Dim elemID As String

            entityRow = e.RowIndex
            ' Cells are read by position in designer order: 0 model, 1 element type, 2 to 5
            ' invalid level, color, weight and linestyle, 6 hidden element ID, 7 hidden file name,
            ' 8 feature definition. Reordering the grid columns changes what every handler here
            ' reads.
            modelName = Me.DataGridView1.Rows(entityRow).Cells(0).Value
            elemID = Me.DataGridView1.Rows(entityRow).Cells(6).Value

            'unhilite what is currently selected
            If Not currentSelectedElement Is Nothing Then
                ' Only currentSelectedElement is tracked, so the previous highlight has to be
                ' cleared before it is replaced.
                currentSelectedElement.IsHighlighted = False
                currentSelectedElement.Redraw(MsdDrawingMode.Normal)
            End If

            ' Check if the active model  is different from the model we are going to activate
            ' If the active model is the primary model in the dgn file then
            ' It does not merely return the name of the dgn file - that would be too easy

            ' If using "Set Active Model on Selected Row" change the active model
            ' Let's change the ActiveModel to that of the one clicked on

            Try
                ' GetElementByID works only in the active model, so the row's model is activated
                ' first, comparing names without case. Any failure in this block is ignored
                ' without a message.
                If Not m_App.ActiveModelReference.Name.ToLower() = modelName.ToLower() Then
                    m_App.ActiveDesignFile.Models.Item(modelName).Activate()
                End If

                ' With the target model in the active view...
                currentSelectedElement = m_App.ActiveModelReference.GetElementByID(elemID)
                ' Keeping the element in currentSelectedElement lets the close handlers and fix
                ' menus clear its highlight later.
                ZoomExtents(currentSelectedElement, True)

            Catch ex As Exception
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Looks up an element ID string in the active model, so callers activate the row's model
    ''' first. Surrounding parentheses are stripped first, so "(1234)" and "1234" give the same
    ''' element.
    ''' </summary>
    Private Shared Function StrToElementID(ByVal str As String) As Element
        'MS08.11.02.00 change method because txtInvalidElemID.Text is unreliable

        'take the element id string that is in parentheses and make it only the number
        Dim cellelemL As String = str.Replace("(", "").Replace(")", "")

        'MS08.11.02.00 convert to long
        Dim cellID As String
        cellID = uStnQCInspector.m_App.DLongFromString(cellelemL)

        'convert the string into a dLong and return the element with that id

        Dim typeIsCell As Element
        typeIsCell = uStnQCInspector.m_App.ActiveModelReference.GetElementByID(uStnQCInspector.m_App.DLongFromString(cellelemL))

        If typeIsCell.IsCellElement = True Then

            Dim cellElement As CellElement
            cellElement = typeIsCell

            Dim subElemEnum As ElementEnumerator
            subElemEnum = cellElement.GetSubElements

            Dim subelemID As Long
            ' Returns the first sub-element whose ID text equals cellID. When none matches, or the
            ' element is not a cell, the element itself is returned.
            While subElemEnum.MoveNext()

                subelemID = subElemEnum.Current.ID
                If subelemID.ToString() = cellID Then
                    Return subElemEnum.Current
                End If
            End While

        End If

        Return typeIsCell

    End Function

    ''' <summary>
    ''' Clears the highlight of the last zoomed element and redraws the view before the form is
    ''' disposed. FormClosing and Closing repeat this so that every closing path leaves no highlight
    ''' behind.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        If Not currentSelectedElement Is Nothing Then
            'unhilite what is currently selected
            currentSelectedElement.IsHighlighted = False
            currentSelectedElement.Redraw(MsdDrawingMode.Normal)
            m_App.CommandState.LastView().Redraw()
        End If
        Me.Dispose()

    End Sub


    ''' <summary>
    ''' A percentage equal to passFailPercentage counts as passed; only a lower one fails. The
    ''' method is Shared, so the target form is passed in.
    ''' </summary>
    Public Shared Sub SetQCStatusLabels(ByVal percent As Integer, ByVal rule As String, ByRef frmDataGrid As frmDataGridView)
        frmDataGrid.LabelRulename.Text = "Rule: " + rule
        If percent < passFailPercentage Then
            frmDataGrid.lblCritical.Text = "QC Status: Failed (<" & passFailPercentage.ToString() & "%)"
            frmDataGrid.lblCritical.ForeColor = Drawing.Color.Red
        Else
            frmDataGrid.lblCritical.Text = "QC Status: Passed (>=" & passFailPercentage.ToString() & "%)"
            frmDataGrid.lblCritical.ForeColor = Drawing.Color.Green
        End If

    End Sub

    Private Shared Function PtToiPt(ByVal inPt As Point3d) As Point3d

        ' There is no implicit type conversion - must do this manually
        Dim oPt As Point3d

        oPt.X = inPt.X
        oPt.Y = inPt.Y
        oPt.Z = inPt.Z

        Return oPt

    End Function

    Private Shared Function iPtToPt(ByVal inpt As Point3d) As Point3d

        Dim outPt As Point3d

        outPt.X = inpt.X
        outPt.Y = inpt.Y
        outPt.Z = inpt.Z

        Return outPt

    End Function

    ''' <summary>
    ''' Moves each selected, unlocked row's element to the level picked in dlgLayers and optionally
    ''' resets its symbology to ByLevel. Each row whose rewrite succeeds is removed. The row's model
    ''' is activated for the lookup, and the previously active model is restored afterwards.
    ''' </summary>
    Private Sub menuItemFixLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemFixLayer.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim dlgLevel As New dlgLayers

            Dim bLocked As Boolean = False

            Dim Levels As New List(Of PELTELIN.CADD.Standards.Domain.ConnectLevelData)
            If Me.DataGridView1.SelectedRows.Count > 0 Then
                Try
                    ' The standards level list is fetched only while layerList is Nothing.
                    ' Otherwise Levels stays an empty list.
                    If layerList Is Nothing Then
                        Dim frmWait = New frmLayerLoading
                        frmWait.Show()
                        frmWait.Refresh()
                        Dim levelsFromModel As New List(Of PELTELIN.CADD.Standards.Domain.ConnectLevelData)
                        Levels = PELTELIN.CADD.Standards.Levels.GetConnectLevelsByFileName(m_App.ActiveDesignFile.Name, stdsLookupXMLData, stdsXMLData, True)
                        Cursor.Current = Cursors.Default
                        frmWait.Dispose()
                    End If
                Catch ex As Exception
                    Cursor.Current = Cursors.Default
                End Try
                ' The message below appears only when the lookup returns Nothing. When the lookup
                ' throws, Levels keeps its empty list and the dialog opens with no entries.
                If Not Levels Is Nothing Then
                    For Each currentLevel As Domain.LevelData In Levels
                        ' Entries are built as "Name (Description)". The level name is cut back
                        ' out of this format when the fix is applied, so both places must change
                        ' together.
                        dlgLevel.cmbxLayerSelector.Items.Add(currentLevel.LevelName + " (" + currentLevel.Description + ")")
                    Next
                Else

                    MsgBox("Legal layers for this file could not be determined" & vbLf & _
                           "Most likely cause is filename is not valid", MsgBoxStyle.Critical)
                    Exit Sub

                End If
                Dim modelname As String
                Dim rulename As String
                Dim filemask As String
                modelname = m_App.ActiveDesignFile.FullName
                filemask = Utilities.StripToBaseFilename(modelname) 'set to default filemask
                Dim file = New FileInfo(modelname)
                Dim filename = file.Name
                'test if the file actually matches to a filemask
                '** Use filename instead of activeFileName
                filemask = PELTELIN.CADD.Standards.Files.GetFileMask(filename, stdsLookupXMLData)
                rulename = PELTELIN.CADD.Standards.Files.GetRuleName(filemask, stdsLookupXMLData, stdsXMLData)

                If dlgLevel.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' A missing selection is Nothing, which VB compares equal to "", so it also
                    ' takes the "No layer selected" branch.
                    If dlgLevel.cmbxLayerSelector.SelectedItem <> "" Then
                        If Me.DataGridView1.SelectedRows.Count > 0 Then
                            Dim currentRows As New List(Of Integer)
                            For Each myRow As DataGridViewRow In Me.DataGridView1.SelectedRows

                                Dim bFixed As Boolean = False
                                Dim bFixedSymb As Boolean = False

                                ' Fix the layer if it is not a locked element
                                Try
                                    Try
                                        ' There is no method for getting an element by its ID alone
                                        ' The element ID is only relevant within the model
                                        '
                                        ' When displaying grid results in a previous routine
                                        '   Store the model name in the grid so we do not have to
                                        '   use the following statement to access the row element with cell(0).
                                        '
                                        ' Use the active model to fetch the element that has this id

                                        Dim ActiveModelName As String = m_App.ActiveModelReference.Name

                                        ' GetElementByID searches only the active model, so the
                                        ' row's model is activated before the lookup. Model names
                                        ' are compared ignoring case.
                                        If m_App.ActiveModelReference.Name.ToLower() <> myRow.Cells(0).Value.ToLower() Then
                                            m_App.ActiveDesignFile.Models.Item(myRow.Cells(0).Value).Activate()

                                        End If

                                        Dim editElem As Element = m_App.ActiveModelReference.GetElementByID(myRow.Cells(6).Value)
                                        ' updaterect and hilite code not needed for element
                                        ' editelement will be null if it is not in the active model
                                        If editElem.IsLocked Then
                                            bLocked = True
                                        Else
                                            ' The level has been stored in the File (99.99% sure)
                                            ' Setting the Level does not mark the designfile as changed
                                            If myRow.Cells(2).Value <> "" Then
                                                Dim strLevelName As String
                                                strLevelName = dlgLevel.cmbxLayerSelector.SelectedItem
                                                ' Example: "C-ROAD (Road edge)" becomes
                                                ' "C-ROAD(Roadedge)", and cutting at "(" (index 6)
                                                ' leaves "C-ROAD". Spaces inside a level name are
                                                ' removed as well.
                                                strLevelName = strLevelName.Replace(" ", "")
                                                Dim spaceindex As Integer
                                                spaceindex = strLevelName.IndexOf("(")
                                                strLevelName = strLevelName.Substring(0, spaceindex)
                                                Dim mylevel As Level
                                                Try
                                                    mylevel = m_App.ActiveDesignFile.Levels.Find(strLevelName)
                                                    editElem.Level = mylevel
                                                    bFixed = True

                                                    Dim levelname As String = dlgLevel.cmbxLayerSelector.SelectedItem.Trim.ToLower
                                                    Dim level As Domain.LevelData = PELTELIN.CADD.Standards.Levels.GetLevel(levelname, stdsLookupXMLData)
                                                    ' if the selected level has a By Level symbology set the elem symbology to By Level
                                                    If Not level Is Nothing Then
                                                        ' -1 is the ByLevel value for Color and LineWeight.
                                                        ' With the check box on, color, weight and linestyle
                                                        ' all become ByLevel. With it off, only the
                                                        ' properties the level itself defines as ByLevel are
                                                        ' changed.
                                                        If level.IsByLevelColor Or level.IsByLevelLineStyle Or level.IsByLevelWeight Or cbByLevel.Checked Then
                                                            If cbByLevel.Checked Then
                                                                ' Set all values to their ByLevel counterparts
                                                                editElem.Color = -1
                                                                editElem.LineWeight = -1
                                                                editElem.LineStyle = m_App.ByLevelLineStyle
                                                            Else
                                                                ' Set symbology to native element BYLevel values
                                                                If level.IsByLevelColor Then
                                                                    editElem.Color = -1
                                                                End If
                                                                If level.IsByLevelWeight Then
                                                                    editElem.LineWeight = -1
                                                                End If
                                                                If level.IsByLevelLineStyle Then
                                                                    editElem.LineStyle = m_App.ByLevelLineStyle
                                                                End If
                                                            End If
                                                        End If
                                                    End If


                                                Catch exlev As Exception
                                                    m_App.MessageCenter.StatusWarning = "Attempt to use level: " & strLevelName & "failed"
                                                End Try

                                            End If

                                            If bFixed Then
                                                Try
                                                    ' Properties set above are not stored until Rewrite.
                                                    ' The row is removed and errorEntities reduced only
                                                    ' after Rewrite succeeds, so a failed rewrite leaves
                                                    ' the row listed.
                                                    editElem.Rewrite()
                                                    bFixedSymb = True 'editingelements is true

                                                    currentRows.Add(myRow.Index)
                                                    Me.DataGridView1.Rows.Remove(myRow)
                                                    errorEntities -= 1
                                                Catch exrewrite As Exception

                                                End Try

                                            End If

                                        End If

                                        ' Restores the model that was active before this row.
                                        m_App.ActiveDesignFile.Models.Item(ActiveModelName).Activate()

                                    Catch exEntity As Exception
                                        Dim hadException As Integer = 0

                                    End Try
                                Catch exFix As Exception
                                    MsgBox("Fix Entity Exception: " & exFix.Message)
                                End Try
                            Next
                            ' Recomputes from the reduced errorEntities so that the pass/fail
                            ' label and the summary reflect the removed rows.
                            Dim newPercent = QCPercent(errorEntities, totalEntities)
                            'MS08.02.02.00 set color of percent text in form
                            SetQCStatusLabels(newPercent, rulefilename, Me)
                            lblStatus.Text = "QC Compliance: " & newPercent.ToString() & "%   (" & errorEntities.ToString() & " errors out of " & totalEntities.ToString() & " elements checked)"
                            If bLocked Then
                                Me.lblLockEncountered.Text = "Locked elements were encountered, manually unlock elements before attempting fix"
                            Else
                                Me.lblLockEncountered.Text = ""
                            End If
                        End If
                    Else
                        MsgBox("No layer selected, no entities modified", MsgBoxStyle.Information)
                    End If
                End If

                m_App.CommandState.LastView().Redraw()

                If Not currentSelectedElement Is Nothing Then
                    'unhilite what is currently selected
                    currentSelectedElement.IsHighlighted = False
                    currentSelectedElement.Redraw(MsdDrawingMode.Normal)
                End If
            End If
        Catch ex As Exception
            Cursor.Current = Cursors.Default
        End Try

        Cursor.Current = Cursors.Default

    End Sub
    Private Function getLayers(rulefilename As String) As SortedList(Of String, String)
        Dim layerList As New SortedList(Of String, String)
        Dim currentfilename As String
        currentfilename = Utilities.StripToBaseFilename(m_App.ActiveDesignFile.FullName)

        PELTELIN.CADD.Standards.Levels.GetLevels(True)

        Dim index As Integer = 0

        For Each oLevel As Level In m_App.ActiveDesignFile.Levels
            Dim levelCode As Integer = 0
            Dim newLevel As Boolean = PELTELIN.CADD.Standards.Levels.IsConnectLevelValid(currentfilename, oLevel.Name, stdsLookupXMLData, stdsXMLData)
            index += 1

        Next

        If Not layerList Is Nothing Then
            Return layerList
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Resets invalid symbology to ByLevel. A non-empty Color, Weight or Linestyle column sets only
    ''' that property, and the level is not changed. Each row is removed once its Rewrite succeeds.
    ''' </summary>
    Private Sub menuItemFixSymbology_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemFixSymbology.Click
        If DataGridView1.SelectedRows.Count > 0 Then
            Try
                Cursor.Current = Cursors.WaitCursor
                Dim bLocked As Boolean = False
                Dim currentRows As New List(Of Integer)
                For Each myRow As DataGridViewRow In Me.DataGridView1.SelectedRows
                    Dim bFixed As Boolean = False
                    Dim bFixedSymb As Boolean = False
                    Try
                        Try
                            Dim ActiveModelName As String
                            ActiveModelName = m_App.ActiveModelReference.Name

                            If m_App.ActiveModelReference.Name.ToLower() <> myRow.Cells(0).Value.ToLower() Then
                                m_App.ActiveDesignFile.Models.Item(myRow.Cells(0).Value).Activate()

                            End If

                            Dim editElem As Element = m_App.ActiveModelReference.GetElementByID(myRow.Cells(6).Value)

                            If editElem.IsLocked Then
                                bLocked = True
                            Else

                                ' Empty or Nothing cells compare equal to "" and leave that
                                ' property as it is.
                                If myRow.Cells(3).Value <> "" Then
                                    editElem.Color = -1
                                    bFixedSymb = True 'editing elements is true
                                End If

                                If myRow.Cells(4).Value <> "" Then
                                    editElem.LineWeight = -1
                                    bFixedSymb = True 'editingelements is true
                                End If

                                If myRow.Cells(5).Value <> "" Then
                                    editElem.LineStyle = m_App.ByLevelLineStyle
                                    bFixedSymb = True 'editingelements is true

                                End If

                                ' Nothing is rewritten unless at least one property changed.
                                If bFixedSymb Then
                                    Try
                                        editElem.Rewrite()
                                        bFixed = True

                                        currentRows.Add(myRow.Index)
                                        Me.DataGridView1.Rows.Remove(myRow)
                                        errorEntities -= 1
                                    Catch exrewrite As Exception

                                    End Try
                                End If
                            End If
                            m_App.ActiveDesignFile.Models.Item(ActiveModelName).Activate()

                        Catch exEntity As Exception
                        End Try

                        m_App.CommandState.LastView().Redraw()

                    Catch exFix As Exception
                        MsgBox("Fix Entity Exception: " & exFix.Message)
                    End Try
                Next
                Dim newPercent = QCPercent(errorEntities, totalEntities)

                lblStatus.Text = "QC Compliance: " & newPercent.ToString() & "%   (" & errorEntities.ToString() & " errors out of " & totalEntities.ToString() & " elements checked)"
                If bLocked Then
                    Me.lblLockEncountered.Text = "Locked elements were encountered, manually unlock elements before attempting fix"
                Else
                    Me.lblLockEncountered.Text = ""
                End If
                If Not currentSelectedElement Is Nothing Then
                    'unhilite what is currently selected
                    currentSelectedElement.IsHighlighted = False
                    currentSelectedElement.Redraw(MsdDrawingMode.Normal)

                End If

                Cursor.Current = Cursors.Default
            Catch ex As Exception
                Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Turns the error count into a whole pass percentage, truncated down rather than rounded.
    ''' Example: 3 errors in 7 elements gives 3/7 = 0.428571, cut to four places as 0.4285, then (1
    ''' - 0.4285) * 100 = 57.15, reported as 57. One error in 1000 reports 99, not 100, so any
    ''' remaining error keeps the result below 100.
    ''' </summary>
    Private Function QCPercent(ByVal errorCount As Integer, ByVal entitycount As Integer) As Integer

        ' No errors returns 100, including when entitycount is 0. An error count equal to the
        ' element count returns 0 without dividing.
        If errorCount > 0 And errorCount <> entitycount Then
            ' Int drops the fraction of a positive value, so the failure ratio keeps exactly four
            ' decimal places before the subtraction.
            Dim dblPercentFail As Double = Int((errorCount / entitycount) * 10000) / 10000
            Dim dblPercentPass As Double
            dblPercentPass = (1 - dblPercentFail) * 100
            Dim intPercentPass As Integer = Int(dblPercentPass)
            Return intPercentPass
        ElseIf errorCount > 0 And errorCount = entitycount Then ' added and errorcount = entitycount condition - all elements no good
            Return 0
        Else
            Return 100
        End If

    End Function

    Private Sub frmDataGridView_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'unhilite what is currently selected
        If Not currentSelectedElement Is Nothing Then
            'unhilite what is currently selected
            currentSelectedElement.IsHighlighted = False
            currentSelectedElement.Redraw(MsdDrawingMode.Normal)
            m_App.CommandState.LastView().Redraw()
        End If
        Me.Dispose()
    End Sub

    Private Sub menuItemCreateException_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemCreateException.Click
        Cursor.Current = Cursors.WaitCursor
        Dim exceptionCount As Integer = 0
        Dim bTmp As Boolean = False

        ' get the activefilename based on active model
        Dim modelname As String
        Dim rulename As String
        Dim filemask As String

        modelname = m_App.ActiveDesignFile.FullName
        filemask = Utilities.StripToBaseFilename(modelname) 'set to default filemask

        ' Changed to use filename since the active file can be 2d or 3d - MS09.03.00.00
        Dim file = New FileInfo(modelname)
        Dim filename = file.Name

        'test if the file actually matches to a filemask
        ' does not work with compound models such as as a bents file - 09.08.00.00
        filemask = PELTELIN.CADD.Standards.Files.GetFileMask(filename, stdsLookupXMLData)
        rulename = PELTELIN.CADD.Standards.Files.GetRuleName(filename, stdsLookupXMLData, stdsXMLData)
        Me.lblLockEncountered.Text = ""
        ' Moved up
        Dim ruleExceptions As New List(Of ruleExceptions)
        ' Existing exceptions must be loaded first because writeExceptionFile rewrites the whole
        ' file from this list. Anything not in the list is gone after the write.
        loadExceptions(rulename, modelname, ruleExceptions)
        ' The limit is checked once here before any prompt, and again for each row below.
        If ruleExceptions.Count < maxExceptions Then
            'load in the exception file to the exception list.

            'Check to see if data/exceptions directory exists
            ' Steps to determine path to eng-data directory
            ' Retrieve path to dgn file, then navigate up ../eng_data

            Dim dgnfile As New FileInfo(modelname)
            Dim modelDirectory As String = dgnfile.DirectoryName
            Dim exceptionFilename = modelDirectory + "\" + rulename + "_exception.csv"
            Dim engdataDirectory As String = modelDirectory & "\eng_data"
            Dim filePermission As New FileIOPermission(FileIOPermissionAccess.Write, modelDirectory)
            Dim modelDir As New DirectoryInfo(modelDirectory)
            Dim engDataDir As New DirectoryInfo(engdataDirectory)
            Dim exceptionFile As New FileInfo(exceptionFilename)
            ' Check to see if filename exists


            If exceptionFile.Exists AndAlso exceptionFile.IsReadOnly Then
                'MS08.11.02.00 inform user the file is read-only and exceptions cannot be made

                MsgBox("Exception File: " & exceptionFilename & " exists and is set to read only" & vbLf & "Exceptions cannot be created", MsgBoxStyle.Exclamation)
            Else
                ' If the file does not exist check to see if the folder is writable
                If Not System.Security.SecurityManager.IsGranted(filePermission) Then
                    MsgBox("Exception File: " & exceptionFilename & " cannot be created due to folder permissions" & vbLf & "Exceptions cannot be created", MsgBoxStyle.Exclamation)
                Else


                    'MS08.11.02.00 create eng_data directory if it does not exist go ahead and create it

                    Dim bEngDataCreated As Boolean = False
                    ' writeExceptionFile writes into eng_data without creating it, so the folder
                    ' is created here when missing. A failure to create it is swallowed.
                    If engDataDir.Exists = False Then
                        Try
                            System.IO.Directory.CreateDirectory(engdataDirectory)
                            engDataDir = New DirectoryInfo(engdataDirectory)

                            ' test existence of eng_data directory
                            If engDataDir.Exists Then
                                bEngDataCreated = True
                            End If

                        Catch exp As Exception

                            bEngDataCreated = False
                        End Try

                    End If

                    exceptionCount = ruleExceptions.Count
                    If DataGridView1.SelectedRows.Count > 0 Then

                        Try
                            Cursor.Current = Cursors.WaitCursor

                            For Each myRow As DataGridViewRow In Me.DataGridView1.SelectedRows

                                ' Compares the Invalid Level, Color, Weight and Linestyle columns
                                ' against the stored exceptions. A row that is already covered
                                ' stays in the grid unchanged.
                                If exceptionEntryExists(ruleExceptions, myRow.Cells(2).Value, myRow.Cells(3).Value, myRow.Cells(4).Value, myRow.Cells(5).Value) Then
                                    ' The exception already exists. Do nothing
                                Else
                                    'add a maximum limit to exceptions in a rule
                                    If exceptionCount < maxExceptions Then

                                        Dim ActiveModelName As String = m_App.ActiveModelReference.Name

                                        If m_App.ActiveModelReference.Name.ToLower() <> myRow.Cells(0).Value.ToLower() Then
                                            m_App.ActiveDesignFile.Models.Item(myRow.Cells(0).Value).Activate()

                                        End If

                                        ' StrToElementID accepts a parenthesised ID and can return
                                        ' a cell sub-element. It searches the active model, which
                                        ' is set just above.
                                        Dim editElem As Element = StrToElementID(myRow.Cells(6).Value)
                                        Dim QCExcept As New frmException

                                        'preload the form with element information so user can change information
                                        QCExcept.lblModel.Text = myRow.Cells(0).Value  ' model name
                                        QCExcept.lblElement.Text = myRow.Cells(1).Value ' Element type (Level)
                                        QCExcept.lblLevel.Text = editElem.Level.Name  ' Invalid Level
                                        ' -1 is the ByLevel value for color and weight, so it is
                                        ' shown by name in the exception form.
                                        If editElem.Color = -1 Then
                                            QCExcept.lblColor.Text = "ByLevel"
                                        Else
                                            QCExcept.lblColor.Text = editElem.Color.ToString  ' Invalid Color
                                        End If
                                        If editElem.LineWeight = -1 Then
                                            QCExcept.lblWeight.Text = "ByLevel"
                                        Else
                                            QCExcept.lblWeight.Text = editElem.LineWeight.ToString ' Invalid Weight
                                        End If
                                        QCExcept.lblLineStyle.Text = editElem.LineStyle.Name  ' Invalid LineType

                                        QCExcept.ShowDialog()
                                        ' Cancelling the exception form stops processing the
                                        ' remaining selected rows. Exceptions accepted before that
                                        ' are still written to the file after the loop.
                                        If QCExcept.DialogResult = Windows.Forms.DialogResult.OK Then

                                            Dim nextException As New ruleExceptions()

                                            nextException.name = QCExcept.txtExceptionName.Text  ' Exception name for label - input manually
                                            nextException.description = QCExcept.txtExceptionDescription.Text  ' Exception Description description - input manually

                                            ' Stores the element's current properties, not the
                                            ' grid text. Color and weight keep their numeric text,
                                            ' so ByLevel is stored as "-1".
                                            nextException.level = editElem.Level.Name  ' Invalid Level
                                            nextException.color = editElem.Color.ToString  ' color
                                            nextException.weight = editElem.LineWeight.ToString ' weight
                                            nextException.linestyle = editElem.LineStyle.Name ' LineStyle
                                            ruleExceptions.Add(nextException)

                                            exceptionCount += 1
                                            bTmp = True ' used to show that exceptions were created

                                            ' The source row is removed before the sweep below, so
                                            ' the sweep never meets it.
                                            DataGridView1.Rows.Remove(myRow)
                                            errorEntities -= 1
                                            ' Returns to the model that was active before this
                                            ' row. The sweep below then activates each remaining
                                            ' row's model in turn.
                                            m_App.ActiveDesignFile.Models.Item(ActiveModelName).Activate()
                                            ' delete all invalid entries that have the level/color/WT/line that match
                                            Try
                                                ' Walks the grid from the last row up so that
                                                ' RemoveAt does not shift rows still to be visited.
                                                For iRow As Integer = DataGridView1.Rows.Count - 1 To 0 Step -1

                                                    ' The sweep never removes cell sub-element rows.
                                                    If Not DataGridView1.Rows(iRow).Cells(1).Value.ToString.Contains("Cell sub-element") Then

                                                        ActiveModelName = m_App.ActiveModelReference.Name
                                                        If m_App.ActiveModelReference.Name.ToLower() <> DataGridView1.Rows(iRow).Cells(0).Value.ToLower() Then
                                                            m_App.ActiveDesignFile.Models.Item(DataGridView1.Rows(iRow).Cells(0).Value).Activate()

                                                        End If

                                                        ' StrToElementID searches the active model, so the
                                                        ' row's model has to be activated just above.
                                                        editElem = StrToElementID(DataGridView1.Rows(iRow).Cells(6).Value)
                                                        ' A row is dropped only when all four properties
                                                        ' equal the new exception, compared as the same
                                                        ' strings stored in nextException, so ByLevel color
                                                        ' and weight match as "-1". This comparison is
                                                        ' case-sensitive, unlike exceptionEntryExists.
                                                        If editElem.Level.Name = nextException.level _
                                                               AndAlso editElem.Color.ToString = nextException.color _
                                                               AndAlso editElem.LineWeight.ToString = nextException.weight _
                                                               AndAlso editElem.LineStyle.Name = nextException.linestyle Then

                                                            DataGridView1.Rows.RemoveAt(iRow)
                                                            errorEntities -= 1

                                                        End If
                                                    End If
                                                Next

                                            Catch exArray As Exception
                                                ' Any failure ends the sweep. Rows already removed
                                                ' stay removed and stay subtracted from
                                                ' errorEntities.
                                                Dim hadException As Integer = 0
                                            End Try
                                        Else
                                            ' No exception was created - user cancelled exception form
                                            Exit For
                                        End If

                                    Else
                                        DataGridView1.Rows.Remove(myRow)
                                        errorEntities -= 1
                                    End If

                                    Dim newPercent As Integer = QCPercent(errorEntities, totalEntities)
                                    lblStatus.Text = "QC Compliance: " & newPercent.ToString() & "%   (" & errorEntities.ToString() & " error(s) out of " & totalEntities.ToString() & " elements checked)"
                                End If

                            Next
                        Catch
                        Finally
                            Cursor.Current = Cursors.Default
                        End Try

                    End If


                    ' Add the correct exceptions to the exception file
                    writeExceptionFile(rulename, modelname, ruleExceptions)
                End If
            End If

            ' MS08.11.02.00 Remove code for file not existing and folder is writable. If the file does not exist e.g. parameter file issue

        Else
            MsgBox("Maximum number of exceptions (" & maxExceptions.ToString() & ") have been allocated for rule: " & rulename, MsgBoxStyle.Exclamation)
        End If

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Rewrites the rule's exception file from the full list, one line per exception: name,
    ''' description, level, color, weight, linestyle. Fields are joined with bare commas and no
    ''' quoting. loadExceptions splits on every comma, so a value containing a comma shifts the
    ''' later fields when the file is read back.
    ''' </summary>
    Private Sub writeExceptionFile(ByVal rule As String, ByVal filepath As String, ByVal exceptionList As List(Of ruleExceptions))
        Dim dgnfile As New FileInfo(filepath)
        Dim modelDirectory As String = dgnfile.DirectoryName
        ' This is the same eng_data path that loadExceptions reads.
        Dim exceptionFilename = modelDirectory & "\eng_data\" + rule + "_exception.csv"
        Try
            Dim exceptionFile As New FileInfo(exceptionFilename)

            If exceptionFile IsNot Nothing Then

                ' If file already exists, remove it; overwrite
                If exceptionFile.Exists Then
                    ' File already exists, remove it
                    exceptionFile.Delete()
                End If
                Using exceptionFileWriter As StreamWriter = New StreamWriter(exceptionFile.FullName)

                    For Each currentException As ruleExceptions In exceptionList
                        exceptionFileWriter.WriteLine(currentException.name + "," + currentException.description + "," _
                                + currentException.level + "," + currentException.color + "," + currentException.weight + "," + currentException.linestyle)
                    Next

                    exceptionFileWriter.Close()

                End Using
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Matches on level, color, weight and linestyle only, ignoring case. Name and description do
    ''' not count, so two exceptions that differ only in name are duplicates.
    ''' </summary>
    Private Function exceptionEntryExists(ByVal exceptionList As List(Of ruleExceptions), ByVal levelName As String, ByVal color As String, ByVal weight As String, ByVal linetype As String) As Boolean
        ' ruleExceptions.name, ruleExceptions.description, ruleExceptions.level, ruleExceptions.color, ruleExceptions.weight, ruleExceptions.linestyle
        'check the exceptions list for an exact entry of ruleExceptions
        For Each oneException As ruleExceptions In exceptionList
            If oneException.level.ToLower() = levelName.ToLower() AndAlso _
               oneException.color.ToLower = color.ToLower() AndAlso _
               oneException.weight.ToLower() = weight.ToLower() AndAlso _
               oneException.linestyle.ToLower() = linetype.ToLower() Then
                Return True
            End If

        Next
        Return False
    End Function
    'ms08.05.03.00 Duplicate valid exceptions problem
    'moved this method here from VerifyElementAgainstStandards:638
    'to fix uStnQCRules:697 on Select Case for boolean
    Public Shared Sub loadExceptions(ByVal rule As String, ByVal filepath As String, ByRef exceptionList As List(Of ruleExceptions))
        ' Appends the exceptions from eng_data\<rule>_exception.csv, next to the design file, to
        ' exceptionList. The list is not cleared first, so callers pass a fresh one. A missing
        ' folder or file adds nothing.
        Dim dgnfile As New FileInfo(filepath)
        Dim modelDirectory As String = dgnfile.DirectoryName
        Dim engdataDirectory As New DirectoryInfo(modelDirectory & "\eng_data")
        If engdataDirectory.Exists Then

            Dim exceptionFilename = engdataDirectory.FullName + "\" + rule + "_exception.csv"
            Try
                Dim exceptionFile As New FileInfo(exceptionFilename)
                If exceptionFile IsNot Nothing Then
                    If exceptionFile.Exists Then

                        Dim strStringArray As String()
                        Dim strLine As String
                        Dim nextException As New ruleExceptions()
                        Dim exceptionFileReader As StreamReader = New StreamReader(exceptionFile.FullName)
                        ' At least one line is read. On an empty file ReadLine returns Nothing,
                        ' which VB compares equal to "", so it is skipped. Blank lines are skipped
                        ' and reading continues to the end of the file.
                        Do
                            strLine = exceptionFileReader.ReadLine()
                            If strLine <> "" Then
                                strStringArray = strLine.Split(","c)
                                ' A line needs at least six comma-separated fields, all non-empty;
                                ' fields after the sixth are ignored. Example: "Walls,Retaining
                                ' walls,WALL,3,2,0" gives name "Walls", description "Retaining
                                ' walls", level "WALL", color "3", weight "2" and linestyle "0".
                                If strStringArray.Length >= 6 Then
                                    If Not strStringArray(0) = "" AndAlso _
                                        Not strStringArray(1) = "" AndAlso _
                                        Not strStringArray(2) = "" AndAlso _
                                        Not strStringArray(3) = "" AndAlso _
                                        Not strStringArray(4) = "" AndAlso _
                                        Not strStringArray(5) = "" Then
                                        nextException = New ruleExceptions()
                                        Try
                                            nextException.name = strStringArray(0)
                                            nextException.description = strStringArray(1)
                                            nextException.level = strStringArray(2)
                                            nextException.color = strStringArray(3)
                                            nextException.weight = strStringArray(4)
                                            nextException.linestyle = strStringArray(5)
                                            'limit the number of exceptions that are loaded into the QCExceptions.

                                            ' Add valid exceptions to the exception list
                                            ' If too many rules, then exit without adding more exceptions
                                            If exceptionList.Count <= maxExceptions Then
                                                exceptionList.Add(nextException)
                                            Else
                                                Exit Do
                                            End If

                                        Catch ex As Exception

                                        End Try
                                    Else
                                        ' Do not use exception row because one or more fields are missing

                                    End If
                                Else
                                    'Do not use exception row because there are not enough fields

                                End If
                            End If
                            ' Continue adding valid exceptions until an empty or invalid row is returned
                        Loop Until exceptionFileReader.Peek() = -1
                        exceptionFileReader.Close()

                    End If
                End If

            Catch ex As Exception


            End Try

        End If

    End Sub

    Private Sub cmsQCFix_Closed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles cmsQCFix.Closed
        repaintContextMenu = True
    End Sub

    ''' <summary>
    ''' The menu is reconfigured only on its first paint after opening. Setting item visibility and
    ''' Width here can raise further paints, which then pass through unchanged.
    ''' </summary>
    Private Sub cmsQCFix_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles cmsQCFix.Paint
        If repaintContextMenu Then
            repaintContextMenu = False
            ' For one row, a cell sub-element or a model name ending in "-3d" leaves only a
            ' disabled message item. Any other row gets all three items. Row text is matched
            ' ignoring case.
            If Me.DataGridView1.SelectedRows.Count = 1 Then ' one row is selected
                If Me.DataGridView1.SelectedRows(0).Cells(1).Value.ToString.ToLower.Contains("cell sub-element") Then
                    'If cell sub-element then do not create an exception - just write one element only
                    'If cell sub-element then see if parent elements are valid so that we can fix the cell level
                    'valid cell elements will have only one error and can be completely fixed correcting the level only if it is invalid
                    menuItemFixLayer.Visible = False
                    menuItemFixSymbology.Visible = False
                    menuItemCreateException.Visible = True
                    menuItemCreateException.Enabled = False
                    menuItemCreateException.Text = "Exceptions for cells or cell sub-elements cannot be made"
                Else
                    'Check for 3d model and set menu to exception only
                    If DataGridView1.SelectedRows(0).Cells(0).Value.ToString.ToLower.EndsWith("-3d") Then
                        ' change context menu to create exceptions only no fix menu items since all changes have to be in the civil template
                        ' turn off item if level while in Civil leads to multi-level or level-only query leading to multi-element fence - in this case item is unsafe in Civil
                        menuItemCreateException.Visible = True
                        menuItemCreateException.Enabled = False
                        menuItemCreateException.Text = "Corrections to 3d model elements must be made in Civil Template, not in model"
                        menuItemFixLayer.Visible = False
                        menuItemFixSymbology.Visible = False



                        ' calculate the string size in order to expand the popup window to accommodate the whole string
                        Dim stringSize As Size = TextRenderer.MeasureText(Me.menuItemCreateException.Text, Me.menuItemCreateException.Font)
                        ' Example: a message 300 pixels wide gives a menu 316 pixels wide.
                        Me.cmsQCFix.Width = stringSize.Width + 16 ' add 16 to accommodate image in left column - text is placed 4 characters to right of this

                    Else
                        menuItemCreateException.Visible = True
                        menuItemCreateException.Enabled = True
                        menuItemCreateException.Text = "Create Exception"
                        menuItemFixLayer.Visible = True
                        menuItemFixSymbology.Visible = True
                    End If
                End If
            ElseIf DataGridView1.SelectedRows.Count > 0 Then  ' more than one row is selected
                ' With several rows, a cell sub-element anywhere in the selection takes precedence
                ' over a "-3d" model. With neither present, both fixes stay available and Create
                ' Exception stays disabled.
                Dim HasAModelOfs3d As Boolean = False ' assume all are not from model -3d
                Dim HasACellElement As Boolean = False ' assume all are not from CellElements

                ' if one of the selected rows is a cell subelement then disable create exception and do not allow fix for the selected rows. 
                For Each myRow As DataGridViewRow In Me.DataGridView1.SelectedRows
                    If myRow.Cells(1).Value.ToString.ToLower.Contains("cell sub-element") Then

                        'change context menu to create exceptions only no fix menu items since all changes have to be made within cell element
                        'set flag to disable other settings
                        HasACellElement = True
                        Exit For
                    End If
                Next


                For Each myRow As DataGridViewRow In Me.DataGridView1.SelectedRows
                    If myRow.Cells(0).Value.ToString.ToLower.EndsWith("-3d") Then

                        'Set flag to disable all other settings other than exceptions (context menu)
                        HasAModelOfs3d = True
                        Exit For
                    End If
                Next

                If HasACellElement Then
                    menuItemCreateException.Visible = True
                    menuItemCreateException.Enabled = False
                    menuItemCreateException.Text = "Selection contains cell elements, corrections to cell elements can not be made"
                    menuItemFixLayer.Visible = False
                    menuItemFixSymbology.Visible = False

                    ' calculate the string size in order to expand the popup window to accommodate the whole string
                    Dim stringSize As Size = TextRenderer.MeasureText(Me.menuItemCreateException.Text, Me.menuItemCreateException.Font)
                    Me.cmsQCFix.Width = stringSize.Width + 16 ' add 16 to accommodate image in left column - text is placed 4 characters to right of this

                ElseIf HasAModelOfs3d Then
                    ' change context menu to create exceptions only no fix menu items since all changes have to be in the civil template
                    ' turn off item if level while in Civil leads to multi-level or level-only query leading to multi-element fence - in this case item is unsafe in Civil
                    menuItemCreateException.Visible = True
                    menuItemCreateException.Enabled = False
                    menuItemCreateException.Text = "Selection contains 3d model elements, corrections to 3d model elements must be made in Civil Template, not in model"
                    menuItemFixLayer.Visible = False
                    menuItemFixSymbology.Visible = False

                    ' calculate the string size in order to expand the popup window to accommodate the whole string
                    Dim stringSize As Size = TextRenderer.MeasureText(Me.menuItemCreateException.Text, Me.menuItemCreateException.Font)
                    Me.cmsQCFix.Width = stringSize.Width + 16 ' add 16 to accommodate image in left column - text is placed 4 characters to right of this

                Else
                    menuItemCreateException.Visible = True
                    menuItemCreateException.Enabled = False
                    menuItemCreateException.Text = "Selection contains multiple elements, exceptions can only be created for single symbology errors"
                    menuItemFixLayer.Visible = True
                    menuItemFixSymbology.Visible = True

                    ' calculate the string size in order to expand the popup window to accomodate the whole string
                    Dim stringSize As Size = TextRenderer.MeasureText(Me.menuItemCreateException.Text, Me.menuItemCreateException.Font)
                    Me.cmsQCFix.Width = stringSize.Width + 16 ' add 16 to accommodate image in left column - text is placed 4 changes to right of this
                End If

            Else
                ' no rows are selected and the context menu will not be displayed
                Me.cmsQCFix.Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Selecting a single row activates that row's model as a side effect, and the model is not
    ''' switched back afterwards.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        ' If the grid has one row selected (most times it does)
        ' or if multiple rows - then just clear the labels

        If Me.DataGridView1.SelectedRows.Count = 1 Then
            Dim entityRow As Integer
            Dim modelName As String
            Dim elemID As String

            entityRow = Me.DataGridView1.CurrentCell.RowIndex
            modelName = Me.DataGridView1.Rows(entityRow).Cells(0).Value
            elemID = Me.DataGridView1.Rows(entityRow).Cells(6).Value

            Try

                ' Let's change the ActiveModel to that of the one clicked on

                If Not m_App.ActiveModelReference.Name.ToLower() = modelName.ToLower() Then
                    m_App.ActiveDesignFile.Models.Item(modelName).Activate()
                End If
                Dim selectedElement As Element
                selectedElement = m_App.ActiveModelReference.GetElementByID(elemID)
                ' The label prefixes are padded to one width so that the values line up in the
                ' monospaced font set on these labels.
                lblLevel.Text = "Level       : " + selectedElement.Level.Name
                ' -1 is the ByLevel value for color and weight, so it is shown by name.
                If selectedElement.Color = -1 Then
                    lblColor.Text = "Color       : ByLevel"
                Else
                    lblColor.Text = "Color       : " + selectedElement.Color.ToString()
                End If

                If selectedElement.LineWeight = -1 Then
                    lblWeight.Text = "Line Weight : ByLevel"
                Else
                    lblWeight.Text = "Line Weight : " + selectedElement.LineWeight.ToString()
                End If
                lblLinestyle.Text = "Line Style  : " + selectedElement.LineStyle.Name

            Catch ex As Exception
            End Try
        Else

            ' Clear the Labels
            lblLevel.Text = ""
            lblColor.Text = ""
            lblWeight.Text = ""
            lblLinestyle.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Opens the color chooser at the button's screen position. On OK, the chosen color's name is
    ''' sent as a "Set Hilite" key-in.
    ''' </summary>
    Private Sub btnColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnColor.Click
        ' Set the Hilite Color
        'MS8.11.02.00 Handle Text and Hilite Colors
        Dim colorselect As New frmColorChooser
        colorselect.Owner = Me

        Dim colorPick As DialogResult
        Dim pt As System.Drawing.Point
        ' btnColor sits directly on the form, so its Location is in client coordinates and
        ' converts to screen coordinates here.
        pt = Me.PointToScreen(btnColor.Location)
        colorselect.Location = pt
        colorselect.Size = New System.Drawing.Size(207, 140)
        colorselect.Update()  'MS08.02.02.00
        colorPick = colorselect.ShowDialog
        If colorPick = System.Windows.Forms.DialogResult.OK Then
            ' Color.Name is the known color name, such as "Red", for named colors, and a
            ' hexadecimal ARGB string for any other color.
            btnColor.BackColor = colorselect.hiliteColor
            ' Send command to change the hilite color text color to match that selected
            ' Convert it to name and send the command to the cad input queue to name the color according to its name
            m_App.CadInputQueue.SendCommand("Set Hilite " + colorselect.hiliteColor.Name, False)

        End If

    End Sub

    Private Sub frmDataGridView_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'unhilite what is currently selected
        If Not currentSelectedElement Is Nothing Then
            'unhilite what is currently selected
            currentSelectedElement.IsHighlighted = False
            currentSelectedElement.Redraw(MsdDrawingMode.Normal)
            m_App.CommandState.LastView().Redraw()
        End If
        Me.Dispose()

    End Sub


    ''' <summary>
    ''' Writes the grid to QCQuickResults.csv in the design file's folder, replacing any earlier
    ''' file, and then opens it. Nothing is written or opened when the grid is empty.
    ''' </summary>
    Private Sub ButtonExport_Click(sender As Object, e As EventArgs) Handles ButtonExport.Click
        Dim df As DesignFile = m_App.ActiveDesignFile

        Dim exportFile As String = df.Path & "\QCQuickResults.csv"
        Try
            If DataGridView1.Rows.Count > 0 Then
                Using fileWriter As StreamWriter = New StreamWriter(exportFile)
                    ' The output order differs from the grid: feature definition (cell 8) comes
                    ' before element ID (cell 6). Values are written without quoting.
                    fileWriter.WriteLine("Model,Element Type,Level,Color,Weight,Linestyle,Feature,ElementID")
                    For i = 0 To DataGridView1.RowCount - 1
                        Dim outputString As String = ""
                        ' A cell whose Value is Nothing throws on ToString. The catch below then
                        ' reports that the file could not be created, leaving whatever lines were
                        ' already written.
                        outputString += DataGridView1.Rows(i).Cells(0).Value.ToString & ","  'Model
                        outputString += DataGridView1.Rows(i).Cells(1).Value.ToString & "," 'element type
                        outputString += DataGridView1.Rows(i).Cells(2).Value.ToString & "," 'invalid level
                        outputString += DataGridView1.Rows(i).Cells(3).Value.ToString & "," 'invalid color
                        outputString += DataGridView1.Rows(i).Cells(4).Value.ToString & "," 'invalid weight
                        outputString += DataGridView1.Rows(i).Cells(5).Value.ToString & "," 'invalid linestyle
                        outputString += DataGridView1.Rows(i).Cells(8).Value.ToString & "," 'feature
                        outputString += DataGridView1.Rows(i).Cells(6).Value.ToString 'element id
                        fileWriter.WriteLine(outputString)
                    Next
                End Using
                ' Process.Start on a file path opens it with the program associated with .csv
                ' files.
                System.Diagnostics.Process.Start(exportFile)
            End If

        Catch ex As Exception
            'Catch a file access violation 
            MessageBox.Show("Results file could not be created" & vbNewLine & ex.Message)
        End Try

    End Sub
End Class
