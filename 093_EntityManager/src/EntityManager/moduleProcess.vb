' Drives placement of pay items chosen in the pay item list views and sends their data on to the
' intellassembly baseline records. PlacementMode is the main path. It checks the selected item,
' sends a polyline command when the item has no block, and otherwise makes sure the block is in
' the drawing, asks for a point and sends an insert command. Callers read LoopBlockCommand
' afterwards. It is set True only when an insert was sent and False on every failure or cancel.
' AddXRecordData works separately, on the entity held in CurrentObjectID.
Option Compare Text

Imports System.Reflection
Imports AcApDocMan = Autodesk.AutoCAD.ApplicationServices.DocumentCollection
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.VisualBasic.FileIO

Namespace EntityManager
Module moduleProcess
    ''' <summary>
    ''' Picks the filtered list only because the full list is hidden; the filtered list's own
    ''' visibility is not checked.
    ''' </summary>
    Public Function getVisiblePayitemListview() As Windows.Forms.ListView
        If frmMain.ListViewPayitems.Visible Then
            Return frmMain.ListViewPayitems
        Else
            Return frmMain.ListViewFilteredPayitems
        End If
    End Function

    ''' <summary>
    ''' With no list given, the visible list is used. A lone selected item with image index 0 gives
    ''' False. When several items are selected, those with image index 0 are deselected. For
    ''' example, one index-0 item selected with two other items: the index-0 item loses its
    ''' selection and the result is True.
    ''' </summary>
    Public Function isPayItem(Optional ByVal lv As ListView = Nothing) As Boolean
        isPayItem = False
        If lv Is Nothing Then
            lv = getVisiblePayitemListview()
        End If

        If lv.SelectedItems.Count > 0 Then
            For Each lvi As ListViewItem In lv.SelectedItems
                If lvi.ImageIndex = 0 Then
                    If lv.SelectedItems.Count = 1 Then Exit Function
                    lvi.Selected = False
                Else
                    isPayItem = True
                End If
            Next
        End If
    End Function


    Public Function isPayItem(ByVal lvi As ListViewItem) As Boolean
        If lvi.ImageIndex = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The two Static variables persist across calls. bCmdInProcess rejects a second call while one
    ''' is still inside the Try, for example while waiting at the point prompt. lvi remembers the
    ''' last item, so a call with no argument repeats the previous block, which is how looping
    ''' placement reuses it.
    ''' </summary>
    Public Function PlacementMode(Optional ByVal _lvi As ListViewItem = Nothing) As Boolean
        Static bCmdInProcess As Boolean = False
        Static lvi As ListViewItem
        If bCmdInProcess Then
            Beep()
            ed_WriteMessage("Warning: Command in progress. Complete command or Escape to exit.")
            Return False
        End If
        ' A non-null argument replaces the remembered item. Otherwise the one from the earlier
        ' call is placed again.
        If _lvi IsNot Nothing Then lvi = _lvi

        If lvi Is Nothing OrElse Not isPayItem(lvi) Then
            ed_WriteMessage("Not a pay item.")
            LoopBlockCommand = False
            Return False
        End If
        ps.KeepFocus = False
        Try
            bCmdInProcess = True
            Dim attr As EntityAttributes
            Dim item = lvi

            attr = item.Tag

            ' An item with no block name is drawn as a polyline instead. It returns True without
            ' touching LoopBlockCommand.
            If attr.Block = "" Then
                SendStringToExecute("PELTELIN_EMX_Draw_pline ", True, False, False)
                Return True
            End If

            UCEntityManager.UnderEMXInfluence(False)
            If Not isPayItemLayerSet(True) Then
                LoopBlockCommand = False

                Return False
            End If

            ' A block missing from the drawing must be copied in before the insert command can
            ' name it. With no library given, every library is searched and the first hit is
            ' stored on the attributes.
            If Not isBlockLocal(attr.Block) Then
                If Trim(attr.BlockLibrary) = "" Then
                    ed_WriteMessage("Block library not specified, looking for block """ & attr.Block & """ in ALL PELTELIN block libraries.")
                    attr.BlockLibrary = GetBlockLibrary(attr.Block)
                End If
                If Trim(attr.BlockLibrary) = "" Then
                    ed_WriteMessage("Error: Block """ & attr.Block & """ not found in PELTELIN block libraries.")
                    Main.Log.Error("Block """ & attr.Block & """ not found in PELTELIN block libraries.")
                    Beep()
                    LoopBlockCommand = False

                    Return False
                End If
                ed_WriteMessage("Retrieving block """ & attr.Block & """ from block library """ & attr.BlockLibrary & """.")
                If Not CopyBlockToLocal(attr.Block, attr.BlockLibrary) Then
                    ed_WriteMessage("Error: Block """ & attr.Block & """ not found in """ & attr.BlockLibrary & """ or failed to copy.")
                    Main.Log.Error("Block """ & attr.Block & """ not found in """ & attr.BlockLibrary & """ or failed to copy.")
                    Beep()
                    LoopBlockCommand = False

                    Return False
                End If
            End If
            Dim __ppo As PromptPointOptions
            __ppo = New PromptPointOptions("")
            __ppo.AllowArbitraryInput = True
            __ppo.Message = vbLf & "Enter the insertion point for block " & attr.Block & " "
            Dim __ppr As PromptPointResult
            __ppr = ed.GetPoint(__ppo)
            Dim __ptUCS As Point3d
            ' Value is read before the status is checked. Keyword and Cancel both end the loop and
            ' clear cObjectName.
            __ptUCS = __ppr.Value
            Select Case __ppr.Status
                Case PromptStatus.Keyword, PromptStatus.Cancel
                    cObjectName = ""
                    LoopBlockCommand = False

                    Return False
                Case PromptStatus.OK
            End Select
            Dim blockScale As Double = getBlockScale(attr.BlockScale)


            LoopBlockCommand = True
            ' The insert command receives the block name, the picked point as "X,Y,Z", then the
            ' scale. The space and line feeds act as Enter for the prompts. For example, block
            ' "MH", point (10,20,0) and scale 2 send "_-insert MH", "10,20,0 2" and two blank
            ' lines.
            SendDrawCommand("_-insert " & attr.Block & vbLf & __ptUCS.X & "," & __ptUCS.Y & "," & __ptUCS.Z & " " & blockScale.ToString & vbLf & vbLf, "AcDbBlockReference")
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " " & "Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " " & "Reason: " + ex.Message)
        Finally
            ' Runs on every exit, including the successful Returns, so the in-progress guard
            ' covers only this method's own run and not the command it queued.
            bCmdInProcess = False
        End Try
        ' Reached only after an exception was logged.
        LoopBlockCommand = False
        Return False

    End Function
    ''' <summary>
    ''' Any mention of annotative, in any case, takes the drawing's current annotation scale.
    ''' Otherwise Val reads only the leading number: "2.5 m" gives 2.5, and text with no leading
    ''' number gives 0. Zero or negative results fall back to 1.
    ''' </summary>
    Function getBlockScale(BlockScale As String) As Double
        Dim retValue As Double = 1.0
        Try
            If InStr(BlockScale, EM.Annotative.ToString, CompareMethod.Text) Then
                retValue = db.Cannoscale.Scale
            Else
                retValue = Val(BlockScale)
            End If
        Catch ex As Exception
            ed_WriteMessage("Error setting block scale, """ & BlockScale & """.")
        End Try
        If retValue <= 0 Then
            retValue = 1.0
            ed_WriteMessage("Error setting block scale, """ & BlockScale & """.")
        End If
        Return retValue
    End Function

    Public Sub AddXRecordData()
        Try
            ' Comparing with Nothing catches an unset ObjectId, and IsNull catches a null one;
            ' either way nothing is written.
            If CurrentObjectID = Nothing OrElse CurrentObjectID.IsNull Then Return
            Dim intelDic As New Dictionary(Of String, String)
            Dim attr = (New EntityAttributes(True)).LoadAttributesFromXData(GetXDataFromObject(CurrentObjectID), "")
            ' Only pay items listed in IntellAssemblyTargets get baseline records.
            If Not IntellAssemblyTargets.Instance.Contains(attr.PayItem) Then
                Return
            End If
            Dim adhocnames As SortedList = New SortedList
            If attr.Adhocs IsNot Nothing Then

                'fristly, build a list of all adhoc names without duplicate names.
                'We'll use this list to determine whether to append a type to this values.
                For Each item In attr.Adhocs
                    Dim name As String
                    Try
                        name = Unquote(item.Name)
                        If Not adhocnames.Contains(name) Then
                            adhocnames.Add(name, "1")
                        End If
                    Catch
                    End Try
                Next

                ' Every name that unquoted in the first pass is in adhocnames, so each of them
                ' gets a space and the first character of its sType appended. For example, "Width"
                ' with sType "Double" becomes "Width D". An empty sType, or a name already in
                ' intelDic, throws, and the empty Catch skips that adhoc, so the first occurrence
                ' wins.
                For Each item In attr.Adhocs
                    Dim name As String
                    Try
                        name = Unquote(item.Name)
                        If adhocnames.ContainsKey(name) Then
                            'append the original value type to the name
                            '(we'll rely on intellassembly replacement to keep the data type correct)
                            name = name & " " & item.sType.Substring(0, 1)
                        End If
                        intelDic.Add(name, Unquote(item.Value))
                    Catch
                    End Try
                Next
            End If

            ' A False result is only logged as information and is not treated as an error.
            If Not CdRtIAssyUtils.IntellassemblyUtilities.AddToBaselineRecords(CurrentObjectID, attr.PayItem, intelDic, 0, 0, 0, "Name", ".+") Then
                Main.Log.Info("AddXRecordData to baseline records returned FALSE. Alignment data may be missing.")
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " " & "Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " " & "Reason: " + ex.Message)
        End Try
    End Sub
End Module
End Namespace
