/*
 * Helpers that turn ID text into an AutoCAD ObjectId, zoom the active view onto one entity's
 * bounds, find a Civil alignment by name and list a grid's selected rows. The methods share no
 * state, and the zoom and lookup each read the active document through their own transaction.
 */
#region " IMPORTS "

using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;
using System.Windows.Forms;
using System;

#endregion

namespace C3DPoleDataManager
{
    internal static class Helper
    {
        #region " FUNCTIONS "

        /// <summary>
        /// Parses the text as a 64-bit integer and uses it as the raw ObjectId value; for text such
        /// as "abc" or an out-of-range number the exception is swallowed and the default, empty
        /// ObjectId is returned.
        /// </summary>
        public static ObjectId ConvertStringToDBObjectId(string strDBObjectID)
        {
            ObjectId objDBObjectID = new ObjectId();

            try
            {
                objDBObjectID = new ObjectId((IntPtr)Convert.ToInt64(strDBObjectID));
            }
            catch { }

            return objDBObjectID;
        }
        /// <summary>
        /// Fits the current view around the entity; on any failure, such as an entity with no
        /// bounds, the exception is swallowed and the view stays as it was.
        /// </summary>
        public static void ZoomExtents(Autodesk.Aec.DatabaseServices.DBObject dBObject)
        {
            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Autodesk.AutoCAD.DatabaseServices.Database db = doc.Database;
            Autodesk.AutoCAD.EditorInput.Editor ed = doc.Editor;
            try
            {
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    var ent = (Autodesk.Aec.DatabaseServices.Entity)trans.GetObject(dBObject.Id, OpenMode.ForRead);
                    Extents3d ext = (Extents3d)ent.Bounds;
                    using (ViewTableRecord view = ed.GetCurrentView())
                    {
                        // We need to convert the extents at the WCS
                        Autodesk.AutoCAD.Geometry.Matrix3d oldWCSMatrix = Autodesk.AutoCAD.Geometry.Matrix3d.PlaneToWorld(view.ViewDirection);
                        oldWCSMatrix = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(view.Target - Autodesk.AutoCAD.Geometry.Point3d.Origin) * oldWCSMatrix;
                        oldWCSMatrix = Autodesk.AutoCAD.Geometry.Matrix3d.Rotation(-view.ViewTwist, view.ViewDirection, view.Target) * oldWCSMatrix;
                        // The three steps above build the view's display-to-world transform; its
                        // inverse maps the world extents into screen-aligned coordinates, so X and
                        // Y below are the on-screen width and height.
                        oldWCSMatrix = oldWCSMatrix.Inverse();
                        ext.TransformBy(oldWCSMatrix);

                        // calculations should be done to preserve the aspect ratio
                        double screenRatio = view.Width / view.Height; // hoping for no zero!!!
                        double modX = ext.MaxPoint.X - ext.MinPoint.X;
                        double modY = ext.MaxPoint.Y - ext.MinPoint.Y;
                        // Grows the height when the box is wider than the screen shape; e.g. ratio
                        // 2, modX 100, modY 20: 100 > 40, so modY becomes 50, and the 20% margin
                        // below gives height 60 and width 120.
                        if (modX > (modY * screenRatio))
                        {
                            modY = modX / screenRatio;
                        }

                        // get the center
                        Autodesk.AutoCAD.Geometry.Point2d targetPoint = new Autodesk.AutoCAD.Geometry.Point2d((ext.MaxPoint.X + ext.MinPoint.X) / 2, (ext.MaxPoint.Y + ext.MinPoint.Y) / 2);

                        // this is just a bit too close for my liking, so I'm zooming out just a little with 0.2
                        view.Height = modY + (modY * 0.2);
                        view.Width = modX + (modX * 0.2);
                        view.CenterPoint = targetPoint;
                        ed.SetCurrentView(view);

                        // Only view settings changed, so committing just ends the read-only
                        // transaction.
                        trans.Commit();
                    }
                }
            }
            catch { }
        }
        /// <summary>
        /// Scans every alignment in the active drawing and returns the first whose name matches
        /// exactly, case included, or null if none does.
        /// </summary>
        internal static Autodesk.Civil.DatabaseServices.Alignment GetAlignmentByName(string alignmentName)
        {
            Autodesk.Civil.DatabaseServices.Alignment foundAlignment = null;

            Autodesk.AutoCAD.DatabaseServices.Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;

            Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection idColl = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.GetAlignmentIds();

            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId singleObj in idColl)
                {
                    Autodesk.Civil.DatabaseServices.Alignment tempAlignment = (Autodesk.Civil.DatabaseServices.Alignment)trans.GetObject(singleObj, OpenMode.ForRead);

                    if (tempAlignment.Name == alignmentName)
                    {
                        foundAlignment = tempAlignment;
                        break;
                    }
                }
                trans.Commit();
            }

            return foundAlignment;
        }
        internal static IEnumerable<DataGridViewRow> GetSelectedRows(this DataGridView source)
        {
            // Yields the selected rows lazily from the last index down to the first, reading the
            // grid at each step.
            for (int i = source.SelectedRows.Count - 1; i >= 0; i--)
            {
                yield return source.SelectedRows[i];
            }
        }

        #endregion

    }

}
