/*
 * Lets a user pick a point snapped to the nearest spot on a curve, with live feedback while the
 * cursor moves. Each public method attaches one of the point monitors to the editor's PointMonitor
 * event only for the length of its point prompt, and detaches it in finally. The monitors and the
 * prompting methods share state through the properties: a monitor keeps PointOnCurve up to date as
 * the closest point on CurveEntity, and the method reads it back after the prompt. GetOffset reads
 * CurveEntity without setting it, so GetPointOnCurve or the setter has to supply a curve first.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Common;
using Alignment = Autodesk.Civil.DatabaseServices.Alignment;
using Color = Autodesk.AutoCAD.Colors.Color;

namespace PlaceBlockGroupCore.Drawing
{
    public class PointMonitorEventHandlers
    {
        #region Public Properties

        /// <summary>
        /// Set by GetPointOnCurve and read by both monitors and GetOffset;
        /// SelectPointOnCurve_PointMonitor uses it inside a try, while SelectOffset_PointMonitor
        /// returns early when it is null.
        /// </summary>
        public Curve CurveEntity { get; set; }
        /// <summary>
        /// Closest point on CurveEntity, found with extend set to false so it stays between the
        /// curve's own ends; written by the monitors and the prompt, read back as the result.
        /// </summary>
        public Point3d PointOnCurve { get; set; }
        /// <summary>
        /// Starts at the origin, the default Point3d, and is used only to throttle
        /// SelectOffset_PointMonitor.
        /// </summary>
        public Point3d LastCursorPoint { get; set; }

        #endregion

        #region Public Methods and Operators

        public Point3d GetPointOnCurve(Curve CurveEntity)
        {
            // Falls back to the origin when no curve is given, so a null curve is skipped below.
            var _pointOnCurve = CurveEntity != null ? CurveEntity.StartPoint : Point3d.Origin;
            Active.Editor.PointMonitor += SelectPointOnCurve_PointMonitor;
            try
            {

                if (CurveEntity != null)
                {
                    this.CurveEntity = CurveEntity;

                    using (var t = Active.Document.TransactionManager.StartTransaction())
                    {
                        // Prompt for the start point

                        PromptPointResult ppr1 = Active.Editor.GetPoint("\n Select a point: ");
                        Active.Editor.WriteMessage("\n");
                        // Computed before the status check, so PointOnCurve changes even on a
                        // cancelled prompt; only an OK result is copied into the return value,
                        // otherwise the curve's start point comes back.
                        PointOnCurve = CurveEntity.GetClosestPointTo(ppr1.Value, false);

                        if (ppr1.Status == PromptStatus.OK)
                        {
                            _pointOnCurve = PointOnCurve;
                        }

                        t.TransactionManager.QueueForGraphicsFlush();

                        t.Commit();
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
            finally
            {
                // Detaching in finally stops the preview drawing even when the prompt throws.
                Active.Editor.PointMonitor -= SelectPointOnCurve_PointMonitor;
            }

            return _pointOnCurve;
        }

        public Point3d GetOffset()
        {
            // CurveEntity is used here before the try, so it must already be set; a prompt that is
            // not OK returns this start point.
            Point3d _pointOnCurve = CurveEntity.StartPoint;

            // The old value is kept so the finally block can restore it whatever happens during
            // the prompt.
            object oldOsMode = Autodesk.AutoCAD.ApplicationServices.
            Application.GetSystemVariable("OSMODE");

            // Turn off those pesky object snaps
            Autodesk.AutoCAD.ApplicationServices.
            Application.SetSystemVariable("OSMODE", 0);

            Active.Editor.PointMonitor += SelectOffset_PointMonitor;

            try
            {
                    // Prompt for the start point
                    PromptPointResult ppr1 = Active.Editor.GetPoint("\n Select a point: ");
                    Active.Editor.WriteMessage("\n");
                    if (ppr1.Status == PromptStatus.OK)
                    {
                        // The result is the monitor's last closest point on the curve, not the
                        // picked point itself.
                        _pointOnCurve = PointOnCurve;
                    }
            }
            catch (System.Exception ex)
            {
                LogUtility.LogEx(ex);
            }
            finally
            {
                Active.Editor.PointMonitor -= SelectOffset_PointMonitor;

                // return our original OSMODE state
                Autodesk.AutoCAD.ApplicationServices.
                Application.SetSystemVariable("OSMODE", oldOsMode);
            }

            return _pointOnCurve;
        }

        #endregion

        #region  Methods - -private 

        private void SelectPointOnCurve_PointMonitor(object sender, PointMonitorEventArgs e)
        {
            using (var t = Active.Document.TransactionManager.StartTransaction())
            {
                // A curve that is not an alignment yields null here, so the null check below
                // skips the station text for it.
                var alignment = CurveEntity as Alignment;

                var _station = 0.0;
                var _offset = 0.0;
                var point = new Point3d(0, 0, 0);
                try
                {
                    // If reading the point fails, point stays at the origin and PointOnCurve keeps
                    // its previous value.
                    point = e.Context.ComputedPoint;
                    PointOnCurve = CurveEntity.GetClosestPointTo(point, false);
                }
                catch
                {
                    // ignored
                }

                // GetNumPixelsInUnitSquare gives pixels per drawing unit, so 10 divided by it is
                // the drawing length of about 10 pixels: at 4 pixels per unit the value is 2.5.
                // This keeps the label offset, text height and circle radius the same size on
                // screen at any zoom.
                Point2d ScreenMinMaxPoint = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(e.Context.RawPoint);
                var ScreenFoov = 10.0 / ScreenMinMaxPoint.X;
                var ScreenFovY = 10.0/ScreenMinMaxPoint.Y;

                try
                {
                    if (alignment != null)
                    {
                        // Station and offset are taken for the cursor point, not for PointOnCurve.
                        alignment.StationOffset(point.X, point.Y, ref _station, ref _offset);
                        // Station notation with a literal plus: a station of 1234.5 shows as
                        // "12+34.50".
                        var text = _station.ToString("00+00.00");

                        var myText = new DBText();
                        myText.SetDatabaseDefaults();
                        myText.Color = Color.FromColor(System.Drawing.Color.White);
                        // Places the label about 10 pixels right of and above the cursor.
                        myText.Position = point + new Vector3d(ScreenFoov, ScreenFovY, 0);
                        myText.TextString = text;
                        myText.Height = ScreenFovY + 1;
                        e.Context.DrawContext.Geometry.Draw(myText);
                        // These entities are transient and never added to the database, so each is
                        // disposed once drawn; new ones are built on every monitor event.
                        myText.Dispose();
                    }
                }
                catch (System.Exception ex)
                {
                    LogUtility.LogEx(ex);
                }

                // A separate try means a failure in the station label still leaves the red line
                // and circle drawn.
                try
                {
                    var myLine = new Line(point, PointOnCurve);
                    myLine.Color = Color.FromColor(System.Drawing.Color.Red);
                    e.Context.DrawContext.Geometry.Draw(myLine);
                    myLine.Dispose();

                    var myCircle = new Circle(PointOnCurve,
                        Vector3d.ZAxis, ScreenFoov);
                    myCircle.Color = Color.FromColor(System.Drawing.Color.Red);
                    e.Context.DrawContext.Geometry.Draw(myCircle);
                    myCircle.Dispose();
                }
                catch (System.Exception ex)
                {
                    LogUtility.LogEx(ex);
                }
            }
        }

        public void SelectOffset_PointMonitor(object sender, PointMonitorEventArgs e)
        {
            // Moves under 0.001 drawing units from the last handled point are ignored, so repeated
            // events at the same position do no work.
            if (LastCursorPoint.DistanceTo(e.Context.RawPoint) < .001)
            {
                return;
            }

            LastCursorPoint = e.Context.RawPoint;

            if (CurveEntity == null)
            {
                return;
            }

            Point3d point = e.Context.RawPoint;

            PointOnCurve = CurveEntity.GetClosestPointTo(point, false);
        }

        #endregion
    }
}
