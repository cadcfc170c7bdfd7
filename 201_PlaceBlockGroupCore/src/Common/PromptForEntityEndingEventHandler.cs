/*
 * Lets a command pick a curve-like object through a normal entity prompt, including objects nested
 * in an external reference and Civil 3D objects. GetEntity hooks PromptForEntityEnding on the
 * editor, prompts, and then unhooks. While the prompt ends, the handler may copy the picked xref
 * geometry into the current space and swap it in as the prompt's result. The two methods share
 * state through the static selectedEntity: Message describes the pick, and Remove marks a returned
 * object the handler created. Because that state is static, only one pick can be in progress at a
 * time.
 */
using System;

using System.Linq;

using Autodesk.AutoCAD.DatabaseServices;

using AD = Autodesk.AutoCAD;

using Autodesk.AutoCAD.EditorInput;

using AcDs = Autodesk.AutoCAD.DatabaseServices;


using GeoPoint = Autodesk.AutoCAD.Geometry.Point3d;

using GeoPoint3dCollection = Autodesk.AutoCAD.Geometry.Point3dCollection;

using Common.AECObjects;


using Autodesk.AutoCAD.Colors;

namespace Common
{
    public static class PromptForEntityEndingEventHandler
    {
        /// <summary>
        /// Replaced with a new instance at the start of every GetEntity call; the handler fills it
        /// in during the prompt.
        /// </summary>
        public static SelectedEntity selectedEntity { get; set; }
        /// <summary>
        /// Set to the origin when the prompt does not end with OK.
        /// </summary>
        public static GeoPoint PickedPoint { get; set; }
        /// <summary>
        /// tr must be an open transaction on the active drawing, since the chosen object is opened
        /// for read through it. Returns null on cancel or on any exception, and the exception is
        /// discarded.
        /// </summary>
        public static SelectedEntity GetEntity(AD.ApplicationServices.Document doc, Transaction tr, string message)
        {
            try
            {
                selectedEntity = new SelectedEntity();
                //Add the event handler
                doc.Editor.PromptForEntityEnding += OnPromptForEntityEnding;

                PromptEntityOptions opts = new PromptEntityOptions($"\n{message}");
                PromptEntityResult res = doc.Editor.GetEntity(opts);

                if (res.Status == PromptStatus.OK)
                {
                    // The handler has already run at this point, so res.ObjectId may be the id of
                    // a curve it just appended rather than the object that was clicked.
                    selectedEntity.SelectedObject = tr.GetObject(res.ObjectId, OpenMode.ForRead);

                    // An empty message means the handler did not describe the pick, so the object
                    // id is used instead.
                    if (string.IsNullOrEmpty(selectedEntity.Message))
                    {
                        selectedEntity.Message = $"Object Id: {selectedEntity.SelectedObject.ObjectId.ToString()}";
                    }

                    //Store the picked point
                    PickedPoint = res.PickedPoint;
                }
                else
                {
                    PickedPoint = new GeoPoint();
                    message = string.Empty;
                    return null;
                }

                return selectedEntity;

            }
            catch { }
            finally
            {
                //Unsubscribe from the event, or else the event handler will still be invoked
                Active.Editor.PromptForEntityEnding -= OnPromptForEntityEnding;
            }
            return null;
        }

        /// <summary>
        /// Runs inside the editor's prompt, just before its result goes back to GetEntity. There
        /// are three cases. A plain block reference that is not an xref returns with nothing
        /// changed. An xref has its nested object copied into the current space. A top-level Civil
        /// 3D object only gets a message.
        /// </summary>
        static void OnPromptForEntityEnding(object sender, PromptForEntityEndingEventArgs e)
        {
            if (e.Result.Status != PromptStatus.OK)
                return;

            ObjectId id = e.Result.ObjectId;
            Database db = id.Database;
            var ed = sender as Editor;
            Curve curveToClone = null;

            using (var tr = db.TransactionManager.StartTransaction())
            {
                // Picking anything other than a block reference makes the cast throw; the empty
                // catch leaves bt null, which sends control to the top-level branch.
                BlockReference bt = null;
                try
                {
                    bt = (BlockReference)tr.GetObject(id, OpenMode.ForRead);
                }
                catch { }
                //Entity is nested or not
                if (bt != null)
                {
                    var br = bt.BlockTableRecord;
                    var btr = (BlockTableRecord)tr.GetObject(br, OpenMode.ForRead);
                    if (btr == null)
                        return;

                    if (!btr.IsFromExternalReference)
                        return;

                    // Re-picks at the same point without asking the user, so it reaches the entity
                    // inside the xref that lay under the cursor.
                    var nestedOpt = new PromptNestedEntityOptions("");
                    nestedOpt.NonInteractivePickPoint = e.Result.PickedPoint;
                    nestedOpt.UseNonInteractivePickPoint = true;
                    var res = ed.GetNestedEntity(nestedOpt);

                    if (res.Status != PromptStatus.OK)
                        return;

                    try
                    {
                        var entityId = ((PromptEntityResult)res).ObjectId;
                        //Get xref database
                        var xDoc = btr.GetXrefDatabase(true);
                        AcDs.HostApplicationServices.WorkingDatabase = xDoc;
                        using (var xDocTransaction = xDoc.TransactionManager.StartTransaction())
                        {
                            var ent = xDocTransaction.GetObject(entityId, OpenMode.ForRead);
                            var xId = ent.Id;
                            // Objects whose DXF class name starts with aecc are taken as Civil 3D
                            // objects, and their BaseCurve is used in place of the object itself.
                            if (xId.ObjectClass.DxfName.ToLower().StartsWith("aecc"))
                            {
                                var entTest = xDocTransaction.GetObject(ent.Id, OpenMode.ForRead);
                                if (entTest != null)
                                {
                                    var alignment = (Autodesk.Civil.DatabaseServices.Alignment)entTest;
                                    if (alignment == null)
                                    {
                                        var entity = (Autodesk.Civil.DatabaseServices.Entity)xDocTransaction.GetObject(ent.Id, OpenMode.ForRead);
                                        if (entity != null)
                                        {
                                            curveToClone = entity.BaseCurve;
                                            selectedEntity.Message = $"Object Id: {ent.Id.ToString()}";
                                        }
                                    }
                                    else
                                    {
                                        curveToClone = alignment.BaseCurve;
                                        selectedEntity.Message = $"Alignment: {alignment.Name}";
                                    }
                                }
                            }
                            else
                            {
                                Curve xCurve = null;
                                // A PolylineVertex3d result stands for its polyline, so the owner
                                // is read instead. Any other entity must itself be a Curve, or the
                                // cast throws into the catch below.
                                if (ent is PolylineVertex3d)
                                {
                                    xCurve = (Curve)xDocTransaction.GetObject(ent.OwnerId, OpenMode.ForRead);
                                }
                                else
                                {
                                    xCurve = (Curve)xDocTransaction.GetObject(ent.Id, OpenMode.ForRead);
                                }
                                if (xCurve != null)
                                {
                                    // The clone can be added to the host drawing, while the xref
                                    // object stays in its own database.
                                    curveToClone = (Curve)xCurve.Clone();
                                    selectedEntity.Message = $"Object Id: {ent.Id.ToString()}";
                                }
                            }

                            // Turns a cloned 3D polyline into a flat 2D polyline, then disposes
                            // the 3D clone, which was never added to a database.
                            if (ent is Polyline3d)
                            {
                                //Convert Polyline3d to Polyline2d
                                var poly3d = (Polyline3d)curveToClone;
                                if (poly3d != null)
                                {
                                    curveToClone = CreatePolylineFromPolyline3d(poly3d);
                                    poly3d.Dispose();
                                }
                            }
                            xDocTransaction.Commit();
                        }
                        AcDs.HostApplicationServices.WorkingDatabase = db;

                        // The copy goes into the current space, and ReplaceSelectedObject makes
                        // the prompt return its id instead of the xref. Remove is set to mark the
                        // object as one added here.
                        if (curveToClone != null)
                        {
                            //Add clone to the current database
                            var btrCurrent = (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);
                            if (btrCurrent == null)
                            {
                                curveToClone.Dispose();
                                return;
                            }
                            var curveId = btrCurrent.AppendEntity(curveToClone);
                            tr.AddNewlyCreatedDBObject(curveToClone, true);
                            tr.TransactionManager.QueueForGraphicsFlush();

                            var newResultObjects = new SelectedObject(curveId, SelectionMethod.NonGraphical, IntPtr.Zero);
                            selectedEntity.Remove = true;
                            e.ReplaceSelectedObject(newResultObjects);
                        }
                        else
                        {
                            // No usable curve was found: the message is cleared, and the prompt
                            // keeps the xref block reference as its result.
                            selectedEntity.Message = string.Empty;
                            return;
                        }
                    }
                    catch (System.Exception ex)
                    {
                        // The error is reported on the command line, and the prompt keeps its
                        // original result.
                        ed.WriteMessage("\nCannot use the selected xref object. Error Message: " + ex.Message);
                    }
                    finally
                    {
                        AcDs.HostApplicationServices.WorkingDatabase = db;
                    }
                }
                else
                {
                    //Top level entity
                    var pickedObject = tr.GetObject(e.Result.ObjectId, OpenMode.ForRead);
                    var xId = pickedObject.Id;
                    if (xId.ObjectClass.DxfName.ToLower().StartsWith("aecc"))
                    {
                        var alignment = tr.GetObject(pickedObject.Id, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Alignment;
                        if (alignment != null)
                        {
                            curveToClone = alignment.BaseCurve;
                            selectedEntity.Message = $"Alignment: {alignment.Name}";
                        }
                        else
                        {
                            var enti = tr.GetObject(pickedObject.Id, OpenMode.ForRead) as Autodesk.Aec.DatabaseServices.Entity;
                            if (enti != null)
                            {
                                curveToClone = enti.BaseCurve;
                                selectedEntity.Message = $"Object Id: {pickedObject.Id.ToString()}";
                            }
                        }
                    }
                }
                tr.Commit();
            }            
        }

        /// <summary>
        /// Builds an unclosed simple Polyline2d from the points at the integer parameters of
        /// poly3d, which fall on the vertices of a simple 3D polyline, with each Z set to 0. For a
        /// closed polyline the end parameter repeats the start point, so it is skipped. Example: an
        /// open polyline with 3 vertices has parameters 0 to 2 and gives 3 points. A closed one
        /// with 3 vertices has EndParam 3, so last is 2, and it also gives 3 points. The result is
        /// not in any database.
        /// </summary>
        static Polyline2d CreatePolylineFromPolyline3d(Polyline3d poly3d)
        {
            Polyline2d plLine2D = null;
            GeoPoint3dCollection midPoints = new GeoPoint3dCollection();
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                int last = poly3d.Closed ? (int)poly3d.EndParam - 1 : (int)poly3d.EndParam;
                for (int i = (int)poly3d.StartParam; i <= last; i++)
                {
                    var vert = poly3d.GetPointAtParameter(i);
                    midPoints.Add(new GeoPoint(vert.X, vert.Y, 0));
                }
                plLine2D = new Polyline2d(Poly2dType.SimplePoly, midPoints, 0, false, 0, 0, null);
                tr.Commit();                
            }
            return plLine2D;
        }
    }
    /// <summary>
    /// Result of one pick: Message describes it, SelectedObject is the object opened for read, and
    /// Remove is true when that object is a curve the handler added to the drawing.
    /// </summary>
    public class SelectedEntity
    {
        public string Message { get; set; }
        public DBObject SelectedObject { get; set; }
        public bool Remove { get; set; }
    }
}
