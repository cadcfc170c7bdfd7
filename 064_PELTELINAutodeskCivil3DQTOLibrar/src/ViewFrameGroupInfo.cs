/*
 * Reads the Civil 3D view frame groups of the active drawing into ViewFrameGroupData objects and,
 * for each view frame, builds an in-memory closed polyline that cuts the frame rectangle back to
 * its leading and trailing match lines. LoadViewFrameGroups reads all match lines of a group
 * first. It then passes each frame with that list to CreateClippingBoundaryFromViewFrame, which
 * relies on GetMatchLineViewFrameIntersections to decide which match lines bound the frame.
 * ClipSheets later takes frames carrying those polylines: it detaches xrefs and collects entities
 * with QTO pay-item xdata. For each frame it copies them onto a layer named after the sheet, trims
 * and erases outside the boundary through AutoCAD commands, and stores the pay-item ids left on
 * that layer. The steps in ClipSheets depend on their order: the layer exists before cloning, the
 * view and locks are set before TRIM, and the boundary is appended before TrimCutter reads its
 * ObjectId.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using DBObject = Autodesk.AutoCAD.DatabaseServices.DBObject;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline;

namespace PELTELIN.Autodesk.Civil3D.QTOLibrary
{
    public partial class ViewFrameGroupInfo
    {
        //Definitions
        //ViewFrame = sheet location geometry and properties
        //ViewFrameGroup = collection of ViewFrames with common properties
        //MatchLines = lines that split Polylines and determin ViewFrameGroup Boundary

        //ClippedEntity = entity that is clipped from original Polyline entity

        //object for xy axis
        readonly Plane _xyPlane = new Plane(new Point3d(0, 0, 0), new Vector3d(0, 0, 1));

        //stores list of ViewFrameGroup informaion
        public List<ViewFrameGroupData> ViewFrameGroupDataList;




        /// <summary>
        /// Builds one ViewFrameGroupData for each view frame group that has at least one view frame
        /// and at least one match line; the result is empty when the drawing has no groups. The
        /// polylines created here are plain in-memory objects and are not added to the drawing;
        /// ClipSheets appends the clipping polyline later.
        /// </summary>
        public List<ViewFrameGroupData> LoadViewFrameGroups()
        {
            var viewFrameGroupDataList = new List<ViewFrameGroupData>();
            var civilDocument = CivilApplication.ActiveDocument;
            var document = AcadApp.DocumentManager.MdiActiveDocument;
            // The lock and the transaction stay open for the whole walk over groups, match lines
            // and view frames.
            using (DocumentLock docLock = document.LockDocument())
            {

                // Everything is opened for read and the transaction is never committed; disposing
                // it at the end of the block ends it without writing anything.
                using (Transaction trans = document.Database.TransactionManager.StartTransaction())
                {
                    var viewframeGroupObjectIds = civilDocument.GetViewFrameGroupIds();
                    if (viewframeGroupObjectIds != null)
                    { 
                        if (viewframeGroupObjectIds.Count > 0)
                        {
                            foreach (ObjectId vfgObjectId in viewframeGroupObjectIds)
                            {
                                var viewFrameGroup = (ViewFrameGroup)trans.GetObject(vfgObjectId, OpenMode.ForRead, false);

                                //get viewframe and align info from ViewFarmeGroup
                                var viewFrameGroupData = new ViewFrameGroupData();
                                viewFrameGroupData.viewFrameGroupId = vfgObjectId;
                                var matchLineObjectIds = viewFrameGroup.GetMatchLineIds();
                                var viewFrameObjectIds = viewFrameGroup.GetViewFrameIds();
                                var numberOfVeF = viewFrameObjectIds.Count;
                                var numberOfMaLi = matchLineObjectIds.Count;

                                // A group missing either view frames or match lines is not added
                                // to the result, although its data object is still built and
                                // checked below.
                                if (viewFrameObjectIds != null && viewFrameObjectIds.Count > 0 && matchLineObjectIds != null && matchLineObjectIds.Count > 0)
                                {
                                    var viewFrameDataList = new List<ViewFrameData>();
                                    var matchLineDataList = new List<MatchLineData>();

                                    //Create Match Lines and Intersection Points
                                    foreach (ObjectId matchLineObjectId in matchLineObjectIds)
                                    {
                                        // All match lines of the group are read before any view
                                        // frame, because each frame's clipping boundary is
                                        // computed against the complete match line list.
                                        var matchLine = (MatchLine)trans.GetObject(matchLineObjectId, OpenMode.ForRead, false);
                                        var matchLineData = new MatchLineData();
                                        matchLineData.matchLine = matchLine;
                                        matchLineData.alignment = (Alignment)trans.GetObject(matchLine.AlignmentId, OpenMode.ForRead, false);

                                        //get origin and endpoint on match line
                                        var matchLineVeticeList = GetMatchLineVertices(matchLine);
                                        // The vertex list from GetMatchLineVertices is read at
                                        // indices 0 and 1 as the two ends of the match line.
                                        matchLineData.startPoint = matchLineVeticeList[0];
                                        matchLineData.endPoint = matchLineVeticeList[1];

                                        // A two-vertex polyline serves as the match line geometry
                                        // so IntersectWith can be run against view frame edges;
                                        // the station is kept to order leading and trailing match
                                        // lines later.
                                        var polyline = new Polyline();
                                        polyline.AddVertexAt(0, matchLineData.startPoint, 0, 0, 0);
                                        polyline.AddVertexAt(1, matchLineData.endPoint, 0, 0, 0);
                                        matchLineData.polyLine = polyline;

                                        matchLineData.station = matchLine.Station;
                                        matchLineDataList.Add(matchLineData);
                                    }

                                    foreach (ObjectId viewFrameObjectId in viewFrameObjectIds)
                                    {
                                        var viewFrame = (ViewFrame)trans.GetObject(viewFrameObjectId, OpenMode.ForRead, false);

                                        var viewFrameData = new ViewFrameData();
                                        viewFrameData.viewFrame = viewFrame;
                                        viewFrameData.alignment = (Alignment)trans.GetObject(viewFrame.AlignmentId, OpenMode.ForRead, false);
                                        // The four corners are stored in order;
                                        // CreateClippingBoundaryFromViewFrame treats corners 0-1,
                                        // 1-2, 2-3 and 3-0 as the four edges, so this order
                                        // defines which edge is which.
                                        viewFrameData.viewFrameVerticeList = GetViewFrameVertices(viewFrame);

                                        var polyline = new Polyline();
                                        polyline.AddVertexAt(0, viewFrameData.viewFrameVerticeList[0], 0, 0, 0);
                                        polyline.AddVertexAt(1, viewFrameData.viewFrameVerticeList[1], 0, 0, 0);
                                        polyline.AddVertexAt(2, viewFrameData.viewFrameVerticeList[2], 0, 0, 0);
                                        polyline.AddVertexAt(3, viewFrameData.viewFrameVerticeList[3], 0, 0, 0);
                                        // Closing the rectangle lets
                                        // GetMatchLineViewFrameIntersections count two crossings
                                        // when a match line passes through the frame.
                                        polyline.Closed = true;
                                        viewFrameData.polyLine = polyline;

                                        viewFrameData.startStation = viewFrame.StartStation;
                                        viewFrameData.endStation = viewFrame.EndStation;

                                        // Must come after polyLine, startStation and endStation
                                        // are set, since the boundary code reads all three and
                                        // stores leadingMatchLine, trailingMatchLine and
                                        // clippingPolyLine on the same object.
                                        CreateClippingBoundaryFromViewFrame(viewFrameData, matchLineDataList);

                                        // The sheet number becomes the suffix of the layer name in
                                        // ClipSheets. Frames without a sheet use their own name;
                                        // otherwise the text after the first '|' is taken and
                                        // trimmed, e.g. a Sheet of "Layout1 | C-101" has '|' at
                                        // index 8, so Substring(9, 6) gives " C-101" and Trim
                                        // gives "C-101".
                                        if (viewFrame.Sheet.Contains("No sheet created"))
                                        {                                            
                                            viewFrameData.sheetNumber = viewFrame.Name;
                                        }
                                        else
                                        {
                                            var s = viewFrame.Sheet;
                                            var i = s.IndexOf("|");
                                            // A '|' at index 0, or no '|' at all (IndexOf returns
                                            // -1), keeps the whole Sheet text.
                                            if(i > 0)
                                            {
                                                viewFrameData.sheetNumber = s.Substring(i + 1, s.Length - 1 - i).Trim();
                                            }
                                            else
                                            {
                                                viewFrameData.sheetNumber = viewFrame.Sheet;
                                            }
                                        }

                                        viewFrameData.viewFrameGroupName = viewFrameGroup.Name;
                                        viewFrameDataList.Add(viewFrameData);
                                    }

                                    viewFrameGroupData.matchLineDataList = matchLineDataList;
                                    viewFrameGroupData.viewFrameDataList = viewFrameDataList;
                                    viewFrameGroupData.viewFrameGroup = viewFrameGroup;
                                    viewFrameGroupDataList.Add(viewFrameGroupData);
                                }

                                // The alignment name of the group is taken from its first view
                                // frame.
                                if (viewFrameGroupData.viewFrameDataList.Count > 0)
                                {
                                    viewFrameGroupData.alignmentName = viewFrameGroupData.viewFrameDataList[0].alignment.Name;
                                    viewFrameGroupData.viewFrameGroupName = viewFrameGroupData.viewFrameGroup.Name;
                                }

                            }
                        }
                    }                    
                }
            }
            return viewFrameGroupDataList;
        }
        
        /// <summary>
        /// Expects frames already processed by LoadViewFrameGroups, since clippingPolyLine,
        /// sheetNumber and alignment must be set. The caller's transaction receives the appended
        /// clipping polylines and is left for the caller to commit; layer creation and cloning use
        /// their own transactions that commit at once.
        /// </summary>
        public void ClipSheets(List<ViewFrameData> viewFrameDataList, Transaction transaction)
        {

            // Xrefs are detached first, so no xref is left in model space for the later TRIM and
            // ERASE ALL steps.
            DetachAllXrefs(transaction, AcadApp.DocumentManager.MdiActiveDocument);

            // Collected once, from the host drawing only, before any frame is processed, so every
            // frame clones the same original set rather than copies made for earlier frames. This
            // call also appends exploded parts of pay-item blocks to model space.
            ObjectIdCollection originalObjectIds = GetObjectIdsWithPayItemData(false);

            foreach (ViewFrameData viewFrameData in viewFrameDataList)
            {
                if (viewFrameData != null)
                {
                    Database db = AcadApp.DocumentManager.MdiActiveDocument.Database;

                    BlockTable blockTable = transaction.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                    BlockTableRecord blockTableRecord = transaction.GetObject(blockTable[BlockTableRecord.ModelSpace],
                        OpenMode.ForWrite) as BlockTableRecord;

                    // For example, sheet number "C-101" gives the layer "ViewFrame-C-101".
                    var newLayerName = @"ViewFrame-" + viewFrameData.sheetNumber;

                    // Create new layer into drawing
                    using (Transaction tr =
                           AcadApp.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction())
                    {
                        // The layer is created in a separate transaction committed at once, so the
                        // LayerTable lookup inside CloneObjects, which opens its own transaction,
                        // already finds it. An existing layer of the same name is reused.
                        var lt =
                            tr.GetObject(
                                AcadApp.DocumentManager.MdiActiveDocument.Database.LayerTableId, OpenMode.ForWrite) as
                                LayerTable;

                        var ltr = new LayerTableRecord();
                        if (!lt.Has(newLayerName))
                        {
                            ltr.Name = newLayerName;
                            lt.UpgradeOpen();
                            lt.Add(ltr);
                            tr.AddNewlyCreatedDBObject(ltr, true);
                        }

                        tr.Commit();
                    }

                    // Copies of the original pay-item entities go onto the new layer; with no pay
                    // items nothing is cloned and the frame still gets its boundary and trim.
                    if (originalObjectIds.Count > 0)
                    {
                        CloneObjects(originalObjectIds, newLayerName);
                    }

                    // The boundary is placed on the new layer so it stays editable when every
                    // other layer is locked below.
                    viewFrameData.clippingPolyLine.Layer = newLayerName;

                    // set the current view to be that of the clipping boundary
                    ZoomEntity(AcadApp.DocumentManager.MdiActiveDocument.Editor, viewFrameData.clippingPolyLine, 2);

                    // The view has just been zoomed to twice the boundary's size so the fence and
                    // crossing-polygon picks made by TrimCutter fall within the visible area.
                    // Every layer except the new one is then locked; TRIM and ERASE do not change
                    // entities on locked layers, so only the clones and the boundary are cut.
                    LockAllLayers(newLayerName);
                    // Appending gives the boundary an ObjectId, which TrimCutter needs to build
                    // its selection set.
                    blockTableRecord.AppendEntity(viewFrameData.clippingPolyLine);
                    transaction.AddNewlyCreatedDBObject(viewFrameData.clippingPolyLine, true);

                    // bInside true keeps what lies inside the boundary and trims away what lies
                    // outside.
                    TrimCutter(viewFrameData.clippingPolyLine, true);
                    AcadApp.DocumentManager.MdiActiveDocument.Editor.Regen();

                    // After trimming, only pay-item entities on this frame's layer whose alignment
                    // xdata fits the frame's alignment become the frame's result.
                    var clippedObjectCollection = GetObjectIdsWithPayItemData(false, viewFrameData.alignment.Name,
                        newLayerName);

                    viewFrameData.payitemObjectIds = clippedObjectCollection;
                    // Every layer is unlocked at the end of each frame, including layers that were
                    // locked before ClipSheets started.
                    UnLockAllLayers();
                }
            }
        }

        /// <summary>
        /// Returns ids of visible model-space entities carrying "AeccUiQTOEntityPayItemData" xdata,
        /// optionally limited to one layer and, through ValidAlignmentPayitemObject, to one
        /// alignment; an empty string turns a filter off. With includeXrefs true each xref's model
        /// space is searched too. A second pass explodes block references and appends their
        /// pay-item parts to model space, returning the reference's own id, so calling this changes
        /// the drawing.
        /// </summary>
        public static ObjectIdCollection GetObjectIdsWithPayItemData(bool includeXrefs, string alignmentName = "", string layerName = "")
        {
            var objectIdCollection = new ObjectIdCollection();
            var document = AcadApp.DocumentManager.MdiActiveDocument;
            // No active document yields an empty collection.
            if (document != null)
            {
                using (Transaction trans = document.Database.TransactionManager.StartTransaction())
                {
                    var blockTable = (BlockTable)trans.GetObject(document.Database.BlockTableId, OpenMode.ForRead);
                    var modelSpace = (BlockTableRecord)trans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(document.Database), OpenMode.ForWrite);
                    foreach (ObjectId btrId in blockTable)
                    {
                        var btr = (BlockTableRecord)trans.GetObject(btrId, OpenMode.ForWrite);
                        // Only the host model space and, when requested, xref block records are
                        // searched; all other block definitions are passed over.
                        if (btr.Id == modelSpace.Id || (btr.IsFromExternalReference && includeXrefs))
                        {
                            Database database;
                            if (btr.IsFromExternalReference)
                            {
                                database = btr.GetXrefDatabase(true);
                            }
                            else
                            {
                                database = document.Database;
                            }

                            // Open referenced xref's database
                            if (database != null)
                            {
                                // Each searched database gets its own transaction from its own
                                // manager; for the host drawing this nests inside trans.
                                using (var btrdb = database.TransactionManager.StartTransaction())
                                {
                                    var btrModelSpace = (BlockTableRecord)btrdb.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(database), OpenMode.ForWrite);

                                    // Retrieve the collection of entities in model space
                                    IEnumerable<ObjectId> objectIds = btrModelSpace.Cast<ObjectId>();

                                    // Pass one keeps entities whose own xdata has the pay-item
                                    // application name.
                                    foreach (var objId in objectIds.Where(id =>
                                        {
                                            var z = id;
                                            return z.GetObject(OpenMode.ForRead).GetXDataForApplication("AeccUiQTOEntityPayItemData") != null;
                                        }))
                                    {
                                        // Get the entity instance
                                        var entity = (Entity)btrdb.GetObject(objId, OpenMode.ForWrite);

                                        if (entity.Visible)
                                        {
                                            // An empty layerName accepts any layer; otherwise the
                                            // layer name must match exactly, with case counted.
                                            if (layerName == "" || entity.Layer == layerName)
                                            {
                                                if (ValidAlignmentPayitemObject(btrdb, objId, alignmentName))
                                                {
                                                    objectIdCollection.Add(objId);
                                                }
                                            }
                                        }
                                    }
                                    // Pass two looks at block references, picked by a DXF class
                                    // name starting with "INSERT", and checks the entities they
                                    // explode into.
                                    foreach (var objId in objectIds.Where(id =>
                                    {
                                        var z = id;
                                        return z.ObjectClass.DxfName.StartsWith("INSERT");
                                    }))
                                    {
                                        var ents = new DBObjectCollection();
                                        var entity = (Entity)btrdb.GetObject(objId, OpenMode.ForWrite);

                                        // Exceptions from Explode are ignored, and the loop below
                                        // runs over whatever ents holds.
                                        try
                                        {
                                            entity.Explode(ents);
                                        }
                                        catch (System.Exception)
                                        {

                                        }

                                        foreach (Entity e in ents)
                                        {
                                            if (e.GetXDataForApplication("AeccUiQTOEntityPayItemData") != null)
                                            {
                                                if (e.Visible)
                                                {
                                                    if (layerName == "" || e.Layer == layerName)
                                                    {
                                                        // A visible pay-item part on the wanted layer is
                                                        // added to model space as a new entity while the
                                                        // block reference stays in place; the id recorded is
                                                        // the block reference's, and the alignment filter is
                                                        // tested on it.
                                                        btrModelSpace.AppendEntity(e);
                                                        btrdb.AddNewlyCreatedDBObject(e, true);
                                                        if (ValidAlignmentPayitemObject(btrdb, objId, alignmentName))
                                                        {
                                                            objectIdCollection.Add(objId);
                                                        }
                                                    }
                                                }
                                            }
                                        }

                                    }
                                    // Committing keeps the parts appended by pass two.
                                    btrdb.Commit();
                                }
                            }
                        }
                    }
                    trans.Commit();
                }

            }
            return objectIdCollection;
        }

        /// <summary>
        /// Runs the MAPTRIM command with the clipping polyline and layer name followed by a fixed
        /// sequence of prompt answers; CMDDIA is set to 0 for the command and back to 1 afterwards,
        /// whatever its earlier value was.
        /// </summary>
        void TrimLinear(Polyline clippingPolyLine, string objectLayerName)
        {
            var document = AcadApp.DocumentManager.MdiActiveDocument;

            AcadApp.SetSystemVariable("CMDDIA", 0);
            var documentManager = AcadApp.DocumentManager;
            var editor = document.Editor;
            editor.Command(
                "_.MAPTRIM", 
                "S", clippingPolyLine.ObjectId,
                "y", objectLayerName,
                "n",
                "o",
                "n",
                "y",
                "i",
                "y"
            );
            AcadApp.SetSystemVariable("CMDDIA", 1);
        }

        /// <summary>
        /// Uses the -LAYER command line: every layer is locked with the "*" pattern, then
        /// exceptionLayer alone is unlocked again; the trailing empty string ends each command. An
        /// empty exceptionLayer leaves all layers locked.
        /// </summary>
        void LockAllLayers(string exceptionLayer = "")
        {
            var documentManager = AcadApp.DocumentManager;
            var editor = AcadApp.DocumentManager.MdiActiveDocument.Editor;
            AcadApp.DocumentManager.MdiActiveDocument.Editor.Command("-layer", "lock", "*", "");
            if (exceptionLayer != "")
                AcadApp.DocumentManager.MdiActiveDocument.Editor.Command("-layer", "unlock", exceptionLayer, "");
        }

        /// <summary>
        /// Unlocks every layer through the -LAYER command with the "*" pattern.
        /// </summary>
        void UnLockAllLayers()
        {
            var documentManager = AcadApp.DocumentManager;
            var editor = AcadApp.DocumentManager.MdiActiveDocument.Editor;
            AcadApp.DocumentManager.MdiActiveDocument.Editor.Command("-layer", "unlock", "*", "");
        }

        /// <summary>
        /// Trims every object crossing the closed polyline ent and erases those left outside it.
        /// ent must be a Polyline already in the drawing with an ObjectId. The TRIM fence zigzags
        /// between two offsets of ent on the side to trim away, at 1 and 0.333 drawing units, so
        /// each crossing object is picked just beyond the boundary and that piece is cut off.
        /// </summary>
        static void TrimCutter(Entity ent, bool bInside)
        {
            var ed = AcadApp.DocumentManager.MdiActiveDocument.Editor;
            var ssObjs = SelectionSet.FromObjectIds(new[] { ent.ObjectId });

            // "Trim" takes ent as the only cutting edge, the empty string ends edge selection and
            // "f" starts a fence; the fence points are appended below.
            var coords = new List<object> { "Trim", ssObjs, "", "f" };

            double dClosedArea;
            double dOpenArea;
            double dOffsetSize;
            Polyline olArea;

            Polyline olTrimmingBoundary;

            // The cast fails for anything that is not a Polyline.
            var plyOriginal = (Polyline)ent;
            dClosedArea = plyOriginal.Area;
            dOffsetSize = -1;

            var offsetCurves = new DBObjectCollection();

            // position the outer or inner offset curve
            olArea = (Polyline)plyOriginal.GetOffsetCurves(dOffsetSize)[0];
            // Offsetting by -1 goes to one side depending on the polyline's direction, so its area
            // shows which side: for a 100 x 50 rectangle (area 5000) the offset is either 102 x 52
            // (5304, outside) or 98 x 48 (4704, inside).
            dOpenArea = olArea.Area;


            // When keeping the inside and the -1 offset went inside (smaller area), or keeping the
            // outside and it went outside, the sign is flipped so both offset curves lie on the
            // side to be trimmed away.
            if ((bInside && dClosedArea > dOpenArea) || (!bInside && dOpenArea > dClosedArea))
            {
                dOffsetSize = -dOffsetSize;
                olArea = (Polyline)plyOriginal.GetOffsetCurves(dOffsetSize)[0];
            }

            // The second offset lies a third as far out, at 0.333 units, giving the inner rail of
            // the zigzag.
            olTrimmingBoundary = (Polyline)plyOriginal.GetOffsetCurves(dOffsetSize * .333)[0];

            Point2d pt;

            // For a four-vertex boundary the two loops and the closing point give the fence A0,
            // T1, A2, T3, T0, A1, T2, A3, A0, where A is the 1-unit offset and T the 0.333-unit
            // offset, so the fence runs back and forth across the strip along each side. The T
            // offset must have at least as many vertices as olArea.
            for (var i = 0; i < olArea.NumberOfVertices; i++)
            {
                if (i % 2 == 0)
                {
                    pt = olArea.GetPoint2dAt(i);
                }
                else
                {
                    pt = olTrimmingBoundary.GetPoint2dAt(i);
                }
                // InvariantCulture keeps '.' as the decimal separator and ',' between X and Y, the
                // point format the command line reads regardless of system locale.
                coords.Add(string.Format(CultureInfo.InvariantCulture, "{0},{1}", pt.X, pt.Y));
            }

            for (var i = 0; i < olArea.NumberOfVertices; i++)
            {
                if (i % 2 != 0)
                {
                    pt = olArea.GetPoint2dAt(i);
                }
                else
                {
                    pt = olTrimmingBoundary.GetPoint2dAt(i);
                }
                coords.Add(string.Format(CultureInfo.InvariantCulture, "{0},{1}", pt.X, pt.Y));
            }

            //Close the Boundary
            pt = olArea.GetPoint2dAt(0);
            coords.Add(string.Format(CultureInfo.InvariantCulture, "{0},{1}", pt.X, pt.Y));

            // The first empty answer ends the fence, the second ends TRIM.
            coords.Add("");
            coords.Add("");

            ed.Command(coords.ToArray());


            // =============================================
            // To delete objectect
            // =============================================
            coords = new List<object> { "ERASE", "ALL", "REMOVE", "CP" };

            // ERASE selects ALL, switches to REMOVE and takes away everything inside or crossing a
            // polygon through ent's own vertices, so only objects wholly outside the boundary
            // remain to be erased; objects on locked layers are not erased.
            for (var i = 0; i < plyOriginal.NumberOfVertices; i++)
            {
                pt = plyOriginal.GetPoint2dAt(i);
                coords.Add(string.Format(CultureInfo.InvariantCulture, "{0},{1}", pt.X, pt.Y));
            }

            // The empty answers close the polygon and the selection so ERASE runs.
            coords.Add("");
            coords.Add("");
            coords.Add("");
            ed.Command(coords.ToArray());
        }

        /// <summary>
        /// Detaches all xrefs of the document through the -XREF command with the "*" pattern; the
        /// empty string ends the command.
        /// </summary>
        private static void DetachAllXrefs(Transaction tr, Document document)
        {
            var documentManager = AcadApp.DocumentManager;
            var editor = document.Editor;
            editor.Command("_.-xref", "detach", "*", "");
        }

        /// <summary>
        /// Sets the current view centred on the entity's extents, taken in the current UCS and
        /// scaled by zoomFactor, keeping the view direction. Example: extents (0,0)-(100,50) with
        /// factor 2 give centre (50,25), width 200 and height 100.
        /// </summary>
        private static void ZoomEntity(Editor editor, Entity entity, double zoomFactor)
        {
            Vector3d currentViewDirection = editor.GetCurrentView().ViewDirection;
            Extents3d extents = entity.GeometricExtents;
            extents.TransformBy(editor.CurrentUserCoordinateSystem.Inverse());
            Point2d extentMin = new Point2d(extents.MinPoint.X, extents.MinPoint.Y);
            Point2d extentMax = new Point2d(extents.MaxPoint.X, extents.MaxPoint.Y);

            var viewTableRecord = new ViewTableRecord()
            {
                CenterPoint = extentMin + (extentMax - extentMin) / 2,
                ViewDirection = currentViewDirection,
                Height = (extentMax.Y - extentMin.Y) * zoomFactor,
                Width = (extentMax.X - extentMin.X) * zoomFactor
            };

            editor.SetCurrentView(viewTableRecord);
        }

        /// <summary>
        /// Returns the first entry whose group name is exactly equal, or null when none matches.
        /// </summary>
        ViewFrameGroupData LoadViewFrameGroupDataByName(string viewFrameGroupName, List<ViewFrameGroupData> viewFrameGroupDataList)
        {
            foreach (ViewFrameGroupData viewFrameGroupData in viewFrameGroupDataList)
            {
                if (viewFrameGroupData.viewFrameGroupName == viewFrameGroupName)
                {
                    return viewFrameGroupData;
                }
            }
            return null;
        }

        /// <summary>
        /// Deep-clones the given entities into model space, moves each clone onto layerName when
        /// that layer exists, and replaces each cloned Polyline with its exploded segments, each
        /// carrying the polyline's xdata.
        /// </summary>
        void CloneObjects(ObjectIdCollection objectIdCollection, string layerName)
        {
            var document = AcadApp.DocumentManager.MdiActiveDocument;
            var database = document.Database;
            var modelSpaceObjectId = SymbolUtilityServices.GetBlockModelSpaceId(database);
            var idMapping = new IdMapping();

            // false performs id translation now, so idMapping already holds the clone ids read
            // below.
            database.DeepCloneObjects(objectIdCollection, modelSpaceObjectId, idMapping, false);

            using (Transaction trans = document.Database.TransactionManager.StartTransaction())
            {
                BlockTable blockTable = trans.GetObject(database.BlockTableId, OpenMode.ForRead) as BlockTable;
                BlockTableRecord blockTableRecord = trans.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;

                foreach (ObjectId objectId in objectIdCollection)
                {
                    // idMapping pairs each original id with its clone; idPair.Value is the clone.
                    var idPair = idMapping[objectId];

                    var originalEnt = trans.GetObject(objectId, OpenMode.ForWrite);

                    var ent = trans.GetObject(idPair.Value, OpenMode.ForWrite) as Entity;
                    var layerTable = (LayerTable)trans.GetObject(database.LayerTableId, OpenMode.ForRead);

                    // If the layer is missing the clone keeps the original's layer.
                    if (layerTable.Has(layerName))
                        ent.LayerId = layerTable[layerName];

                    // Only objects whose exact type is Polyline are exploded; other curves and
                    // block references keep their single clone.
                    if (ent.GetType() == typeof(Polyline))
                    {
                        var ents = new DBObjectCollection();
                        ent.Explode(ents);

                        // The polyline's xdata is copied to every segment so the pieces still
                        // carry the pay-item data searched for later; the cloned polyline is then
                        // erased, leaving only the pieces, which keep the new layer set above.
                        var resPlyOrginal = ent.XData;

                        foreach (Entity cloneEntity in ents)
                        {
                            cloneEntity.XData = resPlyOrginal;
                            blockTableRecord.AppendEntity(cloneEntity);
                            trans.AddNewlyCreatedDBObject(cloneEntity, true);
                        }
                        ((Entity)ent).Erase();
                    }

                }
                trans.Commit();
            }
        }


        /// <summary>
        /// Sets viewFrameData.clippingPolyLine: the frame rectangle unchanged when no match line
        /// crosses it, otherwise a polygon whose leading side follows the leading match line and
        /// whose trailing side follows the trailing one. Corners v0..v3 form edges 1 (v0-v1), 2
        /// (v1-v2), 3 (v2-v3) and 4 (v3-v0); the leading line is tested against edges 1, 2, 3 and
        /// the trailing line against 1, 4, 3.
        /// </summary>
        void CreateClippingBoundaryFromViewFrame(ViewFrameData viewFrameData, List<MatchLineData> matchLineDataList)
        {
            // Fills leadingMatchLine and trailingMatchLine, which choose the case below.
            GetMatchLineViewFrameIntersections(viewFrameData, matchLineDataList);

            var polyline = new Polyline(); //clipping boundary
            var intersec = new Point3dCollection();

            var pntList = new Point3dCollection();
            var tempPntList2 = new Point3dCollection();

            //create segments of viewframe boundary
            var line1Data = new Polyline();
            // Each edge is a separate two-vertex polyline so the match line can be intersected
            // with one edge at a time.
            line1Data.AddVertexAt(0, viewFrameData.viewFrameVerticeList[0], 0, 0, 0);
            line1Data.AddVertexAt(1, viewFrameData.viewFrameVerticeList[1], 0, 0, 0);
            var polyline1 = line1Data;

            var line2Data = new Polyline();
            line2Data.AddVertexAt(0, viewFrameData.viewFrameVerticeList[1], 0, 0, 0);
            line2Data.AddVertexAt(1, viewFrameData.viewFrameVerticeList[2], 0, 0, 0);
            var polyline2 = line2Data;

            var line3Data = new Polyline();
            line3Data.AddVertexAt(0, viewFrameData.viewFrameVerticeList[2], 0, 0, 0);
            line3Data.AddVertexAt(1, viewFrameData.viewFrameVerticeList[3], 0, 0, 0);
            var polyline3 = line3Data;

            var line4Data = new Polyline();
            line4Data.AddVertexAt(0, viewFrameData.viewFrameVerticeList[3], 0, 0, 0);
            line4Data.AddVertexAt(1, viewFrameData.viewFrameVerticeList[0], 0, 0, 0);
            var polyline4 = line4Data;

            //cases:
            //1. 0 matchlines
            //2. 1 leading matchline
            //3. 1 trailing matchline
            //4. 2 matchlines
            MPolygonLoop mPolygonLoop;

            // No match line: the boundary is the four frame corners in order.
            if (viewFrameData.leadingMatchLine == null && viewFrameData.trailingMatchLine == null)
            {
                polyline.AddVertexAt(0, viewFrameData.viewFrameVerticeList[0], 0, 0, 0);
                polyline.AddVertexAt(1, viewFrameData.viewFrameVerticeList[1], 0, 0, 0);
                polyline.AddVertexAt(2, viewFrameData.viewFrameVerticeList[2], 0, 0, 0);
                polyline.AddVertexAt(3, viewFrameData.viewFrameVerticeList[3], 0, 0, 0);
            }
            else
            {             
                //leading match line
                if (viewFrameData.leadingMatchLine != null)
                {
                    //check if there are two intersections on the same Viewframe line
                    var polylineLeadingIntersection1 = new Point3dCollection();
                    // ExtendArgument extends the match line, not the edge, so a count of 1 means
                    // the match line's infinite extension crosses that edge segment.
                    polyline1.IntersectWith(viewFrameData.leadingMatchLine.polyLine, Intersect.ExtendArgument, polylineLeadingIntersection1, IntPtr.Zero, IntPtr.Zero);

                    var polylineLeadingIntersection2 = new Point3dCollection();
                    polyline2.IntersectWith(viewFrameData.leadingMatchLine.polyLine, Intersect.ExtendArgument, polylineLeadingIntersection2, IntPtr.Zero, IntPtr.Zero);

                    var polylineLeadingIntersection3 = new Point3dCollection();
                    polyline3.IntersectWith(viewFrameData.leadingMatchLine.polyLine, Intersect.ExtendArgument, polylineLeadingIntersection3, IntPtr.Zero, IntPtr.Zero);

                    // Leading points come first: edges 1 and 2 give [I1, I2, v2]; edges 1 and 3
                    // give [I1, I3]; edge 2 without edge 1 gives [v1, I2, I3]; any other
                    // combination adds none. Example: v0 (0,0), v1 (100,0), v2 (100,50), v3 (0,50)
                    // and a leading line at x = 80 crosses edges 1 and 3 at (80,0) and (80,50) but
                    // not edge 2, giving (80,0), (80,50).
                    if (polylineLeadingIntersection1.Count == 1)
                    {
                        if (polylineLeadingIntersection2.Count == 1)
                        {
                            pntList.Add(polylineLeadingIntersection1[0]);
                            pntList.Add(polylineLeadingIntersection2[0]);
                            pntList.Add(new Point3d(viewFrameData.viewFrameVerticeList[2].X, viewFrameData.viewFrameVerticeList[2].Y, 0));
                        }
                        else
                        {
                            if (polylineLeadingIntersection3.Count == 1)
                            {
                                pntList.Add(polylineLeadingIntersection1[0]);
                                pntList.Add(polylineLeadingIntersection3[0]);
                            }
                        }
                    }
                    else
                    {
                        if (polylineLeadingIntersection2.Count == 1)
                        {
                            pntList.Add(new Point3d(viewFrameData.viewFrameVerticeList[1].X, viewFrameData.viewFrameVerticeList[1].Y, 0));
                            pntList.Add(polylineLeadingIntersection2[0]);
                            pntList.Add(polylineLeadingIntersection3[0]);
                        }
                    }
                }
                else
                {
                    // Without a leading line this side runs from v1 to v2 unchanged.
                    pntList.Add(new Point3d(viewFrameData.viewFrameVerticeList[1].X, viewFrameData.viewFrameVerticeList[1].Y, 0));
                    pntList.Add(new Point3d(viewFrameData.viewFrameVerticeList[2].X, viewFrameData.viewFrameVerticeList[2].Y, 0));
                }

                //trailing match line
                if (viewFrameData.trailingMatchLine != null)
                {
                    //check if there are two intersections on the same Viewframe line
                    var polylineTrailingIntersection1 = new Point3dCollection();
                    polyline1.IntersectWith(viewFrameData.trailingMatchLine.polyLine, Intersect.ExtendArgument, polylineTrailingIntersection1, IntPtr.Zero, IntPtr.Zero);

                    var polylineTrailingIntersection2 = new Point3dCollection();
                    polyline4.IntersectWith(viewFrameData.trailingMatchLine.polyLine, Intersect.ExtendArgument, polylineTrailingIntersection2, IntPtr.Zero, IntPtr.Zero);

                    var polylineTrailingIntersection3 = new Point3dCollection();
                    polyline3.IntersectWith(viewFrameData.trailingMatchLine.polyLine, Intersect.ExtendArgument, polylineTrailingIntersection3, IntPtr.Zero, IntPtr.Zero);

                    // Trailing points follow: edges 1 and 4 give [v3, I4, I1]; edges 1 and 3 give
                    // [I3, I1]; edge 4 without edge 1 gives [I3, I4, v0]. Continuing the example,
                    // a trailing line at x = 20 gives (20,50), (20,0), and the closed boundary is
                    // (80,0), (80,50), (20,50), (20,0).
                    if (polylineTrailingIntersection1.Count == 1)
                    {
                        if (polylineTrailingIntersection2.Count == 1)
                        {
                            tempPntList2.Add(new Point3d(viewFrameData.viewFrameVerticeList[3].X, viewFrameData.viewFrameVerticeList[3].Y, 0));
                            tempPntList2.Add(polylineTrailingIntersection2[0]);
                            tempPntList2.Add(polylineTrailingIntersection1[0]);
                        }
                        else
                        {
                            if (polylineTrailingIntersection3.Count == 1)
                            {
                                tempPntList2.Add(polylineTrailingIntersection3[0]);
                                tempPntList2.Add(polylineTrailingIntersection1[0]);
                            }
                        }
                    }
                    else
                    {
                        if (polylineTrailingIntersection2.Count == 1)
                        {
                            tempPntList2.Add(polylineTrailingIntersection3[0]);
                            tempPntList2.Add(polylineTrailingIntersection2[0]);
                            tempPntList2.Add(new Point3d(viewFrameData.viewFrameVerticeList[0].X, viewFrameData.viewFrameVerticeList[0].Y, 0));
                        }
                    }
                }
                else
                {
                    // Without a trailing line this side runs v3 then v0, so the example with only
                    // the leading line gives (80,0), (80,50), (0,50), (0,0).
                    tempPntList2.Add(new Point3d(viewFrameData.viewFrameVerticeList[3].X, viewFrameData.viewFrameVerticeList[3].Y, 0));
                    tempPntList2.Add(new Point3d(viewFrameData.viewFrameVerticeList[0].X, viewFrameData.viewFrameVerticeList[0].Y, 0));
                }

                // Leading points are added before trailing points, which walks the boundary in one
                // direction; z values are dropped.
                var i = 0;
                //main points tempPntList 1
                foreach (Point3d pt in pntList)
                {
                    polyline.AddVertexAt(i, new Point2d(pt.X, pt.Y), 0, 0, 0);
                    i = i + 1;
                }
                //main points tempPntList 2
                foreach (Point3d pt in tempPntList2)
                {
                    polyline.AddVertexAt(i, new Point2d(pt.X, pt.Y), 0, 0, 0);
                    i = i + 1;
                }
            }
            polyline.Closed = true; //just to be sure

            viewFrameData.clippingPolyLine = polyline;

            // Each boundary vertex goes into an MPolygonLoop with bulge 0, that is with straight
            // edges.
            mPolygonLoop = new MPolygonLoop();

            for (var i = 0; i < polyline.NumberOfVertices; i++)
            {
                mPolygonLoop.Add(new BulgeVertex(polyline.GetPoint2dAt(i), 0));
            }
        }

        /// <summary>
        /// Collects the match lines whose extended line meets the closed frame rectangle at more
        /// than one point in the XY plane and assigns them to the frame as leading or trailing by
        /// station; zero or more than two such lines leave both unset. The returned list holds the
        /// crossing match lines in input order.
        /// </summary>
        List<MatchLineData> GetMatchLineViewFrameIntersections(ViewFrameData viewFrameData, List<MatchLineData> matchLineDataList)
        {
            var xMatchList = new List<MatchLineData>();
            foreach (MatchLineData matchLineData in matchLineDataList)
            {
                var intersec = new Point3dCollection();
                viewFrameData.polyLine.IntersectWith(matchLineData.polyLine, Intersect.ExtendArgument, _xyPlane, intersec, IntPtr.Zero, IntPtr.Zero);
                // A line that only touches the frame gives a single point and is not counted.
                if (intersec.Count > 1)
                {
                    xMatchList.Add(matchLineData);
                }
            }

            // One crossing line is leading when its station is at least as close to endStation as
            // to startStation. Example: a frame from 1000 to 1500 and a match line at 1480 gives
            // 20 against 480, so it is leading; at 1020 it would be trailing.
            if (xMatchList.Count == 1)
            {
                if (Math.Abs(xMatchList[0].station - viewFrameData.endStation) <=
                    Math.Abs(xMatchList[0].station - viewFrameData.startStation))
                {
                    viewFrameData.leadingMatchLine = xMatchList[0];
                    viewFrameData.trailingMatchLine = null;
                }
                else
                {
                    viewFrameData.trailingMatchLine = xMatchList[0];
                    viewFrameData.leadingMatchLine = null;
                }
            }
            else if (xMatchList.Count == 2)
            {
                // With two lines the higher station is leading; equal stations make the first one
                // leading.
                if (xMatchList[0].station >= xMatchList[1].station)
                {
                    viewFrameData.leadingMatchLine = xMatchList[0];
                    viewFrameData.trailingMatchLine = xMatchList[1];
                }
                else
                {
                    viewFrameData.leadingMatchLine = xMatchList[1];
                    viewFrameData.trailingMatchLine = xMatchList[0];
                }
            }
            else
            {
                viewFrameData.trailingMatchLine = null;
                viewFrameData.leadingMatchLine = null;
            }
            return xMatchList;
        }

        /// <summary>
        /// Returns true when no alignment filter is given, when the object has no
        /// "ZalroRa" xdata, or when that xdata holds no non-empty AlignmentName.
        /// Otherwise the name must match, ignoring case.
        /// </summary>
        internal static bool ValidAlignmentPayitemObject(Transaction trans, ObjectId objectId, string alignmentName)
        {
            // An empty filter accepts every object without reading xdata.
            if (alignmentName == "") return true;

            ResultBuffer rb = trans.GetObject(objectId, OpenMode.ForRead).GetXDataForApplication("ZalroRa");
            string checkAlignmentName = String.Empty;
            if (rb != null)
            {
                var e = rb.GetEnumerator();
                while (e.MoveNext())
                {
                    var value = e.Current;
                    // Entries are read in order; the first AlignmentName entry that is empty or
                    // equals the filter ignoring case returns true at once.
                    if (value.Value.ToString().StartsWith("AlignmentName="))
                    {
                        // Replace removes every occurrence of the prefix text in the value, not
                        // only the leading one.
                        checkAlignmentName = value.Value.ToString().Replace("AlignmentName=", String.Empty);
                        if (checkAlignmentName == String.Empty || checkAlignmentName.ToLower() == alignmentName.ToLower())
                        {
                            return true;
                        }
                    }
                }
            }
            // An empty checkAlignmentName here means no xdata or no AlignmentName entry was found,
            // so the object is accepted; a non-empty value is the last non-matching name, e.g.
            // "AlignmentName=Ramp" against filter "Main" returns false.
            if (checkAlignmentName == String.Empty) return true;
            return false;
        }
    }
}
