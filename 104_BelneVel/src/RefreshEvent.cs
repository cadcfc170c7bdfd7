/*
 * Keeps sign blocks, their connector lines and their note labels in step with the drawing after
 * each AutoCAD command. The constructor hooks database and document events. While a command runs,
 * the database handlers sort the ids of changed objects into static lists and record each
 * alignment's start point before it is first modified. When the command ends, fails or is
 * cancelled, CommandEnded reads the command name saved by WillStart and, for a few commands, runs
 * the refresh steps in a fixed order inside one document lock and transaction. The lists are
 * cleared and tracking resumes in a finally block, so each command starts from empty lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using LabelStyle = Autodesk.Civil.DatabaseServices.Styles.LabelStyle;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace BelneVel
{
    /// <summary>
    /// Database and Document Events
    /// </summary>
    class RefreshEvent
    {
        #region Events

        /// <summary>
        /// Subscribes the handlers to the active database and document only, so a drawing made
        /// active later gets no handlers unless another instance is built for it. Each subscription
        /// first removes the handler and then adds it, which leaves exactly one subscription even
        /// if this constructor runs again on the same document. PeltelinSigns.DoNothing is added
        /// before that pair and removed after it, so only the real handler stays attached.
        /// </summary>
        internal RefreshEvent()
        {
            try
            {
                #region ObjectAppended

                Active.Database.ObjectAppended += PeltelinSigns.DoNothing;
                Active.Database.ObjectAppended -= ObjectAppended;
                Active.Database.ObjectAppended += ObjectAppended;
                Active.Database.ObjectAppended -= PeltelinSigns.DoNothing;

                #endregion

                #region ObjectErased

                Active.Database.ObjectErased += PeltelinSigns.DoNothing;
                Active.Database.ObjectErased -= ObjectErased;
                Active.Database.ObjectErased += ObjectErased;
                Active.Database.ObjectErased -= PeltelinSigns.DoNothing;

                #endregion

                #region ObjectModified

                Active.Database.ObjectModified += PeltelinSigns.DoNothing;
                Active.Database.ObjectModified -= ObjectModified;
                Active.Database.ObjectModified += ObjectModified;
                Active.Database.ObjectModified -= PeltelinSigns.DoNothing;

                #endregion

                #region ObjectOpenedForModify

                Active.Database.ObjectOpenedForModify += PeltelinSigns.DoNothing;
                Active.Database.ObjectOpenedForModify -= ObjectOpenedForModify;
                Active.Database.ObjectOpenedForModify += ObjectOpenedForModify;
                Active.Database.ObjectOpenedForModify -= PeltelinSigns.DoNothing;

                #endregion

                #region CommandStart

                Active.Document.CommandWillStart += PeltelinSigns.DoNothing;
                Active.Document.CommandWillStart -= WillStart;
                Active.Document.CommandWillStart += WillStart;
                Active.Document.CommandWillStart -= PeltelinSigns.DoNothing;

                #endregion

                #region CommandEnded

                Active.Document.CommandEnded += PeltelinSigns.DoNothing;
                Active.Document.CommandEnded -= CommandEnded;
                Active.Document.CommandEnded += CommandEnded;
                Active.Document.CommandEnded -= PeltelinSigns.DoNothing;

                #endregion

                #region CommandFailed

                // Failed and cancelled commands go to the same CommandEnded handler as finished
                // ones, so the recorded lists are processed and cleared however the command stops.
                Active.Document.CommandFailed += PeltelinSigns.DoNothing;
                Active.Document.CommandFailed -= CommandEnded;
                Active.Document.CommandFailed += CommandEnded;
                Active.Document.CommandFailed -= PeltelinSigns.DoNothing;

                #endregion

                #region CommandCancelled

                Active.Document.CommandCancelled += PeltelinSigns.DoNothing;
                Active.Document.CommandCancelled -= CommandEnded;
                Active.Document.CommandCancelled += CommandEnded;
                Active.Document.CommandCancelled -= PeltelinSigns.DoNothing;

                #endregion
            }
            catch (System.Exception e)
            {
                // A failure here is only logged, so the handlers that were attached before the
                // failure stay attached and the later ones are missing.
                Common.LogUtility.Log("RefreshEvent - RefreshEvent: " + e.Message);
            }
        }

        /// <summary>
        /// Stores the global (language-independent) command name that the other handlers test. It
        /// is never reset, so changes made between commands are judged by the last command name
        /// seen.
        /// </summary>
        internal void WillStart(object sender, CommandEventArgs e)
        {
            eventName = e.GlobalCommandName;
        }

        /// <summary>
        /// Records newly appended objects for CommandEnded: block references go to blockIds and
        /// general note labels go to alignIds. Other object types are ignored.
        /// </summary>
        internal void ObjectAppended(object o, ObjectEventArgs e)
        {
            try
            {
                // trackChanges is false while CommandEnded runs, so the edits made by the refresh
                // itself are not recorded into the lists being processed.
                if (!trackChanges)
                    return;

                // Changes made while creating, opening, closing, quitting or saving a drawing are
                // ignored, because those commands load or write whole drawings and are not edits
                // to signs.
                if (eventName == "NEW" || eventName == "OPEN" || eventName == "CLOSEALL" || eventName == "CLOSE" || eventName == "QUIT" || eventName == "SAVE" || eventName == "QSAVE")
                    return;

                // Lists are not checked for duplicates, so an object appended or modified several
                // times in one command is recorded several times.
                if (e.DBObject.ObjectId.ObjectClass.DxfName == "INSERT")
                    blockIds.Add(e.DBObject.ObjectId);
                else if (e.DBObject.ObjectId.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                    alignIds.Add(e.DBObject.ObjectId);
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - ObjectAppended: " + ex.Message);
            }
        }

        /// <summary>
        /// Sorts each modified object by DXF class: block references to blockIds, alignments to
        /// alignIds, lines to lineIds, and every other class except general note labels to
        /// labelIds.
        /// </summary>
        internal void ObjectModified(object o, ObjectEventArgs e)
        {
            try
            {
                if (!trackChanges)
                    return;

                if (eventName == "NEW" || eventName == "OPEN" || eventName == "CLOSEALL" || eventName == "CLOSE" || eventName == "QUIT" || eventName == "SAVE" || eventName == "QSAVE")
                    return;

                if (e.DBObject.ObjectId.ObjectClass.DxfName == "INSERT")
                    blockIds.Add(e.DBObject.ObjectId);
                else if (e.DBObject.ObjectId.ObjectClass.DxfName == "AECC_ALIGNMENT")
                    alignIds.Add(e.DBObject.ObjectId);
                else if (e.DBObject.ObjectId.ObjectClass.DxfName == "LINE")
                    lineIds.Add(e.DBObject.ObjectId);
                else if (e.DBObject.ObjectId.ObjectClass.DxfName != "AECC_GENERAL_NOTE_LABEL")
                    labelIds.Add(e.DBObject.ObjectId);
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - ObjectModified: " + ex.Message);
            }
        }

        /// <summary>
        /// Records erased block references and alignments. AlignmentErase later looks in alignIds
        /// for alignments whose ids are now erased.
        /// </summary>
        static void ObjectErased(object sender, ObjectErasedEventArgs e)
        {
            try
            {
                if (!trackChanges)
                    return;

                if (eventName == "NEW" || eventName == "OPEN" || eventName == "CLOSEALL" || eventName == "CLOSE" || eventName == "QUIT" || eventName == "SAVE" || eventName == "QSAVE")
                    return;

                if (e.DBObject.ObjectId.ObjectClass.DxfName == "INSERT")
                    blockIds.Add(e.DBObject.ObjectId);
                else if (e.DBObject.ObjectId.ObjectClass.DxfName == "AECC_ALIGNMENT")
                    alignIds.Add(e.DBObject.ObjectId);
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - ObjectErased: " + ex.Message);
            }
        }

        /// <summary>
        /// Saves an alignment's start point the first time it is opened for write during a command,
        /// before the edit takes effect. AlignmentMove later subtracts this saved point from the
        /// new start point to get the distance the signs must follow. The guards here are outside
        /// the try, so only the alignment lookup is logged on failure.
        /// </summary>
        static void ObjectOpenedForModify(object sender, ObjectEventArgs e)
        {
            if (!trackChanges) return;

            if (eventName == "NEW" || eventName == "OPEN" || eventName == "CLOSEALL" || eventName == "CLOSE" || eventName == "QUIT" || eventName == "SAVE" || eventName == "QSAVE")
                    return;

            try
            {
                // Later opens of the same alignment in one command are skipped, so the saved point
                // stays the position from before the first edit.
                if (e.DBObject.ObjectId.ObjectClass.DxfName == "AECC_ALIGNMENT" && !alignPoints.Any(a => a.Key == e.DBObject.ObjectId))
                {
                    Alignment align = (Alignment)e.DBObject;

                    // Alignments with no entities get no saved point, so AlignmentMove has no
                    // entry for them.
                    if (align.Entities.Count == 0)
                        return;

                    alignPoints.Add(e.DBObject.ObjectId, align.StartPoint);
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - ObjectOpenedForModify: " + ex.Message);
            }
        }

        /// <summary>
        /// Only COPY, ERASE, MOVE, U, UNDO and FDOTUPDATEALIGNMENT reach the refresh steps.
        /// </summary>
        static bool ValidRefreshEvent()
        {
            return eventName == "COPY" || eventName == "ERASE" || eventName == "MOVE" || eventName == "U" || eventName == "UNDO" || eventName == "FDOTUPDATEALIGNMENT";
        }

        /// <summary>
        /// Runs the refresh for the finished command. The tooltip is switched off while the drawing
        /// is edited, and its earlier state is restored in the finally block. Everything runs under
        /// a document lock, because an event handler that edits the database must lock the document
        /// itself. The steps that run depend on the command name stored by WillStart.
        /// </summary>
        internal void CommandEnded(object sender, CommandEventArgs e)
        {
            // Turns recording off before any edit, so objects changed by the steps below do not
            // enter the lists; for example, PostMove loops over blockIds and would fail if a
            // handler added to it during that loop.
            trackChanges = false;
            var enabled = SignsApp.peltelinSigns.toolTipExtra.Enabled;

            try
            {
                SignsApp.peltelinSigns.toolTipExtra.Enabled = false;

                // On QUIT or CLOSEALL only the toolbox is hidden. The finally block still runs and
                // clears the lists.
                if (eventName == "QUIT" || eventName == "CLOSEALL")
                {
                    SignsApp.peltelinSigns.toolboxPS.Visible = false;
                    return;
                }

                if (!ValidRefreshEvent())
                    return;

                using (Active.Document.LockDocument())
                using (Transaction t = Active.Database.TransactionManager.StartTransaction())
                {
                    // Undo commands only rebuild the assembly list. None of the move, erase or
                    // label steps run, and CleanGroups is skipped as well.
                    if (eventName == "U" || eventName == "UNDO")
                    {
                        RefreshAssemblies();
                        t.Commit();
                        return;
                    }

                    CleanGroups();

                    // For FDOTUPDATEALIGNMENT, connectors are moved before the station labels are
                    // rewritten, and the alignment, cleanup and orphan steps are not run.
                    if (eventName == "FDOTUPDATEALIGNMENT")
                    {
                        MovePieces();
                        PostMove();
                        t.Commit();
                        return;
                    }

                    if (eventName.StartsWith("PELTELIN"))
                        return;

                    // AlignmentMove and AlignmentErase add the blocks they move or erase to
                    // blockIds, so they must run before PostMove and MovePieces for those blocks
                    // to get new station text and moved connectors.
                    if (Properties.Settings.Default.userAlignmentMove)
                        AlignmentMove();

                    if (Properties.Settings.Default.userAlignmentRemove)
                        AlignmentErase();

                    PostMove();
                    MovePieces();

                    // The orphan cleanup runs after connectors have been moved, and it scans all
                    // of model space instead of only the recorded ids.
                    CleanLabels();
                    CleanConnectors();

                    RefreshAssemblies();

                    // The cleanup window's issue list is refreshed only while that window exists.
                    if (SignsApp.peltelinSigns.windowCleanup != null)
                        RefreshCleanUp();

                    t.Commit();
                    // Regen redraws the view after the commit, so moved and erased entities show
                    // their new state at once.
                    Active.Editor.Regen();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - CommandEnded: " + ex.Message);
            }
            finally
            {
                // Clearing here runs on every path, including the early returns and exceptions, so
                // ids recorded for one command never carry into the next one.
                blockIds.Clear();
                alignIds.Clear();
                lineIds.Clear();
                labelIds.Clear();
                alignPoints.Clear();
                SignsApp.peltelinSigns.toolTipExtra.Enabled = enabled;
                Utils.SetFocusToDwgView();
                trackChanges = true;
            }
        }

        /// <summary>
        /// Shared state written by the event handlers during a command and read by the refresh
        /// steps in CommandEnded. Because it is static, every instance of this class shares the
        /// same lists and flag.
        /// </summary>
        internal static string eventName = string.Empty;
        /// <summary>
        /// Ids of block references that were appended, modified or erased, plus the blocks that
        /// AlignmentMove moved or AlignmentErase erased.
        /// </summary>
        internal static List<ObjectId> blockIds = new List<ObjectId>();
        /// <summary>
        /// Ids of alignments that were modified or erased, plus general note labels that were
        /// appended.
        /// </summary>
        internal static List<ObjectId> alignIds = new List<ObjectId>();
        internal static List<ObjectId> lineIds = new List<ObjectId>();
        internal static List<ObjectId> labelIds = new List<ObjectId>();
        /// <summary>
        /// Start point of each alignment before its first modification in the current command.
        /// AlignmentMove indexes it by alignment id.
        /// </summary>
        internal static Dictionary<ObjectId, Point3d> alignPoints = new Dictionary<ObjectId, Point3d>(); //AlignmentId - StartPoint
        /// <summary>
        /// False only while CommandEnded runs. Every recording handler returns at once while it is
        /// false.
        /// </summary>
        internal static bool trackChanges = true;

        #endregion

        #region Internal Methods

        /// <summary>
        /// Brings PeltelinSigns.Assemblies in line with the drawing. Each assembly name found in
        /// the drawing is imported, then any assembly whose Name is not among those names is
        /// removed. For example, drawing names {A, B} and list {A, C} give ImportAssembly calls for
        /// A and B, and then C is removed.
        /// </summary>
        internal void RefreshAssemblies()
        {
            try
            {
                List<string> drawingAssemblies = PeltelinSigns.GetAssemblyNamesDrawing();
                
                foreach (string drawingAssembly in drawingAssemblies)
                    PeltelinSigns.ImportAssembly(drawingAssembly);

                List<SignAssembly> remove = new List<SignAssembly>();

                // The list is copied first, because removing from PeltelinSigns.Assemblies while
                // enumerating it would break the foreach.
                foreach (SignAssembly assembly in PeltelinSigns.Assemblies)
                    remove.Add(assembly);

                foreach (SignAssembly assembly in remove)
                    if (!drawingAssemblies.Contains(assembly.Name))
                        PeltelinSigns.Assemblies.Remove(assembly);
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - RefreshAssemblies: " + e.Message);
            }
        }

        /// <summary>
        /// Asks the cleanup window to recompute its issues at most once. It does so when any
        /// recorded block carries a Panel or Post xrecord, or otherwise when any alignment id was
        /// recorded.
        /// </summary>
        internal static void RefreshCleanUp()
        {
            try
            {
                foreach (ObjectId id in blockIds)
                {
                    if (!PeltelinSigns.ContainsXrecord(id, "Panel") && !PeltelinSigns.ContainsXrecord(id, "Post"))
                        continue;

                    // One matching block is enough, so the method returns after the first refresh
                    // and does not refresh again for the remaining blocks or for alignIds.
                    SignsApp.peltelinSigns.windowCleanup.GetIssues();
                    return;
                }

                if (alignIds.Count != 0)
                    SignsApp.peltelinSigns.windowCleanup.GetIssues();
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - RefreshCleanUp: " + e.Message);
            }
        }

        /// <summary>
        /// Clean Labels if Orphaned
        /// </summary>
        public static void CleanLabels()
        {
            try
            {                
                // Scans every general note label in model space, not just the recorded ones, so
                // labels orphaned by earlier commands are removed too.
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)t.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    foreach (ObjectId entId in btr)
                    {
                        if (entId.ObjectClass.DxfName != "AECC_GENERAL_NOTE_LABEL")
                            continue;

                        Entity ent = (Entity)t.GetObject(entId, OpenMode.ForRead);

                        ObjectId extId = ent.ExtensionDictionary;

                        if (extId.IsNull)
                            continue;

                        DBDictionary xDict = (DBDictionary)t.GetObject(extId, OpenMode.ForRead);

                        if (!xDict.Contains("Sign"))
                            continue;

                        Xrecord signXrecord = (Xrecord)t.GetObject(xDict.GetAt("Sign"), OpenMode.ForRead);
                        // The first value of the Sign xrecord is the sign's handle as a
                        // hexadecimal string; for example, "1A3F" becomes handle 0x1A3F.
                        TypedValue[] values = signXrecord.Data.AsArray();

                        // A value that is not valid hexadecimal throws here. The catch below then
                        // logs it and the transaction is disposed without Commit, so no label from
                        // this pass is erased.
                        Handle handle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                        ObjectId signId = ObjectId.Null;
                        // TryGetObjectId leaves signId null when the handle is not in the
                        // database, and that is caught by the IsNull test below.
                        Active.Database.TryGetObjectId(handle, out signId);

                        if (signId.IsNull || !signId.IsValid || signId.IsErased || signId.IsEffectivelyErased)
                        {
                            Autodesk.Civil.DatabaseServices.NoteLabel label = (Autodesk.Civil.DatabaseServices.NoteLabel)t.GetObject(entId, OpenMode.ForWrite);
                            label.Erase(true);
                        }
                    }

                    t.Commit();
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - CleanLabels: " + e.Message);
            }
        }

        /// <summary>
        /// Clean Connectors if Orphaned
        /// </summary>
        public static void CleanConnectors()
        {
            try
            {
                // Scans every line in model space that has a Connector xrecord and erases the line
                // when the connector or the sign it refers to no longer exists.
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)t.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    foreach (ObjectId entId in btr)
                    {
                        if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                            continue;

                        if (entId.ObjectClass.DxfName != "LINE")
                            continue;

                        Line oldLine = (Line)t.GetObject(entId, OpenMode.ForRead);

                        ObjectId oldId = oldLine.ExtensionDictionary;

                        if (oldId.IsNull)
                            continue;

                        DBDictionary xDict = (DBDictionary)t.GetObject(oldId, OpenMode.ForRead);

                        if (!xDict.Contains("Connector"))
                            continue;

                        Xrecord signXrecord = (Xrecord)t.GetObject(xDict.GetAt("Connector"), OpenMode.ForRead);
                        // Connector xrecord values used here: [0] is an xref block handle, or
                        // blank when the connector is in this drawing; [1] is the connector's
                        // handle; [3] is the sign's handle. All are hexadecimal strings.
                        TypedValue[] values = signXrecord.Data.AsArray();

                        Handle handle = new Handle(Convert.ToInt64(values[1].Value.ToString(), 16));
                        ObjectId connectorId = ObjectId.Null;
                        
                        ObjectId signId;

                        // A blank xref handle means the connector is looked up directly in this
                        // database. Otherwise it is resolved as a child of the xref through
                        // PeltelinSigns.GetXrefChildId.
                        if (string.IsNullOrWhiteSpace(values[0].Value.ToString()))
                            Active.Database.TryGetObjectId(handle, out connectorId);
                        else
                        {
                            Handle xrefHandle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                            connectorId = PeltelinSigns.GetXrefChildId(xrefHandle, handle);
                        }

                        if (connectorId.IsNull || !connectorId.IsValid || connectorId.IsErased || connectorId.IsEffectivelyErased)
                        {
                            // The line was opened for read, so it is opened again for write before
                            // it is erased.
                            oldLine = (Line)t.GetObject(entId, OpenMode.ForWrite);
                            oldLine.Erase(true);
                            continue;
                        }

                        // The sign handle is checked only when the connector still exists, because
                        // the line has already been erased otherwise.
                        handle = new Handle(Convert.ToInt64(values[3].Value.ToString(), 16));
                        signId = ObjectId.Null;
                        Active.Database.TryGetObjectId(handle, out signId);

                        if (signId.IsNull || !signId.IsValid || signId.IsErased || signId.IsEffectivelyErased)
                        {
                            oldLine = (Line)t.GetObject(entId, OpenMode.ForWrite);
                            oldLine.Erase(true);
                        }
                    }

                    t.Commit();
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - CleanConnectors: " + e.Message);
            }
        }

        /// <summary>
        /// Moves signs along with alignments changed by the command. Each block whose Alignment
        /// xrecord points at a changed alignment is translated by the new start point minus the
        /// start point saved in ObjectOpenedForModify. For example, an old start of (100,200,0) and
        /// a new start of (110,195,0) give a displacement of (10,-5,0). Note labels tied to those
        /// blocks are then moved by the same amount.
        /// </summary>
        internal static void AlignmentMove()
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    if (alignIds.Count == 0)
                    {
                        t.Commit();
                        return;
                    }

                    Dictionary<ObjectId, ObjectId> undoBlocks = new Dictionary<ObjectId, ObjectId>();

                    BlockTable bt = (BlockTable)t.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    foreach (ObjectId blockId in btr)
                    {
                        if (blockId.ObjectClass.DxfName != "INSERT")
                            continue;

                        // Blocks already recorded were changed by the command itself, for example
                        // a user MOVE, so they are not moved a second time.
                        if (blockIds.Contains(blockId))
                            continue;

                        if (blockId.IsNull || !blockId.IsValid || blockId.IsErased || blockId.IsEffectivelyErased)
                            continue;

                        Entity ent = (Entity)t.GetObject(blockId, OpenMode.ForRead);

                        ObjectId extId = ent.ExtensionDictionary;

                        if (extId.IsNull)
                            continue;

                        DBDictionary xDict = (DBDictionary)t.GetObject(extId, OpenMode.ForRead);

                        if (!xDict.Contains("Alignment"))
                            continue;

                        Xrecord signXrecord = (Xrecord)t.GetObject(xDict.GetAt("Alignment"), OpenMode.ForRead);
                        TypedValue[] values = signXrecord.Data.AsArray();

                        Handle handle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                        ObjectId alignId = ObjectId.Null;
                        Active.Database.TryGetObjectId(handle, out alignId);

                        if (alignId.IsNull || !alignId.IsValid || alignId.IsErased || alignId.IsEffectivelyErased)
                            continue;

                        if (alignIds.Contains(alignId))
                        {
                            Alignment align = (Alignment)t.GetObject(alignId, OpenMode.ForRead);
                            // If no start point was saved for this alignment, the dictionary
                            // indexer throws. The catch logs it and the transaction ends without
                            // Commit, so none of the moves in this pass are kept.
                            Matrix3d moveMatrix = Matrix3d.Displacement(align.StartPoint - alignPoints[alignId]);
                            ent = (Entity)t.GetObject(blockId, OpenMode.ForWrite);
                            ent.TransformBy(moveMatrix);
                            // Adding the block to blockIds lets PostMove update its station text
                            // and lets MovePieces move its connectors afterwards.
                            blockIds.Add(blockId);

                            // Maps each moved block to its alignment, so the label pass below can
                            // find the displacement for a label from the block it belongs to.
                            undoBlocks.Add(blockId, alignId); //blockId - alignId
                        }
                    }


                    // Second pass over model space: a general note label whose Sign handle
                    // resolves to a block moved above is moved with it.
                    foreach (ObjectId labelId in btr)
                    {
                        if (labelId.ObjectClass.DxfName != "AECC_GENERAL_NOTE_LABEL")
                            continue;

                        if (labelId.IsNull || !labelId.IsValid || labelId.IsErased || labelId.IsEffectivelyErased)
                            continue;

                        Entity ent = (Entity)t.GetObject(labelId, OpenMode.ForRead);

                        ObjectId extId = ent.ExtensionDictionary;

                        if (extId.IsNull)
                            continue;

                        DBDictionary xDict = (DBDictionary)t.GetObject(extId, OpenMode.ForRead);

                        if (!xDict.Contains("Sign"))
                            continue;

                        Xrecord signXrecord = (Xrecord)t.GetObject(xDict.GetAt("Sign"), OpenMode.ForRead);
                        TypedValue[] values = signXrecord.Data.AsArray();

                        Handle handle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                        ObjectId signId = ObjectId.Null;
                        Active.Database.TryGetObjectId(handle, out signId);

                        if (signId.IsNull || !signId.IsValid || signId.IsErased || signId.IsEffectivelyErased)
                            continue;

                        if (!undoBlocks.Any(a => a.Key == signId))
                            continue;

                        Alignment alignPlan = (Alignment)t.GetObject(undoBlocks[signId], OpenMode.ForRead);
                        Matrix3d moveMatrix = Matrix3d.Displacement(alignPlan.StartPoint - alignPoints[alignPlan.Id]);
                        NoteLabel label = (NoteLabel)t.GetObject(labelId, OpenMode.ForWrite);
                        label.TransformBy(moveMatrix);
                    }

                    t.Commit();
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - AlignmentMove: " + e.Message);
            }
        }

        /// <summary>
        /// Erases sign blocks whose Alignment xrecord refers to an alignment that the command
        /// erased. Alignments that are being undone are left out, so an undo that removes an
        /// alignment does not take its signs with it.
        /// </summary>
        internal static void AlignmentErase()
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<ObjectId> erasedAlignmentIds = new List<ObjectId>();
                    bool check = false;

                    foreach (ObjectId alignId in alignIds)
                    {
                        if (!alignId.IsErased)
                            continue;

                        // Passing true as the third argument allows an erased object to be opened,
                        // which is needed here because every alignment that reaches this line has
                        // IsErased set.
                        Entity ent = (Entity)t.GetObject(alignId, OpenMode.ForRead, true);

                        if (ent.IsUndoing)
                            continue;

                        erasedAlignmentIds.Add(alignId);
                    }

                    if (erasedAlignmentIds.Count == 0)
                    {
                        t.Commit();
                        return;
                    }

                    BlockTable bt = (BlockTable)t.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    foreach (ObjectId entId in btr)
                    {
                        if (entId.ObjectClass.DxfName != "INSERT")
                            continue;

                        if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                            continue;

                        Entity ent = (Entity)t.GetObject(entId, OpenMode.ForRead);

                        ObjectId extId = ent.ExtensionDictionary;

                        if (extId.IsNull)
                            continue;

                        DBDictionary xDict = (DBDictionary)t.GetObject(extId, OpenMode.ForRead);

                        if (!xDict.Contains("Alignment"))
                            continue;

                        Xrecord signXrecord = (Xrecord)t.GetObject(xDict.GetAt("Alignment"), OpenMode.ForRead);
                        TypedValue[] values = signXrecord.Data.AsArray();

                        Handle handle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                        ObjectId alignmentId = ObjectId.Null;
                        Active.Database.TryGetObjectId(handle, out alignmentId);

                        // Only a null id is skipped here, because the alignment this block refers
                        // to is expected to be erased.
                        if (alignmentId.IsNull)
                            continue;

                        if (erasedAlignmentIds.Contains(alignmentId))
                        {
                            // When the warning setting is on, the user is asked once per command,
                            // before the first matching block is erased. The check flag stops the
                            // question from repeating for later blocks.
                            if (Properties.Settings.Default.userAlignmentWarning && !check)
                            {
                                // Any answer other than OK commits and returns before this block
                                // is erased, and no later block is erased either. Blocks erased
                                // before the question are still kept, but none exist because the
                                // question comes first.
                                if (MessageBox.Show("Remove signs associated with removed alignments?", "Remove Alignman Signs?", MessageBoxButtons.OKCancel) != DialogResult.OK)
                                {
                                    t.Commit();
                                    return;
                                }

                                check = true;
                            }

                            ent = (Entity)t.GetObject(entId, OpenMode.ForWrite);
                            ent.Erase(true);
                            // Erased blocks are added to blockIds so that RefreshCleanUp sees them
                            // when it decides whether to refresh the cleanup window.
                            blockIds.Add(entId);
                        }
                    }

                    t.Commit();
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - AlignmentErase: " + e.Message);
            }
        }

        /// <summary>
        /// Moves the connector lines attached to recorded blocks and lines. Posts give one
        /// connector through GetConnectorId, and panels give a list through
        /// Connector.GetPanelConnectorIds. Then lines that connect to recorded xref blocks are
        /// found and moved as well. idsMoved ensures that each connector is passed to
        /// Connector.MoveConnector at most once per call, even when several recorded ids share it.
        /// </summary>
        internal static void MovePieces()
        {
            try
            {
                List<ObjectId> idsMoved = new List<ObjectId>();
                List<ObjectId> ids = new List<ObjectId>();
                List<ObjectId> xrefIds = new List<ObjectId>();

                ids.AddRange(blockIds);
                ids.AddRange(lineIds);

                foreach (ObjectId entId in ids)
                {
                    if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                        continue;

                    List<ObjectId> connectorIds = new List<ObjectId>();

                    // A block carrying both a Post and a Panel xrecord is treated as a post only.
                    if (PeltelinSigns.ContainsXrecord(entId, "Post"))
                    {
                        ObjectId connectorId = GetConnectorId(entId);
                        connectorIds.Add(connectorId);
                    }
                    else if (PeltelinSigns.ContainsXrecord(entId, "Panel"))
                        connectorIds = Connector.GetPanelConnectorIds(entId);

                    foreach (ObjectId connectorId in connectorIds)
                    {
                        if (connectorId.IsNull || !connectorId.IsValid || connectorId.IsErased || connectorId.IsEffectivelyErased)
                            continue;

                        if (idsMoved.Contains(connectorId))
                            continue;

                        Connector.MoveConnector(connectorId);

                        idsMoved.Add(connectorId);
                    }
                }

                // GetXrefIds returns null after a logged failure, which the test below treats the
                // same as no xrefs.
                xrefIds = GetXrefIds(ids);

                if (xrefIds == null || xrefIds.Count == 0)
                    return;

                List<ObjectId> xrefLines = GetXrefLines(xrefIds);

                foreach (ObjectId xrefLine in xrefLines)
                {
                    if (idsMoved.Contains(xrefLine))
                        continue;

                    Connector.MoveConnector(xrefLine);

                    idsMoved.Add(xrefLine);
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - MovePieces: " + e.Message);
            }
        }

        /// <summary>
        /// Rewrites the station text on the note labels of each recorded post block. The station
        /// comes from the post's center point measured along the alignment in its Alignment
        /// xrecord, through PlacementGuide.GetStationOffset. An empty result becomes "N/A".
        /// </summary>
        static void PostMove()
        {
            try
            {
                foreach (ObjectId entId in blockIds)
                {
                    if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                        continue;

                    if (!PeltelinSigns.ContainsXrecord(entId, "Post"))
                        continue;

                    // A post with no Alignment xrecord keeps this empty text, so its labels are
                    // set to just "STA. ".
                    string newText = string.Empty;

                    if (PeltelinSigns.ContainsXrecord(entId, "Alignment"))
                    {
                        TypedValue[] xrecordValues = PeltelinSigns.GetXrecordValues(entId, "Alignment");
                        Handle alignHandle = new Handle(Convert.ToInt64(xrecordValues[0].Value.ToString(), 16));
                        ObjectId alignId = ObjectId.Null;
                        Active.Database.TryGetObjectId(alignHandle, out alignId);

                        // A post whose alignment cannot be resolved is skipped, and its labels
                        // keep their current text.
                        if (alignId.IsNull || !alignId.IsValid || alignId.IsErased || alignId.IsEffectivelyErased)
                            continue;

                        string offset = string.Empty;
                        PlacementGuide.GetStationOffset(ref newText, ref offset, alignId, PeltelinSigns.GetCenterPoint(entId));
                        
                        if (string.IsNullOrEmpty(newText))
                            newText = "N/A";
                    }

                    UpdateLabels(entId, "STA. " + newText);
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - PostMove: " + e.Message);
            }
        }

        /// <summary>
        /// Finds every general note label whose Sign xrecord handle equals the post's handle. In
        /// each such label it replaces every text component override that starts with "STA. ". The
        /// new station is trimmed to the precision of the label's current text, and it falls back
        /// to the userDecimalPlaces setting, with "Request" meaning 0, only when the current text
        /// is "STA. N/A".
        /// </summary>
        public static void UpdateLabels(ObjectId postId, string newText)
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference post = (BlockReference)t.GetObject(postId, OpenMode.ForRead);

                    BlockTable bt = (BlockTable)t.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    foreach (ObjectId entId in btr)
                    {
                        if (entId.ObjectClass.DxfName != "AECC_GENERAL_NOTE_LABEL")
                            continue;

                        Entity ent = (Entity)t.GetObject(entId, OpenMode.ForRead);

                        ObjectId extId = ent.ExtensionDictionary;

                        if (extId.IsNull)
                            continue;

                        DBDictionary xDict = (DBDictionary)t.GetObject(extId, OpenMode.ForRead);

                        if (!xDict.Contains("Sign"))
                            continue;

                        Xrecord signXrecord = (Xrecord)t.GetObject(xDict.GetAt("Sign"), OpenMode.ForRead);
                        TypedValue[] values = signXrecord.Data.AsArray();

                        Handle handle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));

                        if (post.Handle != handle)
                            continue;

                        Autodesk.Civil.DatabaseServices.NoteLabel label = (Autodesk.Civil.DatabaseServices.NoteLabel)t.GetObject(ent.Id, OpenMode.ForWrite);

                        LabelStyle style = (LabelStyle)t.GetObject(label.StyleId, OpenMode.ForWrite);

                        foreach (ObjectId compId in style.GetComponents(LabelStyleComponentType.Text))
                        {
                            LabelStyleTextComponent comp = (LabelStyleTextComponent)t.GetObject(compId, OpenMode.ForWrite);

                            string labelText = label.GetTextComponentOverride(compId);
                            if (labelText.StartsWith("STA. "))
                            {
                                if (newText == "N/A")
                                    label.SetTextComponentOverride(compId, "N/A");
                                else
                                {
                                    string decimalPlace = Properties.Settings.Default.userDecimalPlaces;

                                    if (decimalPlace == "Request")
                                        decimalPlace = "0";

                                    // The current label text decides the precision: any '.' after
                                    // the 5-character "STA. " prefix means two decimals, and none
                                    // means zero.
                                    if (labelText != "STA. N/A")
                                    {
                                        if (labelText.Substring(5).Contains('.'))
                                            decimalPlace = "2";
                                        else
                                            decimalPlace = "0";
                                    }

                                    // The trim happens only when the last '.' lies past the prefix
                                    // (index above 5). For example, "STA. 12+345.678" has its dot
                                    // at index 11 and length 15. With 2 decimals, 11 < 12 holds,
                                    // so Remove(14) gives "STA. 12+345.67"; with 0 decimals,
                                    // Remove(11) gives "STA. 12+345".
                                    int index = newText.LastIndexOf('.');

                                    if (index > 5)
                                    {
                                        if (decimalPlace == "0")
                                            newText = newText.Remove(index);
                                        else if (decimalPlace == "2" && index < newText.Length - 3)
                                            newText = newText.Remove(index + 3);
                                    }

                                    // newText is reassigned by the trim, so a shortened value
                                    // carries over to later components and later labels in this
                                    // call.
                                    label.SetTextComponentOverride(compId, newText);
                                }
                            }
                        }
                    }

                    t.Commit();
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - UpdateLabels: " + e.Message);
            }
        }

        /// <summary>
        /// Groups sign block references by assembly name. Each entry holds one post and any number
        /// of panels.
        /// </summary>
        internal class AssemblyBlocks
        {
            public List<AssemblyBlock> assemblies = new List<AssemblyBlock>();

            public class AssemblyBlock
            {
                internal string name = string.Empty;
                internal List<BlockReference> panels = new List<BlockReference>();
                internal BlockReference post = null;
            }

            /// <summary>
            /// Finds the entry with the given name or creates and appends a new one. A panel is
            /// appended to its panels list, while a post replaces any post already stored, so the
            /// last post added wins.
            /// </summary>
            internal void Add(string assemblyName, BlockReference sign, bool isPanel)
            {
                try
                {
                    AssemblyBlock assemblyBlock;

                    if (assemblies.Any(a => a.name == assemblyName))
                        assemblyBlock = assemblies.First(a => a.name == assemblyName);
                    else
                    {
                        assemblyBlock = new AssemblyBlock();
                        assemblyBlock.name = assemblyName;
                        assemblies.Add(assemblyBlock);
                    }

                    if (isPanel)
                        assemblyBlock.panels.Add(sign);
                    else
                        assemblyBlock.post = sign;
                }
                catch (System.Exception e)
                {
                    Common.LogUtility.Log("RefreshEvent - Add: " + e.Message);
                }
            }
        }

        /// <summary>
        /// Returns the distinct assembly names of recorded panel blocks that carry an Alignment
        /// xrecord, skipping erased or undoing blocks. It returns null if the lookup throws, so
        /// callers must check for null as well as for an empty list.
        /// </summary>
        internal static List<string> GetAssemblyNamesAlign()
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<string> assemblyNames = new List<string>();

                    foreach (ObjectId entId in blockIds)
                    {
                        if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                            continue;

                        Entity ent = (Entity)t.GetObject(entId, OpenMode.ForRead);

                        if (ent.IsUndoing)
                            continue;

                        if (!PeltelinSigns.ContainsXrecord(entId, "Panel"))
                            continue;                        

                        ObjectId extId = ent.ExtensionDictionary;

                        if (extId.IsNull)
                            continue;

                        DBDictionary xDict = (DBDictionary)t.GetObject(extId, OpenMode.ForRead);

                        if (!xDict.Contains("Alignment"))
                            continue;

                        string assemblyNameFile = PeltelinSigns.GetPanelAssemblyNameXrecord(entId);

                        if (!assemblyNames.Contains(assemblyNameFile))
                            assemblyNames.Add(assemblyNameFile);
                    }

                    t.Commit();
                    return assemblyNames;
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - GetAssemblyNamesAlign: " + e.Message);
            }

            return null;
        }
        
        /// <summary>
        /// Returns the connector tied to an entity. For a block reference it resolves the handle in
        /// value [0] of the block's Connector xrecord, and for a line it returns the line itself.
        /// It returns ObjectId.Null for any other class, for an entity being undone, for a missing
        /// or erased extension dictionary, for a missing Connector entry, or on error.
        /// </summary>
        internal static ObjectId GetConnectorId(ObjectId entId)
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    if (entId.ObjectClass.DxfName != "INSERT" && entId.ObjectClass.DxfName != "LINE")
                    {
                        t.Commit();
                        return ObjectId.Null;
                    }

                    Entity ent = (Entity)t.GetObject(entId, OpenMode.ForRead);

                    if (ent.IsUndoing)
                    {
                        t.Commit();
                        return ObjectId.Null;
                    }

                    ObjectId extId = ent.ExtensionDictionary;

                    if (extId.IsNull || !extId.IsValid || extId.IsErased || extId.IsEffectivelyErased)
                    {
                        t.Commit();
                        return ObjectId.Null;
                    }

                    DBDictionary xDict = (DBDictionary)t.GetObject(extId, OpenMode.ForRead);

                    if (!xDict.Contains("Connector"))
                    {
                        t.Commit();
                        return ObjectId.Null;
                    }

                    Xrecord xrecord = (Xrecord)t.GetObject(xDict.GetAt("Connector"), OpenMode.ForRead);
                    TypedValue[] values = xrecord.Data.AsArray();

                    ObjectId oldId = ObjectId.Null;

                    if (entId.ObjectClass.DxfName == "INSERT")
                    {
                        Handle oldHandle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                        // When the handle no longer resolves, oldId stays null and the caller
                        // skips it.
                        Active.Database.TryGetObjectId(oldHandle, out oldId);
                    }
                    else
                        oldId = entId;

                    t.Commit();
                    return oldId;
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - GetConnectorId: " + e.Message);
            }

            return ObjectId.Null;
        }

        /// <summary>
        /// Keeps only the ids of valid block references, not being undone, whose block name matches
        /// a node name in the host drawing's xref graph, so it identifies references to xrefs. It
        /// returns null after a logged failure.
        /// </summary>
        static List<ObjectId> GetXrefIds(List<ObjectId> ids)
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<ObjectId> xrefIds = new List<ObjectId>();

                    foreach (ObjectId entId in ids)
                    {
                        if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                            continue;

                        if (entId.ObjectClass.DxfName != "INSERT")
                            continue;

                        BlockReference block = (BlockReference)t.GetObject(entId, OpenMode.ForRead);

                        if (block.IsUndoing)
                            continue;

                        XrefGraph xg = null;
                        // The xref graph is rebuilt for every candidate block. Passing true asks
                        // for ghost nodes to be included in the graph.
                        xg = Active.Database.GetHostDwgXrefGraph(true);

                        XrefGraphNode xDef = null;

                        for (int i = 0; i < xg.NumNodes; i++)
                        {
                            XrefGraphNode xRefNode = xg.GetXrefNode(i);

                            if (xRefNode.Name == block.Name)
                            {
                                xDef = xRefNode;

                                break;
                            }
                        }

                        if (xDef == (XrefGraphNode)null)
                            continue;

                        xrefIds.Add(entId);
                    }

                    t.Commit();
                    return xrefIds;
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - GetXrefIds: " + e.Message);
            }

            return null;
        }
        
        /// <summary>
        /// Returns the model-space lines whose Connector xrecord names, in value [0], an xref block
        /// that is in xrefIds. Lines with a blank xref handle belong to local connectors and are
        /// skipped. It returns null after a logged failure.
        /// </summary>
        public static List<ObjectId> GetXrefLines(List<ObjectId> xrefIds)
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<ObjectId> xrefLines = new List<ObjectId>();

                    BlockTable bt = (BlockTable)t.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    foreach (ObjectId entId in btr)
                    {
                        if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                            continue;

                        if (entId.ObjectClass.DxfName != "LINE")
                            continue;

                        Line ent = (Line)t.GetObject(entId, OpenMode.ForRead);

                        ObjectId extId = ent.ExtensionDictionary;

                        if (extId.IsNull)
                            continue;

                        DBDictionary xDict = (DBDictionary)t.GetObject(extId, OpenMode.ForRead);

                        if (!xDict.Contains("Connector"))
                            continue;

                        Xrecord xrecord = (Xrecord)t.GetObject(xDict.GetAt("Connector"), OpenMode.ForRead);
                        TypedValue[] values = xrecord.Data.AsArray();

                        Handle connectorHandle = new Handle(Convert.ToInt64(values[1].Value.ToString(), 16));

                        if (string.IsNullOrWhiteSpace(values[0].Value.ToString()))
                            continue;

                        Handle xrefHandle = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                        ObjectId xrefId = ObjectId.Null;
                        Active.Database.TryGetObjectId(xrefHandle, out xrefId);

                        if (xrefId.IsNull || !xrefId.IsValid || xrefId.IsErased || xrefId.IsEffectivelyErased)
                            continue;

                        if (!xrefIds.Contains(xrefId))
                            continue;

                        xrefLines.Add(entId);
                    }

                    t.Commit();
                    return xrefLines;
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - GetXrefLines: " + e.Message);
            }

            return null;
        }
        
        /// <summary>
        /// Removes groups that have no entities left, for example after their members were erased.
        /// Ids are collected first and removed afterwards, because removing entries from groupDict
        /// while enumerating it would invalidate the enumeration.
        /// </summary>
        internal static void CleanGroups()
        {
            try
            {
                using (Transaction t = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    DBDictionary groupDict = (DBDictionary)t.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForWrite);
                    ObjectIdCollection removeGroups = new ObjectIdCollection();

                    foreach (DBDictionaryEntry entry in groupDict)
                    {
                        Group group = (Group)t.GetObject(groupDict.GetAt(entry.Key.ToString()), OpenMode.ForRead);

                        if (group.NumEntities == 0)
                            removeGroups.Add(group.ObjectId);
                    }

                    foreach (ObjectId groupId in removeGroups)
                        groupDict.Remove(groupId);

                    t.Commit();
                }
            }
            catch (System.Exception e)
            {
                Common.LogUtility.Log("RefreshEvent - CleanGroups: " + e.Message);
            }
        }

        #endregion
    }

}
