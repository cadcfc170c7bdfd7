/*
 * Defines AutoCAD and Civil 3D test commands, each registered through CommandMethod and run
 * against the active document's editor and database. Each command prompts the user, then reads
 * objects inside a transaction. Two commands report an alignment's name, or the station and offset
 * of a picked point, and one lists polyline vertices. GatherPoints drops a magenta point at every
 * position CollectPoints finds on the selected entities. CollectPoints picks a strategy by entity
 * type and recurses into exploded pieces, using ExtractBounds for text corners. No state is shared
 * between commands.
 */
#region

using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;
using static Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;

#endregion

namespace GalviVio
{
    public class TestCommandMethods
    {
        [CommandMethod("GetAlignment")]
        public void GetAlignment()
        {
            Editor env = DocumentManager.MdiActiveDocument.Editor;
            Database db = env.Document.Database;

            try
            {
                PromptEntityOptions entityPromptOptions = new PromptEntityOptions("\nPlease select an Alignment:");
                entityPromptOptions.SetRejectMessage("\nInvalid selection, Please select an Alignment:");
                // Passing true means only Alignment itself is accepted; any other picked type
                // shows the reject message and prompts again.
                entityPromptOptions.AddAllowedClass(typeof(Alignment), true);
                PromptEntityResult entityPromptResult = env.GetEntity(entityPromptOptions);
                // A cancel or empty pick ends the command quietly, with no message box.
                if (entityPromptResult.Status != PromptStatus.OK)
                    return;

                ObjectId alignmentId = entityPromptResult.ObjectId;
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    // Opened read-only just to print its id and name; nothing is written back.
                    Alignment alignment = (Alignment)trans.GetObject(alignmentId, OpenMode.ForRead);
                    env.WriteMessage("\nSelected Alignment: " +
                        string.Format("Alignment Id: {0} - Name: {1}", alignment.ObjectId.ToString(),
                            alignment.Name) + "\n");
                }
            }
            catch (System.Exception e)
            {
                System.Windows.Forms.MessageBox.Show("Unable to Get Alignment!" + "\n\n" + "Message: " + e.Message, "ComputePayIGetAlignment",
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }
        }

        [CommandMethod("GetStationAndOffset")]
        public void GetOffsetAndStationForAlignmentAtPoint()
        {
            double offset = 0.0;
            double station = 0.0;

            Editor env = DocumentManager.MdiActiveDocument.Editor;
            Database db = env.Document.Database;

            try
            {
                PromptPointResult pointResult = env.GetPoint("\nSelect a point: ");
                // Value is read before Status is checked, but it is used only inside the OK branch
                // below.
                Point3d pointPicked = pointResult.Value;

                if (pointResult.Status == PromptStatus.OK)
                {
                    PromptEntityOptions entityPromptOptions =
                        new PromptEntityOptions("Please select an Alignment:");
                    entityPromptOptions.SetRejectMessage("Invalid selection, Please select an Alignment:\n");
                    entityPromptOptions.AddAllowedClass(typeof(Alignment), true);
                    PromptEntityResult entityPromptResult = env.GetEntity(entityPromptOptions);
                    if (entityPromptResult.Status != PromptStatus.OK)
                        return;

                    ObjectId alignmentId = entityPromptResult.ObjectId;
                    using (Transaction trans = db.TransactionManager.StartTransaction())
                    {
                        Alignment alignment = (Alignment)trans.GetObject(alignmentId, OpenMode.ForRead);
                        // StationOffset fills station and offset from the picked X and Y only; Z
                        // is ignored.
                        alignment.StationOffset(pointPicked.X, pointPicked.Y, ref station, ref offset);
                    }

                    // The station format inserts a literal plus between digit groups, so 1234.5
                    // prints as 12+34.50 and 50 as +50.00. The offset format gives 3.14159 as
                    // 3.1416 and 0.5 as .5000.
                    env.WriteMessage(String.Format("{0}Station: {1} - Offset: {2}{3}",
                        "\n", station.ToString("##+00.00"), offset.ToString("#.0000"), "\n"));
                }
            }
            catch (System.Exception e)
            {
                System.Windows.Forms.MessageBox.Show("Unable to Get Station and Offset!" + "\n\n" + "Message: " + e.Message,
                    "GetOffsetAndStationForAlignmentAtPoint",
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }
        }

        [CommandMethod("ListVertices")]
        public static void ListVertices()
        {
            Document doc = DocumentManager.MdiActiveDocument;
            Editor env = doc.Editor;
            Database db = doc.Database;

            // Any entity type can be picked; the cast chain below prints nothing for a type other
            // than the three polyline kinds.
            PromptEntityResult selRes = env.GetEntity("Select a polyline");
            if (selRes.Status == PromptStatus.OK)
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    DBObject selected = tr.GetObject(selRes.ObjectId, OpenMode.ForRead);
                    Polyline poly = selected as Polyline;
                    if (poly != null)
                    {
                        // A lightweight Polyline stores its vertices inline, so they are read by
                        // index as 2D points. The 2D and 3D polylines hold vertex objects that
                        // must each be opened through the transaction.
                        int numVerts = poly.NumberOfVertices;
                        for (int vertex = 0; vertex < numVerts; vertex++)
                        {
                            Point2d pt2d = poly.GetPoint2dAt(vertex);
                            env.WriteMessage("\n" + pt2d.ToString());
                        }
                    }
                    else
                    {
                        Polyline2d poly2d = selected as Polyline2d;
                        if (poly2d != null)
                        {
                            foreach (ObjectId vId in poly2d)
                            {
                                Vertex2d vert = (Vertex2d)tr.GetObject(vId, OpenMode.ForRead);
                                env.WriteMessage("\n" + vert.Position.ToString());
                            }
                        }
                        else
                        {
                            Polyline3d poly3d = selected as Polyline3d;
                            if (poly3d != null)
                            {
                                foreach (ObjectId vId in poly3d)
                                {
                                    PolylineVertex3d vert = (PolylineVertex3d)tr.GetObject(vId, OpenMode.ForRead);
                                    env.WriteMessage("\n" + vert.Position.ToString());
                                }
                            }
                        }
                    }
                    tr.Commit();
                }
            }
        }

        /// <summary>
        /// UsePickSet lets objects already selected before the command starts be used as the
        /// selection.
        /// </summary>
        [CommandMethod("GetPoints", CommandFlags.UsePickSet)]
        public void GatherPoints()
        {
            Document doc = DocumentManager.MdiActiveDocument;
            Database database = doc.Database;
            Editor editor = doc.Editor;

            PromptSelectionOptions promptSelectionOptions = new PromptSelectionOptions
            {
                MessageForAdding = "\nSelect entities to enclose: ",
                AllowDuplicates = false,
                AllowSubSelections = true,
                RejectObjectsFromNonCurrentSpace = true,
                RejectObjectsOnLockedLayers = false
            };
            PromptSelectionResult promptSelectionResult = editor.GetSelection(promptSelectionOptions);
            if (promptSelectionResult.Status != PromptStatus.OK)
                return;

            using (Transaction tr = database.TransactionManager.StartTransaction())
            {
                // Current space may be model or paper space, and it is opened for write because
                // new points are appended to it.
                BlockTableRecord currSpaceRec =
                    (BlockTableRecord)tr.GetObject(database.CurrentSpaceId, OpenMode.ForWrite);
                foreach (SelectedObject selectedObject in promptSelectionResult.Value)
                {
                    Entity entity = (Entity)tr.GetObject(selectedObject.ObjectId, OpenMode.ForRead);
                    foreach (Point3d point in CollectPoints(tr, entity))
                    {
                        DBPoint dbPoint = new DBPoint(point)
                        {
                            Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Magenta)
                        };
                        currSpaceRec.AppendEntity(dbPoint);
                        // Registering each new point with the transaction makes it persist when
                        // the commit below runs; before that it exists only in memory.
                        tr.AddNewlyCreatedDBObject(dbPoint, true);
                    }
                }

                tr.Commit();
            }
        }

        Point3dCollection CollectPoints(Transaction tr, Entity ent)
        {
            Point3dCollection points = new Point3dCollection();

            // This test is not part of the else-if chain below. A block reference therefore also
            // reaches the explode branch, and contributes both its attribute corners and its
            // exploded geometry.
            if (ent is BlockReference br)
            {
                foreach (ObjectId attId in br.AttributeCollection)
                {
                    DBObject attribute = tr.GetObject(attId, OpenMode.ForRead);
                    if (attribute is AttributeReference ar)
                    {
                        // AttributeReference derives from DBText, so its rotated text box corners
                        // are collected the same way as plain text.
                        ExtractBounds(ar, points);
                    }
                }
            }

            // Polylines are excluded here so that they fall to the explode branch. There they
            // split into segments that are sampled one by one.
            if (ent is Curve crv && !(crv is Polyline) && !(crv is Polyline2d) && !(crv is Polyline3d))
            {
                int pts = 20;
                if (ent is Line)
                {
                    pts = 2;
                }

                // step spans the whole parameter range and is split into pts - 1 intervals, so
                // both ends are sampled. For a Line with parameters 0 to 10, pts = 2 gives
                // parameters 0 and 10. An arc from 0 to π gets 20 samples, i·π/19 apart.
                double step = (crv.EndParam - crv.StartParam);
                for (int i = 0; i < pts; i++)
                {
                    try
                    {
                        // If a single sample throws, it is skipped and the loop goes on, so a
                        // curve may yield fewer than pts points.
                        Point3d pt = crv.GetPointAtParameter(crv.StartParam + (i * step / (pts - 1)));
                        points.Add(pt);
                    }
                    catch
                    {
                        // Ignore any issues with recovering the indexed 
                        // station of the curve - we can still use the
                        // other sample points we've recovered
                    }
                }
            }
            else if (ent is DBPoint dbPoint)
            {
                points.Add(dbPoint.Position);
            }
            else if (ent is DBText dbText)
            {
                ExtractBounds(dbText, points);
            }
            else if (ent is MText mText)
            {
                // MText supplies its own boundary points, so it needs none of the cloning that
                // DBText does.
                foreach (Point3d pt in mText.GetBoundingPoints())
                {
                    points.Add(pt);
                }
            }
            else if (ent is Face faceEnt)
            {
                try
                {
                    // A face is read as four corners, indices 0 to 3. If one read throws, the
                    // corners already added stay in the collection.
                    for (short i = 0; i < 4; i++)
                    {
                        points.Add(faceEnt.GetVertexAt(i));
                    }
                }
                catch
                {
                    // Again, we'll just move on - but not without
                    // our precious points (if in fact it worked)
                }
            }
            else if (ent is Solid solidEnt)
            {
                try
                {
                    // Solids are read the same way: up to four corners, and any read before a
                    // failure is kept.
                    for (short i = 0; i < 4; i++)
                    {
                        points.Add(solidEnt.GetPointAt(i));
                    }
                }
                catch
                {
                    // ... see above
                }
            }
            else
            {
                // As a last resort, let's just explode the beast
                // and go again - this can be slow, but it does
                // allow the command to support pretty much
                // any entity (even AEC etc.)

                DBObjectCollection dbObjs = new DBObjectCollection();
                try
                {
                    // Exploding creates new objects outside the database that the transaction does
                    // not own. That is why each one is disposed below, whether or not it is an
                    // entity.
                    ent.Explode(dbObjs);
                    if (dbObjs.Count > 0)
                    {
                        foreach (DBObject dbObj in dbObjs)
                        {
                            if (dbObj is Entity childEnt)
                            {
                                // Hidden pieces are skipped. Visible ones go back through
                                // CollectPoints, so nested blocks or polylines break down again.
                                if (childEnt.Visible)
                                {
                                    foreach (Point3d pt in CollectPoints(tr, childEnt))
                                    {
                                        points.Add(pt);
                                    }
                                }
                            }
                            // One thing we cannot forget
                            // is to dispose of our exploded objects...
                            dbObj.Dispose();
                        }
                    }
                }
                catch
                {
                    // The object was probably not explodable - no biggie
                }
            }
            // The result holds as many points as were collected, and it is empty when nothing
            // could be extracted.
            return points;
        }

        /// <summary>
        /// Adds four world-coordinate corners of the text box to pts. It adds nothing if the text
        /// has no bounds or is invisible.
        /// </summary>
        void ExtractBounds(DBText txt, Point3dCollection pts)
        {
            // The clone copies every property that affects text size but leaves rotation at zero
            // and sits at the origin. Its bounds then give the width and height in the text's own
            // axes.
            if (txt.Bounds.HasValue && txt.Visible)
            {
                // To get it to report its extents in world coordinates,
                // we'll move it to the world origin with no rotation,
                // then we'll get the eventual WCS points from
                // its OCS ones
                DBText clone = new DBText
                {
                    Normal = Vector3d.ZAxis,
                    Position = Point3d.Origin,
                    TextString = txt.TextString,
                    TextStyleId = txt.TextStyleId,
                    LineWeight = txt.LineWeight,
                    Thickness = txt.Thickness,
                    HorizontalMode = txt.HorizontalMode,
                    VerticalMode = txt.VerticalMode,
                    WidthFactor = txt.WidthFactor,
                    Height = txt.Height,
                    IsMirroredInX = txt.IsMirroredInX,
                    IsMirroredInY = txt.IsMirroredInY,
                    Oblique = txt.Oblique
                };
                // The rectangle uses (0,0) as one corner and the clone's MaxPoint as the opposite
                // one. If maxPoint is (10, 2), the corners are (0,0), (0,2), (10,2) and (10,0).
                if (clone.Bounds.HasValue)
                {
                    // Take the extents of the unrotated clone and
                    // rotate its corner points by the text's rotation

                    Point3d maxPoint = clone.Bounds.Value.MaxPoint;

                    // Make 4 points in the OCS
                    Point2d[] pts2d = new Point2d[]
                    {
                        new Point2d(0, 0),
                        new Point2d(0, maxPoint.Y),
                        new Point2d(maxPoint.X, maxPoint.Y),
                        new Point2d(maxPoint.X, 0)
                    };

                    // Create an OCS to use for evaluating 3D points from 2D ones
                    Plane plane = new Plane(txt.Position, txt.Normal);

                    foreach (Point2d pt2d in pts2d)
                    {
                        // Each corner is rotated about the origin by the text's rotation, then
                        // placed on a plane at the text's position with its normal. With a
                        // rotation of π/2, the corner (10,2) becomes (-2,10) in plane coordinates.
                        pts.Add(plane.EvaluatePoint(pt2d.RotateBy(txt.Rotation, Point2d.Origin)));
                    }
                }
            }
        }

        [CommandMethod("AddErrorEvent")]
        public void CmdAddErrorEvent()
        {
            // The running AutoCAD instance is fetched through COM by ProgID, because the Civil 3D
            // Land database object is reached through the COM interop layer.
            Autodesk.AutoCAD.Interop.AcadApplication acadApp = (Autodesk.AutoCAD.Interop.AcadApplication)System.Runtime.InteropServices.Marshal.GetActiveObject("AutoCAD.Application.20.0");

            if (acadApp != null)
            {
                // The Civil 3D UI application object comes from AutoCAD's GetInterfaceObject, and
                // its active document gives access to the Land database.
                Autodesk.AECC.Interop.UiLand.AeccApplication ocmAppUtil = (dynamic)acadApp.GetInterfaceObject("AeccXUiLand.AeccApplication.10.4");

                Autodesk.AECC.Interop.Land.AeccDatabase landDatabase = (Autodesk.AECC.Interop.Land.AeccDatabase)ocmAppUtil.ActiveDocument.Database;

                // Posts an information-level event under the given source name and text to the
                // Civil 3D event list of the active drawing.
                landDatabase.AddEvent(Autodesk.AECC.Interop.Land.AeccEventMessageType.aeccEventMessageInformation, "PELTELIN Takeoff Manager", "Test of Event Message");
            }
        }
    }
}
