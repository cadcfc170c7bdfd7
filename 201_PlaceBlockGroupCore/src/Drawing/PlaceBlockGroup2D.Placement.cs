/*
 * Lets the user pick a reference curve, finds curves by hex handle, and places groups of blocks
 * along a curve. PromptUserForEntity passes its results back through ref parameters, and the curve
 * it picks is the one AddBlocksToDrawing later takes. AddBlocksToDrawing loads the three offsets
 * and the spacing from the saved settings into a Draw object. It then picks, for each group, an
 * offset curve on the side nearest sideOfCurvePoint by calling DetermineOffsetToUse, and finally
 * calls DrawBlocks. FormatPointString labels a point either as a station along an alignment or as
 * plain coordinates.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Common;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using static Common.LogUtility;
using PromptForEntityEndingEventHandler = Common.PromptForEntityEndingEventHandler;

namespace PlaceBlockGroupCore.Drawing
{
    public static partial class PlaceBlockGroup2D
    {
        /// <summary>
        /// With an alignment the result is a station: distance along it plus its starting station,
        /// e.g. 1234.5 becomes "12+34.50". Without one the point's X, Y, Z are written to at most
        /// two decimals.
        /// </summary>
        public static string FormatPointString(Point3d selectedPoint, Alignment selAlignment)
        {
            if (selAlignment != null)
            {
                // The '+' in the format is written out as a literal character, so 56.789 becomes
                // "00+56.79".
                return $"{(selAlignment.GetDistAtPoint(selectedPoint) + selAlignment.StartingStation).ToString("00+00.00")}";
            }
            else
            {
                // "0.##" drops trailing zeros, so 3.10 prints as "3.1" and 5.0 prints as "5".
                return $"({selectedPoint.X.ToString("0.##")}, {selectedPoint.Y.ToString("0.##")}, {selectedPoint.Z.ToString("0.##")})";
            }
        }

        public static Point3d ReadPointFromCurve(Curve curveEntity)
        {
            // A new handler object is made on each call, so no state carries over from one read to
            // the next.
            var handlers = new PointMonitorEventHandlers();
            return handlers.GetPointOnCurve(curveEntity);
        }

        /// <summary>
        /// Results come back only through the ref parameters. On a cancelled pick the ref values
        /// are left untouched, and on a non-curve pick curve becomes null. Exceptions are shown to
        /// the user and logged, never rethrown.
        /// </summary>
        public static void PromptUserForEntity(ref Curve curve, ref Alignment selAlignment, ref string entMessage)
        {
            try
            {
                var doc = Active.Document;
                using (doc.LockDocument())
                using (var t = Active.Document.TransactionManager.StartTransaction())
                {
                    // Prompt user to select alignment, pline, etc closed "S" shapes don't work yet
                    string s = $"Select an object";
                    SelectedEntity selEntity = PromptForEntityEndingEventHandler.GetEntity(doc, t, s);

                    if (selEntity == null)
                    {
                        Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                        // Ending the transaction without Commit rolls back anything opened during
                        // the selection.
                        t.Dispose();
                        return;
                    }
                    else
                    {
                        entMessage = selEntity.Message;
                        curve = selEntity.SelectedObject as Curve;
                        if (curve == null)
                        {
                            Active.InfoMessage("Selected entity could not be converted to curve.");
                            t.Dispose();
                            return;
                        }
                        else
                        {
                            Active.InfoMessage($"Curve Type = {curve.GetType()}");

                            // The lowercased full type name is tested, and only a match sets
                            // selAlignment. Any other curve leaves selAlignment with whatever
                            // value the caller passed in.
                            if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                                selAlignment = (Alignment)curve;
                            // Only selections flagged Remove have their id recorded in
                            // Program.ExternalCollection.
                            if (selEntity.Remove)
                                Program.ExternalCollection.Add(curve.Id);
                        }
                    }

                    Active.InfoMessage("Selected " + entMessage);
                    // The curve is highlighted before the commit, inside the same transaction that
                    // opened it.
                    curve.Highlight();
                    t.Commit();
                }
            }
            catch (Exception ex)
            {
                Active.InfoMessage("Could not select a reference entity.  - " + ex.Message);
                LogEx(ex);
            }
        }

        public static ObjectId GetObjectId(Database db, string handle)
        {
            // The handle text is read as hexadecimal, so "1A3" gives 419. Text that is not hex
            // makes long.Parse throw a FormatException.
            var myHandle = new Handle(long.Parse(handle, System.Globalization.NumberStyles.AllowHexSpecifier));
            ObjectId oid = ObjectId.Null;

            // The bool result is ignored, so the caller gets whatever id TryGetObjectId writes
            // out, even when the handle is not found.
            db.TryGetObjectId(myHandle, out oid);

            return oid;
        }

        public static Curve GetCurve(string id)
        {
            ObjectId oid = GetObjectId(Active.Database, id);

            using (Transaction myT = Active.Document.TransactionManager.StartTransaction())
            {
                // The cast throws an InvalidCastException when the handle names an object that is
                // not a Curve.
                Curve curve = (Curve)myT.GetObject(oid, OpenMode.ForRead);
                return curve;
            }
        }

        private static ObjectIdCollection GetEntitiesOnLayer(string layerName)
        {
            // DxfCode.LayerName (group 8) limits the selection to entities on exactly this layer.
            TypedValue[] filterList = { new TypedValue((int)DxfCode.LayerName, layerName) };

            var filter = new SelectionFilter(filterList);
            var result = Active.Editor.SelectAll(filter);
            // Any status other than OK, for example when nothing matches, yields an empty
            // collection instead of null.
            return result.Status == PromptStatus.OK ? new ObjectIdCollection(result.Value.GetObjectIds()) : new ObjectIdCollection();
        }

        public static void AddBlocksToDrawing(Curve curveEntity, ObservableCollection<Block> upStreamBlockCollection, ObservableCollection<Block> centerBlockCollection, ObservableCollection<Block> downStreamBlockCollection, Point3d beginPoint, Point3d endPoint, Point3d sideOfCurvePoint)
        {
            //Note: the main loop will take care of errors from here.
            if (curveEntity == null)
            {
                Active.InfoMessage("Select Entity/Alignment and try again.");
                return;
            }

            // One non-empty collection is enough to continue; only when all three are empty does
            // it stop.
            if (upStreamBlockCollection.Count == 0 && centerBlockCollection.Count == 0 && downStreamBlockCollection.Count == 0)
            {
                Active.InfoMessage("No blocks selected.  Select blocks and try again.");
                return;
            }

            // The offset curves start out null; the steps below fill them in once the side has
            // been chosen.
            var dObject = new Draw(upStreamBlockCollection, centerBlockCollection, downStreamBlockCollection)
            {
                //We want to pass in full curve always...Dash lines are more difficult to do.
                CurveEntity = curveEntity,
                SelectedCurveStartingPoint = curveEntity.StartPoint,
                SelectedCurveEndingPoint = curveEntity.EndPoint,
                BeginPoint = beginPoint,
                EndPoint = endPoint,
                UpstreamBlockOffsetCurve = null,
                CenterBlockOffsetCurve = null,
                DownstreamBlockOffsetCurve = null,

                UpstreamOffset = Properties.Settings.Default.userUpstreamOffset,
                CenterOffset = Properties.Settings.Default.userCenterOffset,
                DownstreamOffset = Properties.Settings.Default.userDownstreamOffset,
                SpacingAmount = Properties.Settings.Default.userSpacing
            };

            Console.WriteLine($"Spacing Amount from user: {dObject.SpacingAmount}");


            Database workingDatabase = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase;

            // Object snaps are saved and switched off (OSMODE 0) here and restored once the
            // closest point is found.
            var ose = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("OSMODE");
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("OSMODE", 0);

            var PointMonitorEventHandlers = new PointMonitorEventHandlers();

            Active.Editor.PointMonitor += PointMonitorEventHandlers.SelectOffset_PointMonitor;
            // Passing false means the curve is not extended, so the point always lies on the curve
            // itself.
            Point3d userSelectPoint = curveEntity.GetClosestPointTo(sideOfCurvePoint, false);
            dObject.PointOnUserSelectedCurve = userSelectPoint;

            Active.Editor.PointMonitor -= PointMonitorEventHandlers.SelectOffset_PointMonitor;

            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("OSMODE", ose);



            // Each group follows the same pattern. A positive offset gets an offset curve, and
            // DetermineOffsetToUse may flip the sign of offset, which is written back. For
            // example, an upstream offset of 5 with the cursor on the negative side is stored as
            // -5. A zero or negative setting gets a null curve and keeps its value.
            double offset = 0;
            offset = dObject.UpstreamOffset;
            dObject.UpstreamBlockOffsetCurve = dObject.UpstreamOffset > 0 ? DetermineOffsetToUse(curveEntity, ref offset, userSelectPoint, sideOfCurvePoint) : null;
            dObject.UpstreamOffset = offset;

            offset = dObject.CenterOffset;
            dObject.CenterBlockOffsetCurve = dObject.CenterOffset > 0 ? DetermineOffsetToUse(curveEntity, ref offset, userSelectPoint, sideOfCurvePoint) : null;
            dObject.CenterOffset = offset;

            offset = dObject.DownstreamOffset;
            dObject.DownstreamBlockOffsetCurve = dObject.DownstreamOffset > 0 ? DetermineOffsetToUse(curveEntity, ref offset, userSelectPoint, sideOfCurvePoint) : null;
            dObject.DownstreamOffset = offset;


            // An exception from DrawBlocks is logged only, and the completion message appears only
            // on success.
            try
            {
                dObject.DrawBlocks();
                Active.InfoMessage("Blocks Placement Complete.");
            }
            catch (Exception ex)
            {
                LogEx(ex);
            }
        }

        /// <summary>
        /// Builds offset curves on both sides of the curve. For each one it takes the point at the
        /// same distance along as pointOnCurve and measures from there to lastCursorPoint. It keeps
        /// the nearer curve, disposes the other, and reports the side chosen through the sign of
        /// offset.
        /// </summary>
        private static Curve DetermineOffsetToUse(Curve curveEntity, ref double offset, Point3d pointOnCurve, Point3d lastCursorPoint)
        {
            Database workingDatabase = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase;

            //validate as best we can
            if (curveEntity == null)
                return null;

            // This distance along the original curve is reused on both offset curves to compare
            // matching positions.
            double dist = curveEntity.GetDistAtPoint(pointOnCurve);

            DBObjectCollection positiveOffsets = curveEntity.GetOffsetCurves(offset);
            DBObjectCollection negativeOffsets = curveEntity.GetOffsetCurves(-offset);
            //Just in case, we know there is only on possible offset curve each way....

            if (positiveOffsets.Count > 1 || negativeOffsets.Count > 1)
            {
                // With more than one curve on either side, every curve is disposed and null comes
                // back, leaving offset unchanged.
                Active.InfoMessage("More than one positive or negitive offset curve found.");
                foreach (DBObject extra in positiveOffsets) extra.Dispose();
                foreach (DBObject extra in negativeOffsets) extra.Dispose();
                return null;
            }

            Curve positiveOffsetCurve = positiveOffsets.Count > 0 ? (Curve)positiveOffsets[0] : null;
            Curve negitiveOffsetCurve = negativeOffsets.Count > 0 ? (Curve)negativeOffsets[0] : null;

            double closestPositiveDistance = 0.0;
            double closestNegitiveDistance = 0.0;

            if (positiveOffsetCurve != null)
            {
                //check to be sure the distance isn't past the end of the arc on enity 1.
                Point3d positiveOffsetCurvePointOnOffset;

                // An offset curve can be shorter than the original, as on the inside of an arc.
                // The distance is therefore clamped to the offset curve's length. For example,
                // with an original of 100, an offset of 90 and dist 95, the point used is the
                // offset curve's end at 90.
                if (dist > positiveOffsetCurve.GetDistAtPoint(positiveOffsetCurve.EndPoint))
                    positiveOffsetCurvePointOnOffset = positiveOffsetCurve.GetPointAtDist(positiveOffsetCurve.GetDistAtPoint(positiveOffsetCurve.EndPoint));
                else
                    positiveOffsetCurvePointOnOffset = positiveOffsetCurve.GetPointAtDist(dist);

                closestPositiveDistance = positiveOffsetCurvePointOnOffset.DistanceTo(lastCursorPoint);
            }

            if (negitiveOffsetCurve != null)
            {
                //check to be sure the distance isn't past the end of the arc on enity 1.
                Point3d negitiveOffsetCurvePointOnOffset;

                if (dist > negitiveOffsetCurve.GetDistAtPoint(negitiveOffsetCurve.EndPoint))
                    negitiveOffsetCurvePointOnOffset = negitiveOffsetCurve.GetPointAtDist(negitiveOffsetCurve.GetDistAtPoint(negitiveOffsetCurve.EndPoint));
                else
                    negitiveOffsetCurvePointOnOffset = negitiveOffsetCurve.GetPointAtDist(dist);

                closestNegitiveDistance = negitiveOffsetCurvePointOnOffset.DistanceTo(lastCursorPoint);
            }

            // The positive side wins when there is no negative curve, or when it is strictly
            // closer; ties go to the negative side. When neither curve exists, this branch returns
            // null and offset keeps its sign.
            if (negitiveOffsetCurve == null || (positiveOffsetCurve != null && closestPositiveDistance < closestNegitiveDistance))
            {
                negitiveOffsetCurve?.Dispose();
                return positiveOffsetCurve;
            }
            else
            {
                // The sign is flipped so the caller's stored offset records that the negative side
                // was chosen.
                offset = -offset;
                positiveOffsetCurve?.Dispose();
                return negitiveOffsetCurve;
            }

        }
    }
}
