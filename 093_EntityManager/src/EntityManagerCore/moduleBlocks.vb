' Keeps drawing block definitions in step with a folder of library DWG files. GetKnownBlocks reads
' every DWG in the library folder into a side database and records each file's named, non-layout
' block names, lowercased, in the shared slKnownBlockLibraries list keyed by lowercase file name.
' GetBlockLibrary and isKnownBlock answer lookups from that list, so it must be filled first.
' getIconImage checks the active drawing, copies a missing definition in from its library file
' with CopyBlockToLocal, and asks for a preview icon. TestBlocks walks the pay item list view and
' repairs each item's library, or its block through the exception list, against the recorded
' names.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Reflection

Namespace EntityManagerCore
Module moduleBlocks
    ''' <summary>
    ''' Set to True while CopyBlockToLocal runs and reset in its outer Finally, including on error
    ''' or early Return, so other code can tell that a library copy is in progress.
    ''' </summary>
    Public CopyingBlocktoLocal As Boolean = False
    ''' <summary>
    ''' Copies the definition named Block from the file Library, a file name inside the library
    ''' folder, into the active drawing's database db. It returns True only when the block was found
    ''' and cloned; a missing block or any exception gives False. DuplicateRecordCloning.Replace
    ''' means a same-named definition already in the drawing is overwritten by the library version.
    ''' </summary>
    Public Function CopyBlockToLocal(Block As String, Library As String) As Boolean
        Try
            CopyingBlocktoLocal = True
            Dim FullPath As String = IO.Path.Combine(PELTELINBlockLibraryPath, Library)
            ' The side database is opened without a default drawing and read with read sharing, so
            ' the library file is only read; Using disposes it after the clone.
            Using openDB As New Database(False, True)
                openDB.ReadDwgFile(FullPath, IO.FileShare.Read, True, "")
                ' The active document is locked because WblockCloneObjects writes into its
                ' database.
                Using lock = doc.LockDocument()
                    Dim blockIds As New ObjectIdCollection()
                    Dim tm As TransactionManager = openDB.TransactionManager
                    Using myT As Transaction = tm.StartTransaction()
                        Try
                            Dim bt As BlockTable = CType(tm.GetObject(openDB.BlockTableId, OpenMode.ForRead, False), BlockTable)
                            If bt.Has(Block) Then
                                Dim objectId As ObjectId = bt(Block)
                                Dim im As New IdMapping()
                                blockIds.Add(objectId)
                                ' Cloning by id also brings the objects the definition depends on
                                ' into db; the IdMapping records old-to-new ids but is not read
                                ' afterwards.
                                openDB.WblockCloneObjects(blockIds, db.BlockTableId, im, DuplicateRecordCloning.Replace, False)

                                ' Returning here still runs the inner Finally commit, the Using
                                ' disposals and the outer Finally that clears CopyingBlocktoLocal.
                                Return True
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                        Catch ex As Exception
                            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                        Finally
                            myT.Commit()
                        End Try
                    End Using
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Error processing PELTELIN Standard Block " & Block & " in file, " & Library)
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Error processing PELTELIN Standard Block " & Block & " in file, " & Library)
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Finally
            CopyingBlocktoLocal = False
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Result of scanning one library file: Name is the file name with its extension, and List
    ''' holds the trimmed, lowercase names of the file's blocks.
    ''' </summary>
    Class LibraryBlocks
        Public Property Name As String
        Public Property List As List(Of String)
    End Class
    ''' <summary>
    ''' Reads one library DWG and collects its block names, skipping anonymous blocks and layout
    ''' blocks such as model and paper space. If the file cannot be read, the error is logged and a
    ''' LibraryBlocks with the name and an empty list is still returned, so the caller never gets
    ''' Nothing.
    ''' </summary>
    Private Function GetKnownBlocksFromLibrary(fi As IO.FileInfo) As LibraryBlocks
        Dim lb As New LibraryBlocks
        lb.Name = fi.Name
        lb.List = New List(Of String)
        Using openDB As New Database(False, True)
            Try
                openDB.ReadDwgFile(fi.FullName, IO.FileShare.Read, True, "")
                Dim tm As TransactionManager = openDB.TransactionManager
                Using myT As Transaction = tm.StartTransaction()
                    Try
                        Dim bt As BlockTable = CType(tm.GetObject(openDB.BlockTableId, OpenMode.ForRead, False), BlockTable)
                        For Each objectId As ObjectId In bt
                            Dim btr As BlockTableRecord = CType(tm.GetObject(objectId, OpenMode.ForRead, False), BlockTableRecord)
                            Using btr
                                Try
                                    If btr.IsAnonymous = False And btr.IsLayout = False Then
                                        ' Names are trimmed and lowercased so that lookups in
                                        ' GetBlockLibrary and isKnownBlock, which normalise the
                                        ' same way, match regardless of case or stray spaces.
                                        lb.List.Add(Trim(btr.Name).ToLower)
                                    End If
                                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                                Catch ex As Exception
                                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                                End Try
                            End Using
                        Next
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Catch ex As Exception
                        Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Finally
                        myT.Commit()
                    End Try
                End Using
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Error processing PELTELIN Standard Blocks for file, " & fi.FullName)
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Error processing PELTELIN Standard Blocks for file, " & fi.FullName)
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try

        End Using
        Return lb
    End Function
    ''' <summary>
    ''' Rebuilds slKnownBlockLibraries from scratch, with one entry per *.dwg file in the library
    ''' folder. Each file name is echoed to the command line and the log as it is read. An error
    ''' outside a single file's scan is logged and leaves the list holding only the files read so
    ''' far.
    ''' </summary>
    Public Sub GetKnownBlocks()
        Try
            slKnownBlockLibraries = New SortedList()
            Dim di = New IO.DirectoryInfo(PELTELINBlockLibraryPath)
            Dim readers(di.GetFiles().Count) As Task(Of LibraryBlocks)
            For Each fi As IO.FileInfo In di.GetFiles("*.dwg")
                ed_WriteMessage(fi.Name & "...")
                Log.Info("Reading blocks from " & fi.Name & ".")
                Dim lb As LibraryBlocks = GetKnownBlocksFromLibrary(fi)
                If lb IsNot Nothing Then
                    ' Keys are lowercase file names that keep the .dwg extension; for example,
                    ' "Signs.dwg" becomes "signs.dwg". That key is the library name
                    ' GetBlockLibrary hands back and TestBlocks stores on pay items.
                    slKnownBlockLibraries.Add(Trim(lb.Name.ToLower), lb.List)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the key of the first library whose list holds Block after trimming and lowercasing,
    ''' or "" when none does or the list was never built. SortedList enumerates in key order, so if
    ''' "pipes.dwg" and "signs.dwg" both hold "valve", "pipes.dwg" is returned.
    ''' </summary>
    Public Function GetBlockLibrary(Block As String) As String
        Try
            For Each pKeyValue As DictionaryEntry In slKnownBlockLibraries
                Dim l As List(Of String) = pKeyValue.Value
                If l.Contains(Trim(Block).ToLower) Then
                    Return pKeyValue.Key
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Tests whether the active drawing already defines blockName. Unlike the library lookups, the
    ''' name is passed as given, without trimming. Any error is logged and treated as not present.
    ''' </summary>
    Public Function isBlockLocal(blockName As String) As Boolean
        Try
            Using myT As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim bt As BlockTable = CType(myT.GetObject(db.BlockTableId, OpenMode.ForRead, False), BlockTable)
                    If bt.Has(blockName) Then
                        Return True
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Finally
                    myT.Commit()
                End Try
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns the block's stored preview bitmap from the active drawing. It returns Nothing when
    ''' the block is missing, because the Item lookup throws and the error is logged, or when the
    ''' block has no preview yet.
    ''' </summary>
    Public Function CreateBlockIcon(BlockName As String) As Bitmap
        ' Static keeps the name from the previous call, so when a block without a preview is
        ' requested twice in a row, the BLOCKICON command is issued only the first time.
        Static strBlockIcon As String = ""
        CreateBlockIcon = Nothing
        Using acTrans As Transaction = doc.TransactionManager.StartOpenCloseTransaction()
            Try
                Dim objBt As BlockTable = acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim objBtr As BlockTableRecord = acTrans.GetObject(objBt.Item(BlockName), OpenMode.ForRead)
                If objBtr.PreviewIcon Is Nothing Then
                    If strBlockIcon <> BlockName Then
                        ' The preview is read straight after the command is issued, so whether
                        ' this call sees it depends on when the command runs; a later call for the
                        ' same block reads whatever preview the command produced.
                        InvokeCommand("_.BLOCKICON " & objBtr.Name & vbLf)
                    End If
                End If
                CreateBlockIcon = objBtr.PreviewIcon
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Finally
                acTrans.Commit()
            End Try
        End Using
        ' Updated after every call, including ones that failed or found no block.
        strBlockIcon = BlockName
    End Function
    ''' <summary>
    ''' Builds an AutoLISP (command ...) expression from the two quoted arguments and sends it to
    ''' the active document through the late-bound COM SendCommand. It then blocks the calling
    ''' thread for one second to give the command time to run.
    ''' </summary>
    Private Sub SendCommandWait(command As String, parameter As String)
        Dim Machine As Object = Application.AcadApplication
        Dim AcadDoc As Object = Machine.ActiveDocument
        Dim CmdString As String = "(command " & Quote(command) & " " & Quote(parameter) & ") "
        Log.Debug("Command String = " & CmdString)
        Call AcadDoc.SendCommand(CmdString)
        System.Threading.Thread.Sleep(1000)
    End Sub
    ''' <summary>
    ''' Gets a preview icon for blockName, first copying the definition in from libraryName when the
    ''' drawing lacks it. It returns Nothing for a blank name, for a block that cannot be copied
    ''' from the library, or when no preview is available yet.
    ''' </summary>
    Public Function getIconImage(blockName As String, libraryName As String) As Image
        If Trim(blockName) = "" Then
            Return Nothing
        End If
        'Verify that the block is in the drawing

        If isBlockLocal(blockName) Then
            Return moduleBlocks.CreateBlockIcon(blockName)
        Else
            If CopyBlockToLocal(blockName, libraryName) Then
                Return moduleBlocks.CreateBlockIcon(blockName)
            Else
                ed_WriteMessage("Block """ & blockName & """ not found in specified library """ & libraryName & """.")
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Checks every pay item row in the main form's list view against the library scan, so
    ''' GetKnownBlocks must have run first. Rows with no EntityAttributes tag or with no block are
    ''' skipped. An error on one row is logged, and the loop moves on to the next row.
    ''' </summary>
    Public Sub TestBlocks()
        ed_WriteMessage("Verifying pay item blocks names...")
        Dim r As EntityAttributes
        Dim SomeAreNotKnown As Boolean
        Try
            SomeAreNotKnown = False
            For Each item As ListViewItem In frmMain.ListViewPayitems.Items
                Try
                    r = TryCast(item.Tag, EntityAttributes)
                    If r Is Nothing Then
                        Continue For
                    End If
                    If Trim(r.Block) <> "" Then
                        ' A row needs attention when it names no library, or when its block is not
                        ' in the named library's list; otherwise it is left untouched.
                        If Trim(r.BlockLibrary) = "" OrElse isKnownBlock(r.Block, r.BlockLibrary) = False Then
                            ed_WriteMessage("")
                            ' The block is searched for across all libraries. When it is found,
                            ' only the item's library is corrected, and the list view text stays
                            ' as it was.
                            Dim BlockLibrary As String = GetBlockLibrary(r.Block)
                            If BlockLibrary <> "" Then
                                ed_WriteMessage("Block " & r.Block & " for pay item " & """" & r.PayItem & """" & " exists in " & BlockLibrary & " library.")
                                ed_WriteMessage("Updating pay item block library attribute to " & BlockLibrary & " library.")
                                r.BlockLibrary = BlockLibrary
                            Else
                                'Exception List
                                If slBlockExceptions.Contains(Trim(r.PayItem)) Then
                                    ' The exception list maps a trimmed pay item to a pair:
                                    ' String1 is the old block name, compared without case, and
                                    ' String2 is its replacement. The replacement is applied only
                                    ' if some library holds it. In that case the block, the
                                    ' library and list view column index 3 are all updated;
                                    ' otherwise the row is left as it was and is not counted as
                                    ' unknown.
                                    Dim sp As myStringPair = CType(slBlockExceptions.Item(Trim(r.PayItem)), myStringPair)
                                    If sp.String1.ToLower = Trim(r.Block).ToLower Then
                                        Dim newBlock As String = sp.String2
                                        If newBlock <> "" Then
                                            BlockLibrary = GetBlockLibrary(newBlock)
                                            If BlockLibrary <> "" Then
                                                r.Block = newBlock
                                                r.BlockLibrary = BlockLibrary
                                                item.SubItems(3).Text = newBlock
                                            End If
                                        End If
                                    End If
                                ElseIf moduleUtilities.isNumber(r.PayItem) = False Then
                                    ' Pay items that are not numbers are logged at Info level,
                                    ' while numeric ones are logged at Warn in the Else branch.
                                    ' Both paths set SomeAreNotKnown, which suppresses the closing
                                    ' all-found message.
                                    SomeAreNotKnown = True
                                    If Trim(r.BlockLibrary) = "" Then
                                        Log.Info("Pay item " & """" & r.PayItem & """" & " block " & """" & r.Block & """" & " cannot be found in PELTELIN block libraries.")
                                    Else
                                        Log.Info("Pay item " & """" & r.PayItem & """" & " block " & """" & r.Block & """" & " does not exist in " & """" & r.BlockLibrary & """" & " library.")
                                    End If
                                Else
                                    SomeAreNotKnown = True
                                    If Trim(r.BlockLibrary) = "" Then
                                        Log.Warn("Pay item " & """" & r.PayItem & """" & " block " & """" & r.Block & """" & " cannot be found in PELTELIN block libraries.")
                                    Else
                                        Log.Warn("Pay item " & """" & r.PayItem & """" & " block " & """" & r.Block & """" & " does not exist in " & """" & r.BlockLibrary & """" & " library.")
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                Catch ex As Exception
                    Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
            Next
            If SomeAreNotKnown = False Then
                Log.Info("All pay item blocks found as expected.")
            End If
            ed_WriteMessage("Verifying pay item block names finished.")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether Block is listed under Library, with both names trimmed and lowercased. The
    ''' non-generic SortedList indexer returns Nothing for an unknown key, so a library missing from
    ''' the scan gives False rather than an error.
    ''' </summary>
    Private Function isKnownBlock(Block As String, Library As String) As Boolean
        Try
            Dim xlb As List(Of String) = slKnownBlockLibraries.Item(Trim(Library).ToLower)
            If xlb IsNot Nothing Then
                Return xlb.Contains(Trim(Block).ToLower)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function
End Module
End Namespace
