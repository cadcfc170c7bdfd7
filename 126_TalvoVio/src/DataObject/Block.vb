' Describes one block definition stored in a library drawing and moves it between that file and
' the active AutoCAD drawing. CopyBlockToLocal clones the definition into the active drawing,
' PlaceBlock then inserts a reference into model space using the stored scale, layer and XData,
' and DeleteBlockFromFile erases the definition from the active drawing again. Preview bitmaps are
' read either straight from the library file or, in CreateBlockIcon, by copying the block in,
' posting the BLOCKICON command and removing the temporary copy. The stored extents feed two
' properties that give how far the block reaches along X.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

Namespace DataObject
    Public Class Block
        ''' <summary>
        ''' Key for every lookup, both in the library file and in the active drawing; PlaceBlock
        ''' does nothing, and DeleteBlockFromFile erases nothing, while it is empty or Nothing.
        ''' </summary>
        Private _blockName As String
        ''' <summary>
        ''' Path of the library DWG that GetBlockPreviewIcon and CopyBlockToLocal open as a side
        ''' database.
        ''' </summary>
        Private _blockLibraryFilePath As String
        ''' <summary>
        ''' Replaced by CreateBlockIcon and GetBlockPreviewIcon only when the definition is found;
        ''' otherwise the previous bitmap stays.
        ''' </summary>
        Private _blockPreviewIcon As Bitmap
        ''' <summary>
        ''' Blocks.GetBlocks fills this from a reference inserted at the origin, so the coordinates
        ''' are relative to the block's base point; it stays at its default value when no bounds
        ''' were available.
        ''' </summary>
        Private _blockExtents As Extents3d
        Private _blockLayer As String
        ''' <summary>
        ''' PlaceBlock applies this only when it differs from the default Scale3d, so an unset value
        ''' leaves the new reference at its own default scale.
        ''' </summary>
        Private _blockScale As Scale3d
        Private _blockXData As ResultBuffer
#Region "Command Methods"
        ''' <summary>
        ''' Queues a command string on the AutoCAD command line; this declaration binds the
        ''' decorated export name for 32-bit builds and the next one binds the 64-bit name, and
        ''' CreateBlockIcon chooses between them with Utilities.Is64Bit.
        ''' </summary>
        <DllImport("acad.exe", EntryPoint:="?acedPostCommand@@YAHPB_W@Z", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedPostCommand(strExpr As String) As Integer
        End Function
        <DllImport("acad.exe", EntryPoint:="?acedPostCommand@@YAHPEB_W@Z", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedPostCommand_64(strExpr As String) As Long
        End Function
        <DllImport("acad.exe", EntryPoint:="acedCommand", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedCommand(int1 As Integer, str1 As String, int2 As Integer, str2 As String, int3 As Integer) As Integer
        End Function
#End Region
        Public Property BlockName As String
            Get
                Return _blockName
            End Get
            Set(ByVal value As String)
                _blockName = value
            End Set
        End Property
        Public Property BlockLibraryFilePath As String
            Get
                Return _blockLibraryFilePath
            End Get
            Set(ByVal value As String)
                _blockLibraryFilePath = value
            End Set
        End Property
        Public Property BlockPreviewIcon As Bitmap
            Get
                Return _blockPreviewIcon
            End Get
            Set(ByVal value As Bitmap)
                _blockPreviewIcon = value
            End Set
        End Property
        Public Property BlockExtents As Extents3d
            Get
                Return _blockExtents
            End Get
            Set(ByVal value As Extents3d)
                _blockExtents = value
            End Set
        End Property
        Public Property BlockLayer As String
            Get
                Return _blockLayer
            End Get
            Set(ByVal value As String)
                _blockLayer = value
            End Set
        End Property

        Public Property BlockScale As Scale3d
            Get
                Return _blockScale
            End Get
            Set(ByVal value As Scale3d)
                _blockScale = value
            End Set
        End Property
        Public Property BlockXData As ResultBuffer
            Get
                Return _blockXData
            End Get
            Set(ByVal value As ResultBuffer)
                _blockXData = value
            End Set
        End Property
        ''' <summary>
        ''' Absolute X distance from the origin to the right edge of the extents; for example, a
        ''' MaxPoint.X of -3 gives -3, which is negated to 3. Because GetBlocks measures extents on
        ''' a reference at the origin, this is how far the block reaches to the right of its base
        ''' point. The result is 0 while BlockExtents still equals the default Extents3d.
        ''' </summary>
        Public ReadOnly Property BlockExtentsDistanceToMaxPointFromOrigin As Double
            Get
                Dim returnDistance As Double
                If Me.BlockExtents = Nothing Then
                    returnDistance = 0.0
                Else
                    Dim selectedPoint As Point3d = New Point3d(0.0, 0.0, 0.0)
                    Dim distance As Double = 0.0
                    distance = Me.BlockExtents.MaxPoint.X - selectedPoint.X
                    If distance < 0.0 Then distance *= -1
                    returnDistance = distance
                End If

                Return returnDistance
            End Get
        End Property
        ''' <summary>
        ''' Mirror of the property above for the left edge: 0 minus MinPoint.X, made non-negative. A
        ''' MinPoint.X of -2.5 gives 2.5, and a MinPoint.X of 1 gives -1, which becomes 1.
        ''' </summary>
        Public ReadOnly Property BlockExtentsDistanceToMinPointFromOrigin As Double
            Get
                Dim returnDistance As Double
                If Me.BlockExtents = Nothing Then
                    returnDistance = 0.0
                Else
                    Dim selectedPoint As Point3d = New Point3d(0.0, 0.0, 0.0)
                    Dim distance As Double = 0.0
                    distance = selectedPoint.X - Me.BlockExtents.MinPoint.X
                    If distance < 0.0 Then distance *= -1
                    returnDistance = distance
                End If

                Return returnDistance
            End Get
        End Property
        ''' <summary>
        ''' Leaves every field at its default, so both distance properties return 0 and PlaceBlock
        ''' does nothing until BlockName is set.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Extents stay at their default here, so both distance properties return 0 until
        ''' BlockExtents is assigned.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal filePath As String, ByVal image As Bitmap)
            Me.BlockName = name
            Me.BlockLibraryFilePath = filePath
            Me.BlockPreviewIcon = image
        End Sub
        Public Sub New(ByVal name As String, ByVal filePath As String, ByVal image As Bitmap, ByVal extents As Extents3d)
            Me.BlockName = name
            Me.BlockLibraryFilePath = filePath
            Me.BlockPreviewIcon = image
            Me.BlockExtents = extents
        End Sub
        ''' <summary>
        ''' The definition is copied into the active drawing first, unless it is already defined
        ''' there, so that BLOCKICON can find it by name. The preview is then read, and a copy made
        ''' here is removed again in the Finally block.
        ''' </summary>
        Public Sub CreateBlockIcon()
            ' Recorded before any copying so that only a definition added by this method is
            ' deleted afterwards; a block the drawing already had is left in place.
            Dim wasLocal As Boolean = IsBlockLocal()
            If Not wasLocal Then CopyBlockToLocal()
            Try
                ' The bitness check matters because each DllImport names a different decorated
                ' entry point, and only the one matching the process exists to call.
                If Utilities.Is64Bit() Then
                    ' vbCr ends the command input as Enter would. If posting throws, a block copied
                    ' here is removed and the exception is passed on to the caller.
                    acedPostCommand_64(String.Format("_BLOCKICON {0}{1}", BlockName, vbCr))
                Else
                    acedPostCommand(String.Format("_BLOCKICON {0}{1}", BlockName, vbCr))
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                If Not wasLocal Then DeleteBlockFromFile()
                Throw
            Catch ex As System.Exception
                If Not wasLocal Then DeleteBlockFromFile()
                Throw
            End Try

            Dim acadDwg As Document = Application.DocumentManager.MdiActiveDocument
            Dim acEditor As Editor = acadDwg.Editor
            Dim db As Database = acadDwg.Database
            Try
                ' A separate read transaction on the active database finds the definition by name
                ' and takes its PreviewIcon; if the name is absent, BlockPreviewIcon keeps its
                ' previous value.
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim blkRecord As BlockTableRecord = Nothing
                    Try
                        Dim blkTable As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                        If BlockName IsNot Nothing Then
                            If blkTable.Has(BlockName) Then
                                blkRecord = tr.GetObject(blkTable(BlockName), OpenMode.ForRead, False)
                                Me.BlockPreviewIcon = blkRecord.PreviewIcon
                            End If
                            tr.Commit()
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Throw ex
                    Catch ex As System.Exception
                        Throw ex
                    End Try
                End Using
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw ex
            Catch ex As System.Exception
                Throw ex
            Finally
                ' Runs whether reading the icon succeeded or threw, so the active drawing is left
                ' without a definition copied here.
                If Not wasLocal Then DeleteBlockFromFile()
            End Try
        End Sub
        ''' <summary>
        ''' Reads the icon straight from the library file without touching the active drawing. The
        ''' database is created empty and without a document, then filled by ReadDwgFile with read
        ''' sharing. The icon is unchanged when BlockName is Nothing or not defined in that file.
        ''' </summary>
        Public Sub GetBlockPreviewIcon()
            Using db As New Database(False, True)
            db.ReadDwgFile(Me.BlockLibraryFilePath, FileShare.Read, True, "")
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Try
                    Dim blkTable As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                    If Me.BlockName IsNot Nothing Then
                        If blkTable.Has(Me.BlockName) Then
                            Dim blkTableRecordId As ObjectId
                            blkTableRecordId = blkTable(Me.BlockName)
                            Dim blkRecord As BlockTableRecord = tr.GetObject(blkTableRecordId, OpenMode.ForRead, False)
                            Me.BlockPreviewIcon = blkRecord.PreviewIcon
                        End If
                    End If
                Catch ex As System.Exception
                    Throw ex
                End Try
            End Using
            End Using
        End Sub
        ''' <summary>
        ''' Returns True only when the named record is an ordinary block (not anonymous, not a
        ''' layout) whose name matches BlockName ignoring case; otherwise nothing is copied and
        ''' False is returned. The active document is locked because cloning writes into its
        ''' database.
        ''' </summary>
        Public Function CopyBlockToLocal() As Boolean
            Try
                Dim returnValue As Boolean = False
                Dim acadDwg As Document = Application.DocumentManager.MdiActiveDocument
                Using libdb As New Database(False, True)
                libdb.ReadDwgFile(Me.BlockLibraryFilePath, FileShare.Read, True, "")
                Using acadDwg.LockDocument()
                    Dim extDbTrMgr As Autodesk.AutoCAD.DatabaseServices.TransactionManager = libdb.TransactionManager
                    Dim blockCollection As New ObjectIdCollection
                    Using extTr As Transaction = extDbTrMgr.StartTransaction()
                        Dim blkTable As BlockTable = extDbTrMgr.GetObject(libdb.BlockTableId, OpenMode.ForRead, False)
                        ' The table is indexed without a Has check, so a name that the library
                        ' lacks surfaces as an exception to the caller.
                        Dim blockId As ObjectId = blkTable(Me.BlockName)
                        Dim blkRecord As BlockTableRecord = extDbTrMgr.GetObject(blockId, OpenMode.ForRead, False)
                        Try
                            If (Not blkRecord.IsAnonymous) And (Not blkRecord.IsLayout) Then
                                If String.Compare(blkRecord.Name, Me.BlockName, True) = 0 Then
                                    Dim idMap As New IdMapping
                                    blockCollection.Add(blkRecord.Id)
                                    ' Clones the record, with what it depends on, into the active
                                    ' drawing's block table. Replace overwrites a definition of
                                    ' the same name already there, and the IdMapping receives the
                                    ' pairs of old and new ids.
                                    libdb.WblockCloneObjects(blockCollection, acadDwg.Database.BlockTableId, idMap, DuplicateRecordCloning.Replace, False)
                                    returnValue = True
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Throw ex
                        Catch ex As System.Exception
                            Throw ex
                        Finally
                            blkRecord.Dispose()
                            extTr.Commit()
                        End Try
                    End Using
                End Using
                End Using
                Return returnValue
            Catch ex As System.Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Erases the definition named BlockName from the active drawing, not from the library
        ''' file. Nothing happens for an empty or Nothing name or for a name the drawing lacks; in
        ''' those cases the transaction is disposed without a commit.
        ''' </summary>
        Public Sub DeleteBlockFromFile()
            Try
                Dim acadDocument As Document = Application.DocumentManager.MdiActiveDocument
                Dim acadDatabase As Database = acadDocument.Database
                Using acadDocument.LockDocument
                    Dim acadTransactionManager As Autodesk.AutoCAD.DatabaseServices.TransactionManager = acadDatabase.TransactionManager()
                    Using acadTransaction As Transaction = acadTransactionManager.StartTransaction
                        Dim blkTbl As BlockTable = acadTransactionManager.GetObject(acadDatabase.BlockTableId, OpenMode.ForRead, False)
                        If (Me.BlockName IsNot Nothing) And (Me.BlockName <> "") Then
                            If blkTbl.Has(Me.BlockName) Then
                                Dim blockId As ObjectId
                                blockId = blkTbl(Me.BlockName)
                                Dim blkRecord As BlockTableRecord = acadTransactionManager.GetObject(blockId, OpenMode.ForRead, False)
                                If blockId <> Nothing Then
                                    ' A document opened read-only is upgraded before the table and
                                    ' the record are opened for write, because erasing needs both
                                    ' writable.
                                    If acadDocument.IsReadOnly Then
                                        acadDocument.UpgradeDocOpen()
                                    End If
                                    blkTbl.UpgradeOpen()
                                    blkRecord.UpgradeOpen()
                                    blkRecord.Erase()
                                End If
                                acadTransaction.Commit()
                            End If
                        End If
                    End Using
                End Using
            Catch ex As System.Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Walks every record instead of calling Has so that anonymous and layout records are
        ''' excluded and the name is matched ignoring case; for example, "door" finds "DOOR". The
        ''' transaction only reads and is never committed.
        ''' </summary>
        Public Function IsBlockLocal() As Boolean
            Dim returnValue As Boolean = False
            Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
            Using blockTransaction As Transaction = db.TransactionManager.StartTransaction()
                Dim blkTbl As BlockTable = blockTransaction.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                For Each objId As ObjectId In blkTbl
                    Dim blkRecord As BlockTableRecord = blockTransaction.GetObject(objId, OpenMode.ForRead, False)
                    If (Not blkRecord.IsAnonymous) And (Not blkRecord.IsLayout) Then
                        If String.Compare(blkRecord.Name, Me.BlockName, True) = 0 Then
                            returnValue = True
                        End If
                        blkRecord.Dispose()
                    End If
                Next
            End Using
            Return returnValue
        End Function
        ''' <summary>
        ''' Inserts a reference into model space at point, with rotation in radians, to a definition
        ''' that must already be in the active drawing, for example through CopyBlockToLocal;
        ''' otherwise an exception is thrown. An empty or Nothing BlockName makes the method do
        ''' nothing.
        ''' </summary>
        Public Sub PlaceBlock(ByVal point As Point3d, ByVal rotation As Double)
            Dim acadDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim acadDB As Database = acadDoc.Database
            Dim acadEd As Editor = acadDoc.Editor

            If Me.BlockName <> "" Then
                Using acadDoc.LockDocument
                    Using blockTrans As Transaction = acadDB.TransactionManager.StartTransaction
                        Dim blkTable As BlockTable = blockTrans.GetObject(acadDB.BlockTableId, OpenMode.ForRead)
                        If blkTable.Has(Me.BlockName) Then
                            Dim blockId As ObjectId = blkTable(Me.BlockName)
                            Dim blockRef As New BlockReference(point, blockId)
                            blockRef.Rotation = rotation
                            blkTable.UpgradeOpen()
                            Dim blkTableRecord As BlockTableRecord = blockTrans.GetObject(blkTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                            If Me.BlockScale <> Nothing Then
                                blockRef.ScaleFactors = Me.BlockScale
                            End If

                            ' A layer name that does not exist in the drawing is ignored rather
                            ' than created.
                            If (Me.BlockLayer <> "") And (Me.BlockLayer <> Nothing) Then
                                Dim layerTable As LayerTable = blockTrans.GetObject(acadDB.LayerTableId, OpenMode.ForRead)
                                If layerTable.Has(Me.BlockLayer) Then
                                    blockRef.Layer = Me.BlockLayer
                                End If
                            End If

                            ' If assigning the XData throws, the exception is swallowed and the
                            ' reference is still placed without it.
                            If Me.BlockXData IsNot Nothing Then
                                Try
                                    blockRef.XData = Me.BlockXData
                                Catch ex As System.Exception
                                End Try
                            End If

                            blkTableRecord.AppendEntity(blockRef)
                            blockTrans.AddNewlyCreatedDBObject(blockRef, True)

                            acadEd.WriteMessage("Placing Block" & vbNewLine)

                            ' Flushes queued graphics and redraws the screen while the transaction
                            ' is still open; the reference is saved only by the commit that
                            ' follows.
                            acadDoc.TransactionManager.EnableGraphicsFlush(True)
                            acadDoc.TransactionManager.QueueForGraphicsFlush()
                            acadDoc.TransactionManager.FlushGraphics()
                            Application.UpdateScreen()

                            blockTrans.Commit()
                        Else
                            Throw New System.Exception("Block was not found in the current drawing.")
                        End If
                    End Using
                End Using
            End If
        End Sub

    End Class
End Namespace
