/*
 * Highlights and zooms to the model-space objects that belong to one named sign assembly. An
 * object belongs when it is a block reference carrying a Panel or Post xrecord whose assembly name
 * matches, a general note label whose Sign xrecord holds the hex handle of such a block, or a line
 * whose Connector xrecord does the same. ZoomAndHighlightAssembly checks the Enabled switch and
 * two user settings, then runs highlighting before zooming. Zooming gathers matching bounds into
 * one Extents3d, passed by ref through the three Add helpers, and then resets the current view.
 * Every step catches exceptions and logs them instead of throwing.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using System;
using System.Linq;
using Properties = Dralelin.Properties;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace BelneVel
{
    public class ZoomAndHighlight
    {
        /// <summary>
        /// Global switch read on every call; when false, ZoomAndHighlightAssembly does nothing
        /// regardless of the user settings.
        /// </summary>
        public static bool Enabled = true;
        /// <summary>
        /// Highlight and zoom are independent: either, both or neither run depending on
        /// userHighlight and userZoomUsed, and highlighting always runs first.
        /// </summary>
        public static void ZoomAndHighlightAssembly(string assemblyName)
        {
            if (!Enabled) return;
            if (Properties.Settings.Default.userHighlight)
                ProcessHighlight(assemblyName);
            if (Properties.Settings.Default.userZoomUsed)
                ProcessZoom(assemblyName);
        }
        /// <summary>
        /// Walks every model-space entity, clears any existing highlight, then highlights those
        /// that resolve to assemblyName; the screen is refreshed after the transaction commits.
        /// </summary>
        internal static void ProcessHighlight(string assemblyName)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                    BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false);
                    foreach (ObjectId id in btr)
                    {
                        Entity ent = (Entity)tr.GetObject(id, OpenMode.ForRead, false);
                        // Unhighlighting every entity first clears results from an earlier
                        // assembly, so only the current assembly stays highlighted.
                        ent.Unhighlight();

                        if (id.ObjectClass.DxfName == "INSERT")
                        {
                            var blkRef = (BlockReference)tr.GetObject(id, OpenMode.ForRead, false);
                            // A block with neither xrecord stays unhighlighted, and the continue
                            // keeps it out of the label and line branches.
                            if (PeltelinSigns.ContainsXrecord(id, "Panel") || PeltelinSigns.ContainsXrecord(id, "Post"))
                            {
                                string panelAssyName = string.Empty;
                                // Panel takes precedence when a block carries both xrecords.
                                if (PeltelinSigns.ContainsXrecord(id, "Panel"))
                                    panelAssyName = PeltelinSigns.GetPanelAssemblyNameXrecord(id);
                                else
                                    panelAssyName = PeltelinSigns.GetPostAssemblyNameXrecord(id);

                                // The comparison ignores case and surrounding whitespace, so a
                                // stored name of " Sign-A " matches "sign-a".
                                if (panelAssyName.ToLower().Trim() == assemblyName.ToLower().Trim())
                                    blkRef.Highlight();
                            }
                            continue;
                        }
                        else if (id.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                        {
                            // Labels carry no assembly name themselves; their Sign xrecord links
                            // to the sign block that does.
                            var label = (NoteLabel)tr.GetObject(id, OpenMode.ForRead, false);
                            ObjectId extDictId = label.ExtensionDictionary;
                            if (extDictId.IsNull)
                                continue;
                            DBDictionary extDict = (DBDictionary)tr.GetObject(extDictId, OpenMode.ForRead, false);
                            if (!extDict.Contains("Sign"))
                                continue;
                            Xrecord xRec = (Xrecord)tr.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead, false);
                            TypedValue[] vals = xRec.Data.AsArray();

                            // The first xrecord value is read as a hexadecimal handle string, for
                            // example "1A3" parses to 419, and resolved to an ObjectId; if the
                            // handle is unknown, entId stays null and the label is skipped.
                            Handle h = new Handle(Convert.ToInt64(vals[0].Value.ToString(), 16));
                            ObjectId entId = ObjectId.Null;
                            Active.Database.TryGetObjectId(h, out entId);

                            // Erased or invalid targets are skipped, so a label whose sign was
                            // deleted is never highlighted.
                            if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                                continue;

                            string panelAssyName = string.Empty;
                            // A target without a Panel xrecord is read as a post.
                            if (PeltelinSigns.ContainsXrecord(entId, "Panel"))
                                panelAssyName = PeltelinSigns.GetPanelAssemblyNameXrecord(entId);
                            else
                                panelAssyName = PeltelinSigns.GetPostAssemblyNameXrecord(entId);

                            if (panelAssyName.ToLower().Trim() == assemblyName.ToLower().Trim())
                                label.Highlight();
                        }
                        else if (id.ObjectClass.DxfName == "LINE")
                        {
                            // Lines link to a sign by handle through a Connector xrecord and then
                            // match the same way labels do.
                            var connector = (Line)tr.GetObject(id, OpenMode.ForRead, false);
                            ObjectId extDictId = connector.ExtensionDictionary;
                            if (extDictId.IsNull)
                                continue;
                            DBDictionary extDict = (DBDictionary)tr.GetObject(extDictId, OpenMode.ForRead, false);
                            if (!extDict.Contains("Connector"))
                                continue;
                            Xrecord xRec = (Xrecord)tr.GetObject(extDict.GetAt("Connector"), OpenMode.ForRead, false);
                            TypedValue[] vals = xRec.Data.AsArray();

                            ObjectId entId = ObjectId.Null;
                            // When the first Connector value is blank, the handle in the second is
                            // used; otherwise, when the third is blank, the handle in the fourth
                            // is used. If neither is blank, entId stays null and the line is
                            // skipped.
                            if (string.IsNullOrWhiteSpace(vals[0].Value.ToString()))
                            {
                                Handle h = new Handle(Convert.ToInt64(vals[1].Value.ToString(), 16));
                                Active.Database.TryGetObjectId(h, out entId);
                            }
                            else if (string.IsNullOrWhiteSpace(vals[2].Value.ToString()))
                            {
                                Handle h = new Handle(Convert.ToInt64(vals[3].Value.ToString(), 16));
                                Active.Database.TryGetObjectId(h, out entId);
                            }

                            if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                                continue;

                            string panelAssyName = string.Empty;
                            if (PeltelinSigns.ContainsXrecord(entId, "Panel"))
                                panelAssyName = PeltelinSigns.GetPanelAssemblyNameXrecord(entId);
                            else
                                panelAssyName = PeltelinSigns.GetPostAssemblyNameXrecord(entId);

                            if (panelAssyName.ToLower().Trim() == assemblyName.ToLower().Trim())
                                connector.Highlight();
                        }
                    }
                    tr.Commit();
                }
                // Refreshes the display so the highlight changes become visible.
                Active.Editor.UpdateScreen();
            }
            catch (System.Exception e)
            {
                // Any failure, such as a handle string that is not hexadecimal, ends the pass
                // early; highlights already set remain and the error is only logged.
                LogUtility.Log("ZoomAndHighlight - ProcessHighlight: " + e.Message);
            }

        }
        internal static void ProcessZoom(string assemblyName)
        {
            try
            {
                // Runs only when TileMode is on, that is with the model tab active; in a layout
                // the view is left unchanged.
                if (!Active.Database.TileMode)
                    return;
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // Starts inverted, with min at double.MaxValue and max at double.MinValue, so
                    // the first AddExtents replaces it outright. If nothing is added it stays
                    // inverted, which ZoomExtents treats as nothing to zoom to.
                    Extents3d ext = new Extents3d(new Point3d(double.MaxValue, double.MaxValue, double.MaxValue),
                                                  new Point3d(double.MinValue, double.MinValue, double.MinValue));
                    BlockTable bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                    BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false);
                    // Each helper opens its own transaction and adds the object's extents only
                    // when it matches assemblyName.
                    foreach (ObjectId id in btr)
                    {
                        if (id.ObjectClass.DxfName == "INSERT")
                            AddBlockExtents(ref ext, assemblyName, id);
                        else if (id.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
                            AddLabelExtents(ref ext, assemblyName, id);
                        else if (id.ObjectClass.DxfName == "LINE")
                            AddConnectorExtents(ref ext, assemblyName, id);
                    }
                    ZoomExtents(ext);

                    tr.Commit();
                    Active.Editor.UpdateScreen();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("ZoomAndHighlight - ProcessZoom: " + e.Message);
            }
        }
        private static void ZoomExtents(Extents3d ext)
        {
            try
            {
                // Inverted extents mean no matching object was found, so the current view is kept.
                if (ext.MinPoint.X > ext.MaxPoint.X || ext.MinPoint.Y > ext.MaxPoint.Y)
                    return;
                using (ViewTableRecord acView = Active.Editor.GetCurrentView())
                {
                    // Builds the display-to-world transform from view direction, target and twist,
                    // then inverts it so the world extents are expressed in the view's own plane,
                    // where width and height are measured.
                    Matrix3d matWCS2DCS = Matrix3d.PlaneToWorld(acView.ViewDirection);
                    matWCS2DCS = Matrix3d.Displacement(acView.Target - Point3d.Origin) * matWCS2DCS;
                    matWCS2DCS = Matrix3d.Rotation(-acView.ViewTwist, acView.ViewDirection, acView.Target) * matWCS2DCS;
                    matWCS2DCS = matWCS2DCS.Inverse();
                    ext.TransformBy(matWCS2DCS);

                    // userZoom scales the box: with a factor of 1.5 and extents 100 wide, the view
                    // becomes 150 wide. It is centred on the midpoint, so X from 10 to 110 gives a
                    // centre X of 60.
                    acView.Width = Properties.Settings.Default.userZoom * (ext.MaxPoint.X - ext.MinPoint.X);
                    acView.Height = Properties.Settings.Default.userZoom * (ext.MaxPoint.Y - ext.MinPoint.Y);
                    acView.CenterPoint = new Point2d((ext.MaxPoint.X + ext.MinPoint.X) / 2.0,
                                                     (ext.MaxPoint.Y + ext.MinPoint.Y) / 2.0);

                    Active.Editor.SetCurrentView(acView);
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("ZoomAndHighlight - ZoomExtents: " + e.Message);
            }
        }
        /// <summary>
        /// Adds a block reference's extents when its Panel or Post xrecord names assemblyName; a
        /// block without bounds or with neither xrecord is ignored.
        /// </summary>
        private static void AddBlockExtents(ref Extents3d ext, string assemblyName, ObjectId id)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    var blkRef = (BlockReference)tr.GetObject(id, OpenMode.ForRead, false);
                    // Objects with no computable extents are skipped before GeometricExtents is
                    // read.
                    if (!blkRef.Bounds.HasValue)
                    {
                        // Each exit path commits before returning, so the transaction ends
                        // normally rather than being aborted on dispose.
                        tr.Commit();
                        return;
                    }

                    string panelAssyName = string.Empty;
                    if (PeltelinSigns.ContainsXrecord(id, "Panel"))
                        panelAssyName = PeltelinSigns.GetPanelAssemblyNameXrecord(id);
                    else if (PeltelinSigns.ContainsXrecord(id, "Post"))
                        panelAssyName = PeltelinSigns.GetPostAssemblyNameXrecord(id);
                    else
                    {
                        tr.Commit();
                        return;
                    }

                    if (panelAssyName.ToLower().Trim() != assemblyName.ToLower().Trim())
                    {
                        tr.Commit();
                        return;
                    }
                    // GeometricExtents are in world coordinates, and the ref parameter lets each
                    // call grow the shared box.
                    ext.AddExtents(blkRef.GeometricExtents);
                    tr.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("ZoomAndHighlight - AddBlockExtents: " + e.Message);
            }
        }
        /// <summary>
        /// Adds the label's own extents, not its sign's, when its Sign xrecord points to a live
        /// block whose Panel or Post name matches. Unlike the highlight pass, a target with neither
        /// xrecord is skipped.
        /// </summary>
        private static void AddLabelExtents(ref Extents3d ext, string assemblyName, ObjectId id)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    var label = (NoteLabel)tr.GetObject(id, OpenMode.ForRead, false);
                    if (!label.Bounds.HasValue)
                    {
                        tr.Commit();
                        return;
                    }

                    ObjectId extDictId = label.ExtensionDictionary;
                    if (extDictId.IsNull)
                    {
                        tr.Commit();
                        return;
                    }
                    DBDictionary extDict = (DBDictionary)tr.GetObject(extDictId, OpenMode.ForRead, false);
                    if (!extDict.Contains("Sign"))
                    {
                        tr.Commit();
                        return;
                    }
                    Xrecord xRec = (Xrecord)tr.GetObject(extDict.GetAt("Sign"), OpenMode.ForRead, false);
                    TypedValue[] vals = xRec.Data.AsArray();

                    Handle h = new Handle(Convert.ToInt64(vals[0].Value.ToString(), 16));
                    ObjectId entId = ObjectId.Null;
                    Active.Database.TryGetObjectId(h, out entId);

                    if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                    {
                        tr.Commit();
                        return;
                    }

                    string panelAssyName = string.Empty;
                    if (PeltelinSigns.ContainsXrecord(entId, "Panel"))
                        panelAssyName = PeltelinSigns.GetPanelAssemblyNameXrecord(entId);
                    else if (PeltelinSigns.ContainsXrecord(entId, "Post"))
                        panelAssyName = PeltelinSigns.GetPostAssemblyNameXrecord(entId);
                    else
                    {
                        tr.Commit();
                        return;
                    }

                    if (panelAssyName.ToLower().Trim() != assemblyName.ToLower().Trim())
                    {
                        tr.Commit();
                        return;
                    }
                    ext.AddExtents(label.GeometricExtents);
                    tr.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("ZoomAndHighlight - AddLabelExtents: " + e.Message);
            }
        }
        /// <summary>
        /// Adds a line's extents when its Connector xrecord resolves to a live object whose name
        /// matches. Values follow the same blank-value rule as in ProcessHighlight, and a target
        /// without a Panel xrecord is read as a post.
        /// </summary>
        private static void AddConnectorExtents(ref Extents3d ext, string assemblyName, ObjectId id)
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    var connector = (Line)tr.GetObject(id, OpenMode.ForRead, false);
                    if (!connector.Bounds.HasValue)
                    {
                        tr.Commit();
                        return;
                    }

                    ObjectId extDictId = connector.ExtensionDictionary;
                    if (extDictId.IsNull)
                    {
                        tr.Commit();
                        return;
                    }
                    DBDictionary extDict = (DBDictionary)tr.GetObject(extDictId, OpenMode.ForRead, false);
                    if (!extDict.Contains("Connector"))
                    {
                        tr.Commit();
                        return;
                    }
                    Xrecord xRec = (Xrecord)tr.GetObject(extDict.GetAt("Connector"), OpenMode.ForRead, false);
                    TypedValue[] vals = xRec.Data.AsArray();

                    ObjectId entId = ObjectId.Null;
                    if (string.IsNullOrWhiteSpace(vals[0].Value.ToString()))
                    {
                        Handle h = new Handle(Convert.ToInt64(vals[1].Value.ToString(), 16));
                        Active.Database.TryGetObjectId(h, out entId);
                    }
                    else if (string.IsNullOrWhiteSpace(vals[2].Value.ToString()))
                    {
                        Handle h = new Handle(Convert.ToInt64(vals[3].Value.ToString(), 16));
                        Active.Database.TryGetObjectId(h, out entId);
                    }

                    if (entId.IsNull || !entId.IsValid || entId.IsErased || entId.IsEffectivelyErased)
                    {
                        tr.Commit();
                        return;
                    }

                    string panelAssyName = string.Empty;
                    if (PeltelinSigns.ContainsXrecord(entId, "Panel"))
                        panelAssyName = PeltelinSigns.GetPanelAssemblyNameXrecord(entId);
                    else
                        panelAssyName = PeltelinSigns.GetPostAssemblyNameXrecord(entId);

                    if (panelAssyName.ToLower().Trim() != assemblyName.ToLower().Trim())
                    {
                        tr.Commit();
                        return;
                    }
                    ext.AddExtents(connector.GeometricExtents);
                    tr.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("ZoomAndHighlight - AddConnectorExtents: " + e.Message);
            }
        }
        /// <summary>
        /// Removes the highlight from every model-space entity without checking assembly names; the
        /// screen is updated before the commit.
        /// </summary>
        internal static void ClearHighlights()
        {
            try
            {
                using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                    BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false);
                    foreach (ObjectId id in btr)
                    {
                        Entity ent = (Entity)tr.GetObject(id, OpenMode.ForRead, false);
                        ent.Unhighlight();
                    }
                    Active.Editor.UpdateScreen();
                    tr.Commit();
                }
            }
            catch (System.Exception e)
            {
                LogUtility.Log("ZoomAndHighlight - ClearHighlights: " + e.Message);
            }
        }
    }
}
