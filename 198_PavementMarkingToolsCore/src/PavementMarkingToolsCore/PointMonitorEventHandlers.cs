/*
 * Lets the user pick points against a curve while AutoCAD's point monitor draws live feedback.
 * GetPointOnCurve and GetOffset each subscribe a monitor handler, prompt with GetPoint, and
 * unsubscribe in finally. The handlers store the closest point on CurveEntity in PointOnCurve,
 * which the prompting methods then return. GetOffset expects CurveEntity to be set already, for
 * example by an earlier GetPointOnCurve call, because it reads the curve's start point.
 */
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.Civil.DatabaseServices;
using System;
using System.Drawing;

namespace PavementMarkingToolsCore
{
    public class PointMonitorEventHandlers
    {
        /// <summary>
        /// Helper to get a point on a curve from the user using a pointmonitor
        /// </summary>
        /// <param name="CurveEntity">The curve entity we care about</param>
        /// <returns></returns>
        public Point3d GetPointOnCurve(Curve CurveEntity)
        {
            // Falls back to the start point when the prompt is cancelled or fails, so callers
            // always get a point on the curve; with no curve, the origin.
            Point3d result = CurveEntity != null ? CurveEntity.StartPoint : Point3d.Origin;
            // The handler is subscribed before the null check, and the finally block removes it
            // whichever path is taken.
            Active.Editor.PointMonitor += new PointMonitorEventHandler(SelectPointOnCurve_PointMonitor);
            try
            {
                if (CurveEntity != null)
                {
                    // Stored in the property so the monitor handler, which fires during the
                    // GetPoint prompt below, draws against this curve.
                    this.CurveEntity = CurveEntity;
                    using (Autodesk.AutoCAD.DatabaseServices.Transaction tr = Active.Document.TransactionManager.StartTransaction())
                    {
                        PromptPointResult retVal = Active.Editor.GetPoint("\n Select a point: ");
                        Active.Editor.WriteMessage("\n");
                        // Passing false finds the closest point on the curve itself, not on its
                        // extension, so a pick beyond an end lands on that end point.
                        PointOnCurve = CurveEntity.GetClosestPointTo(retVal.Value, false);
                        if (retVal.Status == PromptStatus.OK) result = PointOnCurve;
                        tr.TransactionManager.QueueForGraphicsFlush();//visual cleanup
                        tr.Commit();
                    }
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            finally
            {
                Active.Editor.PointMonitor -= new PointMonitorEventHandler(SelectPointOnCurve_PointMonitor);
            }
            return result;
        }
        /// <summary>
        /// Helper to get the point on the current curve closest to the point picked by the user
        /// </summary>
        /// <returns></returns>
        public Point3d GetOffset()
        {
            // CurveEntity must already be set. Its start point is returned when the prompt does
            // not end with OK.
            Point3d result = CurveEntity.StartPoint;
            // Saves OSMODE and sets it to 0, turning off running object snaps while the user
            // picks. The finally block restores the saved value even after an exception.
            object ssss = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("OSMODE");
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("OSMODE", 0);
            Active.Editor.PointMonitor += new PointMonitorEventHandler(SelectOffset_PointMonitor);
            try
            {
                PromptPointResult retVal = Active.Editor.GetPoint("\n Select a point: ");
                Active.Editor.WriteMessage("\n");
                // Returns PointOnCurve as last updated by the monitor handler, not retVal.Value.
                // The result is therefore the curve point closest to the last raw cursor position.
                if (retVal.Status == PromptStatus.OK) result = PointOnCurve;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
            finally
            {
                Active.Editor.PointMonitor -= new PointMonitorEventHandler(SelectOffset_PointMonitor);
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("OSMODE", ssss);
            }
            return result;
        }
        /// <summary>
        /// Runs on each cursor move during GetPointOnCurve's prompt. It draws a red line from the
        /// cursor to the closest curve point and a red circle there, plus a station label when the
        /// curve is an alignment. Everything is drawn through the monitor's draw context, not added
        /// to the drawing database.
        /// </summary>
        private void SelectPointOnCurve_PointMonitor(object sender, PointMonitorEventArgs e)
        {
            using (Autodesk.AutoCAD.DatabaseServices.Transaction tr = Active.Document.TransactionManager.StartTransaction())
            {
                Alignment curveAsAlignment = CurveEntity as Alignment; //cast
                bool isAlignment = (curveAsAlignment != null);
                Point3d point = new Point3d(0, 0, 0);
                try
                {
                    // If this throws, point stays at the origin and PointOnCurve keeps its
                    // previous value; the drawing below still runs.
                    point = e.Context.ComputedPoint;
                    PointOnCurve = CurveEntity.GetClosestPointTo(point, false);
                }
                catch { }
                // GetNumPixelsInUnitSquare gives pixels per drawing unit, so 10 divided by it is
                // about 10 pixels in drawing units. For example, at 5 pixels per unit in X, height
                // is 2 units. Height uses the X count and width uses the Y count.
                Point2d ptPixelSize = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(e.Context.RawPoint);
                double height = 10 / ptPixelSize.X;
                double width = 10 / ptPixelSize.Y;
                try
                {
                    if (isAlignment)
                    {
                        double station = 0, offset = 0;
                        // StationOffset fills both station and offset for the cursor point, but
                        // only the station is displayed.
                        curveAsAlignment.StationOffset(point.X, point.Y, ref station, ref offset);
                        // Custom format with no group separator; for example 1234.5 shows as
                        // "12+34.50".
                        string strMsg = station.ToString("00+00.00");//station to display on the screen
                        DBText text = new DBText();
                        text.SetDatabaseDefaults();
                        text.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White);
                        // The label sits about 10 pixels up and to the right of the cursor. Its
                        // text height is width plus one drawing unit.
                        text.Position = point + new Vector3d(height, width, 0);
                        text.TextString = strMsg;
                        text.Height = width + 1;
                        e.Context.DrawContext.Geometry.Draw(text);//this is how we draw the text
                        text.Dispose();
                    }
                }
                catch (System.Exception exc2)
                {
                    Common.LogUtility.LogEx(exc2);
                }
                try
                {
                    // The line and circle are drawn for any curve type. The circle radius is
                    // height, about 10 pixels on screen.
                    Line line = new Line(point, PointOnCurve);
                    line.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red);
                    e.Context.DrawContext.Geometry.Draw(line);
                    line.Dispose();
                    //circle around perpendicular
                    Circle circle = new Circle(PointOnCurve, Vector3d.ZAxis, height);
                    circle.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red);
                    e.Context.DrawContext.Geometry.Draw(circle);
                    circle.Dispose();
                }
                catch (System.Exception exc2)
                {
                    Common.LogUtility.LogEx(exc2);
                }
            }
        }
        public Point3d LastCursorPoint { get; set; }
        /// <summary>
        /// Updates PointOnCurve from the raw cursor position and draws nothing. LastCursorPoint
        /// starts at the origin, so a first event within 0.001 of the origin is also skipped.
        /// </summary>
        private void SelectOffset_PointMonitor(object sender, PointMonitorEventArgs e)
        {
            //optimization to prevent rapid fire
            if (LastCursorPoint.DistanceTo(e.Context.RawPoint) < 0.001) return;
            LastCursorPoint = e.Context.RawPoint;

            if (CurveEntity == null) return;
            Point3d point = e.Context.RawPoint;
            PointOnCurve = CurveEntity.GetClosestPointTo(point, false);
        }
        /// <summary>
        /// Shared between the prompting methods and both monitor handlers. GetPointOnCurve sets it,
        /// and callers can also set it directly before calling GetOffset.
        /// </summary>
        public Curve CurveEntity { get; set; }
        public Point3d PointOnCurve { get; set; }
    }
}
