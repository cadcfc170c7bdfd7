' Keeps a lowercase index of the block definitions in each drawing of the block library folder,
' and uses it to find, import and preview blocks in the current drawing. GetKnownBlocks reads each
' library file through GetKnownBlocksFromLibrary into the shared slKnownBlockLibraries.
' GetBlockLibrary, isKnownBlock and TestBlocks search that list, so it must be built before they
' can find anything. getIconImage checks the current drawing with isBlockLocal, imports a missing
' definition with CopyBlockToLocal and draws it with CreateBlockIcon. TestBlocks walks the pay
' item list, repairs each item's library or block, and logs the items it cannot resolve.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports PELTELIN_Support_Library.AutoCAD


Namespace EntityManager
Module moduleBlocks

    ''' <summary>
    ''' Pairs one library file name with the trimmed, lowercased names of the named blocks found in
    ''' it; GetKnownBlocks stores each List under the lowercased Name.
    ''' </summary>
    Public Class LibraryBlocks
        Public Property Name As String
        Public Property List As List(Of String)
    End Class

    ''' <summary>
    ''' True only while CopyBlockToLocal is running; it is reset in that function's Finally block,
    ''' so it is cleared whether the copy succeeds, finds nothing or throws.
    ''' </summary>
    Public CopyingBlocktoLocal As Boolean = False

    ''' <summary>
    ''' Copies one block definition from a library drawing in PELTELINBlockLibraryPath into the
    ''' current drawing. Returns True only when the library holds the block and the clone completed.
    ''' A missing block or any exception returns False.
    ''' </summary>
    Public Function CopyBlockToLocal(ByVal Block As String, ByVal Library As String) As Boolean
        Try
            CopyingBlocktoLocal = True
            ' Library is a file name relative to the library folder, such as a key returned by
            ' GetBlockLibrary like "signs.dwg".
            Dim filename As String = IO.Path.Combine(PELTELINBlockLibraryPath, Library)

            ' Database(False, True) builds an empty database that is not tied to an open document,
            ' so the library file is read without opening it in the editor.
            Using locDb As New Database(False, True)
                locDb.ReadDwgFile(filename, IO.FileShare.Read, True, "")
                ' The current document is locked because WblockCloneObjects writes new records
                ' into db, the current drawing's database.
                Using locDocLock As DocumentLock = doc.LockDocument
                    Dim objectIds As New ObjectIdCollection
                    Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = locDb.TransactionManager
                    Using trans As Transaction = tm.StartTransaction()
                        Try
                            Dim blckTbl As BlockTable = tm.GetObject(locDb.BlockTableId, OpenMode.ForRead, False)
                            If blckTbl.Has(Block) Then
                                Dim bId As ObjectId = blckTbl.Item(Block)
                                Dim iMap As IdMapping = New IdMapping
                                objectIds.Add(bId)
                                ' DuplicateRecordCloning.Replace means that if the current drawing
                                ' already has a block of this name, its definition is overwritten
                                ' by the library copy rather than kept.
                                locDb.WblockCloneObjects(objectIds, db.BlockTableId, iMap, DuplicateRecordCloning.Replace, False)
                                ' Returning from inside the Using blocks still runs the inner
                                ' Finally commit and disposes the transaction, document lock and
                                ' source database.
                                Return True
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                        Catch ex As System.Exception
                            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                        Finally
                            ' The transaction only read from the library database, so committing
                            ' here ends it on every path, including after an exception.
                            trans.Commit()
                        End Try
                    End Using
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Error processing PELTELIN Standard Block " & Block & " in file, " & Library)
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Error processing PELTELIN Standard Block " & Block & " in file, " & Library)
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Finally
            CopyingBlocktoLocal = False
        End Try
        ' Reached when the block is absent from the library or when any step above threw.
        Return False
    End Function

    ''' <summary>
    ''' Opens one library drawing and collects its block names. A file that cannot be read still
    ''' returns a LibraryBlocks with an empty List, so that library is indexed with no blocks
    ''' instead of being left out.
    ''' </summary>
    Private Function GetKnownBlocksFromLibrary(ByVal fi As IO.FileInfo) As LibraryBlocks
        Dim lb As New LibraryBlocks
        lb.Name = fi.Name
        lb.List = New List(Of String)
        Using locDb As New Database(False, True)
            Try
                locDb.ReadDwgFile(fi.FullName, IO.FileShare.Read, True, "")

                Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = locDb.TransactionManager
                Using trans As Transaction = tm.StartTransaction()
                    Try
                        Dim blckTbl As BlockTable = tm.GetObject(locDb.BlockTableId, OpenMode.ForRead, False)
                        For Each id As ObjectId In blckTbl
                            Dim blckTblRcd As BlockTableRecord = tm.GetObject(id, OpenMode.ForRead, False)
                            Try
                                ' Anonymous blocks and layout blocks such as model and paper space
                                ' are skipped, so only named user blocks are indexed.
                                If Not blckTblRcd.IsAnonymous And Not blckTblRcd.IsLayout Then
                                    ' Names are trimmed and lowercased so that the lookups, which
                                    ' normalize their input the same way, match regardless of case
                                    ' or padding.
                                    lb.List.Add(Trim(blckTblRcd.Name).ToLower)
                                End If
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                            Catch ex As System.Exception
                                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                            Finally
                                ' Each record is disposed as soon as its name is read, even when
                                ' reading it threw.
                                blckTblRcd.Dispose()
                            End Try
                        Next
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Catch ex As System.Exception
                        Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Finally
                        trans.Commit()
                    End Try
                End Using
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Error processing PELTELIN Standard Blocks for file, " & fi.FullName)
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Main.Log.Error("Error processing PELTELIN Standard Blocks for file, " & fi.FullName)
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End Using

        Return lb
    End Function

    ''' <summary>
    ''' Indexes every .dwg in PELTELINBlockLibraryPath. An exception ends the loop, leaving only the
    ''' libraries read so far in the list.
    ''' </summary>
    Public Sub GetKnownBlocks()

        Try
            ' The index is replaced on every call, so libraries removed from the folder drop out
            ' and a second run does not hit duplicate keys.
            slKnownBlockLibraries = New SortedList
            Dim di As New IO.DirectoryInfo(PELTELINBlockLibraryPath)
            Dim tasks(di.GetFiles().Count) As Task(Of LibraryBlocks)

            ' Only .dwg files are read, in the order the directory returns them; the SortedList
            ' keeps the keys sorted no matter what order they are added in.
            For Each fi As IO.FileInfo In di.GetFiles("*.dwg")
                ed_WriteMessage(fi.Name & "...")
                Main.Log.Info("Reading blocks from " & fi.Name & ".")

                Dim lb As LibraryBlocks = GetKnownBlocksFromLibrary(fi)
                ' GetKnownBlocksFromLibrary always returns an object, so every .dwg file read gets
                ' an entry, possibly with an empty list.
                If IsNothing(lb) = False Then
                    slKnownBlockLibraries.Add(Trim(lb.Name.ToLower), lb.List)
                End If

            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the key of the first library, in sorted key order, whose list holds the block; for
    ''' example " Sign1 " matches a stored "sign1". An empty string means no library has it or the
    ''' search failed.
    ''' </summary>
    Public Function GetBlockLibrary(ByVal Block As String) As String
        Try
            For Each kvp As DictionaryEntry In slKnownBlockLibraries
                If CType(kvp.Value, List(Of String)).Contains(Trim(Block).ToLower) Then
                    Return CStr(kvp.Key)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Checks only the current drawing's block table. A failed lookup is logged and reported as
    ''' False, the same as an absent block.
    ''' </summary>
    Public Function isBlockLocal(ByVal blockName As String) As Boolean
        Try
            ' An open-close transaction is enough here because the table is only read.
            Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction
                Try
                    Dim blockTbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                    If blockTbl.Has(blockName) Then
                        Return True
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Finally
                    tr.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the block's preview bitmap from the current drawing, or Nothing if the block cannot
    ''' be found or has no preview.
    ''' </summary>
    Public Function CreateBlockIcon(ByVal BlockName As String) As System.Drawing.Bitmap
        Dim bi As Drawing.Bitmap = Nothing
        ' Static keeps LastBlock between calls. If the same block is asked for twice in a row and
        ' still has no preview, BLOCKICON is not sent again.
        Static LastBlock As String = ""


        Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
            Try
                ' BlockTable.Item throws when the name is missing. That lands in the Catch below,
                ' leaving bi as Nothing.
                Dim bid As ObjectId = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable).Item(BlockName)
                Dim btr As BlockTableRecord = CType(tr.GetObject(bid, OpenMode.ForRead), BlockTableRecord)
                If btr.PreviewIcon Is Nothing Then
                    If LastBlock = BlockName Then
                    Else
                        InvokeCommand("_.BLOCKICON " & btr.Name & vbLf)
                    End If
                End If

                ' The preview is read back right after the command is sent and may still be
                ' Nothing.
                bi = btr.PreviewIcon
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Finally
                tr.Commit()
            End Try
        End Using

        ' Set after every attempt, including failed ones, so it always holds the block from the
        ' previous call.
        LastBlock = BlockName

        Return bi
    End Function

    ''' <summary>
    ''' Sends a single AutoCAD command with one argument as a LISP (command ...) expression through
    ''' the late-bound COM document. It then blocks the calling thread for one second to give the
    ''' command time to run.
    ''' </summary>
    Private Sub SendCommandWait(ByVal command As String, ByVal parameter As String)
        Dim cmd As [Object] = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument
        Dim acmdstr As String
        acmdstr = "(command " & Quote(command) & " " & Quote(parameter) & ") "
        Main.Log.Debug("Command String = " & acmdstr)
        cmd.SendCommand(acmdstr)
        Threading.Thread.Sleep(1000)
    End Sub

    ''' <summary>
    ''' Resolves a preview in three steps: a blank name gives Nothing, a block already in the
    ''' drawing is drawn directly, and otherwise the block is first imported from libraryName. The
    ''' import uses DuplicateRecordCloning.Replace, but it is only tried when the block is not
    ''' already local.
    ''' </summary>
    Public Function getIconImage(ByVal blockName As String, ByVal libraryName As String) As Drawing.Image

        If Trim(blockName) = "" Then
            Return Nothing
        End If

        If isBlockLocal(blockName) Then
            Return CreateBlockIcon(blockName)
        End If

        If CopyBlockToLocal(blockName, libraryName) Then
            Return CreateBlockIcon(blockName)
        End If

        ed_WriteMessage("Block " & Chr(34) & blockName & Chr(34) & " not found in specified library " & Chr(34) & libraryName & Chr(34) & ".")

        Return Nothing

    End Function

    ''' <summary>
    ''' Walks every pay item in the list view whose Tag is an EntityAttributes with a block name.
    ''' Any item whose library is blank, or whose library does not list the block, is checked
    ''' against the index again. Each item has its own Try, so one failing item does not stop the
    ''' rest.
    ''' </summary>
    Public Sub TestBlocks()

        ed_WriteMessage("Verifying pay item blocks names...")

        Try
            Dim missingBlocks As Boolean = False
            For Each li As ListViewItem In frmMain.ListViewPayitems.Items
                Try
                    Dim ea As EntityAttributes = TryCast(li.Tag, EntityAttributes)
                    If ea Is Nothing Then
                        Continue For
                    End If
                    If Trim(ea.Block) = "" Then
                    Else
                        If Trim(ea.BlockLibrary) = "" OrElse isKnownBlock(ea.Block, ea.BlockLibrary) = False Then
                            ed_WriteMessage("")

                            ' The first library in sorted order that holds the block wins, even if
                            ' the block is in more than one library.
                            Dim fileName As String = GetBlockLibrary(ea.Block)

                            If Not fileName = "" Then
                                ed_WriteMessage("Block " & ea.Block & " for pay item " & Chr(34) & ea.PayItem & Chr(34) & " exists in " & fileName & " library.")
                                ed_WriteMessage("Updating pay item block library attribute to " & fileName & " library.")
                                ' Only the attribute object is changed here. The list view text
                                ' for the block stays the same because the block name itself is
                                ' unchanged.
                                ea.BlockLibrary = fileName
                            Else
                                ' slBlockExceptions is keyed by the trimmed pay item. Its pair
                                ' maps an old block name (String1) to a replacement (String2),
                                ' used only when String1 matches the current block, ignoring case.
                                If slBlockExceptions.Contains(Trim(ea.PayItem)) Then
                                    Dim sp As myStringPair = CType(slBlockExceptions.Item(Trim(ea.PayItem)), myStringPair)
                                    Dim oldBlock As String = sp.String1
                                    If oldBlock.ToLower = Trim(ea.Block).ToLower Then
                                        Dim newBlock As String = sp.String2
                                        If Not newBlock = "" Then
                                            fileName = GetBlockLibrary(newBlock)
                                            If Not fileName = "" Then

                                                ea.Block = newBlock
                                                ea.BlockLibrary = fileName
                                                ' Column 3 of the list view shows the block name, so
                                                ' it is updated to match the swapped block.
                                                li.SubItems(3).Text = newBlock

                                            End If
                                        End If
                                    End If

                                Else
                                    ' A pay item whose text is numeric is logged as a warning; any
                                    ' other pay item is logged as info. Both count as missing.
                                    If Not isNumber(ea.PayItem) Then
                                        missingBlocks = True
                                        If Trim(ea.BlockLibrary) = "" Then
                                            Main.Log.Info("Pay item " & Chr(34) & ea.PayItem & Chr(34) & " block " & Chr(34) & ea.Block & Chr(34) & " cannot be found in PELTELIN block libraries.")
                                        Else
                                            Main.Log.Info("Pay item " & Chr(34) & ea.PayItem & Chr(34) & " block " & Chr(34) & ea.Block & Chr(34) & " does not exist in " & Chr(34) & ea.BlockLibrary & Chr(34) & " library.")
                                        End If
                                    Else
                                        missingBlocks = True
                                        If Trim(ea.BlockLibrary) = "" Then
                                            Main.Log.Warn("Pay item " & Chr(34) & ea.PayItem & Chr(34) & " block " & Chr(34) & ea.Block & Chr(34) & " cannot be found in PELTELIN block libraries.")
                                        Else
                                            Main.Log.Warn("Pay item " & Chr(34) & ea.PayItem & Chr(34) & " block " & Chr(34) & ea.Block & Chr(34) & " does not exist in " & Chr(34) & ea.BlockLibrary & Chr(34) & " library.")
                                        End If
                                    End If
                                End If


                            End If

                        End If

                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                Catch ex As System.Exception
                    Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                End Try
            Next
            ' An item handled through slBlockExceptions never sets missingBlocks, even when no
            ' replacement was applied, so it does not block this message.
            If missingBlocks = False Then
                Main.Log.Info("All pay item blocks found as expected.")
            End If
            ed_WriteMessage("Verifying pay item block names finished.")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the named library is in the index and its list holds the block. An
    ''' unknown library makes the SortedList indexer return Nothing, which gives False.
    ''' </summary>
    Private Function isKnownBlock(ByVal Block As String, ByVal Library As String) As Boolean
        Try
            Dim li As List(Of String) = slKnownBlockLibraries(Trim(Library).ToLower)
            If IsNothing(li) = False Then
                Return li.Contains(Trim(Block).ToLower)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function

End Module
End Namespace
