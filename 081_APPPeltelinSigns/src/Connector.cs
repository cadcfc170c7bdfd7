/*
 * Connects sign panels to their posts with model-space lines and keeps those lines in step with
 * the geometry. Two commands collect a panel and a post: FDOTCONNECTPANELPOST picks both in the
 * drawing, and FDOTCONNECTXREF picks a post block inside an attached xref through a hover helper.
 * AddConnector resolves the panel's whole assembly and passes it to ConnectPanelPost, which draws
 * the line and writes "Connector" xrecords. The line's xrecord stores the xref handle (empty for a
 * local post), the post handle, then one pair per panel. GetConnectorEnds, RemoveConnectors,
 * PanelConnectedToPost and GetPanelConnectorIds read that layout back, and UpdateConnectors
 * redraws every connector from it.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows;
using Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;


namespace APP.PeltelinSigns
{
    /// <summary>
    /// Stateless command and helper class; every method opens its own transaction on
    /// Active.Database and logs exceptions instead of rethrowing them.
    /// </summary>
    public static class Connector
     {
        /// <summary>
        /// Command that connects the assembly of a picked panel to a post block found inside an
        /// xref, with AUTOSNAP turned off while the user hovers and restored in finally.
        /// </summary>
        [CommandMethod("FDOTCONNECTXREF")]
        public static void CreateConnectorXref()
        {
            // The user's AUTOSNAP value is read before the try so the finally block can put it
            // back on every exit path, including the early returns.
            int snapType = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            try
            {
                // Outer transaction around the whole command; the helpers start their own
                // open-close transactions, and this one is only committed when a connector was
                // added.
                using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                {
                    List<ObjectId> list = new List<ObjectId>();

                    Application.SetSystemVariable("AUTOSNAP", 0);
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                    PromptSelectionOptions options = new PromptSelectionOptions();
                    options.MessageForAdding = "\nSelect the sign panel:";
                    options.SingleOnly = true;
                    PromptSelectionResult results = Active.Editor.GetSelection(options);

                    // A cancelled or empty pick gives a null Value, which ends the command here
                    // before the loop below would enumerate it.
                    if (results.Value == null)
                    {
                        PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                        return;
                    }

                    foreach (SelectedObject selObj in results.Value)
                    {
                        // Only objects carrying a "Panel" xrecord count, so picking a post or
                        // plain geometry falls through to the message below.
                        if (PeltelinSigns.ContainsXrecord(selObj.ObjectId, "Panel"))
                        {
                            list.Add(selObj.ObjectId);
                        }
                    }

                    if (list.Count == 0)
                    {
                        PeltelinSigns.DisplayMessage("Not a valid panel.", false);
                        return;
                    }

                    // Sorting by handle makes list[0] the lowest handle among the valid picks, so
                    // the panel used to find the assembly is chosen the same way on each run.
                    list = list.OrderBy(p => p.Handle.Value).ToList();

                    Point3d insertPoint = new Point3d();
                    // Building the jig scans the current space for xrefs and their nested blocks;
                    // Run then tracks the cursor until a point is picked.
                    ConnectXrefJig connectXrefJig = new ConnectXrefJig();
                    string returnValue = connectXrefJig.Run(ref insertPoint);
                    // Closes the hover window whether or not a point was picked.
                    connectXrefJig.Finished();

                    // Run sets insertPoint to the origin when the point prompt is cancelled, so
                    // the origin is taken as a cancel.
                    if (insertPoint.IsEqualTo(Point3d.Origin))
                    {
                        if (!string.IsNullOrWhiteSpace(returnValue))
                            PeltelinSigns.DisplayMessage(returnValue, false);
                        return;
                    }

                    // The point may land outside every nested block box; BlockId is then Null and
                    // nothing is connected.
                    if (connectXrefJig.BlockId.IsNull)
                    {
                        PeltelinSigns.DisplayMessage("No Xref block selected.", false);
                        return;
                    }

                    // The jig's BlockId is passed as the post: it is a block inside the xref
                    // definition, and XrefId lets GetConnectLine map its extents into this
                    // drawing.
                    AddConnector(PeltelinSigns.GetPanelAssemblyNameXrecord(list[0]), 
                        connectXrefJig.XrefId,
                        connectXrefJig.BlockId);

                    // Regen redraws the drawing so the new or erased connector lines show.
                    Active.Editor.Regen();

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("ConnectorXref - CreateConnectorXref: " + ex.Message);
            }
            finally
            {
                Application.SetSystemVariable("AUTOSNAP", snapType);
            }
        }

        /// <summary>
        /// Replaces any connectors of an assembly with one line to a post inside an xref; does
        /// nothing when no assembly ids are found or either id is Null.
        /// </summary>
        internal static void AddConnector(string assemblyName, ObjectId xrefId, ObjectId postId)
        {
            try
            {
                List<ObjectId> panelIds = PeltelinSigns.GetAssemblyIds(assemblyName, true, false);
                if (panelIds.Count == 0 || xrefId.IsNull || postId.IsNull)
                    return;

                // Existing connectors touching these panels or this post are erased first, so
                // reconnecting leaves one line rather than piling up duplicates.
                RemoveConnectors(panelIds, postId);

                ConnectPanelPost(panelIds, postId, xrefId);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("ConnectorXref - AddConnector: " + ex.Message);
            }
        }

        /// <summary>
        /// Command that connects a panel's assembly to a post picked directly in the drawing,
        /// refusing when the assembly is already tied to that post.
        /// </summary>
        [CommandMethod("FDOTCONNECTPANELPOST")]
        public static void CreatePanelPostConnector()
        {
            int snapType = int.Parse(Application.GetSystemVariable("AUTOSNAP").ToString());
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartTransaction())
                {
                    Application.SetSystemVariable("AUTOSNAP", 0);
                    Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                    // Each pick must carry the matching xrecord; SelectPanel and SelectPostl
                    // return Null for anything else or for a cancelled prompt.
                    ObjectId panelId = SelectPanel();
                    if (panelId.IsNull)
                    {
                        PeltelinSigns.DisplayMessage("Not a valid panel", false);
                        return;
                    }

                    ObjectId postId = SelectPostl();
                    if (postId.IsNull)
                    {
                        PeltelinSigns.DisplayMessage("Not a valid post", false);
                        return;
                    }

                    // The two-argument AddConnector does not erase old connectors; it checks
                    // PanelConnectedToPost for each panel and stops with a message on a match.
                    AddConnector(PeltelinSigns.GetPanelAssemblyNameXrecord(panelId), postId);

                    // Commit comes before Regen here, while the xref command regenerates first;
                    // both run inside the using block.
                    trans.Commit();

                    Active.Editor.Regen();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - CreatePanelPostConnector: " + ex.Message);
            }
            finally
            {
                Application.SetSystemVariable("AUTOSNAP", snapType);
            }
        }
        
        /// <summary>
        /// Returns the connector lines in model space whose first stored panel is panelId; an empty
        /// list comes back when none match or an error is logged.
        /// </summary>
        public static List<ObjectId> GetPanelConnectorIds(ObjectId panelId)
        {
            List<ObjectId> results = new List<ObjectId>();

            try
            {
                // An open-close transaction is used because this method only reads, and it is
                // aborted at the end since nothing changed.
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                    BlockTableRecord btR = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false);

                    foreach (ObjectId objId in btR)
                    {
                        // Only live LINE entities can be connectors, so every other object id is
                        // skipped before it is opened.
                        if (objId.IsNull ||
                            !objId.IsValid ||
                            objId.IsErased ||
                            objId.IsEffectivelyErased ||
                            objId.ObjectClass.DxfName != "LINE")
                            continue;

                        Line line = (Line)trans.GetObject(objId, OpenMode.ForRead, false);
                        ObjectId extDictId = line.ExtensionDictionary;

                        if (extDictId.IsNull)
                            continue;

                        DBDictionary dict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead, false);

                        // Lines without a "Connector" entry in their extension dictionary are
                        // ordinary geometry and are skipped.
                        if (!dict.Contains("Connector"))
                            continue;

                        Xrecord xrecord = (Xrecord)trans.GetObject(dict.GetAt("Connector"), OpenMode.ForRead, false);
                        TypedValue[] connectorValues = xrecord.Data.AsArray();
                        Handle handle;
                        ObjectId id;

                        // Index 3 is the handle of the first panel pair: 0 is the xref handle, 1
                        // the post handle, and each panel adds a placeholder then its handle.
                        // Handles are stored as hex text and parsed with base 16, e.g. "2A3F"
                        // becomes 10815.
                        handle = new Handle(Convert.ToInt64(connectorValues[3].Value.ToString(), 16));
                        id = ObjectId.Null;
                        // An unknown handle leaves id Null, which never equals a real panelId, so
                        // stale entries are simply not counted.
                        Active.Database.TryGetObjectId(handle, out id);

                        if (panelId == id)
                            results.Add(objId);
                    }

                    trans.Abort();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - GetPanelConnectorIds: " + ex.Message);
            }

            return results;
        }

        /// <summary>
        /// Returns true when a connector line in model space links postId to panelId as its first
        /// stored panel; false when none does or when an error is logged.
        /// </summary>
        public static bool PanelConnectedToPost(ObjectId panelId, ObjectId postId)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                    BlockTableRecord btR = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false);

                    foreach (ObjectId objId in btR)
                    {
                        if (objId.IsNull ||
                            !objId.IsValid ||
                            objId.IsErased ||
                            objId.IsEffectivelyErased ||
                            objId.ObjectClass.DxfName != "LINE")
                            continue;

                        Line line = (Line)trans.GetObject(objId, OpenMode.ForRead, false);
                        ObjectId extDictId = line.ExtensionDictionary;

                        if (extDictId.IsNull)
                            continue;

                        DBDictionary dict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead, false);

                        if (!dict.Contains("Connector"))
                            continue;

                        Xrecord xrecord = (Xrecord)trans.GetObject(dict.GetAt("Connector"), OpenMode.ForRead, false);
                        TypedValue[] connectorValues = xrecord.Data.AsArray();
                        Handle handle;
                        ObjectId id;

                        // Index 1 is the post handle; whether it is read against this drawing or
                        // inside an xref depends on index 0 below.
                        handle = new Handle(Convert.ToInt64(connectorValues[1].Value.ToString(), 16));
                        id = ObjectId.Null;
                        // An empty xref entry means the post lives in the host drawing, so its
                        // handle is looked up directly; otherwise GetXrefChildId resolves it
                        // inside that xref.
                        if (string.IsNullOrWhiteSpace(connectorValues[0].Value.ToString()))
                        {
                            Active.Database.TryGetObjectId(handle, out id);
                        }
                        else
                        {
                            id = PeltelinSigns.GetXrefChildId(new Handle(Convert.ToInt64(connectorValues[0].Value.ToString(), 16)), handle);
                        }

                        // The post must match before the panel is checked; a mismatch moves on to
                        // the next line without reading the panel entries.
                        if (postId != id)
                            continue;

                        handle = new Handle(Convert.ToInt64(connectorValues[3].Value.ToString(), 16));
                        id = ObjectId.Null;
                        Active.Database.TryGetObjectId(handle, out id);

                        if (panelId == id)
                            return true;
                    }

                    trans.Abort();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - PanelConnectedToPost: " + ex.Message);
            }

            return false;
        }
        
        /// <summary>
        /// Prompts for one object and returns the first selected id carrying a "Panel" xrecord, or
        /// Null on cancel or a non-panel pick.
        /// </summary>
        private static ObjectId SelectPanel()
        {
            PromptSelectionOptions options = new PromptSelectionOptions();
            options.MessageForAdding = "\nSelect the sign panel:";
            options.SingleOnly = true;
            PromptSelectionResult results = Active.Editor.GetSelection(options);

            // Status is checked instead of Value, so a cancelled prompt returns Null before Value
            // is touched.
            if (results.Status != PromptStatus.OK)
                return ObjectId.Null;

            foreach (SelectedObject selObj in results.Value)
            {
                if (PeltelinSigns.ContainsXrecord(selObj.ObjectId, "Panel"))
                {
                    return selObj.ObjectId;
                }
            }

            return ObjectId.Null;
        }
        
        /// <summary>
        /// Same single-pick flow as SelectPanel but accepts only objects with a "Post" xrecord.
        /// </summary>
        private static ObjectId SelectPostl()
        {
            PromptSelectionOptions options = new PromptSelectionOptions();
            options.MessageForAdding = "\nSelect the post:";
            options.SingleOnly = true;
            PromptSelectionResult results = Active.Editor.GetSelection(options);

            if (results.Status != PromptStatus.OK)
                return ObjectId.Null;

            foreach (SelectedObject selObj in results.Value)
            {
                if (PeltelinSigns.ContainsXrecord(selObj.ObjectId, "Post"))
                {
                    return selObj.ObjectId;
                }
            }

            return ObjectId.Null;
        }

        /// <summary>
        /// Draws the connector line and then tags the line, panels and post; the xrecords are
        /// written with whatever id CreateConnectLine returns.
        /// </summary>
        internal static void ConnectPanelPost(List<ObjectId> panelIds, ObjectId postId, ObjectId postXrefId)
        {
            try
            {
                ObjectId connectorId = CreateConnectLine(panelIds, postId, postXrefId);
                AddConnectorXrecord(panelIds, postId, postXrefId, connectorId);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - ConnectPanelPost: " + ex.Message);
            }
        }
        
        /// <summary>
        /// Computes the connector's two endpoints: the points where the line between the panel box
        /// centre and the post box centre crosses each box's edges. Returns null when the post or
        /// every panel has no bounds, or when an error is logged.
        /// </summary>
        internal static List<Point3d> GetConnectLine(List<ObjectId> panelIds, ObjectId postId, ObjectId postXrefId)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // postId may be a block inside an xref definition; its extents are then in
                    // xref coordinates until transformed below.
                    Entity postEntity = (Entity)trans.GetObject(postId, OpenMode.ForRead);

                    // Entities with no geometric extents give null Bounds, and GeometricExtents
                    // would not be usable for them.
                    if (postEntity.Bounds == null)
                    {
                        trans.Commit();
                        return null;
                    }

                    List<Entity> panelEntities = new List<Entity>();

                    foreach (ObjectId panelId in panelIds)
                    {
                        panelEntities.Add((Entity)trans.GetObject(panelId, OpenMode.ForRead));
                    }

                    Extents3d panelExtents = new Extents3d();
                    bool hasExtents = false;
                    Extents3d scale = new Extents3d();
                    List<Autodesk.AutoCAD.DatabaseServices.Line> panelLines = new List<Autodesk.AutoCAD.DatabaseServices.Line>();

                    for (int i = 0; i < panelEntities.Count; i++)
                    {
                        if (panelEntities[i].Bounds == null)
                            continue;

                        // A new Extents3d is a zero box at the origin, so the first panel's box
                        // replaces it rather than being added to it.
                        if (hasExtents) panelExtents.AddExtents(panelEntities[i].GeometricExtents);
                        else panelExtents = panelEntities[i].GeometricExtents;
                        hasExtents = true;
                        
                        // scale follows the union so far; the four edges added below outline that
                        // running box, and every iteration adds a new, larger outline to
                        // panelLines.
                        scale = panelExtents;
                        // All edges are flattened to Z = 0 so the intersection tests happen in
                        // plan.
                        Point3d point1 = new Point3d(scale.MinPoint.X, scale.MinPoint.Y, 0);
                        Point3d point2 = new Point3d(scale.MaxPoint.X, scale.MinPoint.Y, 0);
                        Point3d point3 = new Point3d(scale.MinPoint.X, scale.MaxPoint.Y, 0);
                        Point3d point4 = new Point3d(scale.MaxPoint.X, scale.MaxPoint.Y, 0);

                        panelLines.Add(new Autodesk.AutoCAD.DatabaseServices.Line(point1, point2));
                        panelLines.Add(new Autodesk.AutoCAD.DatabaseServices.Line(point1, point3));
                        panelLines.Add(new Autodesk.AutoCAD.DatabaseServices.Line(point3, point4));
                        panelLines.Add(new Autodesk.AutoCAD.DatabaseServices.Line(point2, point4));
                    }

                    // No panel had bounds, so no line can be built.
                    if (!hasExtents)
                    {
                        trans.Commit();
                        return null;
                    }

                    Extents3d postExtents = postEntity.GeometricExtents;

                    // When the post comes from an xref, its box is moved by the xref reference's
                    // full transform so both boxes share this drawing's coordinates.
                    if (!postXrefId.IsNull &&
                        postXrefId.IsValid &&
                        !postXrefId.IsErased &&
                        !postXrefId.IsEffectivelyErased)
                    {
                        Entity postXrefEntity =  (Entity)trans.GetObject(postXrefId, OpenMode.ForRead);
                        // TransformBy on an Extents3d keeps it axis-aligned, so a rotated xref
                        // yields the box around the rotated post.
                        postExtents.TransformBy(postXrefEntity.CompoundObjectTransform);
                    }
                    
                    Point3d point5 = new Point3d(postExtents.MinPoint.X, postExtents.MinPoint.Y, 0);
                    Point3d point6 = new Point3d(postExtents.MaxPoint.X, postExtents.MinPoint.Y, 0);
                    Point3d point7 = new Point3d(postExtents.MinPoint.X, postExtents.MaxPoint.Y, 0);
                    Point3d point8 = new Point3d(postExtents.MaxPoint.X, postExtents.MaxPoint.Y, 0);
                    List<Autodesk.AutoCAD.DatabaseServices.Line> postLines = new List<Autodesk.AutoCAD.DatabaseServices.Line>();

                    postLines.Add(new Autodesk.AutoCAD.DatabaseServices.Line(point5, point6));
                    postLines.Add(new Autodesk.AutoCAD.DatabaseServices.Line(point5, point7));
                    postLines.Add(new Autodesk.AutoCAD.DatabaseServices.Line(point7, point8));
                    postLines.Add(new Autodesk.AutoCAD.DatabaseServices.Line(point6, point8));

                    // Centre of the panel union box; the connector is aimed from this point to the
                    // post box centre.
                    Point3d point9 = new LineSegment3d(scale.MinPoint, scale.MaxPoint).MidPoint;
                    Point3d point10 = new LineSegment3d(postExtents.MinPoint, postExtents.MaxPoint).MidPoint;
                    Autodesk.AutoCAD.DatabaseServices.Line line = new Autodesk.AutoCAD.DatabaseServices.Line(point9, point10);
                    // The start defaults to the panel centre, so if the centre line crosses no
                    // panel edge the connector starts there.
                    Point3d point7_1 = new Point3d(point9.X, point9.Y, point9.Z);
                    Point3dCollection points = new Point3dCollection();
                    foreach (Autodesk.AutoCAD.DatabaseServices.Line panelLine in panelLines)
                    {
                        // Intersect.OnBothOperands keeps only points on both the centre line and
                        // the edge segment; points accumulate across edges, and the one nearest
                        // the post centre wins. E.g. panel box (0,0)-(10,4) has centre (5,2) and
                        // post box (20,0)-(22,10) has centre (21,5); the centre line meets x=10 at
                        // (10, 2.9375), which becomes the start.
                        line.IntersectWith(panelLine, Intersect.OnBothOperands, points, IntPtr.Zero, IntPtr.Zero);
                        foreach (Autodesk.AutoCAD.Geometry.Point3d point11 in points)
                        {
                            if (point11.DistanceTo(point10) < point7_1.DistanceTo(point10))
                                point7_1 = point11;
                        }
                    }
                    // The end defaults to the post centre; in the example the line meets the post
                    // edge x=20 at (20, 4.8125), the crossing nearest the panel centre.
                    Point3d point8_1 = new Point3d(point10.X, point10.Y, point10.Z);
                    points = new Point3dCollection();
                    foreach (Autodesk.AutoCAD.DatabaseServices.Line postLine in postLines)
                    {
                        line.IntersectWith(postLine, Intersect.OnBothOperands, points, IntPtr.Zero, IntPtr.Zero);
                        foreach (Autodesk.AutoCAD.Geometry.Point3d point11 in points)
                        {
                            if (point11.DistanceTo(point9) < point8_1.DistanceTo(point9))
                                point8_1 = point11;
                        }
                    }

                    // The list always holds start then end; CreateConnectLine and MoveConnector
                    // rely on that order.
                    List<Autodesk.AutoCAD.Geometry.Point3d> results = new List<Autodesk.AutoCAD.Geometry.Point3d>();
                    results.Add(point7_1);
                    results.Add(point8_1);

                    trans.Commit();

                    return results;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - GetConnectLine: " + ex.Message);
            }

            return null;
        }

        /// <summary>
        /// Writes the cross-references between a connector line and what it joins: each panel and a
        /// local post get the connector handle, and the line gets the full layout of ends.
        /// </summary>
        internal static void AddConnectorXrecord(List<ObjectId> panelIds, ObjectId postId, ObjectId postXrefId, ObjectId connectorId)
        {
            try
            {
                ResultBuffer resultBuffer;
                resultBuffer = new ResultBuffer();
                // DXF group code 5 is the handle code; the connector handle goes onto every panel
                // so the panel knows its line.
                resultBuffer.Add(new TypedValue(5, PeltelinSigns.GetHandle(connectorId)));

                for (int i = 0; i < panelIds.Count; i++)
                {
                    PeltelinSigns.AddXrecord(panelIds[i], "Connector", resultBuffer);
                }

                // A post inside an xref cannot be tagged from this drawing, so only a local post
                // gets a back-reference.
                if (postXrefId.IsNull)
                {
                    resultBuffer = new ResultBuffer();
                    resultBuffer.Add(new TypedValue(5, PeltelinSigns.GetHandle(connectorId)));

                    PeltelinSigns.AddXrecord(postId, "Connector", resultBuffer);
                }

                // Layout written to the line: xref handle or an empty entry, the post handle, then
                // a placeholder and a handle for each panel. Two panels give six entries, with
                // panel handles at 3 and 5, which the readers step through in pairs from index 2.
                resultBuffer = new ResultBuffer();

                if (postXrefId.IsNull)
                {
                    resultBuffer.Add(new TypedValue(5, null));
                }
                else
                {
                    resultBuffer.Add(new TypedValue(5, PeltelinSigns.GetHandle(postXrefId)));
                }

                resultBuffer.Add(new TypedValue(5, PeltelinSigns.GetHandle(postId)));

                for (int i = 0; i < panelIds.Count; i++)
                {
                    resultBuffer.Add(new TypedValue(5, null));
                    resultBuffer.Add(new TypedValue(5, PeltelinSigns.GetHandle(panelIds[i])));
                }
                
                PeltelinSigns.AddXrecord(connectorId, "Connector", resultBuffer);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - AddConnectorXrecord: " + ex.Message);
            }
        }

        /// <summary>
        /// Recomputes a connector's endpoints from its stored ends and moves the existing line to
        /// them, keeping its handle so the panel and post back-references stay valid.
        /// </summary>
        internal static void MoveConnector(ObjectId connectorId)
        {
            try
            {
                List<ObjectId> panelIds = new List<ObjectId>();
                ObjectId postId = ObjectId.Null;
                ObjectId postXrefId = ObjectId.Null;

                GetConnectorEnds(ref panelIds, ref postId, ref postXrefId, connectorId);

                // GetConnectLine takes the current extents, so panels or posts that have moved
                // since the line was drawn are followed.
                List<Point3d> connectPoints = GetConnectLine(panelIds, postId, postXrefId);

                // Update connector line
                MoveLine(connectorId, connectPoints[0], connectPoints[1]);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - MoveConnector: " + ex.Message);
            }
        }
        
        /// <summary>
        /// Reads a connector line's xrecord into the ref arguments: the post id, the xref id when
        /// the post lives in an xref, and each panel still alive in the drawing. Arguments are left
        /// unchanged when the line has no connector data.
        /// </summary>
        internal static void GetConnectorEnds(ref List<ObjectId> panelIds, ref ObjectId postId, ref ObjectId postXrefId, ObjectId connectorId)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    ObjectId extDictId = ((Autodesk.AutoCAD.DatabaseServices.Line)trans.GetObject(connectorId, OpenMode.ForRead)).ExtensionDictionary;

                    if (extDictId.IsNull)
                    {
                        trans.Commit();
                        return;
                    }

                    DBDictionary dict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead);

                    if (!dict.Contains("Connector"))
                    {
                        trans.Commit();
                        return;
                    }
                    
                    Xrecord xrecord = (Xrecord)trans.GetObject(dict.GetAt("Connector"), OpenMode.ForRead);
                    TypedValue[] connectorValues = xrecord.Data.AsArray();
                    // Index 1 holds the post handle, stored as hex text.
                    Handle handle = new Handle(Convert.ToInt64(connectorValues[1].Value.ToString(), 16));

                    // An empty first entry marks a local post, so the handle is resolved in this
                    // drawing and postXrefId stays Null.
                    if (string.IsNullOrWhiteSpace(connectorValues[0].Value.ToString()))
                    {
                        Active.Database.TryGetObjectId(handle, out postId);
                    }
                    else
                    {
                        Handle xHandle = new Handle(Convert.ToInt64(connectorValues[0].Value.ToString(), 16));
                        ObjectId xId = ObjectId.Null;

                        Active.Database.TryGetObjectId(xHandle, out xId);

                        // The post is resolved only when the xref reference is still live;
                        // otherwise postId and postXrefId keep their incoming values.
                        if (!xId.IsNull &&
                            xId.IsValid &&
                            !xId.IsErased &&
                            !xId.IsEffectivelyErased)
                        {
                            postXrefId = xId;

                            postId = PeltelinSigns.GetXrefChildId(xHandle, handle);
                        }
                    }

                    // Panel entries start at index 2 and come in pairs, the handle being the
                    // second of each pair. E.g. six entries give i = 2 and 4, reading handles at 3
                    // and 5.
                    for (int i = 2; i < connectorValues.Length; i += 2)
                    {
                        ObjectId id = ObjectId.Null;
                        handle = new Handle(Convert.ToInt64(connectorValues[i + 1].Value.ToString(), 16));

                        Active.Database.TryGetObjectId(handle, out id);

                        // Panels that were erased or whose handles no longer resolve are dropped,
                        // so the line is refitted to the panels that remain.
                        if (!id.IsNull &&
                            id.IsValid &&
                            !id.IsErased &&
                            !id.IsEffectivelyErased)
                        {
                            panelIds.Add(id);
                        }
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - GetConnectorEnds: " + ex.Message);
            }
        }

        /// <summary>
        /// Connects an assembly's panels to a local post unless some panel is already connected to
        /// that post, in which case the user gets a message and nothing is drawn.
        /// </summary>
        private static void AddConnector(string assemblyName, ObjectId postId)
        {
            try
            {
                List<ObjectId> panelIds = PeltelinSigns.GetAssemblyPanelIds(assemblyName);

                foreach (ObjectId panelId in panelIds)
                {
                    if (PanelConnectedToPost(panelId, postId))
                    {
                        PeltelinSigns.DisplayMessage("Sign cluster already connected to selected post", false);
                        return;
                    }
                }

                ConnectPanelPost(panelIds, postId, ObjectId.Null);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - AddConnector: " + ex.Message);
            }
        }
        
        /// <summary>
        /// Connects an assembly to the post recorded for that same assembly, replacing existing
        /// connectors; does nothing when the assembly has no panels or no post.
        /// </summary>
        internal static void AddConnector(string assemblyName)
        {
            try
            {
                List<ObjectId> panelIds = PeltelinSigns.GetAssemblyPanelIds(assemblyName);
                ObjectId postId = PeltelinSigns.GetAssemblyPostId(assemblyName);
                if (panelIds.Count == 0 || postId.IsNull)
                    return;

                RemoveConnectors(panelIds, postId);

                ConnectPanelPost(panelIds, postId, ObjectId.Null);
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - AddConnector: " + ex.Message);
            }
        }

        /// <summary>
        /// Refits every connector line in model space to the current panel and post positions, one
        /// line at a time.
        /// </summary>
        public static void UpdateConnectors()
        {
            try
            {
                List<ObjectId> connectIds = GetConnectors();

                foreach (ObjectId connectId in connectIds)
                {
                    MoveConnector(connectId);
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - UpdateConnectors: " + ex.Message);
            }
        }

        /// <summary>
        /// Erases every connector line whose post is postId or whose first stored panel is one of
        /// panelIds, all in one committed transaction.
        /// </summary>
        private static void RemoveConnectors(List<ObjectId> panelIds, ObjectId postId)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    BlockTable bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                    BlockTableRecord btR = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false);

                    foreach (ObjectId objId in btR)
                    {
                        if (objId.IsNull ||
                            !objId.IsValid ||
                            objId.IsErased ||
                            objId.IsEffectivelyErased ||
                            objId.ObjectClass.DxfName != "LINE")
                            continue;

                        Line line = (Line)trans.GetObject(objId, OpenMode.ForRead, false);
                        ObjectId extDictId = line.ExtensionDictionary;

                        if (extDictId.IsNull)
                            continue;

                        DBDictionary dict = (DBDictionary)trans.GetObject(extDictId, OpenMode.ForRead, false);

                        if (!dict.Contains("Connector"))
                            continue;

                        Xrecord xrecord = (Xrecord)trans.GetObject(dict.GetAt("Connector"), OpenMode.ForRead, false);
                        TypedValue[] connectorValues = xrecord.Data.AsArray();
                        Handle handle;
                        ObjectId id;

                        handle = new Handle(Convert.ToInt64(connectorValues[1].Value.ToString(), 16));
                        id = ObjectId.Null;
                        // As in PanelConnectedToPost, an empty xref entry means the post handle is
                        // resolved in this drawing rather than inside an xref.
                        if (string.IsNullOrWhiteSpace(connectorValues[0].Value.ToString()))
                        {
                            Active.Database.TryGetObjectId(handle, out id);
                        }
                        else
                        {
                            id = PeltelinSigns.GetXrefChildId(new Handle(Convert.ToInt64(connectorValues[0].Value.ToString(), 16)), handle);
                        }

                        // A post match erases the line and skips the panel test, so the line is
                        // not reopened for write a second time.
                        if (postId == id)
                        {
                            ((Autodesk.AutoCAD.DatabaseServices.Line)trans.GetObject(objId, OpenMode.ForWrite, false)).Erase();
                            continue;
                        }

                        // Only the first panel pair (index 3) is compared; later panel handles on
                        // the same line are not checked.
                        handle = new Handle(Convert.ToInt64(connectorValues[3].Value.ToString(), 16));
                        id = ObjectId.Null;
                        Active.Database.TryGetObjectId(handle, out id);

                        foreach (ObjectId panelId in panelIds)
                        {
                            if (panelId == id)
                            {
                                ((Autodesk.AutoCAD.DatabaseServices.Line)trans.GetObject(objId, OpenMode.ForWrite, false)).Erase();
                            }
                        }
                    }

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - RemoveConnectors: " + ex.Message);
            }
        }

        /// <summary>
        /// Creates the connector line in model space from GetConnectLine's two points and returns
        /// its id, or Null when the points cannot be computed or an error is logged.
        /// </summary>
        internal static ObjectId CreateConnectLine(List<ObjectId> panelIds, ObjectId postId, ObjectId postXrefId)
        {
            try
            {
                List<Point3d> points = GetConnectLine(panelIds, postId, postXrefId);
                // Anything but exactly two points means no usable geometry, and no line is added.
                if (points == null || points.Count != 2)
                    return ObjectId.Null;

                Autodesk.AutoCAD.DatabaseServices.Line line = new Autodesk.AutoCAD.DatabaseServices.Line(points[0], points[1]);

                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    // The user's connector layer from settings is applied only when the option is
                    // on and the layer already exists; otherwise the line keeps the layer a new
                    // entity gets by default.
                    if (Dralelin.Properties.Settings.Default.userConnectorLayerUsed)
                    {
                        LayerTable layerTable = (LayerTable)trans.GetObject(Active.Database.LayerTableId, OpenMode.ForRead, false);

                        if (!string.IsNullOrEmpty(Dralelin.Properties.Settings.Default.userConnectorLayer) &&
                            layerTable.Has(Dralelin.Properties.Settings.Default.userConnectorLayer))
                        {
                            line.Layer = Dralelin.Properties.Settings.Default.userConnectorLayer;
                        }
                    }

                    BlockTable bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                    BlockTableRecord btR = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite, false);
                    // AppendEntity plus AddNewlyCreatedDBObject hands the line to the database and
                    // transaction, and the returned id is what the xrecords later reference.
                    ObjectId id = btR.AppendEntity(line);
                    trans.AddNewlyCreatedDBObject(line, true);
                    trans.Commit();

                    return id;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - CreateConnectLine: " + ex.Message);
            }

            return ObjectId.Null;
        }

        /// <summary>
        /// Moves an existing line's ends to the given points in place, keeping the same object and
        /// handle.
        /// </summary>
        private static bool MoveLine(ObjectId connectorId, Point3d startPoint, Point3d endPoint)
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    Autodesk.AutoCAD.DatabaseServices.Line line = (Autodesk.AutoCAD.DatabaseServices.Line)trans.GetObject(connectorId, OpenMode.ForWrite);

                    // The displacement is the vector from the current start to the target, so
                    // applying it lands exactly on startPoint. E.g. start (1,1) and target (4,5)
                    // give (3,4), and (1,1) + (3,4) = (4,5).
                    Matrix3d mat = Matrix3d.Displacement(startPoint - line.StartPoint);
                    line.StartPoint = line.StartPoint.TransformBy(mat);

                    mat = Matrix3d.Displacement(endPoint - line.EndPoint);
                    line.EndPoint = line.EndPoint.TransformBy(mat);

                    trans.Commit();
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - MoveLine: " + ex.Message);
            }

            return false;
        }

        /// <summary>
        /// Lists every live LINE in model space that carries a "Connector" xrecord; returns an
        /// empty list on error.
        /// </summary>
        private static List<ObjectId> GetConnectors()
        {
            try
            {
                using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                {
                    List<ObjectId> results = new List<ObjectId>();

                    BlockTable bt = (BlockTable)trans.GetObject(Active.Database.BlockTableId, OpenMode.ForRead, false);
                    BlockTableRecord btR = (BlockTableRecord)trans.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false);

                    foreach (ObjectId objId in btR)
                    {
                        if (objId.IsNull ||
                            !objId.IsValid ||
                            objId.IsErased ||
                            objId.IsEffectivelyErased ||
                            objId.ObjectClass.DxfName != "LINE")
                            continue;

                        if (PeltelinSigns.ContainsXrecord(objId, "Connector"))
                            results.Add(objId);
                    }

                    trans.Commit();
                    return results;
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.Log("Connector - GetConnectors: " + ex.Message);
            }

            return new List<ObjectId>();
        }




        /// <summary>
        /// A jig that gets the XREF that contains the chosen point
        /// </summary>
        public class ConnectXrefJig
        {
            #region Private Fields
            /// <summary>
            /// Modeless window that shows the xref and block names under the cursor; created once
            /// per jig and closed by Finished.
            /// </summary>
            private APP.PeltelinSigns.Forms.WindowBlock windowBlock;
            /// <summary>
            /// Last cursor position in screen pixels, used to place the name window next to the
            /// pointer.
            /// </summary>
            private System.Drawing.Point screenPoint = System.Drawing.Point.Empty;
            /// <summary>
            /// Lookup of every nested block box found in the current space's xrefs; also holds the
            /// block chosen at the last position.
            /// </summary>
            private BlockXref blockXref = new BlockXref();
            #endregion

            #region Constructor
            /// <summary>
            /// Creates the hover window and collects all xref block boxes up front, so each cursor
            /// move only searches the in-memory list.
            /// </summary>
            public ConnectXrefJig()
            {
                try
                {
                    windowBlock = new Forms.WindowBlock();

                    GetXref();
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("ConnectXrefJig - ConnectXrefJig: " + ex.Message);
                }
            }
            #endregion

            #region Public
            /// <summary>
            /// Runs the post chooser. 
            /// </summary>
            public string Run(ref Point3d insertPoint)
            {
                // Removing PointMonitor before adding it keeps a single subscription even if the
                // handler is already attached.
                try
                {
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing;
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor += PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing;

                    // While this prompt waits, every cursor move goes through PointMonitor, which
                    // updates the window and the current block.
                    PromptPointResult pPtRes = Active.Editor.GetPoint(
                        "\nSelect post in Xref:");

                    if (pPtRes.Status != PromptStatus.OK)
                    {
                        // Cancel is reported by setting insertPoint to the origin; the caller
                        // tests for that value.
                        insertPoint = Point3d.Origin;
                        return string.Empty;
                    }

                    insertPoint = pPtRes.Value;
                    // One more update at the picked point makes XrefId and BlockId describe the
                    // clicked spot rather than the last hover position.
                    UpdatePosition(pPtRes.Value);

                    return string.Empty;
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("ConnectXrefJig - Run: " + ex.Message);
                }
                finally
                {
                    // The handler is detached on every exit path, so the hover window stops
                    // tracking once the prompt ends.
                    Active.Editor.PointMonitor += PeltelinSigns.DoNothing;
                    Active.Editor.PointMonitor -= PointMonitor;
                    Active.Editor.PointMonitor -= PeltelinSigns.DoNothing;
                }

                return string.Empty;
            }

            /// <summary>
            /// Updates the window when the jig moves
            /// </summary>
            internal void PointMonitor(object sender, PointMonitorEventArgs e)
            {
                // ComputedPoint is the cursor position after any snapping, in drawing coordinates.
                UpdatePosition(e.Context.ComputedPoint);
            }

            /// <summary>
            /// Updates the window based on the current point
            /// </summary>
            internal void UpdatePosition(Point3d point)
            {
                // GetBlock resets the current block on each call, so on a miss XrefId and BlockId
                // go back to Null.
                try
                {
                    if (!blockXref.GetBlock(point.X, point.Y))
                    {
                        // Hide is called only when the window is not already hidden, avoiding
                        // repeated calls on each cursor move.
                        if (windowBlock.Visibility != Visibility.Hidden)
                            windowBlock.Hide();
                        return;
                    }

                    // The window is placed at the screen cursor position, not at the drawing
                    // point, so it follows the pointer on screen.
                    screenPoint = System.Windows.Forms.Cursor.Position;

                    windowBlock.SetText(blockXref.BlockCurrent.XrefName, blockXref.BlockCurrent.BlockName);
                    windowBlock.Move(screenPoint.X, screenPoint.Y);

                    if (windowBlock.Visibility != Visibility.Visible)
                    {
                        // The window is shown once and focus goes straight back to the drawing, so
                        // the point prompt keeps receiving the user's input.
                        Application.ShowModelessWindow(null, windowBlock, false);
                        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();
                    }
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("ConnectXrefJig - UpdatePosition: " + ex.Message);
                }
            }
            #endregion

            #region Private
            /// <summary>
            /// Walks each block reference in the current space; for references that resolve to an
            /// xref definition it records every nested block reference's box in host coordinates.
            /// </summary>
            private void GetXref()
            {
                try
                {
                    using (Transaction trans = Active.Database.TransactionManager.StartOpenCloseTransaction())
                    {
                        foreach (ObjectId objId in (BlockTableRecord)trans.GetObject(Active.Database.CurrentSpaceId, OpenMode.ForRead))
                        {
                            if (objId.ObjectClass.DxfName != "INSERT")
                                continue;

                            BlockReference xrefReference = (BlockReference)trans.GetObject(objId, OpenMode.ForRead);
                            ObjectId xrefBtrId = PeltelinSigns.GetXrefBlockTableRecord(objId);

                            // References for which GetXrefBlockTableRecord returns Null are
                            // skipped, so ordinary block inserts are not searched.
                            if (xrefBtrId == ObjectId.Null)
                                continue;

                            foreach (ObjectId objXrefId in (BlockTableRecord)trans.GetObject(xrefBtrId, OpenMode.ForRead))
                            {
                                if (objXrefId.ObjectClass.DxfName != "INSERT")
                                    continue;

                                BlockReference blockReference = (BlockReference)trans.GetObject(objXrefId, OpenMode.ForRead);
                                Extents3d extents = new Extents3d();

                                // Nested references without bounds would give no usable extents
                                // and are left out of the lookup.
                                if (blockReference.Bounds == null)
                                    continue;

                                extents = blockReference.GeometricExtents;
                                // The nested block's box is in xref coordinates; the reference's
                                // compound transform moves it into the coordinates of the picked
                                // points.
                                extents.TransformBy(xrefReference.CompoundObjectTransform);

                                // Each entry keeps the host reference id and the nested block id
                                // plus min, mid and max on both axes, the mids being the centre
                                // used to rank overlapping boxes.
                                blockXref.AddBlock(objId,
                                    objXrefId,
                                    xrefReference.Name,
                                    blockReference.Name,
                                    extents.MinPoint.X,
                                    (extents.MinPoint.X + extents.MaxPoint.X) / 2,
                                    extents.MaxPoint.X,
                                    extents.MinPoint.Y,
                                    (extents.MinPoint.Y + extents.MaxPoint.Y) / 2,
                                    extents.MaxPoint.Y);
                            }
                        }

                        trans.Commit();
                    }
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("ConnectXrefJig - GetXref: " + ex.Message);
                }
            }

            /// <summary>
            /// Closes the hover window; call it once Run has returned, since the window is created
            /// in the constructor.
            /// </summary>
            public void Finished()
            {
                try
                {
                    if (windowBlock != null)
                        windowBlock.Close();
                }
                catch (System.Exception ex)
                {
                    LogUtility.Log("ConnectXrefJig - Finished: " + ex.Message);
                }
            }
            #endregion

            #region Properties
            /// <summary>
            /// Id of the host xref reference holding the chosen block, or Null when the last
            /// position hit no block.
            /// </summary>
            public ObjectId XrefId
			{
                get
				{
                    if (blockXref.BlockCurrent != null)
                        return blockXref.BlockCurrent.XrefId;

                    return ObjectId.Null; 
                }
			}

            /// <summary>
            /// Id of the chosen nested block reference inside the xref definition, or Null when no
            /// block was hit.
            /// </summary>
            public ObjectId BlockId
			{
                get 
				{
                    if (blockXref.BlockCurrent != null)
                        return blockXref.BlockCurrent.BlockId;

                    return ObjectId.Null;
                }
			}
            #endregion

            /// <summary>
            /// A simple xref collection
            /// </summary>
            private class BlockXref
            {
                #region Public
                /// <summary>
                /// One nested block's ids, display names and axis-aligned box in host coordinates.
                /// </summary>
                public class BlockInfo
                {
                    public ObjectId XrefId { get; set; }
                    public ObjectId BlockId { get; set; }
                    public string XrefName { get; set; }
                    public string BlockName { get; set; }
                    public double MinX { get; set; }
                    public double MidX { get; set; }
                    public double MaxX { get; set; }
                    public double MinY { get; set; }
                    public double MidY { get; set; }
                    public double MaxY { get; set; }
                }
                #endregion

                #region CTOR
                /// <summary>
                /// The lookup starts empty and is filled by GetXref through AddBlock.
                /// </summary>
                public BlockXref()
                {
                    Blocks = new List<BlockInfo>();
                }
                #endregion

                #region Properties
                /// <summary>
                /// Stores a list of Blocks and Extents
                /// </summary>
                private List<BlockInfo> Blocks { get; set; }

                /// <summary>
                /// Block chosen by the last GetBlock call; null until a call finds a match, and
                /// reset to null at the start of each call.
                /// </summary>
                public BlockInfo BlockCurrent { get; set; }
                #endregion

                #region Public
                /// <summary>
                /// Add a block to the current list
                /// </summary>
                public void AddBlock(ObjectId xrefId, ObjectId blockId, string xrefName, string blockName, double minX, double midX, double maxX, double minY, double midY, double maxY)
                {
                    // Errors are logged and the block is skipped, so one bad entry does not stop
                    // the scan.
                    try
                    {
                        BlockInfo blockInfo = new BlockInfo();

                        blockInfo.XrefId = xrefId;
                        blockInfo.BlockId = blockId;
                        blockInfo.XrefName = xrefName;
                        // Nested block names carry the xref name plus a one-character separator as
                        // a prefix, which is cut for display. E.g. xref "SITE" and block
                        // "SITE|POST1" give "POST1"; names no longer than the prefix are kept
                        // whole.
                        if (blockName.Length > (xrefName.Length + 1))
                        {
                            blockInfo.BlockName = blockName.Substring(xrefName.Length + 1);
                        }
                        else
                        {
                            blockInfo.BlockName = blockName;
                        }
                        blockInfo.MinX = minX;
                        blockInfo.MidX = midX;
                        blockInfo.MaxX = maxX;
                        blockInfo.MinY = minY;
                        blockInfo.MidY = midY;
                        blockInfo.MaxY = maxY;

                        Blocks.Add(blockInfo);
                    }
                    catch (System.Exception ex)
                    {
                        LogUtility.Log("ConnectXrefJig - AddBlock: " + ex.Message);
                    }
                }

                /// <summary>
                /// Get the block containing the point that is closest to it
                /// </summary>
                public bool GetBlock(double x, double y)
                {
                    try
                    {
                        // Collects every box containing the point; edges count as inside because
                        // only strict comparisons exclude a box.
                        List<BlockInfo> xrefBlockList = new List<BlockInfo>();
                        // Cleared first so a miss leaves no stale block from an earlier cursor
                        // position.
                        BlockCurrent = null;

                        foreach (BlockInfo blockInfo in Blocks)
                        {
                            // A box is skipped when the point lies left, right, below or above it.
                            if (blockInfo.MinX > x ||
                                blockInfo.MaxX < x ||
                                blockInfo.MinY > y ||
                                blockInfo.MaxY < y)
                                continue;

                            xrefBlockList.Add(blockInfo);
                        }

                        if (xrefBlockList.Count == 0)
                            return false;

                        // Overlapping boxes are ranked by the sum of the x and y distances to each
                        // centre. E.g. at (5,5), a box centred at (4,4) scores 2 and one at (8,5)
                        // scores 3, so the first wins.
                        xrefBlockList = xrefBlockList.OrderBy(a => Math.Abs(a.MidX - x) + Math.Abs(a.MidY - y)).ToList();
                        BlockCurrent = xrefBlockList.First();

                        return true;
                    }
                    catch (System.Exception ex)
                    {
                        LogUtility.Log("ConnectXrefJig - GetBlock: " + ex.Message);
                    }

                    return false;
                }
                #endregion
            }
        }
    }
}
