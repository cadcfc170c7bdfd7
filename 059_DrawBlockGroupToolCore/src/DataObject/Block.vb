' A serializable record of one block from a library drawing: its name, id, description, file path,
' preview icon, extents, layer, scale, XData, pay item and attribute texts, plus the AutoCAD
' operations that fill and use them. GetBlockByFilePathAndName and GetBlockPreviewIcon read the
' library file into a side database to fill the name, path, icon and attribute texts.
' CreateBlockIcon copies a missing definition into the active drawing with CopyBlockToLocal, posts
' BLOCKICON and reads the icon back, then erases the temporary copy with DeleteBlockFromFile.
' PlaceBlock needs the definition in the active drawing and inserts a model-space reference that
' carries the stored rotation, scale, layer, XData and attribute values. GetAlignment and
' UpdateXData read and rewrite the "AlignmentName=" entry held in BlockXData.
Imports DrawBlockGroupToolCore.DataObject
Imports System.Runtime.InteropServices
Imports PayItemDatabaseCore
Imports System.Windows.Forms
Imports System.Drawing
Imports Autodesk.AutoCAD.DatabaseServices

Namespace DataObject

    <Serializable>
    Public Class Block

        ''' <summary>
        ''' Optional key. BlockDisplayMember appends it in parentheses when it is not empty.
        ''' </summary>
        Private _BlockId As String
        Public Property BlockId() As String
            Get
                Return _BlockId
            End Get
            Set(ByVal value As String)
                _BlockId = value
            End Set
        End Property

        ''' <summary>
        ''' The key looked up in the block tables of both the library drawing and the active
        ''' drawing. PlaceBlock does nothing when it is empty.
        ''' </summary>
        Private _BlockName As String
        Public Property BlockName() As String
            Get
                Return _BlockName
            End Get
            Set(ByVal value As String)
                _BlockName = value
            End Set
        End Property

        Private _BlockDescription As String
        Public Property BlockDescription() As String
            Get
                Return _BlockDescription
            End Get
            Set(ByVal value As String)
                _BlockDescription = value
            End Set
        End Property

        ''' <summary>
        ''' The DWG read as a side database by CopyBlockToLocal and GetBlockPreviewIcon.
        ''' GetBlockByFilePathAndName sets it from its argument.
        ''' </summary>
        Private _BlockLibraryFilePath As String
        Public Property BlockLibraryFilePath() As String
            Get
                Return _BlockLibraryFilePath
            End Get
            Set(ByVal value As String)
                _BlockLibraryFilePath = value
            End Set
        End Property

        Private _BlockPreviewIcon As Bitmap
        ''' <summary>
        ''' XmlSerializer skips the bitmap, so a deserialized block has no icon until
        ''' GetBlockPreviewIcon or CreateBlockIcon sets one.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property BlockPreviewIcon() As Bitmap
            Get
                Return _BlockPreviewIcon
            End Get
            Set(ByVal value As Bitmap)
                _BlockPreviewIcon = value
            End Set
        End Property


        ''' <summary>
        ''' Extents3d is a structure, so "no extents" means the default value. The two distance
        ''' properties test for that with "= Nothing".
        ''' </summary>
        Private _BlockExtents As Autodesk.AutoCAD.DatabaseServices.Extents3d
        Public Property BlockExtents() As Autodesk.AutoCAD.DatabaseServices.Extents3d
            Get
                Return _BlockExtents
            End Get
            Set(ByVal value As Autodesk.AutoCAD.DatabaseServices.Extents3d)
                _BlockExtents = value
            End Set
        End Property

        ' current layer of anchor block
        Private _BlockLayer As String
        Public Property BlockLayer() As String
            Get
                Return _BlockLayer
            End Get
            Set(value As String)
                _BlockLayer = value
            End Set
        End Property

        ' scale of block
        Private _BlockScale As Autodesk.AutoCAD.Geometry.Scale3d
        ''' <summary>
        ''' PlaceBlock applies this only when it differs from the structure's default value. A block
        ''' that never had a scale set is inserted at the reference's own default scale.
        ''' </summary>
        Public Property BlockScale() As Autodesk.AutoCAD.Geometry.Scale3d
            Get
                Return _BlockScale
            End Get
            Set(value As Autodesk.AutoCAD.Geometry.Scale3d)
                _BlockScale = value
            End Set
        End Property

        ' xdata of block
        Private _BlockXData As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        ''' <summary>
        ''' The ResultBuffer is not XML-serialized. After deserialization it is Nothing, and
        ''' PlaceBlock then writes no XData.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property BlockXData() As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            Get
                Return _BlockXData
            End Get
            Set(value As Autodesk.AutoCAD.DatabaseServices.ResultBuffer)
                _BlockXData = value
            End Set
        End Property

        ' payitem of block
        Private _PayItem As Payitem
        Public Property PayItem() As Payitem
            Get
                Return _PayItem
            End Get
            Set(value As Payitem)
                _PayItem = value
            End Set
        End Property

        Private _HasAttributes As Boolean
        Public Property HasAttributes() As Boolean
            Get
                Return _HasAttributes
            End Get
            Set(ByVal value As Boolean)
                _HasAttributes = value
            End Set
        End Property

        ''' <summary>
        ''' Attribute text values in order. PlaceBlock matches them by position to the attribute
        ''' definitions it finds in the block definition.
        ''' </summary>
        Private _Attributes As List(Of String)
        Public Property Attributes() As List(Of String)
            Get
                Return _Attributes
            End Get
            Set(ByVal value As List(Of String))
                _Attributes = value
            End Set
        End Property

        ''' <summary>
        ''' The two declarations name the same native function through different entry points with
        ''' different return types. CreateBlockIcon picks one with Utilities.Is64Bit. The command is
        ''' posted to AutoCAD's command queue, not run inline.
        ''' </summary>
        <DllImport("acad.exe", EntryPoint:="?acedPostCommand@@YAHPB_W@Z", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedPostCommand(ByVal strExpr As String) As Integer
        End Function

        <DllImport("acad.exe", EntryPoint:="?acedPostCommand@@YAHPEB_W@Z", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedPostCommand_64(ByVal strExpr As String) As Long
        End Function

        <DllImport("acad.exe", EntryPoint:="acedCommand", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedCommand(ByVal int1 As Integer, ByVal str1 As String, ByVal int2 As Integer, ByVal str2 As String, ByVal int3 As Integer) As Integer
        End Function

        ''' <summary>
        ''' Returns the absolute X coordinate of the extents' maximum point, or 0 for default
        ''' extents. For example, MaxPoint.X = -3 gives 3 - 0 = -3, which is flipped to 3. Y and Z
        ''' play no part.
        ''' </summary>
        Public ReadOnly Property BlockExtentsDistanceToMaxPointFromOrigin() As Double
            Get
                If Not Me.BlockExtents = Nothing Then
                    Dim pntOrigin As New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0)
                    Dim DistanceToMaxPointFromOrigin As Double = Me.BlockExtents.MaxPoint.X - pntOrigin.X
                    If DistanceToMaxPointFromOrigin < 0 Then
                        DistanceToMaxPointFromOrigin = DistanceToMaxPointFromOrigin * -1
                    End If
                    Return DistanceToMaxPointFromOrigin
                End If
                Return 0
            End Get

        End Property

        ''' <summary>
        ''' Mirrors the property above for the minimum point: 0 - MinPoint.X, made non-negative. For
        ''' example, MinPoint.X = -2.5 gives 2.5, and MinPoint.X = 4 gives -4, flipped to 4.
        ''' </summary>
        Public ReadOnly Property BlockExtentsDistanceToMinPointFromOrigin() As Double
            Get
                If Not Me.BlockExtents = Nothing Then
                    Dim pntOrigin As New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0)
                    Dim DistanceToMinPointFromOrigin As Double = pntOrigin.X - Me.BlockExtents.MinPoint.X
                    If DistanceToMinPointFromOrigin < 0 Then
                        DistanceToMinPointFromOrigin = DistanceToMinPointFromOrigin * -1
                    End If
                    Return DistanceToMinPointFromOrigin
                End If
                Return 0
            End Get

        End Property

        ''' <summary>
        ''' Description, or the name when the description is empty, followed by the id in
        ''' parentheses if there is one. In VB a Nothing string compares equal to "", so a Nothing
        ''' description also falls back to the name. For example, no description, name "STOP" and id
        ''' "12" give "STOP (12)".
        ''' </summary>
        Public ReadOnly Property BlockDisplayMember() As String
            Get
                Dim result As String = String.Empty
                If Me.BlockDescription <> "" Then
                    result = Me.BlockDescription
                Else
                    result = Me.BlockName
                End If
                If Me.BlockId <> "" Then
                    result = result & " (" & Me.BlockId & ")"
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Parameterless constructor, as XmlSerializer requires to rebuild the object.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Extents stay at their default, so both distance properties return 0 for a block built
        ''' this way.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal filePath As String, ByVal image As Bitmap)

            Me.BlockName = name
            Me.BlockLibraryFilePath = filePath
            Me.BlockPreviewIcon = image

        End Sub

        ''' <summary>
        ''' Same as the three-argument constructor, but also sets the extents used by the distance
        ''' properties.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal filePath As String, ByVal image As Bitmap,
            ByVal extents As Autodesk.AutoCAD.DatabaseServices.Extents3d)

            Me.BlockName = name
            Me.BlockLibraryFilePath = filePath
            Me.BlockPreviewIcon = image
            Me.BlockExtents = extents

        End Sub

        ''' <summary>
        ''' Makes the definition generate a fresh preview icon and stores that icon in
        ''' BlockPreviewIcon. The active drawing is left as it was: a definition that was not there
        ''' before is erased again on every path.
        ''' </summary>
        Public Sub CreateBlockIcon()

            ' A definition the drawing already has is neither replaced nor erased here.
            Dim wasLocal As Boolean
            ' A separate read-only transaction records beforehand whether the definition already
            ' exists. Every later cleanup step depends on wasLocal.
            Dim localDb As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = localDb.TransactionManager.StartTransaction
                wasLocal = DirectCast(tr.GetObject(localDb.BlockTableId, OpenMode.ForRead, False), Autodesk.AutoCAD.DatabaseServices.BlockTable).Has(Me.BlockName)
            End Using
            ' BLOCKICON works on definitions in the active drawing, so a missing block is first
            ' cloned in from BlockLibraryFilePath.
            If Not wasLocal Then CopyBlockToLocal()

            Try
                If Utilities.Is64Bit Then
                    ' The trailing carriage return submits the block name to the BLOCKICON prompt.
                    ' The block must already be in the active drawing, which is why
                    ' a missing one is copied in first.
                    acedPostCommand_64($"_BLOCKICON {Me.BlockName}{vbCr}")
                Else
                    acedPostCommand($"_BLOCKICON {Me.BlockName}{vbCr}")
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' If posting the command fails, the temporary copy is removed before rethrowing.
                ' This is a second removal path, separate from the Finally block further down.
                If Not wasLocal Then DeleteBlockFromFile()
                Throw
            Catch ex As Exception
                If Not wasLocal Then DeleteBlockFromFile()
                Throw
            End Try

            Dim Doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Doc.Editor
            Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Doc.Database

            Try
                Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction

                    Dim blkRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
                    Try


                        Dim acblkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable

                        acblkTbl = DirectCast(tr.GetObject(db.BlockTableId,
                                                       OpenMode.ForRead, False), Autodesk.AutoCAD.DatabaseServices.BlockTable)


                        ' With a Nothing name nothing is read and the transaction is disposed
                        ' without a commit. This loses nothing, because it was only read.
                        If Me.BlockName IsNot Nothing Then
                            If acblkTbl.Has(Me.BlockName) Then
                                blkRec = DirectCast(tr.GetObject(acblkTbl(Me.BlockName),
                                                        OpenMode.ForRead, False), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
                                ' A name missing from the table leaves the current icon unchanged.
                                Me.BlockPreviewIcon = blkRec.PreviewIcon
                            End If

                            tr.Commit()
                        End If

                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Throw
                    Catch ex As Exception
                        Throw
                    End Try


                End Using

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw
            Catch ex As Exception
                Throw
            Finally
                ' This runs after the icon is read or an exception is thrown. It erases the
                ' definition only when it was copied in above.
                If Not wasLocal Then DeleteBlockFromFile()
            End Try

        End Sub


        ''' <summary>
        ''' Clones the named definition from the library drawing into the active drawing's block
        ''' table. Returns True only when the clone ran. It returns False when the record is
        ''' anonymous or a layout, or when its name differs from BlockName.
        ''' </summary>
        Public Function CopyBlockToLocal() As Boolean


            Try

                Dim result As Boolean = False

                Dim Doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

                ' Database(False, True) builds an empty database that belongs to no open document,
                ' to hold the library drawing for reading.
                Using sourceDb As Autodesk.AutoCAD.DatabaseServices.Database = New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
                ' FileShare.Read lets other processes keep reading the library file while it is
                ' open here.
                sourceDb.ReadDwgFile(Me.BlockLibraryFilePath, IO.FileShare.Read, allowCPConversion:=True, password:="")

                ' The lock is needed because WblockCloneObjects writes into the active document's
                ' database.
                Using Doc.LockDocument


                    ' create new objectid collection
                    Dim sourceIds As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection = New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection


                    Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = sourceDb.TransactionManager.StartTransaction

                        ' The source block table is opened outside the transaction, but the record
                        ' itself is read through it.
                        Dim oId As Autodesk.AutoCAD.DatabaseServices.ObjectId = DirectCast(sourceDb.BlockTableId.GetObject(OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTable)(Me.BlockName)
                        Dim bTableRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = DirectCast(tr.GetObject(oId, OpenMode.ForRead, False), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)

                        Try

                            ' if the record is not anonymous like what happens with dimensions
                            If Not bTableRec.IsAnonymous And Not bTableRec.IsLayout Then

                                ' check the block name is the same as the requested block name
                                If String.Compare(bTableRec.Name, Me.BlockName, True) = 0 Then


                                    Dim IdMap As Autodesk.AutoCAD.DatabaseServices.IdMapping = New Autodesk.AutoCAD.DatabaseServices.IdMapping

                                    ' add id of the block to the source id collection
                                    sourceIds.Add(bTableRec.Id)

                                    ' copy the source id collection into the current drawing
                                    sourceDb.WblockCloneObjects(sourceIds, Doc.Database.BlockTableId, IdMap, Autodesk.AutoCAD.DatabaseServices.DuplicateRecordCloning.Replace, False)

                                    result = True

                                End If
                            End If

                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Throw
                        Catch ex As Exception
                            Throw
                        Finally

                            ' The Finally block disposes the record and commits the source
                            ' transaction even when cloning threw. The source database is only
                            ' read, so the commit changes nothing there.
                            bTableRec.Dispose()

                            tr.Commit()

                        End Try


                    End Using

                End Using

                End Using

                Return result

            Catch ex As Exception
                Throw
            End Try


        End Function


        ''' <summary>
        ''' Erases the definition named BlockName from the active drawing's database, not from the
        ''' library file. The transaction is committed only when the name is found.
        ''' </summary>
        Public Sub DeleteBlockFromFile()

            Try

                ' Get current (this) document and database 
                Dim aDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                Dim aCurDb As Autodesk.AutoCAD.DatabaseServices.Database = aDoc.Database

                ' Lock this document 
                Using doclock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = aDoc.LockDocument

                    ' Start transaction 
                    Using aTr As Autodesk.AutoCAD.DatabaseServices.Transaction = aCurDb.TransactionManager.StartTransaction

                        ' Open block table 
                        Dim aBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable = _
                        CType(aCurDb.BlockTableId.GetObject(OpenMode.ForRead), _
                                            Autodesk.AutoCAD.DatabaseServices.BlockTable)

                        ' VB treats Nothing as equal to "", so the second test alone rejects both.
                        ' And evaluates both sides, which raises no error here.
                        If Me.BlockName IsNot Nothing And Me.BlockName <> "" Then

                            If aBlkTbl.Has(Me.BlockName) Then

                                ' Get the Object Id of the specified Block Table Record 
                                Dim blockId As Autodesk.AutoCAD.DatabaseServices.ObjectId = aBlkTbl.Item(Me.BlockName)

                                Dim aBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = _
                                    CType( _
                                            aTr.GetObject( _
                                            blockId, OpenMode.ForRead, False), _
                                            Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)

                                If blockId <> Nothing Then

                                    ' Erase the block table record. 
                                    ' This will also erase remaining objects. 
                                    If aDoc.IsReadOnly Then
                                        ' A read-only document is upgraded to writable before
                                        ' anything is opened for write.
                                        aDoc.UpgradeDocOpen()
                                    End If
                                    ' Both the block table and the record must be open for write
                                    ' before Erase is allowed.
                                    aBlkTbl.UpgradeOpen()
                                    aBlkTblRec.UpgradeOpen()
                                    aBlkTblRec.Erase()

                                End If

                                ' Commit changes 
                                aTr.Commit()

                            End If

                        End If

                    End Using

                End Using

            Catch ex As Exception
                Throw
            End Try


        End Sub


        ''' <summary>
        ''' Loads this block from a library drawing: name, path, preview icon and the attribute
        ''' texts found on references to it inside that file. When the file does not exist, nothing
        ''' changes and no error is raised.
        ''' </summary>
        Public Sub GetBlockByFilePathAndName(ByVal filePath As String, ByVal name As String)

            If IO.File.Exists(filePath) Then

                Using sourceBlockDb As Autodesk.AutoCAD.DatabaseServices.Database = _
                    New Autodesk.AutoCAD.DatabaseServices.Database(False, True)

                ' The library file is read into a side database, not opened as a document.
                sourceBlockDb.ReadDwgFile(filePath, IO.FileShare.Read, allowCPConversion:=True, password:="")

                Dim blockId As Autodesk.AutoCAD.DatabaseServices.ObjectId

                Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = sourceBlockDb.TransactionManager.StartTransaction

                    Try

                        Dim db As Autodesk.AutoCAD.DatabaseServices.BlockTable = _
                            tr.GetObject(sourceBlockDb.BlockTableId, OpenMode.ForRead, False)

                        If name IsNot Nothing Then

                            If db.Has(name) Then

                                ' Get the Object Id of the specified Block Table Record 
                                blockId = db.Item(name)


                                Dim tbrec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = _
                                    tr.GetObject( _
                                        blockId, _
                                        OpenMode.ForRead, False)

                                ' These three properties are set only when the name exists in that
                                ' file's block table.
                                Me.BlockName = name
                                Me.BlockLibraryFilePath = filePath
                                Me.BlockPreviewIcon = tbrec.PreviewIcon

                                ' Get block reference Ids
                                Dim blockRefs As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection = tbrec.GetBlockReferenceIds(True, True)

                                Dim blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference

                                ' GetBlockReferenceIds(True, True) returns the references that
                                ' point straight at this definition.
                                For Each blkrefId As Autodesk.AutoCAD.DatabaseServices.ObjectId In blockRefs

                                    blkRef = tr.GetObject(blkrefId, OpenMode.ForRead)

                                    ' Each matching reference that has attributes replaces
                                    ' Attributes with its own list, so the last one wins. For
                                    ' example, references with (A, B) and then (C, D) leave
                                    ' Attributes = {C, D}. References without attributes leave it
                                    ' unchanged.
                                    If blkRef.Name.Equals(Me.BlockName, StringComparison.CurrentCultureIgnoreCase) Then
                                        Dim attributeCollection As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = blkRef.AttributeCollection

                                        ' Create list of strings
                                        Dim attributeTexts As New List(Of String)

                                        If attributeCollection.Count > 0 Then
                                            Dim attributeId As Autodesk.AutoCAD.DatabaseServices.ObjectId
                                            For Each attributeId In attributeCollection
                                                Dim attributeRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = _
                                                    tr.GetObject(attributeId, OpenMode.ForRead)


                                                ' Add string to list
                                                attributeTexts.Add(attributeRef.TextString)

                                            Next
                                            Me.Attributes = attributeTexts
                                        End If

                                    End If

                                Next

                                tbrec.Dispose()

                            End If

                        End If

                    Catch ex As Exception
                        ' Any failure is rethrown as a plain Exception that carries only the
                        ' original message.
                        Throw New Exception(ex.Message)
                    End Try

                End Using

                End Using

            End If

        End Sub

        ''' <summary>
        ''' Refreshes only BlockPreviewIcon, from the definition in BlockLibraryFilePath. A name
        ''' missing from that file leaves the icon unchanged. The transaction is never committed,
        ''' which is harmless because it only reads.
        ''' </summary>
        Public Sub GetBlockPreviewIcon()

            Using db As Autodesk.AutoCAD.DatabaseServices.Database = _
                New Autodesk.AutoCAD.DatabaseServices.Database(False, True)

            db.ReadDwgFile(Me.BlockLibraryFilePath, IO.FileShare.Read, allowCPConversion:=True, password:="")

            Dim blockId As Autodesk.AutoCAD.DatabaseServices.ObjectId

            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction

                Try

                    Dim acblkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable = _
                        tr.GetObject(db.BlockTableId, OpenMode.ForRead, False)


                    If Me.BlockName IsNot Nothing Then

                        If acblkTbl.Has(Me.BlockName) Then

                            blockId = acblkTbl.Item(Me.BlockName)

                            Dim tbrec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = _
                                tr.GetObject(blockId, OpenMode.ForRead, False)

                            Me.BlockPreviewIcon = tbrec.PreviewIcon

                        End If

                    End If

                Catch ex As Exception
                    Throw
                End Try

            End Using

            End Using

        End Sub


        ''' <summary>
        ''' Inserts a reference to the definition named BlockName into model space at the given
        ''' point and returns its id. It returns the default ObjectId when the name is empty or not
        ''' defined in the active drawing, so the definition must already be local, for example
        ''' through CopyBlockToLocal.
        ''' </summary>
        Public Function PlaceBlock(ByVal point As Autodesk.AutoCAD.Geometry.Point3d, ByVal rotation As Double) As Autodesk.AutoCAD.DatabaseServices.ObjectId

            Dim blockRefId As Autodesk.AutoCAD.DatabaseServices.ObjectId = Nothing

            ' get model space
            Dim Doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim db As Autodesk.AutoCAD.DatabaseServices.Database = Doc.Database
            Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Doc.Editor


            If Me.BlockName <> "" Then

                ' Start the transaction 
                ' Lock the current document 
                Using acLckDoc As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Doc.LockDocument()

                    Using aTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = db.TransactionManager.StartTransaction

                        ' Open the Block table for read 
                        Dim acblkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable

                        acblkTbl = db.BlockTableId.GetObject(OpenMode.ForRead)

                        Dim acblkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord

                        acblkTblRec = acblkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace).GetObject(OpenMode.ForRead)

                        If acblkTbl.Has(Me.BlockName) Then
                            acblkTblRec.UpgradeOpen()
                        Else
                            ' Leaving here disposes the uncommitted transaction and releases the
                            ' lock, and the function returns the default ObjectId.
                            Exit Function
                        End If


                        Dim blockRecord As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = acblkTbl(Me.BlockName).GetObject(OpenMode.ForRead)


                        Dim blkRef As New Autodesk.AutoCAD.DatabaseServices.BlockReference(point,
                                       blockRecord.ObjectId)

                        ' insert block
                        blockRefId = acblkTblRec.AppendEntity(blkRef)

                        ' Registering the new entity right after AppendEntity lets the transaction
                        ' manage it and write it on commit.
                        aTrans.AddNewlyCreatedDBObject(blkRef, True)

                        ' modify block 
                        ' Set block ratation
                        blkRef.Rotation = rotation

                        ' modify block 
                        ' Set block scale
                        If Me.BlockScale <> Nothing Then
                            blkRef.ScaleFactors = Me.BlockScale
                        End If

                        ' modify block 
                        ' Set block layer
                        If Me.BlockLayer <> "" And Me.BlockLayer <> Nothing Then

                            ' The layer is set only when it exists in the drawing. Otherwise the
                            ' reference keeps its default layer rather than creating a new one.
                            Dim blkTbl As Autodesk.AutoCAD.DatabaseServices.LayerTable = aTrans.GetObject(db.LayerTableId, OpenMode.ForRead)

                            If blkTbl.Has(Me.BlockLayer) Then

                                blkRef.Layer = Me.BlockLayer


                            End If

                        End If

                        ' modify block 
                        ' Set block XData
                        If Me.BlockXData IsNot Nothing Then

                            ' When this form flag is set, the application name is registered
                            ' first, since XData needs a registered application. Failures in
                            ' either branch are swallowed, so the block is still placed, just
                            ' without XData.
                            If DrawBlockGroupForm.CreateXData Then


                                Try
                                    Dim xdata As New XData

                                    xdata.AddRegAppTableRecord(aTrans, Doc)

                                    blkRef.XData = Me.BlockXData

                                Catch ex As Exception
                                    ' do nothing
                                End Try

                            Else

                                Try
                                    blkRef.XData = Me.BlockXData
                                Catch ex As Exception
                                    ' do nothing
                                End Try

                            End If

                        End If

                        'Open of block id
                        If Not Me.Attributes Is Nothing Then
                            ' Attributes are added after rotation and scale are set, so
                            ' BlockTransform already includes them when each attribute is
                            ' positioned.
                            If Me.Attributes.Count > 0 Then
                                ' The values are in the order of the definition's attributes, one
                                ' each.
                                Dim attIndex As Integer = 0
                                ' Entities are visited in the definition's stored order.
                                ' Non-attribute entities are skipped, and definitions beyond the
                                ' number of supplied values get no reference. For example, three
                                ' definitions and values {"A ", "B"} give attributes "A" and "B"
                                ' on the first two only.
                                For Each id As Autodesk.AutoCAD.DatabaseServices.ObjectId In blockRecord
                                    Dim definitionEntity As Autodesk.AutoCAD.DatabaseServices.Entity = id.GetObject(OpenMode.ForRead)
                                    If TypeOf definitionEntity Is Autodesk.AutoCAD.DatabaseServices.AttributeDefinition AndAlso attIndex < Me.Attributes.Count Then
                                        definitionEntity.UpgradeOpen()
                                        Dim attDef As Autodesk.AutoCAD.DatabaseServices.AttributeDefinition = DirectCast(definitionEntity, Autodesk.AutoCAD.DatabaseServices.AttributeDefinition)
                                        Dim attRef As New Autodesk.AutoCAD.DatabaseServices.AttributeReference
                                        attRef.SetAttributeFromBlock(attDef, blkRef.BlockTransform)
                                        attRef.TextString = Me.Attributes(attIndex).Trim
                                        attIndex += 1
                                        blkRef.AttributeCollection.AppendAttribute(attRef)
                                        aTrans.AddNewlyCreatedDBObject(attRef, True)
                                    End If
                                Next
                            End If
                        End If

                        ' The message is written before the commit, so it also appears when the
                        ' commit then fails.
                        ed.WriteMessage("Placing Block" & vbNewLine)


                        aTrans.Commit()

                    End Using

                End Using

            End If

            Return blockRefId

        End Function

        ''' <summary>
        ''' Finds the Civil alignment named in BlockXData. It scans every entry for text containing
        ''' "alignmentname" in any case, takes the part after the first "=", and compares it,
        ''' ignoring case, to the names of alignments in the active Civil document. BlockXData must
        ''' be set. It returns Nothing when nothing matches.
        ''' </summary>
        Public Function GetAlignment() As Autodesk.Civil.DatabaseServices.Alignment

            ' get current document and database
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim curDb As Autodesk.AutoCAD.DatabaseServices.Database = doc.Database

            ' set default cl
            Dim DefaultAlignment As Autodesk.Civil.DatabaseServices.Alignment = Nothing

            'enter new transaction
            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = curDb.TransactionManager.StartTransaction

                'find the alignment name property
                Dim param As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator = BlockXData.GetEnumerator

                ' look for the alignment xdata
                Do While param.MoveNext
                    Dim paramItem As Autodesk.AutoCAD.DatabaseServices.TypedValue = param.Current

                    If paramItem.Value.ToString.ToLower.Contains("alignmentname") Then

                        ' For example, "AlignmentName=CL-1" splits into {"AlignmentName", "CL-1"},
                        ' giving "CL-1". "AlignmentName=" gives an empty name, and that entry is
                        ' skipped.
                        Dim align() As String = paramItem.Value.ToString.Split("=")
                        Dim alignName As String = align(1)

                        If Not String.IsNullOrEmpty(alignName) Then
                            Dim alignmentIds As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.GetAlignmentIds
                            For Each alignId As Autodesk.AutoCAD.DatabaseServices.ObjectId In alignmentIds
                                Dim testAlign As Autodesk.Civil.DatabaseServices.Alignment = tr.GetObject(alignId, OpenMode.ForRead)
                                If alignName.ToLower = testAlign.Name.ToLower Then
                                    ' Only this entry's inner search stops here. A later
                                    ' "alignmentname" entry in the buffer is still scanned and can
                                    ' replace the match.
                                    DefaultAlignment = testAlign
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                Loop

                tr.Commit()
            End Using

            Return DefaultAlignment

        End Function

        ''' <summary>
        ''' Rebuilds BlockXData with the alignment entry rewritten and every other entry copied
        ''' unchanged. Only the in-memory buffer changes. The new value reaches a drawing only when
        ''' PlaceBlock later writes it to a reference.
        ''' </summary>
        Public Sub UpdateXData(ByVal align As Autodesk.Civil.DatabaseServices.Alignment)
            ' A block browsed from a drawing has no pay item, so no XData to update.
            If BlockXData Is Nothing Then Return
            ' get current database and editor
            Dim curDb As Autodesk.AutoCAD.DatabaseServices.Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

            'enter new transaction
            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = curDb.TransactionManager.StartTransaction


                Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = BlockXData

                'find the alignment name and so forth
                'create new typed values list, and copy the source values into that list
                Dim typedValues As New List(Of Autodesk.AutoCAD.DatabaseServices.TypedValue)
                Dim param As Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator = rb.GetEnumerator

                Do While param.MoveNext

                    Dim paramItem As Autodesk.AutoCAD.DatabaseServices.TypedValue = param.Current

                    ' Each value is echoed to the command line as it is scanned.
                    ed.WriteMessage(String.Format("{0}", paramItem.Value))

                    If paramItem.Value.ToString.ToLower.Contains("alignmentname") Then
                        If align IsNot Nothing Then
                            ' Type code 1000 is the XData string code. Any entry containing
                            ' "alignmentname", whatever its original code, becomes
                            ' "AlignmentName=<name>". Passing Nothing clears the name to
                            ' "AlignmentName=".
                            typedValues.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "AlignmentName=" & align.Name))
                        Else
                            typedValues.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "AlignmentName="))
                        End If
                    Else
                        typedValues.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(paramItem.TypeCode, paramItem.Value))
                    End If
                Loop

                'now replace the old xata with the new, with the updated alignment name
                BlockXData = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer(typedValues.ToArray)

                tr.Commit()

            End Using
        End Sub

    End Class

End Namespace
