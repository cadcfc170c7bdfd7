Option Compare Text
Imports System.Collections
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports System.Reflection

Namespace EntityManagerCore
Module moduleProcess

#Region "Subs and Functions"

    ''' <summary>
    ''' we always want what the user sees
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getVisiblePayitemListview() As ListView
        ' Falls back to the filtered list whenever the main list is hidden.
        Return If(frmMain.ListViewPayitems.Visible, frmMain.ListViewPayitems, frmMain.ListViewFilteredPayitems)
    End Function

    ''' <summary>
    ''' Double clicking a listview Item means selecting a block to insert
    ''' Ignore unless a pay item is selected
    ''' </summary>
    ''' <param name="lv">ListView of interest or null</param>
    ''' <returns>True if double click command can occur</returns>
    ''' <remarks></remarks>
    Public Function isPayItem(Optional lv As ListView = Nothing) As Boolean
        ' Rows with ImageIndex 0 are not pay items. If such a row is the only one selected, the
        ' result is False; in a multiple selection those rows are unselected, and the result is
        ' True if any other row is selected.
        isPayItem = False
        'always want to process the top visible one
        lv = If(lv Is Nothing, getVisiblePayitemListview(), lv)
        If lv.SelectedItems.Count > 0 Then
            For Each LVI As ListViewItem In lv.SelectedItems
                If LVI.ImageIndex = 0 Then
                    If lv.SelectedItems.Count = 1 Then
                        Return False
                    Else
                        LVI.Selected = False
                    End If
                Else
                    isPayItem = True
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Double clicking a listview Item means selecting a block to insert
    ''' Ignore unless a pay item is selected
    ''' </summary>
    ''' <param name="lvi">Current selected listview item</param>
    ''' <returns>True if double click command can occur</returns>
    ''' <remarks></remarks>
    Public Function isPayItem(ByVal lvi As ListViewItem) As Boolean
        isPayItem = False
        If lvi.ImageIndex = 0 Then
            Return False
        Else
            isPayItem = True
        End If
    End Function

    ''' <summary>
    ''' Returns true when a pay item is selected
    ''' </summary>
    ''' <returns>True if a block can be placed</returns>
    ''' <remarks></remarks>
    Public Function PlacementMode(Optional _lvi As ListViewItem = Nothing) As Boolean
        ' Static values last across calls. IsStillRunning blocks a second entry while a placement
        ' is underway, and lvi keeps the last item, so a later call with no argument places that
        ' same item again.
        Static IsStillRunning As Boolean = False
        Static lvi As ListViewItem
        PlacementMode = False
        If IsStillRunning Then
            Beep()
            ed_WriteMessage("Warning: Command in progress. Complete command or Escape to exit.")
            Return False
        End If
        If _lvi IsNot Nothing Then
            lvi = _lvi
        End If
        If lvi Is Nothing OrElse Not isPayItem(lvi) Then
            ed_WriteMessage("Not a pay item.")
            LoopBlockCommand = False
            Return False
        End If
        ps.KeepFocus = False

        Try
            IsStillRunning = True
            Dim ea As EntityAttributes = CType(lvi.Tag, EntityAttributes)
            ' With no block, a polyline command is queued to run after this call, and the function
            ' falls through to return True.
            If ea.Block = "" Then
                SendStringToExecute("PELTELIN_EMX_Draw_pline ", True, False, False)

                'wait for an answer, keeping the form active.
            Else
                ' send message to reenter current pay item
                UCEntityManager.UnderEMXInfluence(False)
                '--------------------------------------------------------------------
                'force current layer
                If Not isPayItemLayerSet(True) Then
                    LoopBlockCommand = False
                    Return False
                End If
                If Not isBlockLocal(ea.Block) Then
                    'check for a block library on the current line
                    'this is no longer viable because of multiple pay items
                    If Trim(ea.BlockLibrary) = "" Then
                        ed_WriteMessage("Block library not specified, looking for block """ & ea.Block & """ in ALL PELTELIN block libraries.")
                        ' ea is the object held in lvi.Tag, so the library found here is kept, and
                        ' later placements of the same row skip the search.
                        ea.BlockLibrary = GetBlockLibrary(ea.Block)
                    End If
                    If Trim(ea.BlockLibrary) = "" Then
                        ed_WriteMessage("Error: Block """ & ea.Block & """ not found in PELTELIN block libraries.")
                        Main.Log.Error("Block """ & ea.Block & """ not found in PELTELIN block libraries.")
                        Beep()
                        LoopBlockCommand = False
                        Return False
                    Else
                        ed_WriteMessage("Retrieving block """ & ea.Block & """ from block library """ & ea.BlockLibrary & """.")
                        If Not CopyBlockToLocal(ea.Block, ea.BlockLibrary) Then
                            ed_WriteMessage("Error: Block """ & ea.Block & """ not found in """ & ea.BlockLibrary & """ or failed to copy.")
                            Main.Log.Error("Block """ & ea.Block & """ not found in """ & ea.BlockLibrary & """ or failed to copy.")
                            Beep()
                            LoopBlockCommand = False
                            Return False
                        End If
                    End If
                End If
                Dim ppo As New Autodesk.AutoCAD.EditorInput.PromptPointOptions("")
                ppo.AllowArbitraryInput = True
                ppo.Message = vbLf & "Enter the insertion point for block " & ea.Block & " "
                Dim ppr As Autodesk.AutoCAD.EditorInput.PromptPointResult = ed.GetPoint(ppo)
                Dim InsertionPoint As Autodesk.AutoCAD.Geometry.Point3d = ppr.Value
                Select Case ppr.Status
                    ' Escape or a typed keyword ends the placement loop and clears cObjectName.
                    Case PromptStatus.Keyword, PromptStatus.Cancel
                        cObjectName = ""
                        LoopBlockCommand = False
                        Return False
                    Case PromptStatus.OK
                        'no action, carry on with the program
                End Select
                Dim BlockScale As Double = getBlockScale(ea.BlockScale)
                LoopBlockCommand = True 'so we dont loop thru command after block is placed
                ' The command answers the insertion point prompt and then the scale prompt. For
                ' example, block B at (10,20,0) with scale 1 sends "_-insert B", a line feed,
                ' "10,20,0 1" and two more line feeds.
                SendDrawCommand("_-insert " & ea.Block & vbLf & InsertionPoint.X & "," & InsertionPoint.Y & "," & InsertionPoint.Z & " " & BlockScale.ToString & vbLf & vbLf, "AcDbBlockReference")
                Return True
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception ' Catch any AutoCAD specific errors
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            LoopBlockCommand = False
            Return False
        Catch ex As System.Exception ' Catch any other exceptions
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            LoopBlockCommand = False
            Return False
        Finally
            ' Runs on every exit from the Try, including the early Returns, so the running flag
            ' never stays set.
            IsStillRunning = False
        End Try

        Return True

    End Function

    Public Function getBlockScale(ByVal BlockScale As String) As Double
        getBlockScale = 1 'default block scale, has nothing to do with CAB_Annotation_Standards
        Try
            'determine the block scale
            '<AnnotationScale Objects="EMEntity" Value="SDS" Tab="" Done="False"/>
            If Not InStr(BlockScale, EM.Annotative.ToString, CompareMethod.Text) = 0 Then
                getBlockScale = db.Cannoscale.Scale
            Else
                getBlockScale = Val(BlockScale)
            End If
        Catch
            ed_WriteMessage("Error setting block scale, """ & BlockScale & """.")
        End Try
        ' Only a zero or negative result is replaced by 1.
        If getBlockScale <= 0 Then
            getBlockScale = 1
            ed_WriteMessage("Error setting block scale, """ & BlockScale & """.")
        End If

    End Function

    ''' <summary>
    ''' Goes thru the selection set and sets top row to UI values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddXRecordData()
        Try

            If CurrentObjectID = Nothing OrElse CurrentObjectID.IsNull Then
                Return
            End If
            Dim DictXRecordData As New Dictionary(Of String, String)

            Dim aea As EntityAttributes

            aea = New EntityAttributes(True)
            aea = aea.LoadAttributesFromXData(GetXDataFromObject(CurrentObjectID), "")

            ' Only pay items listed in IntellAssemblyTargets are recorded.
            If Not IntellAssemblyTargets.Instance.Contains(aea.PayItem) Then
                Exit Sub
            End If

#Region "Old Dictionary Stuff"

            Dim AdhocKeys As New SortedList
            Dim key As String

            If aea.Adhocs Is Nothing Then

            Else
                For Each adhoc As EntityAttributes.Adhoc In aea.Adhocs
                    Try
                        key = Unquote(adhoc.Name)
                        If Not AdhocKeys.Contains(key) Then
                            AdhocKeys.Add(key, "1")
                        Else
                        End If

                    Catch
                    End Try
                Next
                For Each adhoc As EntityAttributes.Adhoc In aea.Adhocs
                    Try
                        key = Unquote(adhoc.Name)
                        ' Every name was added in the first pass, so every key gets the first
                        ' letter of its type. For example, name Width with type Double becomes
                        ' "Width D".
                        If AdhocKeys.ContainsKey(key) Then
                            'modify the name to include the data type added before 02-18to login_20200318.xml
                            key = key + " " + adhoc.sType.Substring(0, 1)
                        Else
                            'do nothing
                        End If
                        ' A second adhoc with the same name and the same type initial makes Add
                        ' throw, and the inner Catch drops it, so the first value wins.
                        DictXRecordData.Add(key, Unquote(adhoc.Value))
                    Catch
                    End Try
                Next

            End If

#End Region

            'XRecord data baseline should include PayItem and all Adhocs
            Dim newObjId As ObjectId = CurrentObjectID

            If CdRtIAssyUtils.IntellassemblyUtilities.AddToBaselineRecords(CurrentObjectID, aea.PayItem, DictXRecordData, 0, 0, 0.0, "Name", ".+") Then

            Else
                ' A False result is only logged, and no error is raised to the caller.
                Main.Log.Info("AddXRecordData to baseline records returned FALSE. Alignment data may be missing.")
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception ' Catch any AutoCAD specific errors
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception 'catch any other exceptions
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

#End Region

End Module
End Namespace
