/*
 * Prompts the user to pick one object and, while that prompt runs, can swap the pick for a
 * substitute through a handler on the editor's PromptForEntityEnding event. GetEntity creates the
 * shared static selectedEntity, subscribes the handler and runs the prompt. It then opens, in the
 * caller's transaction, whatever ObjectId the prompt finally reports. When the pick lands on a
 * block reference whose definition comes from an external reference, the handler re-picks the
 * nested object at the same point, builds a curve from it in the host drawing's current space,
 * substitutes that curve and sets selectedEntity.Remove. A direct pick of a Civil alignment only
 * gets a descriptive message. The handler writes into selectedEntity, so it must exist before the
 * prompt starts.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;
using System;
using System.Windows;
namespace BelneVel
{
    public static class PromptForEntityEndingEventHandler
    {
        /// <summary>
        /// GetEntity replaces this with a fresh instance on every call. The handler fills in
        /// Message and Remove on that same instance while the prompt is still running.
        /// </summary>
        public static SelectedEntity? selectedEntity { get; set; }

        /// <summary>
        /// Returns null when the user cancels or the prompt fails. It also returns null on any
        /// exception, because the catch below swallows it and control falls through to the final
        /// return. The result is opened through the caller's transaction, so it is usable only
        /// while that transaction is open.
        /// </summary>
        public static SelectedEntity? GetEntity(Document doc, Transaction tr, string message)
        {
            try
            {
                selectedEntity = new SelectedEntity();
                // Subscribed before the prompt so the handler runs as the pick completes, while it
                // can still replace the selected object.
                doc.Editor.PromptForEntityEnding += OnPromptForEntityEnding;

                PromptEntityOptions pentOp = new PromptEntityOptions("\n" + message);

                PromptEntityResult per = doc.Editor.GetEntity(pentOp);

                if (per.Status == PromptStatus.OK)
                {
                    // If the handler substituted a new curve, per.ObjectId is that curve's id
                    // rather than the picked xref, so this opens the substitute.
                    selectedEntity.SelectedObject = tr.GetObject(per.ObjectId, OpenMode.ForRead);
                    // Keeps a message the handler already set, such as an alignment name or a
                    // nested object id. Otherwise it falls back to the id of whatever was
                    // returned.
                    if (string.IsNullOrEmpty(selectedEntity.Message))
                    {
                        selectedEntity.Message = "Object Id: " + selectedEntity.SelectedObject.ObjectId;
                    }
                }
                else
                {
                    message = string.Empty;
                    return null;
                }


                // return the selection
                return selectedEntity;
            }
            catch
            {
            }
            finally
            {
                // Runs on every path, including the early return and swallowed exceptions, so the
                // handler stays attached only for this one prompt.
                Active.Editor.PromptForEntityEnding -= OnPromptForEntityEnding;
            }

            return null;
        }

        /// <summary>
        /// Raised just before the prompt returns. Replacing the selected object through e changes
        /// the ObjectId that GetEntity receives.
        /// </summary>
        private static void OnPromptForEntityEnding(object? sender, PromptForEntityEndingEventArgs e)
        {
            if (e.Result.Status != PromptStatus.OK) return;

            ObjectId id = e.Result.ObjectId;
            Database db = id.Database;
            Editor editor = sender as Editor;

            // Try to get curve information from the selected object
            Curve? curve = null;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // determine if the selected object is a blockreference
                BlockReference blkRef = null;
                // The cast throws for any object that is not a block reference. Swallowing that
                // leaves blkRef null and sends control to the non-block branch.
                try
                {
                    blkRef = (BlockReference)tr.GetObject(id, OpenMode.ForRead);
                }
                catch
                {

                }


                // if the object is a block reference go into the block table to see if the record is from
                // an external reference.  if so the GetEntity needs to be retrieested for the 
                // xref and use the nonintereactivepick
                if (blkRef is not null)
                {
                    ObjectId btrId = blkRef.BlockTableRecord;

                    BlockTableRecord? btr = (BlockTableRecord)tr.GetObject(btrId, OpenMode.ForRead);
                    if (btr == null) return;

                    // Ordinary block inserts are left as picked: returning here leaves the
                    // transaction uncommitted and the selection unchanged.
                    if (!btr.IsFromExternalReference) return;

                    // Re-picks at the exact point of the original pick without asking the user
                    // again. This yields the entity nested inside the xref under that point.
                    PromptNestedEntityOptions options = new PromptNestedEntityOptions("");
                    options.NonInteractivePickPoint = e.Result.PickedPoint;
                    options.UseNonInteractivePickPoint = true;

                    PromptNestedEntityResult per = editor.GetNestedEntity(options);



                    if (per.Status != PromptStatus.OK) return;

                    try
                    {
                        ObjectId id2 = per.ObjectId;

                        Database xrefDb = btr.GetXrefDatabase(true)!;

                        // The working database is switched to the xref's database while the nested
                        // object is read, then set back to the host database.
                        HostApplicationServices.WorkingDatabase = xrefDb;

                        using (Transaction tr2 = xrefDb.TransactionManager.StartTransaction())
                        {
                            DBObject dbo = tr2.GetObject(id2, OpenMode.ForRead);

                            // Civil 3D object classes have DXF names starting with aecc. These
                            // supply their geometry through BaseCurve rather than being curves
                            // themselves.
                            if (dbo.Id.ObjectClass.DxfName.ToLower().StartsWith("aecc"))
                            {
                                DBObject aeccObj = tr2.GetObject(dbo.Id, OpenMode.ForRead);

                                if (aeccObj is not null)
                                {
                                    Alignment? alignment = aeccObj as Alignment;

                                    if (alignment is null)
                                    {
                                        // For an aecc object that is not a Civil entity, this cast
                                        // throws. The outer catch absorbs it, and no substitute is
                                        // made.
                                        Autodesk.Civil.DatabaseServices.Entity? ent = (Autodesk.Civil.DatabaseServices.Entity)tr2.GetObject(dbo.Id, OpenMode.ForRead);

                                        if (ent is not null)
                                        {
                                            curve = ent.BaseCurve;
                                            selectedEntity.Message = "Object Id: " + dbo.Id;
                                        }
                                    }
                                    else
                                    {
                                        curve = alignment.BaseCurve;
                                        selectedEntity.Message = "Alignment: " + alignment.Name;
                                    }
                                }
                            }
                            else
                            {
                                Curve? crv = null;
                                // A picked 3D polyline vertex is replaced by its owning polyline,
                                // so the whole polyline becomes the substitute.
                                if (dbo is PolylineVertex3d)
                                    crv = (Curve?)tr2.GetObject(dbo.OwnerId, OpenMode.ForRead);
                                else
                                    crv = (Curve?)tr2.GetObject(dbo.Id, OpenMode.ForRead);

                                if (crv is not null)
                                {
                                    // The clone is a new object outside any database, which lets
                                    // it be appended to the host drawing below.
                                    curve = (Curve)crv.Clone();
                                    selectedEntity.Message = "Object Id: " + dbo.Id;
                                }

                                if (curve is Polyline3d)
                                {
                                    Polyline3d poly3d = (Polyline3d)curve;
                                    if (poly3d is not null)
                                    {
                                        // A 3D polyline is flattened into a 2D polyline at zero
                                        // elevation. The clone is disposed because only the
                                        // flattened copy is kept.
                                        curve = CreatePolylineFromPolyline3d(poly3d);
                                        poly3d.Dispose();
                                    }
                                }

                            }

                            tr2.Commit();
                        }

                        // Restored here on the normal path, and by the finally below when an
                        // exception occurs above.
                        HostApplicationServices.WorkingDatabase = db;

                        if (curve is not null)
                        {
                            // The curve is appended to the current space of the host drawing, not
                            // the xref, through the handler's outer transaction, which commits at
                            // the end.
                            BlockTableRecord btr2 = (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);
                            if (btr2 == null)
                            {
                                curve.Dispose();
                                return;
                            }

                            ObjectId lwid = btr2.AppendEntity(curve);
                            tr.AddNewlyCreatedDBObject(curve, true);
                            tr.TransactionManager.QueueForGraphicsFlush();

                            // replace the object with the new one
                            SelectedObject selObj = new SelectedObject(lwid, SelectionMethod.NonGraphical, IntPtr.Zero);

                            //hold the status of the object being replaced to remove it later
                            selectedEntity.Remove = true;
                            // From here the prompt reports the new curve's id, which GetEntity
                            // then opens. Remove marks the returned object as created for this
                            // selection.
                            e.ReplaceSelectedObject(selObj);
                        }
                        else
                        {
                            // Clearing the message lets GetEntity fall back to its plain object-id
                            // message.
                            selectedEntity.Message = string.Empty;
                            return;
                        }
                    }
                    catch
                    { }
                    finally { HostApplicationServices.WorkingDatabase = db; }


                }
                else
                {
                    // Outside a block, only Civil alignments are recognised, and only the message
                    // changes. The curve found here is never appended or substituted, so GetEntity
                    // returns the alignment itself.
                    DBObject dbo = tr.GetObject(e.Result.ObjectId, OpenMode.ForRead);

                    if (dbo.Id.ObjectClass.DxfName.ToLower().StartsWith("aecc"))
                    {
                        if (tr.GetObject(dbo.Id, OpenMode.ForRead) as Alignment is not null)
                        {
                            Alignment? alignment = (Alignment)tr.GetObject(dbo.Id, OpenMode.ForRead);

                            if (alignment is not null)
                            {
                                curve = alignment.BaseCurve;
                                selectedEntity.Message = "Alignment: " + alignment.Name;
                            }
                            else
                            {
                                Autodesk.Aec.DatabaseServices.Entity? ent = (Autodesk.Aec.DatabaseServices.Entity)tr.GetObject(dbo.Id, OpenMode.ForRead);
                                if (ent is not null)
                                {
                                    curve = ent.BaseCurve;
                                    selectedEntity.Message = "Object Id: " + dbo.Id;
                                }
                            }
                        }
                    }
                }

                tr.Commit();
            }
        }

        /// <summary>
        /// Reads the point at each whole-number parameter, which for a simple 3D polyline is a
        /// vertex. An open three-vertex polyline runs over parameters 0 to 2 and gives 3 points. A
        /// closed one has EndParam 3 for its closing segment, so last becomes 2 and the first
        /// vertex is not repeated. The result is built open.
        /// </summary>
        private static Polyline2d CreatePolylineFromPolyline3d(Polyline3d poly3d)
        {
            Polyline2d? poly2d = null;
            // get the points
            Point3dCollection pts = new Point3dCollection();

            using (Transaction tr1 = Active.Database.TransactionManager.StartTransaction())
            {
                int last = poly3d.Closed ? (int)poly3d.EndParam - 1 : (int)poly3d.EndParam;
                for (int i = (int)poly3d.StartParam; i <= last; i++)
                {
                    Point3d vertex = poly3d.GetPointAtParameter(i);
                    // Every Z is forced to 0, which drops the source's elevations.
                    pts.Add(new Point3d(vertex.X, vertex.Y, 0));
                }

                poly2d = new Polyline2d(Poly2dType.SimplePoly, pts,
                     0, // elevation is zero
                     false, // not closed
                     0, 0, // constant width 0 
                     null); // no bulges

                tr1.Commit();
            }

            return poly2d;
        }
    }
}
