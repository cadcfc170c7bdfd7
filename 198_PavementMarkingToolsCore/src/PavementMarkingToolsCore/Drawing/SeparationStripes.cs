/*
 * Draws separation stripes between two curves along a centerline polyline, all inside one locked
 * document and one transaction. It walks the centerline at the spacing set in the user settings.
 * At each station it builds a 200-unit cross line, rotated by the configured angle from either the
 * centerline direction or the world X direction, and intersects it with both curves. The first hit
 * on each curve becomes the ends of a two-vertex stripe polyline. StripingUtilityDWG then gives
 * each stripe its layer, symbology, xdata and xrecord.
 */
using System;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ApplicationServices;

namespace PavementMarkingToolsCore.Drawing
{
    public static class SeparationStripes
    {
        private static Point3d startpoint { get; set; }
        private static Point3d endpoint { get; set; }

        public static void DrawByEntity(PavementMarking pm, Polyline centerpline,
            Curve curve1, Curve curve2, string alignmentName)
        {
            Transaction transaction = Active.Database.TransactionManager.StartTransaction();
            DocumentLock lockDoc = Active.Document.LockDocument();

            using (lockDoc) // documentlock
            {
                using (transaction) // trans
                {
                    BlockTable btt = (BlockTable)transaction.GetObject(Active.Database.BlockTableId, OpenMode.ForWrite);
                    BlockTableRecord b = (BlockTableRecord)transaction.GetObject(btt[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
                    CoordinateSystem3d ucsCoordinates = Active.Editor.CurrentUserCoordinateSystem.CoordinateSystem3d;
                    Vector3d xDir = ucsCoordinates.Zaxis;
                    double start = PavementMarkingToolsCore.Properties.Settings.Default.userSeparationSpacing;
                    // The first station is one spacing in from the start, and stations at or past
                    // the end are not drawn; for example, spacing 10 on a length of 35 gives
                    // stations 10, 20 and 30.
                    while (start < centerpline.Length)
                    {

                        Point3d pt = centerpline.GetPointAtDist(start);
                        // Converts the angle setting from degrees to radians; for example, 45
                        // becomes π/4, about 0.785.
                        double ux = Math.PI*PavementMarkingToolsCore.Properties.Settings.Default.userSeparationAngle / 180;
                        Vector3d fd;
                        // The match is case-insensitive and on a substring, so any type name
                        // containing "fixed" selects this branch. The throwaway one-unit polyline
                        // along +X gives a direction that ignores the centerline's curvature, so
                        // every stripe keeps the same angle.
                        if(PavementMarkingToolsCore.Properties.Settings.Default.userSeparationType.ToLower().Contains("fixed"))
                        {
                            Polyline pl = new Polyline();
                            pl.AddVertexAt(0, new Point2d(pt.X, pt.Y), 0, 0, 0);
                            pl.AddVertexAt(1, new Point2d(pt.X + 1, pt.Y), 0, 0, 0);
                            fd = pl.GetFirstDerivative(pl.GetParameterAtPoint(pl.StartPoint));
                        }
                        else
                         fd = centerpline.GetFirstDerivative(centerpline.GetParameterAtPoint(pt));
                        // The unit direction is scaled to 100, so the cross line is 200 long and
                        // centred on the station; a curve more than 100 units away along that line
                        // is not hit.
                        Vector3d vector1 = (fd.GetNormal()) * 100;
                        Vector3d vector2 = (fd.GetNormal()) * 100;
                        // The rotation is about the UCS Z axis; for a vector, the origin argument
                        // has no effect.
                        vector1 = vector1.TransformBy(Matrix3d.Rotation(ux, ucsCoordinates.Zaxis, Point3d.Origin));
                        Line ll = new Line(pt + vector1, pt - vector1);
                        Point3dCollection ptCol = new Point3dCollection();
                        Point3dCollection ptCol2 = new Point3dCollection();
                        ll.IntersectWith(curve1, Intersect.OnBothOperands, ptCol, default(IntPtr), default(IntPtr));
                        ll.IntersectWith(curve2, Intersect.OnBothOperands, ptCol2, default(IntPtr), default(IntPtr));
                        // A station where either curve is missed draws nothing, but the distance
                        // still advances so the loop moves on.
                        if (ptCol.Count < 1 || ptCol2.Count < 1)
                        {
                            start = start + PavementMarkingToolsCore.Properties.Settings.Default.userSeparationSpacing; continue;
                        }

                        // Only the first intersection returned for each curve is used as a stripe
                        // end.
                        Polyline pstrip = new Polyline();
                        pstrip.AddVertexAt(0, new Point2d(ptCol[0].X, ptCol[0].Y), 0, 0, 0);
                        pstrip.AddVertexAt(1, new Point2d(ptCol2[0].X, ptCol2[0].Y), 0, 0, 0);
                        StripingUtilityDWG.AddLayerToStripe(pm, ref pstrip,transaction);
                        StripingUtilityDWG.AddSymbologyToPolyLine(ref pstrip);
                        ResultBuffer strbuf = new ResultBuffer();
                        StripingUtilityDWG.SetStripeXData(pm, ref strbuf,
                            alignmentName);
                        pstrip.XData = strbuf;
                        strbuf.Dispose();
                        b.AppendEntity(pstrip);
                        transaction.AddNewlyCreatedDBObject(pstrip, true);
                        // Runs after AppendEntity, because the xrecord is keyed by the stripe's
                        // ObjectId, which appending assigns.
                        StripingUtilityDWG.AddStripeXrecord(pstrip.Id, pm, alignmentName);
                        start = start + PavementMarkingToolsCore.Properties.Settings.Default.userSeparationSpacing;
                    }

                    // A single commit covers every stripe; if an exception occurs before this
                    // line, disposing the uncommitted transaction discards all of them.
                    transaction.Commit();
                }
            }
        }
    }
}
