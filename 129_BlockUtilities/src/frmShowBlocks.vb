' Lists the block definitions of the active drawing, or of a chosen .dwg library, in a list view
' and runs bulk actions on the checked ones. Those actions copy them into the current drawing, lay
' them out in a grid, delete them with their model space references, convert them by exploding a
' scaled and rotated reference into a new definition, or generate block icons. The library combo
' box holds the active drawing at index 0, then the files found in the configured block folder,
' and every handler treats index 0 as the current drawing. Each list item keeps the definition
' name in Tag while its Text may be edited, so Text differing from Tag marks a pending rename.
' Option Compare Text makes every = and <> between strings in this file case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices.Application

Imports System
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows
Imports System.Windows.Forms.ListView

Imports System.Configuration

''' <summary>
''' Handlers share state through the fields below; doc, db and ed are set only at load, so every
''' later action works on the drawing that was active when the form opened.
''' </summary>
Public Class frmShowBlocks

#Region "Form Variables"
    ''' <summary>
    ''' These handles are captured once in the load handler; nothing refreshes them if the user
    ''' switches drawings.
    ''' </summary>
    Private dm As DocumentCollection
    Private doc As Autodesk.AutoCAD.ApplicationServices.Document
    Private db As Database
    Private ed As Editor
    ''' <summary>
    ''' Used to build the config file name, e.g. an assembly named X gives X.dll.config beside the
    ''' assembly.
    ''' </summary>
    Private AppName As String = My.Application.Info.AssemblyName.ToString
    ''' <summary>
    ''' Maps a block name to the index of its list view item. getCheckedBlocks and
    ''' CheckbyGraphicsFindBlocks rebuild it (the latter with lower-cased keys), and the delete and
    ''' convert routines read it; conversion also removes keys as it goes.
    ''' </summary>
    Private slBlockNames As SortedList

    ''' <summary>
    ''' Splits a drawing path into folder and file name; the combo box shows ToString, the bare file
    ''' name, while FullName rebuilds the path for loading.
    ''' </summary>
    Private Class FileSpecification
        ''' <summary>
        ''' For a drawing path with no folder, GetDirectoryName gives an empty string, so Path is
        ''' empty and FullName returns the name unchanged.
        ''' </summary>
        Public Sub New(ByVal fullpath As String)
            Name = IO.Path.GetFileName(fullpath)
            Path = IO.Path.GetDirectoryName(fullpath)
        End Sub
        Public Sub New()
        End Sub
        Private _name As String
        Public Property Name() As String
            Get
                Name = _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Private _fpath As String
        Public Property Path() As String
            Get
                Path = _fpath
            End Get
            Set(ByVal value As String)
                _fpath = value
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return _name
        End Function
        ''' <summary>
        ''' Path.Combine with an empty folder returns Name alone, e.g. ("", "Drawing1.dwg") gives
        ''' "Drawing1.dwg", so the active drawing's entry still equals Document.Name when
        ''' ShowBlockLibrary compares them.
        ''' </summary>
        Public Function FullName() As String
            Return IO.Path.Combine(Path, Name)
        End Function
    End Class

    ''' <summary>
    ''' Member names double as the setting names looked up in the config section through ToString,
    ''' so renaming a member changes which setting is read.
    ''' </summary>
    Private Enum emSettings
        BlockPath
        TemplatePath
        BaseTemplate
        BaseBlock
        Instruction1
        S1
        S2
    End Enum

#End Region

#Region "Form Code"

    ''' <summary>
    ''' Captures the active document, overrides settings from the add-in's own config file, queues
    ''' annotation setup commands and fills the library combo box. Selecting item 0 at the end
    ''' raises SelectedIndexChanged, which loads the active drawing's blocks.
    ''' </summary>
    Private Sub FormShowBlocks_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        dm = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        doc = dm.MdiActiveDocument
        db = doc.Database
        ed = doc.Editor

        ' CommandEnded is hooked on this one document only.
        AddHandler doc.CommandEnded, AddressOf eventHandlerCommandEnded

        ' Override the BlockPath, TemplatePath, BaseBlock and BaseTemplate settings
        ' Obtain parameters from a custom section in the app.config file
        Try
            ' Get the application configuration file.
            Dim fileMap = New ExeConfigurationFileMap()
            ' The code runs as a DLL inside the host, so the add-in's settings file is opened by
            ' mapping its explicit path next to the assembly instead of using the host
            ' executable's configuration.
            Dim finfo = New FileInfo(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), AppName & ".dll.config"))
            fileMap.ExeConfigFilename = finfo.FullName
            Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(fileMap, ConfigurationUserLevel.None)

            ' Read the string values of the user settings section.
            Dim Section As ClientSettingsSection = DirectCast(config.GetSection("userSettings/BlockUtilities.My.MySettings"), ClientSettingsSection)
            ' Any failure in this block, such as a missing file or section, is swallowed and later
            ' settings keep their compiled defaults; a single missing setting instead becomes an
            ' empty string through GetXMLValue.
            My.Settings.BlockPath = GetXMLValue(Section, emSettings.BlockPath.ToString)
            My.Settings.TemplatePath = GetXMLValue(Section, emSettings.TemplatePath.ToString)
            My.Settings.BaseTemplate = GetXMLValue(Section, emSettings.BaseTemplate.ToString)
            My.Settings.BaseBlock = GetXMLValue(Section, emSettings.BaseBlock.ToString)
            My.Settings.Instruction1 = GetXMLValue(Section, emSettings.Instruction1.ToString)
            My.Settings.S1 = GetXMLValue(Section, emSettings.S1.ToString)
            My.Settings.S2 = GetXMLValue(Section, emSettings.S2.ToString)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As System.Exception
        End Try

        Dim diBase As DirectoryInfo
        ' Only *.dwg files directly in this folder become library entries; GetFiles with a pattern
        ' does not search subfolders.
        diBase = New DirectoryInfo(My.Settings.BlockPath)

        ' Initialize Parameters for block processing
        doc.SendStringToExecute(Chr(27), True, False, False)
        ' Together with the escape just before, this cancels any command in progress so the queued
        ' LISP calls start at a clean prompt; SendStringToExecute queues them rather than running
        ' them inside this handler.
        doc.SendStringToExecute(Chr(27), True, False, False)
        doc.SendStringToExecute("(command ""annoautoscale"" ""4"") ", True, False, False)  ' Use the current scale to annotate
        doc.SendStringToExecute("(command ""annoallvisible"" ""1"") ", True, False, False)  ' Display all annotative objects


        ' Add the active drawing.
        Dim NewFileSpec As FileSpecification
        ' Entry 0 is the active drawing; the label-edit switch and the context menu both rely on
        ' index 0 meaning the current document.
        NewFileSpec = New FileSpecification(dm.MdiActiveDocument.Name)
        Me.ToolStripComboBoxBlockLibraries.Items.Add(NewFileSpec)

        For Each fiNow As FileInfo In diBase.GetFiles("*.dwg")
            NewFileSpec = New FileSpecification(fiNow.FullName)
            Me.ToolStripComboBoxBlockLibraries.Items.Add(NewFileSpec)
        Next fiNow
        ' Setting the selection raises SelectedIndexChanged, which loads the list;
        ' ShowBlockLibrary then sets the same title text again.
        Me.ToolStripComboBoxBlockLibraries.SelectedItem = Me.ToolStripComboBoxBlockLibraries.Items.Item(0)
        Me.Text = "Display Blocks - " & CType(Me.ToolStripComboBoxBlockLibraries.Items.Item(0), FileSpecification).FullName
    End Sub

    ''' <summary>
    ''' Returns the inner text of a setting's XML value; a missing setting yields an empty string,
    ''' which then overwrites that setting's default in the load handler.
    ''' </summary>
    Private Function GetXMLValue(ByVal Section As ClientSettingsSection, ByVal VariableName As String) As String
        Dim element As SettingElement = Section.Settings.[Get](VariableName)
        If element IsNot Nothing Then
            ' ValueXml is the setting's value element, so InnerText is its raw text without any
            ' type conversion.
            Return element.Value.ValueXml.InnerText
        Else
            Return ""
        End If
    End Function

    ' Handler to check whether the most recent command was 'BLOCKICON'
    Public Sub eventHandlerCommandEnded(ByVal sender As Object, ByVal eArgs As CommandEventArgs)
        ' List the commands called in this handler
        Select Case eArgs.GlobalCommandName.ToUpper
            ' BLOCKICON and REGEN are the commands this form issues; both branches, like Case
            ' Else, take no action.
            Case "BLOCKICON"
            Case "REGEN"
            Case Else
                ' Ignore
        End Select
    End Sub
#End Region

#Region "Main Procedures & Functions"

    ''' <summary>
    ''' Rebuilds the list view and both image lists from the block table of sourceFileName, adding
    ''' one item per named definition through ReturnLVI. The active drawing is read from memory, any
    ''' other file from disk. Errors are written to the command line and leave whatever items were
    ''' already added.
    ''' </summary>
    Private Sub ShowBlockLibrary(ByVal sourceFileName As String)
        Me.Text = "Display Blocks - " & sourceFileName
        ' Counts the definitions added; shown in the status bar once layout resumes.
        Dim iNowIndex As Integer = 0
        Try
            ' Clear the block names list view.
            Me.ListViewBlockLibrary.Items.Clear()

            ' Clear the image list used for the list view.
            Me.ImageListLarge.Images.Clear()
            Me.ImageListSmall.Images.Clear()

            ' Suspend the layout to prevent flickering during the update.
            Me.ListViewBlockLibrary.SuspendLayout()
            ' Use a using block to make sure the new database object gets 
            ' properly disposed.
            Dim ThisDb As Database
            ' Built with no default drawing content and no associated document, as ReadDwgFile
            ' requires.
            ThisDb = New Database(False, True)
            Using ThisDb
                ' Read the hidden drawing database
                ' or use current active document
                If sourceFileName = dm.MdiActiveDocument.Name Then
                    ' The open document's database is used so unsaved changes, such as freshly
                    ' converted blocks, show up in the list.
                    ThisDb = dm.MdiActiveDocument.Database
                Else
                    ' Opened with read sharing and code page conversion allowed; the last argument
                    ' is an empty password.
                    ThisDb.ReadDwgFile(sourceFileName, FileShare.Read, True, "")
                End If

                Dim trans As Transaction
                trans = ThisDb.TransactionManager.StartTransaction
                Using trans
                    Try

                        ' Access the block table
                        Dim blkTbl As BlockTable
                        ' GetObject through the transaction manager joins the transaction started
                        ' just above.
                        blkTbl = CType(ThisDb.TransactionManager.GetObject(ThisDb.BlockTableId, OpenMode.ForRead, False), BlockTable)
                        For Each oNow As ObjectId In blkTbl
                            ' Skip the block table record if it is anonymous
                            ' or is a layout
                            Dim btr As BlockTableRecord
                            btr = CType(ThisDb.TransactionManager.GetObject(oNow, OpenMode.ForRead, False), BlockTableRecord)
                            ' Layout records such as model and paper space, and anonymous blocks,
                            ' are not listed, so only named definitions appear.
                            If btr.IsAnonymous OrElse btr.IsLayout Then
                                btr.Dispose()
                                Continue For
                            End If
                            Dim newBlock As BlockTableRecord
                            ' Opened again through the transaction itself; this is the object
                            ' handed to ReturnLVI.
                            newBlock = CType(trans.GetObject(oNow, OpenMode.ForRead), BlockTableRecord)
                            Me.ListViewBlockLibrary.Items.Add(ReturnLVI(Me, newBlock))
                            iNowIndex += 1
                            btr.Dispose()
                        Next
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception

                        ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                        ed.WriteMessage(vbLf & "Error during blocks display transaction: " & ex.Message)
                    Catch ex As System.Exception

                        ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                        ed.WriteMessage(vbLf & "Error during blocks display transaction: " & ex.Message)
                    Finally
                        ' Commit runs even after an error; nothing was opened for write, so it
                        ' only ends the transaction.
                        trans.Commit()
                    End Try
                End Using
            End Using
            ' Report the number of block definitions displayed.
            ed.WriteMessage(vbLf & "Displaying " & Me.ListViewBlockLibrary.Items.Count.ToString & " block definitions from " & sourceFileName & vbLf)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during blocks display: " & ex.Message)
        Catch ex As System.Exception

            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during blocks display: " & ex.Message)
        End Try
        ' Runs whether or not loading failed, so the list view never stays suspended.
        Me.ListViewBlockLibrary.ResumeLayout(False)
        Me.ListViewBlockLibrary.PerformLayout()

        ToolStripStatusLabel1.Text = "Found " & iNowIndex.ToString & " blocks."
    End Sub

    ''' <summary>
    ''' Clones each checked item's definition from the selected library file into the current
    ''' drawing, looking names up by the item's Text. Names missing from the source are skipped
    ''' without a message, and Replace cloning overwrites any same-named definition already in the
    ''' current drawing.
    ''' </summary>
    Private Sub CopyBlocksLocal()
        ' Get the list of block items selected
        ' Copy the blocks selected, replacing any existing definitions
        ' of the same name.
        Dim sogBlocks As String = CType(Me.ToolStripComboBoxBlockLibraries.SelectedItem, FileSpecification).FullName
        ed.WriteMessage(vbLf)
        ' The clone writes into the current drawing, so its document is locked for the whole copy.
        Using lockDoc As DocumentLock = doc.LockDocument()
            Using sourceDb As Database = New Database(False, True)
                ' The file is read again from disk, so changes saved to the library since the list
                ' was loaded are picked up.
                sourceDb.ReadDwgFile(sogBlocks, FileShare.Read, True, "")
                Using trans As Transaction = sourceDb.TransactionManager.StartTransaction()
                    Try
                        Dim acBlkTbl As BlockTable
                        Dim acObjIdColl As ObjectIdCollection
                        ' Opened read-only; the source file is never written and Commit only
                        ' closes the transaction.
                        acBlkTbl = trans.GetObject(sourceDb.BlockTableId, OpenMode.ForRead, False)
                        For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.CheckedItems
                            If acBlkTbl.Has(lviItem.Text) Then
                                Dim idRec As ObjectId
                                idRec = acBlkTbl(lviItem.Text)

                                ' Copy block from the source drawing to the current drawing
                                Dim acIdMap As IdMapping
                                ' A fresh mapping and id collection per block means each
                                ' definition is cloned in its own call; because the catch sits
                                ' outside the loop, an error stops the remaining checked items.
                                acIdMap = New IdMapping()
                                acObjIdColl = New ObjectIdCollection()
                                acObjIdColl.Add(idRec)
                                ' Passing the destination block table id makes the clones owned by
                                ' that table, i.e. new block definitions; objects they depend on,
                                ' such as nested definitions, are carried across too.
                                sourceDb.WblockCloneObjects(acObjIdColl, db.BlockTableId, _
                                       acIdMap, DuplicateRecordCloning.Replace, False)
                                ed.WriteMessage("Copied Block named " & lviItem.Text & " in " & _
                                    Me.ToolStripComboBoxBlockLibraries.SelectedItem.ToString & " locally." & vbLf)
                            End If
                        Next
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                        ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
                    Catch ex As System.Exception
                        ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                        ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
                    Finally
                        trans.Commit()
                    End Try
                End Using
            End Using
        End Using
        ed.WriteMessage("Finished." & vbLf)
    End Sub

    ''' <summary>
    ''' Deletes the model space references whose names are keys of slBlockNames, then erases each of
    ''' those definitions, all in one transaction on the current drawing. getCheckedBlocks must have
    ''' run first to fill slBlockNames. Only model space is scanned, so references placed elsewhere
    ''' are not touched.
    ''' </summary>
    Private Sub RemoveBlockDefinitionsAndReferences()
        ' Working through the block names passed in...
        ' Find the block definition. Delete it. Then, delete each block reference
        ' this can be easier performed by accessing the block definition and 
        ' erasing all it's references after erasing the reference to the block definition.
        ' Use of the ModelSpace block references seems to work too!
        Dim iRefCount As Integer = 0
        Try
            ' Lock the document
            Using lockDoc As DocumentLock = doc.LockDocument()
                Using trGood As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        ' Open the Block table for write
                        Dim BlkTbl As BlockTable
                        BlkTbl = trGood.GetObject(db.BlockTableId, OpenMode.ForWrite, False)
                        ' Open the Block table record Model space for write
                        Dim BlkTblRec As BlockTableRecord
                        BlkTblRec = trGood.GetObject(BlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                        If Not BlkTblRec.IsFromExternalReference Or _
                            Not BlkTblRec.IsLayout Then
                            ' Step through each entity found in this block and its references
                            Dim entEnum As IEnumerator = BlkTblRec.GetEnumerator()
                            ' Walks the model space entity ids; each entity is opened for write
                            ' because a matching reference is erased in place.
                            entEnum.Reset()
                            While entEnum.MoveNext
                                Dim objId As ObjectId = CType(entEnum.Current, ObjectId)
                                ' Open the entity
                                Dim ent As Entity
                                ent = trGood.GetObject(objId, OpenMode.ForWrite)
                                ' Is this entity a block reference?
                                If TypeOf ent Is BlockReference Then
                                    Dim BlkRef As BlockReference
                                    BlkRef = trGood.GetObject(ent.ObjectId, OpenMode.ForWrite)
                                    ' The lookup uses the SortedList's own comparer, not Option
                                    ' Compare Text, so the reference name must match the stored
                                    ' Tag exactly, case included.
                                    If slBlockNames.Contains(BlkRef.Name) Then ' Is the blockName of interest?
                                        ed.WriteMessage(vbLf & "Block Name = " & BlkRef.Name & vbLf)
                                        ' Erase the entity which is the blockreference itself
                                        iRefCount += 1
                                        ent.Erase()
                                    End If
                                End If
                            End While
                            ' Look up the block definition name
                            Dim s As IDictionaryEnumerator = slBlockNames.GetEnumerator
                            ' Erases each listed definition after its references are gone. A key
                            ' absent from the block table makes Item throw; the Finally still
                            ' commits what was done, and the outer catch reports the error instead
                            ' of the removal count.
                            While s.MoveNext
                                Dim s1 As DictionaryEntry
                                s1 = s.Current
                                Dim BlkTblRcd As BlockTableRecord
                                ' Keys are the items' Tag values, i.e. the definition names, not
                                ' any edited Text.
                                BlkTblRcd = trGood.GetObject(BlkTbl.Item(s1.Key), OpenMode.ForWrite)
                                BlkTblRcd.Erase()
                                BlkTblRcd.Dispose()
                            End While
                            ' Flushes queued graphics and updates the screen so the erased
                            ' references disappear from view.
                            doc.TransactionManager.EnableGraphicsFlush(True)
                            doc.TransactionManager.QueueForGraphicsFlush()
                            doc.TransactionManager.FlushGraphics()
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.UpdateScreen()
                        End If
                    Finally
                        ' Commit the transaction
                        trGood.Commit()
                    End Try
                End Using
                ' Update the screen
                ed.WriteMessage(vbLf & "Block References = " & iRefCount.ToString & " removed." & vbLf)
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
        Catch ex As System.Exception
            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts each listed block from the first model space reference found for its name. The
    ''' reference is moved to the origin, given the rotation and scale from its list item, and
    ''' exploded; the pieces fill a new definition named after the item's Text, or the old name if
    ''' Text is blank. The old definition is erased when the name is unchanged or SaveOriginalBlocks
    ''' is False, and new names go to BLOCKICON in batches. slBlockNames must be filled by
    ''' getCheckedBlocks beforehand.
    ''' </summary>
    Private Sub ExplodeAndScaleBlockReferences(ByVal SaveOriginalBlocks As Boolean)
        ' Working through the block names passed in...
        ' Find the definitions in the current drawing. Read there scale and Rotation
        ' Read the block reference. If found then apply the scale and rotation to this reference
        ' Explode the reference.
        ' Read the new block name and read the Scale and rotation as per the block name.
        ' Repeat to identify each new name to read its scale and rotation
        ' Perform a second pass. Open each block reference.
        ' Find the block definition. Delete it. Then, delete each block reference
        ' this can be easier performed by accessing the block definition and 
        ' erasing all it's references after erasing the reference to the block definition.
        ' Use of the ModelSpace block references seems to work too!
        Dim iRefCount As Integer = 0
        ' Applied only when the list column holds something other than Graphics; otherwise the
        ' reference keeps its own scale or rotation.
        Dim dScale As Double = 1
        Dim dRotation As Double = 0
        ' Accumulates comma-terminated new names for BLOCKICON; it is sent whenever it passes 2000
        ' characters and once more after the loop.
        Dim sNew As String = ""

        Try
            ' Lock the document
            Using lockDoc As DocumentLock = doc.LockDocument()
                Using trGood As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        ' Open the Block table for write
                        Dim BlkTbl As BlockTable
                        BlkTbl = trGood.GetObject(db.BlockTableId, OpenMode.ForWrite, False)
                        ' Open the Block table record Model space for write
                        Dim BlkTblRec As BlockTableRecord
                        BlkTblRec = trGood.GetObject(BlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                        If Not BlkTblRec.IsFromExternalReference Or _
                            Not BlkTblRec.IsLayout Then
                            ' Step through each entity found in this block and its references
                            Dim entEnum As IEnumerator = BlkTblRec.GetEnumerator()
                            entEnum.Reset()
                            While entEnum.MoveNext
                                Dim objId As ObjectId = CType(entEnum.Current, ObjectId)
                                ' Open the entity
                                Dim ent As Entity
                                ent = trGood.GetObject(objId, OpenMode.ForWrite)
                                Dim NewName As String
                                ' Is this entity a block reference?
                                If TypeOf ent Is BlockReference Then
                                    Dim BlkRef As BlockReference
                                    BlkRef = trGood.GetObject(ent.ObjectId, OpenMode.ForWrite)
                                    Try
                                        If slBlockNames.Contains(BlkRef.Name) Then ' Is the blockName of interest?
                                            ed.WriteMessage(vbLf & "Block Name = " & BlkRef.Name & vbLf)
                                            ' The stored value is the list item index. Removing
                                            ' the key straight after means later references with
                                            ' the same name are skipped, so each block is
                                            ' converted from one reference only.
                                            Dim lvi As ListViewItem = ListViewBlockLibrary.Items.Item(slBlockNames.Item(BlkRef.Name))
                                            slBlockNames.Remove(BlkRef.Name)
                                            iRefCount += 1
                                            NewName = Trim(lvi.Text)
                                            ' A blank Text falls back to the reference name, e.g.
                                            ' "  " on a reference named Door gives Door, which
                                            ' then counts as an unchanged name below.
                                            If NewName = "" Then NewName = Trim(BlkRef.Name)
                                            ' With the reference at the origin, the exploded
                                            ' pieces are the old definition's geometry rotated and
                                            ' scaled about its base point, which becomes the new
                                            ' definition's base point.
                                            BlkRef.Position = New Point3d(0, 0, 0)

                                            ' Column 5 holds degrees. Val reads the leading
                                            ' number, e.g. "90" gives 90, stored as 90 × π / 180 ≈
                                            ' 1.5708 radians. The Graphics test is
                                            ' case-insensitive under Option Compare Text.
                                            If "Graphics" <> lvi.SubItems(5).Text Then
                                                Try
                                                    dRotation = Val(lvi.SubItems(5).Text)
                                                Catch
                                                    ed.WriteMessage(vbLf & "Rotation error. Reset to 0.")
                                                    dRotation = 0
                                                End Try
                                                BlkRef.Rotation = dRotation * Math.PI / 180
                                            End If
                                            ' Column 4 is one factor applied equally on X, Y and
                                            ' Z, e.g. "2.5" gives Scale3d(2.5, 2.5, 2.5).
                                            If lvi.SubItems(4).Text <> "Graphics" Then
                                                Try
                                                    dScale = Val(lvi.SubItems(4).Text)
                                                Catch
                                                    ed.WriteMessage(vbLf & "Scale error. Reset to 1.")
                                                    dScale = 1
                                                End Try
                                                BlkRef.ScaleFactors = New Scale3d(dScale, dScale, dScale)
                                            End If

                                            ' This block reference is of interest
                                            ' Explode the block reference into temporary storage
                                            Dim BlockCollection As New DBObjectCollection
                                            ' Explode applies the reference's position, rotation
                                            ' and scale set above, so the resulting entities
                                            ' already carry the new size and orientation; they are
                                            ' not yet part of any database.
                                            ent.Explode(BlockCollection)


                                            ' The old definition is erased when the new one reuses
                                            ' its name, or when originals are not kept; with
                                            ' originals kept and a new name, both definitions
                                            ' remain.
                                            If Trim(BlkRef.Name) = Trim(NewName) Or Not (SaveOriginalBlocks) Then                           ' Delete the old block and all its references
                                                ' Replace the current block by deleting it first
                                                Dim BlkTblRcd As BlockTableRecord
                                                BlkTblRcd = trGood.GetObject(BlkTbl.Item(BlkRef.Name), OpenMode.ForWrite)
                                                BlkTblRcd.Erase()
                                            End If
                                            ' Create an empty block 
                                            Dim newBlock As New BlockTableRecord
                                            newBlock.Name = NewName
                                            If lvi.SubItems(1).Text.ToLower = "true" Then
                                                newBlock.Annotative() = AnnotativeStates.False
                                            Else
                                                newBlock.Annotative() = AnnotativeStates.True
                                            End If
                                            ' Then add this new block to the block table and transaction
                                            BlkTbl.Add(newBlock)
                                            ' The record is added to the block table and
                                            ' registered with the transaction before any entities
                                            ' are appended to it.
                                            trGood.AddNewlyCreatedDBObject(newBlock, True)

                                            ' Insert the explosion of the original block into the blank block
                                            ' Add the exploded entities to the box block
                                            Dim blockEntity As Entity
                                            For Each blockEntity In BlockCollection
                                                ' Each exploded entity is appended to the new
                                                ' definition and registered so it is committed along
                                                ' with it.
                                                newBlock.AppendEntity(blockEntity)
                                                trGood.AddNewlyCreatedDBObject(blockEntity, True)
                                            Next
                                            ' Change the listView name
                                            lvi.Tag = newBlock.Name
                                            ' Erase the old blockreference
                                            ent.Erase()
                                            ' Tag has just been set to the new name, so later
                                            ' actions on this item look up the new definition.
                                            sNew &= Trim(newBlock.Name) & ","
                                            ' Batching keeps each BLOCKICON command line bounded;
                                            ' the trailing comma is cut before sending, e.g.
                                            ' "A,B," goes out as "A,B".
                                            If Len(sNew) > 2000 Then
                                                CreateBlockIcon(sNew.Substring(0, Len(sNew) - 1))
                                                sNew = ""
                                            End If
                                        End If

                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                        ' Errors from touching an already erased object are
                                        ' silent; any other failure is reported, and the loop
                                        ' continues with the next entity.
                                        If ex.ErrorStatus <> Autodesk.AutoCAD.Runtime.ErrorStatus.WasErased Then
                                            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                                            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
                                        End If
                                    Catch ex As System.Exception

                                        ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                                        ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
                                    End Try
                                End If
                            End While   ' Go back around for further block references

                            doc.TransactionManager.EnableGraphicsFlush(True)
                            doc.TransactionManager.QueueForGraphicsFlush()
                            doc.TransactionManager.FlushGraphics()
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.UpdateScreen()

                        End If
                        ' Sends the final partial batch; a single leftover name has no comma, so
                        ' it takes CreateBlockIcon's single-name preview path rather than the
                        ' batch command.
                        If sNew <> "" Then
                            CreateBlockIcon(sNew.Substring(0, Len(sNew) - 1))
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                        ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
                    Catch ex As System.Exception
                        ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                        ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
                    Finally
                        ' Commit the transaction
                        trGood.Commit()
                    End Try
                End Using
                ' Update the screen
                ed.WriteMessage(vbLf & "Block References = " & iRefCount.ToString & vbLf)

            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
        Catch ex As System.Exception
            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Given a comma-separated list, passes one BLOCKICON command for all the names to
    ''' InvokeCommand and returns Nothing. Given a single name, returns that definition's
    ''' PreviewIcon from the current drawing and requests BLOCKICON first when no preview exists, so
    ''' the returned bitmap may still be Nothing.
    ''' </summary>
    Public Function CreateBlockIcon(ByVal BlockName As String) As System.Drawing.Bitmap

        ' Create an empty Bitmap object
        Dim iconDraw As System.Drawing.Bitmap = Nothing
        ' Static, so it survives between calls and holds the last name handled; a definition with
        ' no preview triggers BLOCKICON only when its name differs from the previous call's.
        Static BlockNameSaved As String = ""

        ' A comma list of names is passed to BLOCKICON as a whole, and no bitmap is returned.
        If BlockName.Contains(",") Then
            InvokeCommand("_.BLOCKICON " & BlockName & vbLf)
            BlockNameSaved = BlockName
            Return iconDraw
        End If


        ' Use the BlocKTableRecord IconPreview property
        Using blktr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
            Try
                Dim BlkTbl As BlockTable
                Dim btrid As ObjectId
                Dim blktrEd As BlockTableRecord
                BlkTbl = blktr.GetObject(db.BlockTableId, OpenMode.ForRead)
                btrid = BlkTbl.Item(BlockName)
                blktrEd = blktr.GetObject(btrid, OpenMode.ForRead)
                If blktrEd.PreviewIcon Is Nothing Then
                    If BlockNameSaved <> BlockName Then
                        InvokeCommand("_.BLOCKICON " & blktrEd.Name & vbLf)
                    End If
                End If
                iconDraw = blktrEd.PreviewIcon
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Catch ex As System.Exception
            Finally
                blktr.Commit()
            End Try
        End Using
        BlockNameSaved = BlockName
        Return iconDraw

    End Function

    ''' <summary>
    ''' Fills slBlockNames with each checked item's Tag mapped to its list index. Returns True when
    ''' any checked item's trimmed Text differs from its Tag, meaning a rename is requested; under
    ''' Option Compare Text a change of case alone does not count. Two checked items with the same
    ''' Tag make Add throw, and nothing here catches it.
    ''' </summary>
    Private Function getCheckedBlocks() As Boolean
        ' Get the block name list and generate the list of blocks in a list
        ' used for subsequent processing.
        getCheckedBlocks = False
        slBlockNames = New SortedList
        For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.CheckedItems
            If Trim(lviItem.Text) <> Trim(CType(lviItem.Tag, String)) Then
                getCheckedBlocks = True ' Need to rename the source blocks
            End If
            slBlockNames.Add(lviItem.Tag, lviItem.Index)
        Next
    End Function

    ''' <summary>
    ''' Places one reference of each checked definition, looked up by Tag so the existing names are
    ''' used, into model space in a grid 15 columns wide. Cells are sized by the largest extents
    ''' among them, and Showblocks then sets the scales and zooms.
    ''' </summary>
    Private Sub LayoutSelectedBlocks()
        ' Layout each checked block in a grid layout in the current drawing
        ' All objects layed out are the old original block definitions
        ' Calculate the maximum boundaries used by any one block
        Dim dLastX As Double = 0
        Dim dLastY As Double = 0

        Dim acTransMgr As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
        Try
            Using acTrans As Transaction = acTransMgr.StartTransaction
                Dim BlkTbl As BlockTable
                BlkTbl = acTransMgr.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.CheckedItems
                    If BlkTbl.Has(lviItem.Tag) Then
                        Dim idBlockRec As ObjectId
                        idBlockRec = BlkTbl(lviItem.Tag)
                        Dim BlckRef As New BlockReference(New Point3d(0, 0, 0), idBlockRec)
                        Try
                            ' Bounds is measured on a temporary reference at the origin that is
                            ' never added to the database; when Bounds has no value, reading Value
                            ' throws and that block is left out of the cell size.
                            Dim dNextX As Double = Math.Abs(BlckRef.Bounds.Value.MaxPoint.X - BlckRef.Bounds.Value.MinPoint.X)
                            Dim dNextY As Double = Math.Abs(BlckRef.Bounds.Value.MaxPoint.Y - BlckRef.Bounds.Value.MinPoint.Y)
                            If dNextX > dLastX Then dLastX = dNextX
                            If dNextY > dLastY Then dLastY = dNextY
                        Catch  ' problem reading bounds - skip
                        End Try
                        BlckRef.Dispose()
                    End If
                Next
            End Using

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
        Catch ex As System.Exception

            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
        End Try

        ' Cell size is the largest extent plus 1 %, truncated, then raised by 1, e.g. a widest
        ' block of 12.3 gives 12.423, then 12, then 13. With no measurable block both sizes go
        ' from 0 to 1.
        dLastX = dLastX * 1.01
        dLastY = dLastY * 1.01

        dLastX = Int(dLastX) + 1
        dLastY = Int(dLastY) + 1

        ' Layout each checked block in a grid layout in the current drawing
        Dim NumberAcross As Integer = 0 'The first block reference inserted should have NumberAcross = 0
        ' Each placement moves X right by one cell width. After the 15th block in a row, X returns
        ' to 0 and Y rises by one cell height, so the 16th block lands at (0, cell height).
        Dim InsertPt As New Point3d(0, 0, 0)
        Try
            Using lockDoc As DocumentLock = doc.LockDocument()
                ' Appending to model space changes the current drawing, so this write transaction
                ' runs under the document lock.
                Using trGood As Transaction = acTransMgr.StartTransaction()
                    Dim BlkTbl As BlockTable
                    BlkTbl = acTransMgr.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                    ' Open the Block table record Model space for write
                    Dim BlkTblRec As BlockTableRecord
                    ' Checked names missing from the current drawing's table are skipped by the
                    ' Has test below.
                    BlkTblRec = trGood.GetObject(BlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.CheckedItems
                        If BlkTbl.Has(lviItem.Tag) Then
                            ' Add a reference to this block
                            Dim idbtr As ObjectId
                            idbtr = BlkTbl(lviItem.Tag)
                            ' Create a new Blockreference that inserts the new block   
                            Dim acBlkRef As New BlockReference(InsertPt, idbtr)
                            ' Add it to the MS and to the transactions database
                            BlkTblRec.AppendEntity(acBlkRef)
                            trGood.AddNewlyCreatedDBObject(acBlkRef, True)
                            ' A pending rename is only reported here; the placed reference still
                            ' uses the definition named by Tag.
                            If Trim(lviItem.Text) <> Trim(CType(lviItem.Tag, String)) Then
                                ed.WriteMessage("Placed Block named " & lviItem.Tag & ", to be renamed " & lviItem.Text & vbLf)
                            Else
                                ed.WriteMessage("Placed Block named " & lviItem.Tag & vbLf)
                            End If
                            ' Dispose of the blockreference
                            acBlkRef.Dispose()
                            ' Set-up the next insert value
                            NumberAcross += 1
                            If NumberAcross = 15 Then
                                NumberAcross = 0
                                InsertPt = New Point3d(0, InsertPt.Y + dLastY, 0)
                            Else
                                InsertPt = New Point3d(InsertPt.X + dLastX, InsertPt.Y, 0)
                            End If

                        End If
                    Next
                    ' If an error is thrown before this Commit, disposing the transaction aborts
                    ' it, so no references from this run remain.
                    trGood.Commit()
                End Using


            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
        Catch ex As System.Exception

            ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ed.WriteMessage(vbLf & "Error during block reference locate: " & ex.Message)
        End Try
        ' Reset the annotation scales and zoom to the extents
        Showblocks(doc)
    End Sub

    ''' <summary>
    ''' After two escapes, queues cannoscale once for each configured scale, then a zoom to extents.
    ''' Each scale is the part of its setting before the first apostrophe, trimmed and inserted
    ''' unquoted, e.g. "abc ' note" becomes abc; a setting without an apostrophe is used whole.
    ''' </summary>
    Private Sub Showblocks(ByVal doc As Autodesk.AutoCAD.ApplicationServices.Document)
        ' Reset the annotation scales listing
        doc.SendStringToExecute(Chr(27), True, False, False)
        doc.SendStringToExecute(Chr(27), True, False, False)
        doc.SendStringToExecute("(command ""cannoscale"" " & My.Settings.S1.Split("'"c)(0).Trim & " )", True, False, False)    'Set the annotation settings
        doc.SendStringToExecute("(command ""cannoscale"" " & My.Settings.S2.Split("'"c)(0).Trim & " )", True, False, False)    'Set the annotation settings
        doc.SendStringToExecute("(command ""zoom"" ""extents"") ", True, False, False)  ' Set zoom extents
    End Sub
#End Region

#Region "Event Code"

    ''' <summary>
    ''' Gives the four view items radio-button behaviour: only the clicked item stays checked, and
    ''' its Name selects the list view's View mode.
    ''' </summary>
    Private Sub ToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles LargeIconToolStripMenuItem.Click, _
            SmallIconToolStripMenuItem.Click, _
            DetailsToolStripMenuItem.Click, _
            ListToolStripMenuItem.Click

        For Each tsMenu As ToolStripMenuItem In Me.ViewToolStripMenuItem.DropDownItems

            If Not tsMenu Is sender Then
                tsMenu.Checked = False
            Else
                ' Check the ToolStripMenuItem(Menu Entry)
                ' ... that was just clicked.
                tsMenu.Checked = True
            End If
        Next

        ' Set the view state.
        Dim tag As String = CType(sender, System.Windows.Forms.ToolStripMenuItem).Name
        Select Case tag
            Case Me.SmallIconToolStripMenuItem.Name
                Me.ListViewBlockLibrary.View = System.Windows.Forms.View.SmallIcon
            Case Me.LargeIconToolStripMenuItem.Name
                Me.ListViewBlockLibrary.View = System.Windows.Forms.View.LargeIcon
            Case Me.DetailsToolStripMenuItem.Name
                Me.ListViewBlockLibrary.View = System.Windows.Forms.View.Details
            Case Me.ListToolStripMenuItem.Name
                Me.ListViewBlockLibrary.View = System.Windows.Forms.View.List
        End Select
    End Sub

    ''' <summary>
    ''' Loads the chosen library and allows label editing, i.e. renaming through Text, only for
    ''' entry 0, the active drawing, which matches the context menu offering rename-dependent
    ''' actions only there. Regen runs afterwards.
    ''' </summary>
    Private Sub ToolStripComboBoxBlockLibraries_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ToolStripComboBoxBlockLibraries.SelectedIndexChanged

        ShowBlockLibrary(CType(Me.ToolStripComboBoxBlockLibraries.SelectedItem, FileSpecification).FullName)
        If Me.ToolStripComboBoxBlockLibraries.SelectedIndex = 0 Then
            Me.ListViewBlockLibrary.LabelEdit = True
        Else
            Me.ListViewBlockLibrary.LabelEdit = False
        End If
        Regen()
    End Sub

    ''' <summary>
    ''' The context menu offers this action only when an external library, not entry 0, is selected.
    ''' </summary>
    Private Sub ToolStripMenuItemCopyLocal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemCopyLocal.Click
        If Me.ListViewBlockLibrary.CheckedItems.Count = 0 Then
            ShowAlertDialog("No Blocks checked to process!")
        Else
            CopyBlocksLocal()
        End If
    End Sub

    ''' <summary>
    ''' The chosen file is appended even if it is already listed; selecting it raises
    ''' SelectedIndexChanged, which loads it.
    ''' </summary>
    Private Sub ToolStripMenuItemAddDWG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemAddDWG.Click
        With OpenFileDialog1
            .Title = "Locate Drawing/Block Library"
            If .ShowDialog = DialogResult.OK Then
                Dim NewFileSpec As FileSpecification
                NewFileSpec = New FileSpecification(.FileName)
                Dim intIndex As Integer = Me.ToolStripComboBoxBlockLibraries.Items.Add(NewFileSpec)
                Me.ToolStripComboBoxBlockLibraries.SelectedIndex = intIndex
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reloads the selected library's list without touching label editing or calling Regen.
    ''' </summary>
    Private Sub RefreshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshToolStripMenuItem.Click
        ShowBlockLibrary(CType(Me.ToolStripComboBoxBlockLibraries.SelectedItem, FileSpecification).FullName)
    End Sub

    ''' <summary>
    ''' The editor is shown modally, so this form waits until it closes; nothing is passed to it
    ''' here.
    ''' </summary>
    Private Sub ToolStripMenuItemEditBlocks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemEditSelected.Click
        ' Edit the chosen blocks before conversion
        If Me.ListViewBlockLibrary.CheckedItems.Count = 0 Then
            ShowAlertDialog("No Blocks checked to process!")
            Exit Sub
        End If

        Dim frmNow As frmEditBlocks
        frmNow = New frmEditBlocks
        frmNow.ShowDialog()
    End Sub

    ''' <summary>
    ''' Entry 0, the active drawing, shows the actions that change the current drawing; any other
    ''' library shows only the local copy.
    ''' </summary>
    Private Sub ContextMenuStripListView_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripListView.Opening
        If Me.ToolStripComboBoxBlockLibraries.SelectedIndex = 0 Then
            Me.ToolStripMenuItemCopyLocal.Visible = False
            Me.ToolStripMenuItemLayoutSelected.Visible = True
            Me.ToolStripMenuItemConvertSelected.Visible = True
            Me.ToolStripMenuItemCreateBlockIcons.Visible = True
            Me.ToolStripMenuItemEditSelected.Visible = True
            Me.ToolStripMenuItemDeleteChecked.Visible = True
            Me.ToolStripSeparatorBottom.Visible = True
            Me.ToolStripSeparatorMiddle.Visible = True
        Else
            Me.ToolStripMenuItemCopyLocal.Visible = True
            Me.ToolStripMenuItemLayoutSelected.Visible = False
            Me.ToolStripMenuItemConvertSelected.Visible = False
            Me.ToolStripMenuItemCreateBlockIcons.Visible = False
            Me.ToolStripMenuItemEditSelected.Visible = False
            Me.ToolStripMenuItemDeleteChecked.Visible = False
            Me.ToolStripSeparatorBottom.Visible = False
            Me.ToolStripSeparatorMiddle.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sends the checked items' Tag names to CreateBlockIcon in comma-separated batches of just
    ''' over 2000 characters; a lone final name goes through the single-name preview path.
    ''' </summary>
    Private Sub ToolStripMenuItemCreateBlockIcons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemCreateBlockIcons.Click


        Dim CreateBlockIconNames As String = ""
        For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.CheckedItems
            CreateBlockIconNames = CreateBlockIconNames & Trim(CType(lviItem.Tag, String)) & ","
            If Len(CreateBlockIconNames) > 2000 Then
                CreateBlockIcon(CreateBlockIconNames.Substring(0, Len(CreateBlockIconNames) - 1))
                CreateBlockIconNames = ""
            End If
        Next

        If CreateBlockIconNames <> "" Then
            CreateBlockIcon(CreateBlockIconNames.Substring(0, Len(CreateBlockIconNames) - 1))
        End If

    End Sub

    ''' <summary>
    ''' getCheckedBlocks must run first to build slBlockNames, and its rename result is ignored.
    ''' Afterwards an item is removed only when its definition truly no longer exists, so a failed
    ''' erase leaves it listed.
    ''' </summary>
    Private Sub ToolStripMenuItemRemoveChecked_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemDeleteChecked.Click
        getCheckedBlocks()

        RemoveBlockDefinitionsAndReferences()
        ' Remove list of items as they no longer exist
        Dim rli As ListViewItem

        For Each rli In Me.ListViewBlockLibrary.CheckedItems
            If Not BlockDefinitionExists(CType(rli.Tag, String)) Then rli.Remove()
        Next
    End Sub

    ''' <summary>
    ''' IsErased is tested as well, so an erased record still present in the table counts as
    ''' missing.
    ''' </summary>
    Private Function BlockDefinitionExists(ByVal BlockName As String) As Boolean
        Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
            Dim BlkTbl As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            BlockDefinitionExists = BlkTbl.Has(BlockName) AndAlso Not BlkTbl(BlockName).IsErased
            tr.Commit()
        End Using
    End Function

    ''' <summary>
    ''' getCheckedBlocks also fills slBlockNames, which the conversion needs, so it runs even when
    ''' nothing is renamed. Cancel at the prompt stops before anything changes.
    ''' </summary>
    Private Sub ToolStripMenuItemConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemConvertSelected.Click
        If Me.ListViewBlockLibrary.CheckedItems.Count = 0 Then
            ShowAlertDialog("No Blocks selected to process!")
            Exit Sub
        End If

        Dim bSaveOriginalBlocks As Boolean = False
        If getCheckedBlocks() = True Then
            Select Case MsgBox("Save the original block definitions too?", MsgBoxStyle.YesNoCancel, "Block(s) to be Renamed")
                Case vbCancel
                    Exit Sub
                Case vbYes
                    bSaveOriginalBlocks = True
                Case vbNo
                    bSaveOriginalBlocks = False
            End Select
        End If

        ExplodeAndScaleBlockReferences(bSaveOriginalBlocks)

        ' Keeping originals leaves both old and new definitions in the drawing, so the list is
        ' reloaded to show both.
        If bSaveOriginalBlocks Then ShowBlockLibrary(CType(Me.ToolStripComboBoxBlockLibraries.SelectedItem, FileSpecification).FullName)

    End Sub

    Private Sub ToolStripMenuItemLayoutSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemLayoutSelected.Click
        LayoutSelectedBlocks()
    End Sub

    ''' <summary>
    ''' Selects rather than checks; the processing actions read CheckedItems, so selecting alone
    ''' does not choose blocks for them.
    ''' </summary>
    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.Items
            lviItem.Selected = True
        Next
    End Sub

    Private Sub InverseSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InverseSelectionToolStripMenuItem.Click
        For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.Items
            lviItem.Selected = Not (lviItem.Selected)
        Next
    End Sub

    ''' <summary>
    ''' Uses the current pickfirst selection when there is one and clears it, otherwise prompts;
    ''' picked references check and select their list items.
    ''' </summary>
    Private Sub SelectGraphicsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectGraphicsToolStripMenuItem.Click
        Dim prSet As PromptSelectionResult
        prSet = ed.SelectImplied()
        ' SelectImplied reports Error when nothing is preselected, which triggers the prompt.
        If prSet.Status = PromptStatus.Error Then
            Dim prSelOptions As PromptSelectionOptions = New PromptSelectionOptions()
            prSelOptions.MessageForAdding = vbLf & "Select blocks(s) for processing: "
            prSet = ed.GetSelection(prSelOptions)
        Else
            ed.SetImpliedSelection(CType(Nothing, ObjectId()))
        End If
        If prSet.Status = PromptStatus.OK Then
            Me.ListViewBlockLibrary.SelectedItems.Clear()
            Dim ids As ObjectId() = prSet.Value.GetObjectIds()

            CheckbyGraphicsFindBlocks(doc, ids)
            ' TopItem can only be set in Details or List view, so icon views are switched to
            ' Details before scrolling.
            Select Case Me.ListViewBlockLibrary.View
                Case Windows.Forms.View.LargeIcon, Windows.Forms.View.SmallIcon
                    Me.ListViewBlockLibrary.View = Windows.Forms.View.Details
                Case Windows.Forms.View.List
            End Select

            Dim lvi As ListViewItem

            ' lvi stays Nothing when no matching item was selected, and no scrolling happens.
            If Me.ListViewBlockLibrary.SelectedItems.Count > 0 Then lvi = Me.ListViewBlockLibrary.SelectedItems.Item(0)

            If lvi Is Nothing Then
            Else
                Me.ListViewBlockLibrary.TopItem = lvi
                Me.ListViewBlockLibrary.TopItem = lvi ' Does not seem to work!! but does on second run!
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds slBlockNames from every list item with lower-cased Tag keys, so picked references
    ''' match regardless of case. It then checks and selects the item for each picked reference
    ''' whose name is listed, leaving earlier checks in place. Delete and convert rebuild the map
    ''' through getCheckedBlocks, so this version does not reach them.
    ''' </summary>
    Public Sub CheckbyGraphicsFindBlocks(ByVal doc As Document, ByVal objects() As ObjectId)

        ' Get the block name list and generate the list of blocks in a list
        ' used for subsequent processing.
        slBlockNames = New SortedList
        For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.Items
            ' Two tags that differ only in case collide here and make Add throw.
            slBlockNames.Add(lviItem.Tag.ToLower, lviItem.Index)
        Next


        Using trGood As Transaction = doc.TransactionManager.StartTransaction()
            Try
                ' Open the Block table for read
                Dim BlkTbl As BlockTable
                BlkTbl = trGood.GetObject(db.BlockTableId, OpenMode.ForRead, False)
                ' Open the Block table record Model space for read
                Dim BlkTblRec As BlockTableRecord
                BlkTblRec = trGood.GetObject(BlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                If Not BlkTblRec.IsFromExternalReference Or Not BlkTblRec.IsLayout Then
                    ' Step through each entity of interest
                    For Each ObjId As ObjectId In objects
                        ' Open each entity for read
                        Dim ent As Entity = CType(trGood.GetObject(ObjId, OpenMode.ForRead), Entity)
                        Dim dbc As New Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
                        If TypeOf ent Is BlockReference Then ' Is this entity a block reference?
                            Dim BlkRef As BlockReference = trGood.GetObject(ent.ObjectId, OpenMode.ForRead)
                            ' Non-block entities and unlisted block names in the selection are
                            ' passed over without a message.
                            If slBlockNames.Contains(BlkRef.Name.ToLower) Then
                                ' This block name is one of interest
                                ' Look for the block name in the list view, check and select it!
                                Me.ListViewBlockLibrary.Items.Item(slBlockNames.Item(BlkRef.Name.ToLower)).Checked = True
                                Me.ListViewBlockLibrary.Items.Item(slBlockNames.Item(BlkRef.Name.ToLower)).Selected = True
                                ed.WriteMessage(vbLf & "Block Name = " & BlkRef.Name & " found." & vbLf)
                            End If
                        End If
                    Next
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                ed.WriteMessage(vbLf & "Error during process blocks transaction: " & ex.Message)
            Catch ex As System.Exception
                ed.WriteMessage(vbLf & "Current scope is " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
                ed.WriteMessage(vbLf & "Error during process blocks transaction: " & ex.Message)
            Finally
                trGood.Commit()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Unchecks and deselects every item, so nothing stays queued for the processing actions.
    ''' </summary>
    Private Sub ToolStripMenuItemClearChecked_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemClearChecked.Click
        For Each lviItem As ListViewItem In Me.ListViewBlockLibrary.Items
            lviItem.Checked = False
            lviItem.Selected = False
        Next
        Me.ListViewBlockLibrary.SelectedItems.Clear()
    End Sub
#End Region


End Class
