/*
 * Prompts the user to pick an object and returns it, wrapped with a display message, in a
 * SelectedEntity. When the pick lands on geometry inside an xref, a temporary handler swaps in a
 * copy of that geometry. GetEntity subscribes OnPromptForEntityEnding before prompting and
 * unsubscribes it in finally. While the prompt is active, the handler fills in the static
 * selectedEntity. For a curve or a Civil 3D object picked inside an xref, the handler copies its
 * curve into the host drawing's current space and replaces the prompt result with that new entity.
 * GetEntity then opens whichever object id the prompt finally returns.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;


using Autodesk.AutoCAD.Runtime;

namespace APP.PeltelinSigns
{
    public static class PromptForEntityEndingEventHandler
    {
        //returns SelectedEntity
        public static SelectedEntity selectedEntity { get; set; }

        /// <summary>
        /// Returns null if the pick is cancelled or if any exception occurs. Otherwise the result
        /// holds the object opened read-only in the caller's transaction tr.
        /// </summary>
        public static SelectedEntity GetEntity(Document doc, Transaction tr, string message)
        {
            try
            {
                // A new instance is created on every call so that Message and Remove values from
                // an earlier pick do not carry over. The event handler writes into this same
                // static instance.
                selectedEntity = new SelectedEntity();  //initialize new SelectedEntity
                doc.Editor.PromptForEntityEnding += OnPromptForEntityEnding;

                Autodesk.AutoCAD.EditorInput.PromptEntityOptions peo = new Autodesk.AutoCAD.EditorInput.PromptEntityOptions("\n" + message);
                Autodesk.AutoCAD.EditorInput.PromptEntityResult per = doc.Editor.GetEntity(peo);

                if (per.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                {
                    // If the handler replaced the selection, per.ObjectId is the id of the new
                    // copy in the host drawing, not the id of the object in the xref.
                    selectedEntity.SelectedObject = tr.GetObject(per.ObjectId, OpenMode.ForRead);

                    // The handler sets Message for xref picks and alignments. Any other pick falls
                    // back to a message built from its id.
                    if (string.IsNullOrEmpty(selectedEntity.Message))
                    {
                        selectedEntity.Message = "Object Id: " + selectedEntity.SelectedObject.ObjectId.ToString();
                    }
                }
                else
                {
                    message = string.Empty; return null;
                }

                return selectedEntity;
            }
            catch { }
            finally { Active.Editor.PromptForEntityEnding -= OnPromptForEntityEnding; }

            return null;
        }

        /// <summary>
        /// Runs before the prompt returns and may change which object the prompt reports. Only
        /// successful picks are examined.
        /// </summary>
        private static void OnPromptForEntityEnding(object sender, PromptForEntityEndingEventArgs e)
        {
            if (e.Result.Status != PromptStatus.OK)
                return;

            ObjectId id = e.Result.ObjectId;
            Database db = id.Database;
            Editor ed = sender as Editor;

            Curve selectedCurve = null;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockReference br = null;
                // The cast throws when the pick is not a block reference. The exception is ignored
                // so br stays null and the non-xref branch below runs.
                try { br = (BlockReference)tr.GetObject(id, OpenMode.ForRead); }
                //may not be a blockreference, so continue
                catch { }


                if (br != null)
                {
                    ObjectId blockId = br.BlockTableRecord;
                    BlockTableRecord blockDef = (BlockTableRecord)tr.GetObject(blockId, OpenMode.ForRead);
                    if (blockDef == null) { return; }
                    // Ordinary block references are left as picked. Only xref inserts are searched
                    // for nested geometry.
                    if (!blockDef.IsFromExternalReference) return;


                    Autodesk.AutoCAD.EditorInput.PromptNestedEntityOptions options = new Autodesk.AutoCAD.EditorInput.PromptNestedEntityOptions("");
                    // The nested pick reuses the point the user already clicked, so the user is
                    // not prompted a second time.
                    options.NonInteractivePickPoint = e.Result.PickedPoint;
                    options.UseNonInteractivePickPoint = true;

                    Autodesk.AutoCAD.EditorInput.PromptNestedEntityResult entres = ed.GetNestedEntity(options);
                    if (entres.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                        return;

                    try
                    {
                        ObjectId entId = entres.ObjectId;
                        Database xRefDb = blockDef.GetXrefDatabase(true);
                        // The xref database becomes the working database while its objects are
                        // read, and it is reset to db both after the inner transaction and in
                        // finally.
                        HostApplicationServices.WorkingDatabase = xRefDb;

                        using (Transaction xRefTr = xRefDb.TransactionManager.StartTransaction())
                        {
                            DBObject pickedObject = xRefTr.GetObject(entId, OpenMode.ForRead);

                            // Civil 3D object classes have DXF names that start with "aecc". An
                            // alignment gives its name as the message, and other Civil entities
                            // give their id.
                            if (pickedObject.Id.ObjectClass.DxfName.ToLower().StartsWith("aecc"))
                            {
                                DBObject readObj = xRefTr.GetObject(pickedObject.Id, OpenMode.ForRead);
                                if (readObj != null)
                                {
                                    Alignment aecAlignment = readObj as Alignment;
                                    if (aecAlignment == null)
                                    {
                                        Autodesk.Civil.DatabaseServices.Entity aecEntity = xRefTr.GetObject(pickedObject.Id, OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Entity;
                                        if (aecEntity != null)
                                        {
                                            selectedCurve = aecEntity.BaseCurve;
                                            selectedEntity.Message = "Object Id: " + pickedObject.Id;
                                        }
                                    }
                                    else
                                    {
                                        selectedCurve = aecAlignment.BaseCurve;
                                        selectedEntity.Message = "Alignment: " + aecAlignment.Name;
                                    }
                                }
                            }
                            else
                            {
                                Curve curve = null;

                                if (pickedObject is PolylineVertex3d)
                                {
                                    // A picked 3D polyline vertex is not itself a curve, so its
                                    // owning polyline is used instead.
                                    curve = xRefTr.GetObject(pickedObject.OwnerId, OpenMode.ForRead) as Curve;
                                }
                                else
                                {
                                    curve = xRefTr.GetObject(pickedObject.Id, OpenMode.ForRead) as Curve;
                                }

                                if (curve != null)
                                {
                                    // The curve is cloned because the xref-owned object cannot be
                                    // appended to the host drawing. The clone is a new object that
                                    // belongs to no database.
                                    selectedCurve = curve.Clone() as Curve;
                                    selectedEntity.Message = "Object Id: " + pickedObject.Id;
                                }
                            }

                            if (selectedCurve is Polyline3d)
                            {
                                Polyline3d p3d = selectedCurve as Polyline3d;
                                // The 3D clone is flattened into a 2D polyline and then disposed,
                                // because only the flattened polyline is appended.
                                if (p3d != null) { selectedCurve = CreatePolylineFromPolyline3d(p3d); p3d.Dispose(); }
                            }

                            xRefTr.Commit();
                        }
                        HostApplicationServices.WorkingDatabase = db;



                        if (selectedCurve != null)
                        {
                            BlockTableRecord btr = (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);

                            if (btr == null) { selectedCurve.Dispose(); return; }

                            // The copy is added to the host drawing's current space and registered
                            // with tr, so it persists only if tr commits at the end of the
                            // handler.
                            ObjectId selectedCurveId = btr.AppendEntity(selectedCurve);
                            tr.AddNewlyCreatedDBObject(selectedCurve, true);
                            tr.TransactionManager.QueueForGraphicsFlush();
                            SelectedObject selObj = new SelectedObject(selectedCurveId, Autodesk.AutoCAD.EditorInput.SelectionMethod.NonGraphical, new System.IntPtr());

                            // Remove is set only on this path, where a new entity has been
                            // appended to the host drawing for this pick.
                            selectedEntity.Remove = true;

                            // After this replacement, the prompt result, and so GetEntity, reports
                            // the new entity's id instead of the xref insert.
                            e.ReplaceSelectedObject(selObj);
                        }
                        else
                        {
                            // Clearing the message makes GetEntity fall back to the "Object Id"
                            // text for the insert that was actually picked.
                            selectedEntity.Message = string.Empty;
                            return;
                        }
                    }
                    catch { }
                    finally { HostApplicationServices.WorkingDatabase = db; }
                }
                else //if pickedObject is not part of an xref'd file
                {
                    DBObject pickedObject = tr.GetObject(e.Result.ObjectId, OpenMode.ForRead);

                    // For an object in the current drawing, only an alignment sets anything here:
                    // its name becomes the message. The selection itself is not replaced.
                    if (pickedObject.Id.ObjectClass.DxfName.ToLower().StartsWith("aecc") && tr.GetObject(pickedObject.Id, OpenMode.ForRead) is Alignment)
                    {
                        Alignment aecAlignment = (Alignment)tr.GetObject(pickedObject.Id, OpenMode.ForRead);
                        if (aecAlignment != null)
                        {
                            selectedCurve = aecAlignment.BaseCurve;
                            selectedEntity.Message = "Alignment: " + aecAlignment.Name;
                        }
                        else
                        {
                            Autodesk.Aec.DatabaseServices.Entity aecEntity = (Autodesk.Aec.DatabaseServices.Entity)tr.GetObject(pickedObject.Id, OpenMode.ForRead);
                            if (aecEntity != null)
                            {
                                selectedCurve = aecEntity.BaseCurve;
                                selectedEntity.Message = "Object Id: " + pickedObject.Id;
                            }
                        }
                    }
                }

                tr.Commit();
            }


        }


        /// <summary>
        /// Flattens the vertices to Z = 0 and builds an open simple 2D polyline from them. For an
        /// open polyline with four vertices, parameters 0 to 3 are sampled. For a closed one,
        /// EndParam is 4 and last becomes 3, so the start point, which the closing segment reaches
        /// again at parameter 4, is not repeated.
        /// </summary>
        private static Polyline2d CreatePolylineFromPolyline3d(Polyline3d poly3d)
        {
            Polyline2d pl2d = null;
            Point3dCollection p3dCol = new Point3dCollection();

            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                int last = poly3d.Closed ? (int)poly3d.EndParam - 1 : (int)poly3d.EndParam;
                for (int i = (int)poly3d.StartParam; i <= last; i++)
                {
                    Point3d pv3 = poly3d.GetPointAtParameter(i);
                    p3dCol.Add(new Point3d(pv3.X, pv3.Y, 0.0));
                }

                pl2d = new Polyline2d(Poly2dType.SimplePoly, p3dCol, 0.0, false, 0.0, 0.0, null);
                tr.Commit();
            }
            return pl2d;
        }
    }

    /// <summary>
    /// The object returned by GetEntity. It holds the opened object, the message text, and a flag
    /// that is set when a copy was created in the host drawing.
    /// </summary>
    public class SelectedEntity
    {
        public string Message { get; set; }
        public DBObject SelectedObject { get; set; }
        public bool Remove { get; set; }
    }
}
