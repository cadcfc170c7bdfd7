/*
 * Keeps sign blocks, their connector lines and their note labels consistent with the drawing after
 * commands run, by listening to database and document events. While a command runs, the object
 * event handlers sort the ids of affected block references, alignments, lines and other objects
 * into shared static lists. They also record each alignment's start point the first time it is
 * opened for modify. When the command ends, fails or is cancelled, CommandEnded switches tracking
 * off and runs a set of repair steps chosen by the command name: drop empty groups, shift signs
 * and labels that follow moved alignments, erase signs of erased alignments, rewrite station
 * labels, move connectors, erase orphaned labels and connectors, and resync the assembly list. The
 * lists are cleared and tracking is switched back on in CommandEnded's finally block.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.Eventing.Reader;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Markup;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;


using Common;

using SignsCommon;

using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Line = Autodesk.AutoCAD.DatabaseServices.Line;
using Matrix3d = Autodesk.AutoCAD.Geometry.Matrix3d;
using Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline;

namespace APP.PeltelinSigns
{
    /// <summary>
    /// Constructing an instance wires its handlers to the active database and document. All tracked
    /// state lives in static fields, so it is shared by every instance. The id lists and the point
    /// map are emptied by CommandEnded, while the command name persists until the next command
    /// starts.
    /// </summary>
    class RefreshEvent
    {
        /// <summary>
        /// Global name of the command most recently started, set by WillStart. Handlers compare it
        /// against fixed command names. It is not reset when a command ends, so it keeps the last
        /// name until the next CommandWillStart.
        /// </summary>
        internal static string eventName = string.Empty;
        /// <summary>
        /// Block references appended, modified or erased during the current command. AlignmentMove
        /// and AlignmentErase add the signs they move or erase, so PostMove, MovePieces and
        /// RefreshCleanUp pick those up too. An id can appear more than once when several events
        /// fire for it.
        /// </summary>
        internal static List<ObjectId> blockIds = new List<ObjectId>();
        /// <summary>
        /// Ids of modified and erased alignments, plus appended general note labels. AlignmentMove
        /// looks here for alignments that changed, AlignmentErase for erased ones, and
        /// RefreshCleanUp refreshes whenever this list is non-empty.
        /// </summary>
        internal static List<ObjectId> alignIds = new List<ObjectId>();
        /// <summary>
        /// Modified LINE entities; MovePieces scans them together with blockIds when looking for
        /// connectors to move.
        /// </summary>
        internal static List<ObjectId> lineIds = new List<ObjectId>();
        /// <summary>
        /// Every modified object that matches none of the other DXF classes and is not a general
        /// note label.
        /// </summary>
        internal static List<ObjectId> labelIds = new List<ObjectId>();
        /// <summary>
        /// Start point of each alignment, captured the first time it is opened for modify in a
        /// command, so before the edit. AlignmentMove subtracts it from the current start point to
        /// get the shift.
        /// </summary>
        internal static Dictionary<ObjectId, Point3d> alignPoints = new Dictionary<ObjectId, Point3d>();
        /// <summary>
        /// Gate for all four object handlers. CommandEnded turns it off while its own repair edits
        /// run, so those edits are not recorded, and turns it back on in its finally block.
        /// </summary>
        internal static bool trackChanges = true;

        /// <summary>
        /// Every event below gets the same four steps: attach the DoNothing placeholder, remove any
        /// registration of the real handler, attach the real handler, then remove the placeholder.
        /// Because the real handler is removed before it is added, repeating the sequence with the
        /// same delegate target leaves one registration rather than two. An exception is logged,
        /// and any events after the failing one stay unwired.
        /// </summary>
        internal RefreshEvent()
        {
            try
            {
                Active.Database.ObjectAppended += new ObjectEventHandler(PeltelinSigns.DoNothing);
                Active.Database.ObjectAppended -= new ObjectEventHandler(ObjectAppended);
                Active.Database.ObjectAppended += new ObjectEventHandler(ObjectAppended);
                Active.Database.ObjectAppended -= new ObjectEventHandler(PeltelinSigns.DoNothing);

                Active.Database.ObjectErased += new ObjectErasedEventHandler(PeltelinSigns.DoNothing);
                Active.Database.ObjectErased -= new ObjectErasedEventHandler(ObjectErased);
                Active.Database.ObjectErased += new ObjectErasedEventHandler(ObjectErased);
                Active.Database.ObjectErased -= new ObjectErasedEventHandler(PeltelinSigns.DoNothing);

                Active.Database.ObjectModified += new ObjectEventHandler(PeltelinSigns.DoNothing);
                Active.Database.ObjectModified -= new ObjectEventHandler(ObjectModified);
                Active.Database.ObjectModified += new ObjectEventHandler(ObjectModified);
                Active.Database.ObjectModified -= new ObjectEventHandler(PeltelinSigns.DoNothing);

                Active.Database.ObjectOpenedForModify += new ObjectEventHandler(PeltelinSigns.DoNothing);
                Active.Database.ObjectOpenedForModify -= new ObjectEventHandler(ObjectOpenedForModify);
                Active.Database.ObjectOpenedForModify += new ObjectEventHandler(ObjectOpenedForModify);
                Active.Database.ObjectOpenedForModify -= new ObjectEventHandler(PeltelinSigns.DoNothing);

                Active.Document.CommandWillStart += new CommandEventHandler(PeltelinSigns.DoNothing);
                Active.Document.CommandWillStart -= new CommandEventHandler(WillStart);
                Active.Document.CommandWillStart += new CommandEventHandler(WillStart);
                Active.Document.CommandWillStart -= new CommandEventHandler(PeltelinSigns.DoNothing);

                Active.Document.CommandEnded += new CommandEventHandler(PeltelinSigns.DoNothing);
                Active.Document.CommandEnded -= new CommandEventHandler(CommandEnded);
                Active.Document.CommandEnded += new CommandEventHandler(CommandEnded);
                Active.Document.CommandEnded -= new CommandEventHandler(PeltelinSigns.DoNothing);

                // Failed and cancelled commands are routed to the same CommandEnded handler as
                // completed ones, so the lists are cleared and tracking restored for those too.
                Active.Document.CommandFailed += new CommandEventHandler(PeltelinSigns.DoNothing);
                Active.Document.CommandFailed -= new CommandEventHandler(CommandEnded);
                Active.Document.CommandFailed += new CommandEventHandler(CommandEnded);
                Active.Document.CommandFailed -= new CommandEventHandler(PeltelinSigns.DoNothing);

                Active.Document.CommandCancelled += new CommandEventHandler(PeltelinSigns.DoNothing);
                Active.Document.CommandCancelled -= new CommandEventHandler(CommandEnded);
                Active.Document.CommandCancelled += new CommandEventHandler(CommandEnded);
                Active.Document.CommandCancelled -= new CommandEventHandler(PeltelinSigns.DoNothing);
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - RefreshEvent: " + ex.Message);
            }
        }

        /// <summary>
        /// Runs before the command does, so the object handlers and CommandEnded know which command
        /// caused the changes they see.
        /// </summary>
        internal void WillStart(object sender, CommandEventArgs e)
        {
            eventName = e.GlobalCommandName;
        }

        /// <summary>
        /// New block references go to blockIds and new general note labels go to alignIds; any
        /// other appended object is ignored.
        /// </summary>
        internal void ObjectAppended(object o, ObjectEventArgs e)
        {
            try
            {
                if (!trackChanges)
                    return;

                // Objects touched while creating, opening, closing, quitting or saving drawings
                // are not tracked. The same filter is repeated in every object handler.
                if (eventName == "NEW" || eventName == "OPEN" || eventName == "CLOSEALL" || eventName == "CLOSE" || eventName == "QUIT" || eventName == "SAVE" || eventName == "QSAVE")
                    return;

                // The DXF name comes from the id's runtime class, so the object does not have to
                // be opened to classify it.
                if (e.DBObject.ObjectId.ObjectClass.DxfName == "INSERT")
                {
                    blockIds.Add(e.DBObject.ObjectId);
                }
                else if (e.DBObject.ObjectId.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                {
                    alignIds.Add(e.DBObject.ObjectId);
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - ObjectAppended: " + ex.Message);
            }
        }

        /// <summary>
        /// Sorts a modified object by DXF class. Block references, alignments and lines go to their
        /// own lists, general note labels are dropped, and anything else lands in labelIds. An
        /// object modified several times in one command is added each time.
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
                {
                    blockIds.Add(e.DBObject.ObjectId);
                }
                else if (e.DBObject.ObjectId.ObjectClass.DxfName == "AECC_ALIGNMENT")
                {
                    alignIds.Add(e.DBObject.ObjectId);
                }
                else if (e.DBObject.ObjectId.ObjectClass.DxfName == "LINE")
                {
                    lineIds.Add(e.DBObject.ObjectId);
                }
                else if (e.DBObject.ObjectId.ObjectClass.DxfName != "AECC_GENERAL_NOTE_LABEL")
                {
                    labelIds.Add(e.DBObject.ObjectId);
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - ObjectModified: " + ex.Message);
            }
        }

        /// <summary>
        /// This event fires for both erase and unerase, and both are recorded. Only block
        /// references and alignments are kept. AlignmentErase later checks each alignment's
        /// IsErased flag and undo state to decide what actually counts.
        /// </summary>
        private static void ObjectErased(object sender, ObjectErasedEventArgs e)
        {
            try
            {
                if (!trackChanges)
                    return;

                if (eventName == "NEW" || eventName == "OPEN" || eventName == "CLOSEALL" || eventName == "CLOSE" || eventName == "QUIT" || eventName == "SAVE" || eventName == "QSAVE")
                    return;

                if (e.DBObject.ObjectId.ObjectClass.DxfName == "INSERT")
                {
                    blockIds.Add(e.DBObject.ObjectId);
                }
                else if (e.DBObject.ObjectId.ObjectClass.DxfName == "AECC_ALIGNMENT")
                {
                    alignIds.Add(e.DBObject.ObjectId);
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - ObjectErased: " + ex.Message);
            }
        }

        /// <summary>
        /// Captures an alignment's start point the first time it is opened for write in this
        /// command. Later openings fail the Any check, so the stored point stays the pre-edit
        /// position. Unlike the other handlers, the filter checks here run outside the try block.
        /// </summary>
        private static void ObjectOpenedForModify(object sender, ObjectEventArgs e)
        {
            if (!trackChanges)
                return;

            if (eventName == "NEW" || eventName == "OPEN" || eventName == "CLOSEALL" || eventName == "CLOSE" || eventName == "QUIT" || eventName == "SAVE" || eventName == "QSAVE")
                return;

            try
            {
                // Only the first opening of each alignment per command is stored; the dictionary
                // is emptied when the command ends.
                if (e.DBObject.ObjectId.ObjectClass.DxfName == "AECC_ALIGNMENT" && !alignPoints.Any(a => a.Key == e.DBObject.ObjectId))
                {
                    Autodesk.Civil.DatabaseServices.Alignment alignment = (Autodesk.Civil.DatabaseServices.Alignment)e.DBObject;

                    // An alignment with no sub-entities is skipped and gets no baseline point.
                    if (alignment.Entities.Count == 0)
                        return;

                    // The alignment is cast to Curve to read StartPoint. Example: (100,200,0)
                    // stored here and (110,195,0) after a MOVE gives AlignmentMove a shift of
                    // (10,-5,0).
                    alignPoints.Add(e.DBObject.ObjectId, ((Curve)alignment).StartPoint);
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - ObjectOpenedForModify: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns true only for copy, erase, move, the two undo commands and FDOTUPDATEALIGNMENT.
        /// Every other command ends with no repairs.
        /// </summary>
        private static bool ValidRefreshEvent()
        {
            if (eventName == "COPY" || eventName == "ERASE" || eventName == "MOVE" || eventName == "U" || eventName == "UNDO" || eventName == "FDOTUPDATEALIGNMENT")
                return true;

            return false;
        }

        /// <summary>
        /// Single exit point for every command, whether it completed, failed or was cancelled. It
        /// decides from eventName which repairs to run, all inside one locked document and an outer
        /// transaction, and then always resets the shared state in finally.
        /// </summary>
        internal void CommandEnded(object sender, CommandEventArgs e)
        {
            // Switched off first because the repair edits below fire the same database events and
            // would otherwise append to the lists being processed.
            trackChanges = false;
            // Saved here and restored in finally, so the tooltip is disabled only for the length
            // of this method, whichever path it takes.
            bool tooltips = SignsApp.peltelinSigns.toolTipExtra.Enabled;

            try
            {
                // Disable tooltips
                SignsApp.peltelinSigns.toolTipExtra.Enabled = false;

                // Quitting or closing all drawings only hides the toolbox window and skips every
                // repair; the finally block still runs.
                if (eventName == "QUIT" || eventName == "CLOSEALL")
                {
                    ((Autodesk.AutoCAD.Windows.Window)SignsApp.peltelinSigns.toolboxPS).Visible = false;
                    return;
                }

                // The check happens before the document is locked, so commands that need no repair
                // never touch the database.
                if (!ValidRefreshEvent())
                    return;

                // The lock allows database writes from this event handler. Each helper below opens
                // its own open-close transaction nested inside the transaction started next.
                using (Active.Document.LockDocument())
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                    {
                        // U and UNDO only resync the assembly list and skip all geometry repairs.
                        if (eventName == "U" || eventName == "UNDO")
                        {
                            // Import/remove any assemblies from list and update variables
                            RefreshAssemblies();

                            trans.Commit();
                            return;
                        }

                        // Empty groups are removed before any other repair, for every command that
                        // gets past this point.
                        CleanGroups();

                        // FDOTUPDATEALIGNMENT moves connectors first, then rewrites station
                        // labels, and skips the alignment, label cleanup, connector cleanup and
                        // assembly steps.
                        if (eventName == "FDOTUPDATEALIGNMENT")
                        {
                            MovePieces();
                            PostMove();

                            trans.Commit();
                            return;
                        }
                        else if (eventName.StartsWith("PELTELIN"))
                        {
                            return;
                        }

                        // Alignment changed / moved
                        if (Dralelin.Properties.Settings.Default.userAlignmentMove)
                            AlignmentMove();

                        // Alignment removed
                        if (Dralelin.Properties.Settings.Default.userAlignmentRemove)
                            AlignmentErase();

                        // Posts and Panels moved
                        PostMove();

                        // Connectors moved
                        MovePieces();

                        // Delete invalid labels
                        CleanLabels();

                        // Delete invalid connectors
                        CleanConnectors();

                        // Import/remove any assemblies from list and update variables
                        RefreshAssemblies();

                        // Refresh clean up window
                        if(SignsApp.peltelinSigns.windowCleanup != null)
                            RefreshCleanUp();

                        // Commit after all helpers have run; Regen then redraws the view so the
                        // moved and erased pieces show.
                        trans.Commit();
                        Active.Editor.Regen();
                    }
                }
            }
            catch (System.Exception ex)
            {

                Common.LogUtility.Log("RefreshEvent - CommandEnded: " + ex.Message);
            }
            finally
            {
                // Clearing here, on success or failure, makes each command start with empty lists,
                // so stale ids never carry into the next refresh.
                blockIds.Clear();
                alignIds.Clear();
                lineIds.Clear();
                labelIds.Clear();
                alignPoints.Clear();

                // Re-enable tooltips
                SignsApp.peltelinSigns.toolTipExtra.Enabled = tooltips;

                // Set focus back on the drawing view
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                trackChanges = true;
            }
        }

        /// <summary>
        /// Brings PeltelinSigns.Assemblies in line with the assembly names found in the drawing.
        /// Each name is imported, then any listed assembly whose name is not among them is removed.
        /// Example: drawing names {A, B} and a list holding {A, C} leaves A and drops C.
        /// </summary>
        internal void RefreshAssemblies()
        {
            try
            {
                // Make sure any child assemblies are imported
                List<string> names = PeltelinSigns.GetAssemblyNamesDrawing();

                // Every name is passed to ImportAssembly, including names that are already listed.
                foreach (string name in names)
                {
                    PeltelinSigns.ImportAssembly(name);
                }

                // Remove any assemblies not used in this drawing
                List<SignAssembly> assembliesCopy = new List<SignAssembly>();

                // Copied first, so the removals below do not change the collection being
                // enumerated.
                foreach (SignAssembly assembly in PeltelinSigns.Assemblies)
                {
                    assembliesCopy.Add(assembly);
                }

                foreach (SignAssembly assembly in assembliesCopy)
                {
                    if (!names.Contains(assembly.Name))
                        PeltelinSigns.Assemblies.Remove(assembly);
                }
            }
            catch(System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - RefreshAssemblies: " + ex.Message);
            }
        }

        /// <summary>
        /// Asks the cleanup window to recompute its issues at most once per call. It stops at the
        /// first changed block that carries a Panel or Post xrecord; failing that, it recomputes
        /// when any alignment id was recorded.
        /// </summary>
        internal static void RefreshCleanUp()
        {
            try
            {
                // Refresh if signs were changed
                foreach (ObjectId id in blockIds)
                {
                    // Both Panel and Post xrecords count, so a change to either part of a sign
                    // triggers the refresh.
                    if (PeltelinSigns.ContainsXrecord(id, "Panel") || PeltelinSigns.ContainsXrecord(id, "Post"))
                    {
                        SignsApp.peltelinSigns.windowCleanup.GetIssues();
                        return;
                    }
                }

                // Refresh if baseline was moved or notable points changed
                if (alignIds.Count != 0)
                {
                    SignsApp.peltelinSigns.windowCleanup.GetIssues();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - RefreshCleanUp: " + ex.Message);
            }
        }

        /// <summary>
        /// Erases general note labels whose Sign xrecord points at a sign that no longer resolves
        /// to a live object. Labels without an extension dictionary or without a Sign entry are
        /// left alone.
        /// </summary>
        public static void CleanLabels()
        {
            try
            {
                // Model space is walked in an open-close transaction nested inside CommandEnded's
                // transaction; writes here take effect only when Commit is reached.
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable blkTbl = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord modelSpace = (BlockTableRecord)trans.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    // Cycle through model space
                    foreach (ObjectId entId in modelSpace)
                    {
                        if (entId.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                        {
                            Entity ent = (Entity)trans.GetObject(entId, OpenMode.ForRead);

                            // Get extension dictionary
                            ObjectId extDictId = ent.ExtensionDictionary;

                            if (!extDictId.IsNull)
                            {
                                DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                                // Get the xrecord
                                if (extDict.Contains("Sign"))
                                {
                                    TypedValue[] values = ((Xrecord)trans.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead)).Data.AsArray();

                                    // The first xrecord value is the sign's handle as a
                                    // hexadecimal string; for example "1A2B" parses to 6699.
                                    Handle h = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                                    ObjectId signId = ObjectId.Null;
                                    // If the handle is not in the database, signId stays null,
                                    // which the check below treats as a missing sign.
                                    Active.Database.TryGetObjectId(h, out signId);

                                    // Check if the sign still exists
                                    if (signId.IsNull || !signId.IsValid || signId.IsErased || signId.IsEffectivelyErased)
                                    {
                                        ((NoteLabel)trans.GetObject(entId, OpenMode.ForWrite)).Erase();
                                    }
                                }
                            }
                        }
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - CleanLabels: " + ex.Message);
            }
        }

        /// <summary>
        /// Erases connector lines whose sign or panel no longer exists. The line's Connector
        /// xrecord holds, by index: 0, the handle of an xref block reference, or blank when the
        /// sign is in this drawing; 1, the sign's handle; 3, the panel's handle. All handles are
        /// hexadecimal strings.
        /// </summary>
        public static void CleanConnectors()
        {
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable blkTbl = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord modelSpace = (BlockTableRecord)trans.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    // Cycle through model space
                    foreach (ObjectId entId in modelSpace)
                    {
                        // Ids are checked for validity before the DXF name is read, so erased
                        // entries in model space are skipped.
                        if (!entId.IsNull && entId.IsValid && !entId.IsErased && !entId.IsEffectivelyErased && entId.ObjectClass.DxfName == "LINE")
                        {
                            Entity ent = (Entity)trans.GetObject(entId, OpenMode.ForRead);

                            // Get extension dictionary
                            ObjectId extDictId = ent.ExtensionDictionary;

                            if (!extDictId.IsNull)
                            {
                                DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                                // Get the xrecord
                                if (extDict.Contains("Connector"))
                                {
                                    TypedValue[] values = ((Xrecord)trans.GetObject(extDict.GetAt("Connector"), OpenMode.ForRead)).Data.AsArray();

                                    // The sign handle at index 1 is parsed up front; whether it is
                                    // looked up here or inside an xref depends on index 0.
                                    Handle xrefh = new Handle(Convert.ToInt64(values[1].Value.ToString(), 16));
                                    ObjectId signId = ObjectId.Null;

                                    // A blank index 0 means the sign lives in this drawing and is
                                    // found directly. Otherwise the sign is resolved inside the
                                    // referenced xref by GetXrefChildId.
                                    if (string.IsNullOrWhiteSpace(values[0].Value.ToString()))
                                    {
                                        Active.Database.TryGetObjectId(xrefh, out signId);
                                    }
                                    else
                                    {
                                        signId = PeltelinSigns.GetXrefChildId(new Handle(Convert.ToInt64(values[0].Value.ToString(), 16)), xrefh);
                                    }

                                    // Check if the sign still exists
                                    if (signId.IsNull || !signId.IsValid || signId.IsErased || signId.IsEffectivelyErased)
                                    {
                                        ((Line)trans.GetObject(entId, OpenMode.ForWrite)).Erase();
                                    }
                                    else
                                    {
                                        // The panel handle at index 3 is always looked up in this
                                        // drawing, even when the sign came from an xref.
                                        xrefh = new Handle(Convert.ToInt64(values[3].Value.ToString(), 16));
                                        ObjectId panelId = ObjectId.Null;
                                        Active.Database.TryGetObjectId(xrefh, out panelId);

                                        // Check if the panel still exists
                                        if (panelId.IsNull || !panelId.IsValid || panelId.IsErased || panelId.IsEffectivelyErased)
                                        {
                                            ((Line)trans.GetObject(entId, OpenMode.ForWrite)).Erase();
                                        }
                                    }
                                }
                            }
                        }
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - CleanConnectors: " + ex.Message);
            }
        }

        // Alignment has been moved
        internal static void AlignmentMove()
        {
            try
            {
                // Check to see if we even have any changed alignments
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // With no alignment ids recorded there is nothing to shift, and the method
                    // returns before scanning model space.
                    if (alignIds.Count == 0)
                    {
                        trans.Commit();
                        return;
                    }

                    // Maps each sign moved here to the alignment that moved it, so the label pass
                    // below uses the same shift as the sign.
                    Dictionary<ObjectId, ObjectId> movedSigns = new Dictionary<ObjectId, ObjectId>();

                    BlockTable blkTbl = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord modelSpace = (BlockTableRecord)trans.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    // Cycle through model space
                    foreach (ObjectId id in modelSpace)
                    {
                        // Signs already in blockIds were changed by the command itself and are not
                        // shifted a second time.
                        if (id.ObjectClass.DxfName == "INSERT" && !blockIds.Contains(id) && !id.IsNull && id.IsValid && !id.IsErased && !id.IsEffectivelyErased)
                        {
                            Entity ent = (Entity)trans.GetObject(id, OpenMode.ForRead);

                            // Get extension dictionary
                            ObjectId extDictId = ent.ExtensionDictionary;

                            if (!extDictId.IsNull)
                            {
                                DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                                // Check if the sign is associated with an alignment
                                if (extDict.Contains("Alignment"))
                                {
                                    TypedValue[] values = ((Xrecord)trans.GetObject(extDict.GetAt("Alignment"), OpenMode.ForRead)).Data.AsArray();

                                    // The first Alignment xrecord value is the alignment's handle
                                    // as a hexadecimal string.
                                    Handle h = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                                    ObjectId alignId = ObjectId.Null;
                                    Active.Database.TryGetObjectId(h, out alignId);

                                    // Check if the alignment was moved
                                    if (!alignId.IsNull && alignId.IsValid && !alignId.IsErased && !alignId.IsEffectivelyErased && alignIds.Contains(alignId))
                                    {
                                        // Move the sign by the shift of the alignment's start point
                                        Matrix3d dmove = Matrix3d.Displacement(((Curve)(Alignment)trans.GetObject(alignId, OpenMode.ForRead)).StartPoint - alignPoints[alignId]);
                                        ((Entity)trans.GetObject(id, OpenMode.ForWrite)).TransformBy(dmove);
                                        // Adding the sign to blockIds makes PostMove and
                                        // MovePieces update its station label and connectors later
                                        // in CommandEnded.
                                        blockIds.Add(id);
                                        movedSigns.Add(id, alignId);
                                    }
                                }

                            }
                        }
                    }

                    // CHECK LABELS TOO
                    foreach (ObjectId id in modelSpace)
                    {
                        // Second pass: only labels whose Sign xrecord names a sign moved in the
                        // first pass are shifted.
                        if (id.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL" && !id.IsNull && id.IsValid && !id.IsErased && !id.IsEffectivelyErased)
                        {
                            Entity ent = (Entity)trans.GetObject(id, OpenMode.ForRead);

                            // Get extension dictionary
                            ObjectId extDictId = ent.ExtensionDictionary;

                            if (!extDictId.IsNull)
                            {
                                DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                                // Get the xrecord
                                if (extDict.Contains("Sign"))
                                {
                                    TypedValue[] values = ((Xrecord)trans.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead)).Data.AsArray();

                                    Handle h = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                                    ObjectId signId = ObjectId.Null;
                                    Active.Database.TryGetObjectId(h, out signId);

                                    // Check if the sign moved too
                                    if (!signId.IsNull && signId.IsValid && !signId.IsErased && !signId.IsEffectivelyErased && movedSigns.Any(a => a.Key == signId))
                                    {
                                        // Move the label
                                        Alignment alignment = (Alignment)trans.GetObject(movedSigns[signId], OpenMode.ForRead);
                                        // The shift is recomputed from the alignment tied to the
                                        // sign. Example: a start point stored at (50,0,0) and now
                                        // at (50,20,0) moves the label by (0,20,0), matching its
                                        // sign.
                                        Matrix3d dmove = Matrix3d.Displacement(((Curve)alignment).StartPoint - alignPoints[alignment.Id]);
                                        ((Entity)trans.GetObject(id, OpenMode.ForWrite)).TransformBy(dmove);
                                    }
                                }

                            }
                        }
                    }

                    trans.Commit();
                }
            }
            catch(System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - AlignmentMove: " + ex.Message);
            }
        }

        // Alignment has been erased
        internal static void AlignmentErase()
        {
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // Check to see if we even have any candidate alignments
                    List<ObjectId> alignsErased = new List<ObjectId>();

                    foreach (ObjectId id in alignIds)
                    {
                        // The alignment is opened with the open-erased flag because it is already
                        // erased. Erasures made while undoing are excluded.
                        if (id.IsErased && !((Entity)trans.GetObject(id, OpenMode.ForRead, true)).IsUndoing)
                        {
                            alignsErased.Add(id);
                        }
                    }

                    // If no recorded alignment is actually erased, nothing is scanned and the
                    // method returns.
                    if (alignsErased.Count == 0)
                    {
                        trans.Commit();
                        return;
                    }

                    // Becomes true after the first confirmation, so the prompt appears at most
                    // once per call.
                    bool ask = false;
                    BlockTable blkTbl = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord modelSpace = (BlockTableRecord)trans.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    // Cycle through model space
                    foreach (ObjectId id in modelSpace)
                    {
                        if (id.ObjectClass.DxfName == "INSERT" && !id.IsNull && id.IsValid && !id.IsErased && !id.IsEffectivelyErased)
                        {
                            Entity ent = (Entity)trans.GetObject(id, OpenMode.ForRead);

                            // Get extension dictionary
                            ObjectId extDictId = ent.ExtensionDictionary;

                            if (!extDictId.IsNull)
                            {
                                DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                                // Check if the sign is associated with an alignment
                                if (extDict.Contains("Alignment"))
                                {
                                    TypedValue[] values = ((Xrecord)trans.GetObject(extDict.GetAt("Alignment"), OpenMode.ForRead)).Data.AsArray();

                                    Handle h = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                                    ObjectId alignId = ObjectId.Null;
                                    Active.Database.TryGetObjectId(h, out alignId);

                                    // Check if the alignment was erased
                                    if (!alignId.IsNull && alignsErased.Contains(alignId))
                                    {
                                        // Display asking message only once
                                        if (Dralelin.Properties.Settings.Default.userAlignmentWarning && !ask)
                                        {
                                            // Remove sign
                                            if(MessageBox.Show("Remove signs associated with removed alignments?", "Remove Alignman Signs?", MessageBoxButtons.OKCancel) != System.Windows.Forms.DialogResult.OK)
                                            {
                                                // The prompt comes before the first matching sign is
                                                // erased, so Cancel returns with no signs removed.
                                                trans.Commit();
                                                return;
                                            }

                                            ask = true;
                                        }

                                        ((Entity)trans.GetObject(id, OpenMode.ForWrite)).Erase();
                                        // Recorded so RefreshCleanUp and the other later steps
                                        // treat the erased sign as changed.
                                        blockIds.Add(id);
                                    }
                                }
                            }
                        }
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - AlignmentErase: " + ex.Message);
            }
        }

        // Move any panel and post connectors if the sign moves
        internal static void MovePieces()
        {
            // Moves every connector attached to a changed sign or line, then every connector line
            // whose Connector xrecord names one of the changed xref blocks. connsDone makes sure
            // each connector is moved at most once per call, even when several changed pieces
            // share it.
            try
            {
                List<ObjectId> connsDone = new List<ObjectId>();
                List<ObjectId> ids = new List<ObjectId>();
                List<ObjectId> xrefIds = new List<ObjectId>();
                List<ObjectId> linesCandidate = new List<ObjectId>();

                // Changed blocks and changed lines are handled together; a line yields itself as
                // its connector through GetConnectorId.
                ids.AddRange(blockIds);
                ids.AddRange(lineIds);

                // Update internal connectors
                foreach (ObjectId id in ids)
                {
                    if (id.IsNull || !id.IsValid || id.IsErased || id.IsEffectivelyErased)
                        continue;

                    List<ObjectId> connIds = new List<ObjectId>();

                    // A post has one connector, found through its Connector xrecord. A panel can
                    // have several, returned by Connector.GetPanelConnectorIds. Entities that are
                    // neither produce an empty list.
                    if (PeltelinSigns.ContainsXrecord(id, "Post"))
                    {
                        ObjectId connId = GetConnectorId(id);
                        // GetConnectorId returns a null id when nothing is found; that id is
                        // skipped in the loop below.
                        connIds.Add(connId);
                    }
                    else if (PeltelinSigns.ContainsXrecord(id, "Panel"))
                    {
                        connIds = Connector.GetPanelConnectorIds(id);
                    }

                    foreach (ObjectId connId in connIds)
                    {
                        // Move
                        if (connId.IsNull || !connId.IsValid || connId.IsErased || connId.IsEffectivelyErased || connsDone.Contains(connId))
                            continue;

                        // MoveConnector is called once per distinct connector id.
                        Connector.MoveConnector(connId);
                        connsDone.Add(connId);
                    }
                }

                // Next get xref signs
                xrefIds = GetXrefIds(ids);

                // A null result means GetXrefIds failed and logged the error; either way there is
                // nothing more to move.
                if (xrefIds == null || xrefIds.Count == 0)
                    return;

                // Get any lines connecting xrefs
                linesCandidate = GetXrefLines(xrefIds);

                // Update
                foreach (ObjectId id in linesCandidate)
                {
                    // Move
                    if (connsDone.Contains(id))
                        continue;

                    // Connectors already moved in the first loop are skipped above, so an xref
                    // connector is never moved twice.
                    Connector.MoveConnector(id);
                    connsDone.Add(id);
                }
            }
            catch(System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - MovePieces: " + ex.Message);
            }
        }

        /// <summary>
        /// For each post among the changed blocks, recomputes its station and passes "STA. " plus
        /// the station to UpdateLabels. A post whose alignment handle no longer resolves is skipped
        /// and keeps its label. A post with no Alignment xrecord gets "STA. " with an empty
        /// station. An empty station result becomes "STA. N/A".
        /// </summary>
        private static void PostMove()
        {
            try
            {
                // Next update any labels in signs that have STA numbers
                foreach (ObjectId id in blockIds)
                {
                    if (id.IsNull || !id.IsValid || id.IsErased || id.IsEffectivelyErased)
                        continue;

                    if (PeltelinSigns.ContainsXrecord(id, "Post"))
                    {
                        string sta = string.Empty;

                        // Check if it has an alignment at some point
                        if (PeltelinSigns.ContainsXrecord(id, "Alignment"))
                        {
                            TypedValue[] values = PeltelinSigns.GetXrecordValues(id, "Alignment");
                            // The first Alignment xrecord value is the alignment handle as a
                            // hexadecimal string.
                            Handle h = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                            ObjectId align = ObjectId.Null;
                            Active.Database.TryGetObjectId(h, out align);

                            if (align.IsNull || !align.IsValid || align.IsErased || align.IsEffectivelyErased)
                                continue;

                            // Get the alignment at that basis point and it's stationing
                            string offset = string.Empty;
                            // Fills sta and offset by ref, measured from the post's centre point
                            // against the alignment; only the station is used.
                            PlacementGuide.GetStationOffset(ref sta, ref offset, align, PeltelinSigns.GetCenterPoint(id));

                            if (string.IsNullOrEmpty(sta))
                                sta = "N/A";
                        }

                        UpdateLabels(id, "STA. " + sta);
                    }
                }
            }
            catch(System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - PostMove: " + ex.Message);
            }
        }

        /// <summary>
        /// Rewrites, on every general note label whose Sign xrecord names this post, each text
        /// component override that starts with "STA. ". The number of decimals kept follows the
        /// label's current text, and falls back to the userDecimalPlaces setting only when that
        /// text is "STA. N/A".
        /// </summary>
        public static void UpdateLabels(ObjectId postId, string newText)
        {
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockReference blockRef = (BlockReference)trans.GetObject(postId, OpenMode.ForRead);
                    BlockTable blkTbl = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord modelSpace = (BlockTableRecord)trans.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    // Cycle through model space
                    foreach (ObjectId entId in modelSpace)
                    {
                        if (entId.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                        {
                            Entity ent = (Entity)trans.GetObject(entId, OpenMode.ForRead);

                            // Get extension dictionary
                            ObjectId extDictId = ent.ExtensionDictionary;

                            if (!extDictId.IsNull)
                            {
                                DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                                // Get the xrecord
                                if (extDict.Contains("Sign"))
                                {
                                    TypedValue[] values = ((Xrecord)trans.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead)).Data.AsArray();

                                    Handle h = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));

                                    // Labels are matched by comparing handles, because the Sign
                                    // xrecord stores a handle rather than an object id.
                                    if (blockRef.Handle == h)
                                    {
                                        NoteLabel label = (NoteLabel)trans.GetObject(ent.ObjectId, OpenMode.ForWrite);
                                        LabelStyle lStyle = (LabelStyle)trans.GetObject(label.StyleId, OpenMode.ForWrite);

                                        foreach (ObjectId compId in lStyle.GetComponents(LabelStyleComponentType.Text))
                                        {
                                            LabelStyleTextComponent lSTC = (LabelStyleTextComponent)trans.GetObject(compId, OpenMode.ForWrite);
                                            string curText = label.GetTextComponentOverride(compId);

                                            // Text components whose override does not start with
                                            // "STA. " are left untouched.
                                            if (curText.StartsWith("STA. "))
                                            {
                                                // A bare "N/A" argument replaces the override
                                                // outright, with no decimal handling.
                                                if (newText == "N/A")
                                                {
                                                    label.SetTextComponentOverride(compId, "N/A");
                                                }
                                                else
                                                {
                                                    // The "Request" setting is treated as 0 places.
                                                    string places = Dralelin.Properties.Settings.Default.userDecimalPlaces;

                                                    // force default on request
                                                    if (places == "Request")
                                                        places = "0";

                                                    // check if there were any decimals after change
                                                    if (curText != "STA. N/A")
                                                    {
                                                        // Substring(5) skips the "STA. " prefix. If the old
                                                        // station had a decimal point, two places are kept;
                                                        // otherwise none.
                                                        if (curText.Substring(5).Contains('.'))
                                                            places = "2";
                                                        else
                                                            places = "0";
                                                    }

                                                    // The prefix's own dot sits at index 3, so only a
                                                    // dot inside the station yields an index above 5.
                                                    // Example: "STA. 1234.567" gives 9. With 0 places it
                                                    // becomes "STA. 1234", and with 2 places, since 9 <
                                                    // 13 - 3, it becomes "STA. 1234.56".
                                                    int decIdx = newText.LastIndexOf('.');

                                                    // if we have more than 5 digits before the decimal
                                                    if (decIdx > 5)
                                                    {
                                                        // remove the decimal and everything after
                                                        if (places == "0")
                                                        {
                                                            newText = newText.Remove(decIdx);
                                                        }
                                                        // only keep 2 decimal places
                                                        else if (places == "2" && decIdx < newText.Length - 3)
                                                        {
                                                            // When two or fewer digits already follow the dot,
                                                            // for example "STA. 1234.5", the condition fails and
                                                            // the text is kept as is.
                                                            newText = newText.Remove(decIdx + 3);
                                                        }
                                                    }

                                                    label.SetTextComponentOverride(compId, newText);
                                                }
                                            }
                                        }
                                    }
                                }

                            }
                        }
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - UpdateLabels: " + ex.Message);
            }
        }

        /// <summary>
        /// Collects the distinct assembly names of panels among the changed blocks that carry an
        /// Alignment xrecord. Entities in the middle of an undo are skipped. It returns null, not
        /// an empty list, when an exception is caught.
        /// </summary>
        internal static List<string> GetAssemblyNamesAlign()
        {
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<string> names = new List<string>();
                    foreach (ObjectId id in blockIds)
                    {
                        if (!id.IsNull && id.IsValid && !id.IsErased && !id.IsEffectivelyErased)
                        {
                            Entity ent = (Entity)trans.GetObject(id, OpenMode.ForRead);

                            if(!ent.IsUndoing && PeltelinSigns.ContainsXrecord(id, "Panel"))
                            {
                                // Get extension dictionary
                                ObjectId extDictId = ent.ExtensionDictionary;
                                if(!extDictId.IsNull)
                                {
                                    DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                                    if(extDict.Contains("Alignment"))
                                    {
                                        // Duplicates are filtered here, so each assembly name
                                        // appears once even when several of its panels changed.
                                        string name = PeltelinSigns.GetPanelAssemblyNameXrecord(id);

                                        if (!names.Contains(name))
                                            names.Add(name);
                                    }
                                }
                            }
                        }
                    }


                    trans.Commit();
                    return names;
                }
            }
            catch (System.Exception ex)
            {

                Common.LogUtility.Log("RefreshEvent - GetAssemblyNamesAlign: " + ex.Message);
            }

            return null;
        }

        /// <summary>
        /// Returns the connector line for a sign block, or the line itself for a line, and a null
        /// id in every other case: other DXF classes, entities being undone, no or invalid
        /// extension dictionary, no Connector xrecord, or an exception. On a block reference, index
        /// 0 of the Connector xrecord is read as the line's hexadecimal handle.
        /// </summary>
        internal static ObjectId GetConnectorId(ObjectId entId)
        {
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    if (entId.ObjectClass.DxfName != "INSERT" && entId.ObjectClass.DxfName != "LINE")
                    {
                        trans.Commit();
                        return ObjectId.Null;
                    }

                    Entity ent = (Entity)trans.GetObject(entId, OpenMode.ForRead);

                    if (ent.IsUndoing)
                    {
                        trans.Commit();
                        return ObjectId.Null;
                    }

                    // Get extension dictionary
                    ObjectId extDictId = ent.ExtensionDictionary;

                    if (extDictId.IsNull || !extDictId.IsValid || extDictId.IsErased || extDictId.IsEffectivelyErased)
                    {
                        trans.Commit();
                        return ObjectId.Null;
                    }

                    DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                    // Make sure this sign has a connector
                    if (!extDict.Contains("Connector"))
                    {
                        trans.Commit();
                        return ObjectId.Null;
                    }

                    // Get connector ID
                    TypedValue[] cValues = ((Xrecord)trans.GetObject(extDict.GetAt("Connector"), OpenMode.ForRead)).Data.AsArray();
                    ObjectId connId = ObjectId.Null;

                    // A handle that does not resolve leaves connId null, which MovePieces then
                    // skips.
                    if (entId.ObjectClass.DxfName == "INSERT")
                    {
                        Handle h = new Handle(Convert.ToInt64(cValues[0].Value.ToString(), 16));
                        Active.Database.TryGetObjectId(h, out connId);
                    }
                    else
                    {
                        // A line carrying a Connector xrecord is its own connector, so its id is
                        // returned unchanged.
                        connId = entId;
                    }

                    trans.Commit();
                    return connId;
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - GetConnectorId: " + ex.Message);
            }

            return ObjectId.Null;
        }

        /// <summary>
        /// Keeps the changed block references whose block name matches the name of a node in the
        /// host drawing's xref graph. Erased, invalid, non-INSERT and undoing entries are dropped.
        /// It returns null if an exception is caught.
        /// </summary>
        private static List<ObjectId> GetXrefIds(List<ObjectId> ids)
        {
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<ObjectId> xrefIds = new List<ObjectId>();

                    foreach (ObjectId id in ids)
                    {
                        if (id.IsNull || !id.IsValid || id.IsErased || id.IsEffectivelyErased || id.ObjectClass.DxfName != "INSERT")
                            continue;

                        BlockReference br = (BlockReference)trans.GetObject(id, OpenMode.ForRead);

                        if (br.IsUndoing)
                            continue;

                        // The xref graph is built again for each candidate block reference;
                        // passing true asks for the graph including ghost nodes.
                        XrefGraph xGraph = Active.Database.GetHostDwgXrefGraph(true);
                        XrefGraphNode candidateNode = null;

                        // Cycle through them all
                        for (int i = 0; i < xGraph.NumNodes; i++)
                        {
                            XrefGraphNode xNode = xGraph.GetXrefNode(i);

                            // Check if it's the one we've got here
                            if (xNode.Name == br.Name)
                            {
                                candidateNode = xNode;
                                break;
                            }
                        }

                        if (candidateNode == null)
                            continue;

                        xrefIds.Add(id);
                    }

                    trans.Commit();
                    return xrefIds;
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - GetXrefIds: " + ex.Message);
            }

            return null;
        }

        /// <summary>
        /// Returns the connector lines in model space whose Connector xrecord index 0 holds the
        /// handle of one of the given xref block references. It returns null if an exception is
        /// caught.
        /// </summary>
        public static List<ObjectId> GetXrefLines(List<ObjectId> xrefIds)
        {
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<ObjectId> conns = new List<ObjectId>();

                    BlockTable blkTbl = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord modelSpace = (BlockTableRecord)trans.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead);

                    // Cycle through model space
                    foreach (ObjectId id in modelSpace)
                    {
                        if (id.IsNull || !id.IsValid || id.IsErased || id.IsEffectivelyErased || id.ObjectClass.DxfName != "LINE")
                            continue;

                        Entity ent = (Entity)trans.GetObject(id, OpenMode.ForRead);

                        // Get extension dictionary
                        ObjectId extDictId = ent.ExtensionDictionary;

                        if (!extDictId.IsNull)
                        {
                            DBDictionary extDict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                            // Get the xrecord
                            if (extDict.Contains("Connector"))
                            {
                                TypedValue[] values = ((Xrecord)trans.GetObject(extDict.GetAt("Connector"), OpenMode.ForRead)).Data.AsArray();

                                // The sign handle at index 1 is parsed even though only index 0
                                // decides membership here.
                                Handle xrefh = new Handle(Convert.ToInt64(values[1].Value.ToString(), 16));

                                // A blank index 0 marks a connector to a sign in this drawing,
                                // which is never part of the xref set.
                                if (!string.IsNullOrWhiteSpace(values[0].Value.ToString()))
                                {
                                    ObjectId parentXrefId = ObjectId.Null;
                                    Handle parentXrefh = new Handle(Convert.ToInt64(values[0].Value.ToString(), 16));
                                    Active.Database.TryGetObjectId(parentXrefh, out parentXrefId);

                                    if(!parentXrefId.IsNull && parentXrefId.IsValid && !parentXrefId.IsErased && !parentXrefId.IsEffectivelyErased && xrefIds.Contains(parentXrefId))
                                        conns.Add(id);
                                }
                            }

                        }
                    }

                    trans.Commit();
                    return conns;
                }
            }
            catch(System.Exception ex)
            {
                Common.LogUtility.Log("RefreshEvent - GetXrefLines: " + ex.Message);
            }

            return null;
        }

        /// <summary>
        /// Removes every group that has no entities from the group dictionary.
        /// </summary>
        internal static void CleanGroups()
        {
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    DBDictionary groupDict = (DBDictionary)trans.GetObject(Active.Database.GroupDictionaryId, OpenMode.ForWrite);
                    ObjectIdCollection emptyGroups = new ObjectIdCollection();

                    // Find empty groups
                    foreach (Autodesk.AutoCAD.DatabaseServices.DBDictionaryEntry entry in groupDict)
                    {
                        // Each group is opened through its dictionary key.
                        Group grp = (Group)trans.GetObject(groupDict.GetAt(entry.Key.ToString()), OpenMode.ForRead);
                        // Empty groups are collected first and removed afterwards, so the
                        // dictionary is not changed while it is being enumerated.
                        if (grp.NumEntities == 0)
                            emptyGroups.Add(grp.ObjectId);
                    }

                    // Remove
                    foreach (ObjectId id in emptyGroups)
                    {
                        groupDict.Remove(id);
                    }

                    trans.Commit();
                }
            }
            catch(System.Exception ex)
            {
                LogUtility.Log("RefreshEvent - CleanGroups: " + ex.Message);
            }
        }

        /// <summary>
        /// Groups block references by assembly name. Each assembly holds one post and any number of
        /// panels.
        /// </summary>
        internal class AssemblyBlocks
        {
            public List<AssemblyBlock> assemblies = new List<AssemblyBlock>();

            public class AssemblyBlock
            {
                internal string name = string.Empty;
                internal BlockReference post = null;
                internal List<BlockReference> panels = new List<BlockReference>();
            }

            /// <summary>
            /// Finds the assembly with this name, or creates and appends it on first use. A panel
            /// is appended to its panel list, while a post replaces any earlier post, so the last
            /// post added for a name is the one kept.
            /// </summary>
            internal void Add(string assemblyName, BlockReference sign, bool isPanel)
            {
                try
                {
                    AssemblyBlock assBlock;

                    // Get assembly already in progress of being added
                    if (assemblies.Any(a => a.name == assemblyName))
                        assBlock = assemblies.First(a => a.name == assemblyName);
                    else
                    {
                        assBlock = new AssemblyBlock();
                        assBlock.name = assemblyName;
                        assemblies.Add(assBlock);
                    }

                    // Add sign
                    if (isPanel)
                    {
                        assBlock.panels.Add(sign);
                    }
                    else
                    {
                        assBlock.post = sign;
                    }
                }
                catch(System.Exception ex)
                {
                    Common.LogUtility.Log("RefreshEvent - Add: " + ex.Message);
                }
            }
        }

    }
}
