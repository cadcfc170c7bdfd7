/*
 * Lets the user pick a reference curve or Civil 3D alignment, formats picked points, resolves
 * handle strings to objects, and places three groups of blocks (upstream, center, downstream)
 * beside the picked curve. PromptUserForEntity fills its ref arguments with the selection.
 * AddBlocksToDrawing reads offsets and spacing from user settings and projects the side-of-curve
 * point onto the curve. For each positive offset it asks DetermineOffsetToUse for an offset curve
 * on the side nearest that point, negating the offset when the negative side wins. A Draw object
 * configured with these values does the placement.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;

using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

using Autodesk.Civil.DatabaseServices;

using Common;

using Alignment = Autodesk.Civil.DatabaseServices.Alignment;
using Exception = System.Exception;

namespace PlaceBlockGroup.Drawing
{
    public static class BlockGroupUtility
    {
        /// <summary>
        /// Example for an alignment whose starting station is 0: a point 1234.5 along it gives
        /// "12+34.50", and 50 gives "00+50.00". Extra leading digits stay on the left, so 123456
        /// gives "1234+56.00".
        /// </summary>
        public static string FormatPointString(Point3d selectedPoint, Alignment selAlignment)
        {
            // For an alignment, the station is the distance along it plus its starting station,
            // using the "00+00.00" custom format. Otherwise the raw coordinates are shown to two
            // decimals.
            if (selAlignment != null)
                return String.Format("{0}", (selAlignment.GetDistAtPoint(selectedPoint) + selAlignment.StartingStation).ToString("00+00.00"));

            // "0.##" drops trailing zeros, so a point (10, 2.5, 0) shows as "(10, 2.5, 0)", and
            // 1.234 rounds to 1.23.
            return String.Format("({0}, {1}, {2})", selectedPoint.X.ToString("0.##"), selectedPoint.Y.ToString("0.##"), selectedPoint.Z.ToString("0.##"));
        }

        /// <summary>
        /// This method ReadPointFromCurve allows the user to click on the curve where they would like to have the block placed.
        /// </summary>
        /// <param name="curveEntity">SelectedCurveEntity</param>
        public static Point3d ReadPointFromCurve(Curve curveEntity)
        {
            // A new handler object is made on each call, so no picking state carries over between
            // calls.
            var cee = new PointMonitorEventHandlers();
            return cee.GetPointOnCurve(curveEntity);
        }
        /// <summary>
        /// After a selection is made, entMessage and curve are overwritten even if an early return
        /// follows. selAlignment is assigned only for alignments, so a value passed in survives a
        /// non-alignment pick.
        /// </summary>
        public static void PromptUserForEntity(ref Curve curve, ref Alignment selAlignment, ref string entMessage)
        {
            try
            {
                var doc = Active.Document;
                using (Autodesk.AutoCAD.ApplicationServices.DocumentLock acLckDoc = doc.LockDocument())
                {
                    using (Transaction acTrans = Active.Document.TransactionManager.StartTransaction())
                    {
                        var message = "Select an object";
                        var se = PromptForEntityEndingEventHandler.GetEntity(doc, acTrans, message);

                        if (se == null)
                        {
                            Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                            // Returning here leaves the transaction uncommitted.
                            acTrans.Dispose();
                            return;
                        }

                        entMessage = se.Message;
                        // The direct cast throws for a non-curve object, and the catch below
                        // reports that exception. Only a null SelectedObject reaches the check
                        // that follows.
                        curve = (Curve)se.SelectedObject;

                        if (curve == null)
                        {
                            Active.InfoMessage("Selected entity could not be converted to curve.");
                            acTrans.Dispose();
                            return;
                        }

                        Active.InfoMessage("Curve Type = " + curve.GetType());

                        // Any curve whose full type name contains ".alignment", ignoring case,
                        // such as Autodesk.Civil.DatabaseServices.Alignment, is treated as an
                        // alignment and cast.
                        if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                        {
                            selAlignment = (Alignment)curve;
                        }

                        if (se.Remove)
                        {
                            // When the selection result sets Remove, the curve's id is recorded in
                            // the shared Program.ExternalCollection.
                            Program.ExternalCollection.Add(curve.Id);
                        }

                        Active.InfoMessage("Selected " + entMessage);
                        curve.Highlight();
                        acTrans.Commit();
                    }
                }
            }
            catch (Exception exc)
            {
                // Errors are shown to the user and logged, not rethrown, so callers must check
                // curve themselves.
                Active.InfoMessage("Could not select a reference entity.  - " + exc.Message);
                LogUtility.LogEx(exc);
            }
        }
        /// <summary>
        /// The handle is a hexadecimal string; for example, "1A3" parses to 419, and non-hex text
        /// makes long.Parse throw. TryGetObjectId's success flag is not checked, so the returned id
        /// is whatever it wrote to objId.
        /// </summary>
        public static ObjectId GetObjectId(Database db, string handle)
        {
            var h = new Handle(long.Parse(handle, System.Globalization.NumberStyles.AllowHexSpecifier));
            var objId = ObjectId.Null;
            db.TryGetObjectId(h, out objId);
            return objId;
        }
        /// <summary>
        /// The handle string is resolved in the active database and the object is opened for read.
        /// The cast throws if the object is not a curve.
        /// </summary>
        public static Curve GetCurve(string id)
        {
            ObjectId objId = GetObjectId(Active.Database, id);

            using (Transaction acTrans = Active.Document.TransactionManager.StartTransaction())
            {
                return (Curve)acTrans.GetObject(objId, OpenMode.ForRead);
            }
        }
        /// <summary>
        /// Selects every entity whose layer (DXF code 8) matches layerName. When the selection does
        /// not succeed, for example because nothing is on that layer, an empty collection is
        /// returned.
        /// </summary>
        private static ObjectIdCollection GetEntitiesOnLayer(string layerName)
        {
            var ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            var filter = new SelectionFilter(new[] { new TypedValue((int)DxfCode.LayerName, layerName) });
            var res = ed.SelectAll(filter);

            if (res.Status == PromptStatus.OK)
                return new ObjectIdCollection(res.Value.GetObjectIds());

            return new ObjectIdCollection();
        }
        /// <summary>
        /// Nothing is placed if no curve is given or all three block groups are empty.
        /// sideOfCurvePoint decides which side of the curve each offset group sits on.
        /// </summary>
        public static void AddBlocksToDrawing(Curve curveEntity, ObservableCollection<Block> upStreamBlockCollection, ObservableCollection<Block> centerBlockCollection, ObservableCollection<Block> downStreamBlockCollection, Point3d beginPoint, Point3d endPoint, Point3d sideOfCurvePoint)
        {
            if (curveEntity == null)
            {
                Active.InfoMessage("Select Entity/Alignment and try again.");
                return;
            }

            if (upStreamBlockCollection.Count == 0 && centerBlockCollection.Count == 0 && downStreamBlockCollection.Count == 0)
            {
                Active.InfoMessage("No blocks selected.  Select blocks and try again.");
                return;
            }

            var d = new Draw(upStreamBlockCollection, centerBlockCollection, downStreamBlockCollection);
            d.CurveEntity = curveEntity;
            d.SelectedCurveStartingPoint = curveEntity.StartPoint;
            d.SelectedCurveEndingPoint = curveEntity.EndPoint;
            d.BeginPoint = beginPoint;
            d.EndPoint = endPoint;
            d.UpstreamBlockOffsetCurve = null;
            d.CenterBlockOffsetCurve = null;
            d.DownstreamBlockOffsetCurve = null;
            // An offset setting of zero or less leaves that group's offset curve null below and
            // its offset unchanged.
            d.UpstreamOffset = Properties.Settings.Default.userUpstreamOffset;
            d.CenterOffset = Properties.Settings.Default.userCenterOffset;
            d.DownstreamOffset = Properties.Settings.Default.userDownstreamOffset;
            d.SpacingAmount = Properties.Settings.Default.userSpacing;

            var openDwgDatabase = HostApplicationServices.WorkingDatabase;

            // Object snap mode is saved, set to 0 (snaps off), and restored after the
            // closest-point step. The point monitor handler is attached only for that same span.
            var osmodeState = Application.GetSystemVariable("OSMODE");
            Application.SetSystemVariable("OSMODE", 0);

            var listener = new PointMonitorEventHandlers();
            Active.Editor.PointMonitor += listener.SelectOffset_PointMonitor;
            // With extend set to false, the projected point stays on the curve itself, never on
            // its extension.
            var pointOnUserSelectedCurve = curveEntity.GetClosestPointTo(sideOfCurvePoint, false);
            d.PointOnUserSelectedCurve = pointOnUserSelectedCurve;
            Active.Editor.PointMonitor -= listener.SelectOffset_PointMonitor;

            Application.SetSystemVariable("OSMODE", osmodeState);

            var blockOffset = d.UpstreamOffset;
            // blockOffset is passed by ref, so when the negative side is chosen the negated value
            // comes back and is written to the group's offset. For example, an upstream offset of
            // 5 with the cursor nearer the negative-side curve leaves UpstreamOffset at -5.
            d.UpstreamBlockOffsetCurve = d.UpstreamOffset > 0 ? DetermineOffsetToUse(curveEntity, ref blockOffset, pointOnUserSelectedCurve, sideOfCurvePoint) : null;
            d.UpstreamOffset = blockOffset;

            blockOffset = d.CenterOffset;
            d.CenterBlockOffsetCurve = d.CenterOffset > 0 ? DetermineOffsetToUse(curveEntity, ref blockOffset, pointOnUserSelectedCurve, sideOfCurvePoint) : null;
            d.CenterOffset = blockOffset;

            blockOffset = d.DownstreamOffset;
            d.DownstreamBlockOffsetCurve = d.DownstreamOffset > 0 ? DetermineOffsetToUse(curveEntity, ref blockOffset, pointOnUserSelectedCurve, sideOfCurvePoint) : null;
            d.DownstreamOffset = blockOffset;

            try
            {
                // Drawing errors are only logged, so the completion message appears only when
                // DrawBlocks does not throw.
                d.DrawBlocks();
                Active.InfoMessage("Blocks Placement Complete.");
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
        }
        /// <summary>
        /// Builds the curves at +offset and -offset and returns the one whose point at the same
        /// distance along is closer to lastCursorPoint. The other curve is disposed, and the winner
        /// is handed to the caller undisposed. If either side yields more than one curve, all are
        /// disposed, null is returned and offset is unchanged.
        /// </summary>
        private static Curve DetermineOffsetToUse(Curve curveEntity, ref double offset, Point3d pointOnCurve, Point3d lastCursorPoint)
        {
            var openDwgDatabase = HostApplicationServices.WorkingDatabase;

            if (curveEntity == null)
            {
                return null;
            }

            // The distance of the projected point along the original curve is reused on each
            // offset curve, so the points compared sit at matching positions.
            var distAtPoint = curveEntity.GetDistAtPoint(pointOnCurve);
            var posOffsetCurves = curveEntity.GetOffsetCurves(offset);
            var negOffsetCurves = curveEntity.GetOffsetCurves(-offset);

            if (posOffsetCurves.Count > 1 || negOffsetCurves.Count > 1)
            {
                Active.InfoMessage("More than one positive or negitive offset curve found.");
                foreach (DBObject extra in posOffsetCurves) extra.Dispose();
                foreach (DBObject extra in negOffsetCurves) extra.Dispose();
                return null;
            }

            var posCurve = posOffsetCurves.Count > 0 ? (Curve)posOffsetCurves[0] : null;
            var negCurve = negOffsetCurves.Count > 0 ? (Curve)negOffsetCurves[0] : null;

            var posDist = double.MaxValue;
            var negDist = double.MaxValue;

            if (posCurve != null)
            {
                // An offset curve can be shorter than the original. For example, a quarter arc of
                // radius 100 is about 157.08 long, but its 10-unit inward offset is only about
                // 141.37, so a distance of 150 falls back to the offset curve's end point.
                var posPoint = distAtPoint > posCurve.GetDistAtPoint(posCurve.EndPoint) ? posCurve.EndPoint : posCurve.GetPointAtDist(distAtPoint);

                if (distAtPoint > posCurve.GetDistAtPoint(posCurve.EndPoint))
                {
                    posPoint = posCurve.GetPointAtDist(posCurve.GetDistAtPoint(posCurve.EndPoint));
                }

                posDist = posPoint.DistanceTo(lastCursorPoint);
            }

            if (negCurve != null)
            {
                var negPoint = distAtPoint > negCurve.GetDistAtPoint(negCurve.EndPoint) ? negCurve.EndPoint : negCurve.GetPointAtDist(distAtPoint);

                if (distAtPoint > negCurve.GetDistAtPoint(negCurve.EndPoint))
                {
                    negPoint = negCurve.GetPointAtDist(negCurve.GetDistAtPoint(negCurve.EndPoint));
                }

                negDist = negPoint.DistanceTo(lastCursorPoint);
            }

            if (posDist < negDist)
            {
                negCurve?.Dispose();
                return posCurve;
            }

            // The negative side also wins a tie, including when both distances stay at their
            // initial value because neither offset curve was produced.
            offset = -offset;
            posCurve?.Dispose();
            return negCurve;
        }
    }
}
