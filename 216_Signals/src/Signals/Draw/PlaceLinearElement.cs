/*
 * Interactive tool that places a MicroStation line string with a signal item type. Each data click
 * adds a vertex to Points, and the first click starts dynamics. Every dynamic frame then draws a
 * temporary line string through the clicked points to the cursor. A reset click ends the tool:
 * with two or more points it adds the line string to the active model on the configured level and
 * attaches the item type from saved settings; with fewer points it creates nothing. Points is the
 * only state shared by these steps.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.EC.Persistence.Query;

using Bentley.GeometryNET;

using Bentley.MstnPlatformNET;

using Signals;


namespace Signals.Draw
{
    /// <summary>
    /// Place line elements (MicroStation line, lines string) with signal item types but no external signals.
    /// </summary>
    public class PlaceLinearElement : DgnElementSetTool
    {
        /// <summary>
        /// Vertices in click order. They are read by OnDynamicFrame and OnResetButton and cleared
        /// by InitializeTool.
        /// </summary>
        private List<DPoint3d> Points { get; } = new List<DPoint3d>();

        #region Tool Overrides


        /// <summary>
        /// The stored PayItemType setting is an integer, so it is cast to the enum before its
        /// display text is looked up.
        /// </summary>
        protected override string GetToolName()
        {
            return string.Format("Enter at least two data points to place {0}", Constants.GetPayItemType((PayItemType)Properties.Settings.Default.PayItemType));
        }

        /// <summary>
        /// The tool creates new geometry and never edits the picked elements; OnElementModify
        /// likewise refuses with Error.
        /// </summary>
        protected override bool IsModifyOriginal() 
        {
            return false;
        }

        protected override bool WantDynamics()
        {
            return true;
        }

        /// <summary>
        /// Locate and snapping are turned on, so each data point can snap to existing geometry.
        /// </summary>
        protected override void OnPostInstall()
        {
            BeginPickElements();
            AccuSnap.LocateEnabled = true;
            AccuSnap.SnapEnabled = true;
            base.OnPostInstall();
        }

        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Error;
        }

        protected override void OnRestartTool()
        {
            // The new instance starts with an empty Points list.
            InstallNewInstance();
        }

        /// <summary>
        /// Reset is how placement finishes. For example, three clicks give a line string of three
        /// vertices and two segments. With one click, or none, the points are cleared and the tool
        /// exits without creating anything.
        /// </summary>
        protected override bool OnResetButton(DgnButtonEvent ev)
        {

            if (Points.Count > 1)
            {
                var lineString = CreateLineString(Points, Properties.Settings.Default.LevelName);
                AttachItemType(lineString);
                ExitTool();
                return true;
            }
            else
            {
                InitializeTool();
                ExitTool();
                return true;
            }
        }

        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            Points.Add(ev.Point);
            // Dynamics start only after the first vertex exists, so OnDynamicFrame never runs with
            // an empty list.
            if (Points.Count == 1)
                BeginDynamics();
            return true;
        }

        protected override void OnDynamicFrame(DgnButtonEvent ev)
        {
            // With one clicked point, the preview is a two-vertex line from that point to the
            // cursor.
            DrawDynamicLineString(Points, ev.Point);
        }

        protected override void ExitTool()
        {
            base.ExitTool();
        }

        #endregion
        #region Static Methods

        /// <summary>
        /// After installing, this blocks the calling thread for one second.
        /// </summary>
        public static void InstallNewInstance()
        {
            var placeLinear = new PlaceLinearElement();
            placeLinear.InstallTool();
            Thread.Sleep(1000);
        }

        #endregion
        #region Internal Helper functions

        private void InitializeTool()
        {
            Points.Clear();
        }

        /// <summary>
        /// Draws a single temporary segment in the active viewport's dynamics views. The element is
        /// built only for drawing and is not added to the model.
        /// </summary>
        private static void DrawDynamicLine(DPoint3d startPoint, DPoint3d endPoint)
        {
            RedrawElems redrawElements = new RedrawElems();
            redrawElements.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            redrawElements.DrawMode = DgnDrawMode.TEMPORARY_DYNAMICS;
            redrawElements.DrawPurpose = DrawPurpose.Dynamics;

            var lineSegment = new DSegment3d(startPoint, endPoint);
            var lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, lineSegment);
            redrawElements.DoRedraw(lineElement);
        }

        /// <summary>
        /// Copies the points into a new list before appending the cursor point, so the caller's
        /// Points list stays unchanged between frames. The line string is drawn as temporary
        /// dynamics and is never added to the model.
        /// </summary>
        private static void DrawDynamicLineString(List<DPoint3d> points, DPoint3d endPoint)
        {
            int count = points.Count + 1;
            var pointArray = new List<DPoint3d>();
            foreach (var point in points)
                pointArray.Add(point);
            pointArray.Add(endPoint);

            var lineString = new LineStringElement(Session.Instance.GetActiveDgnModel(), null, pointArray.ToArray());

            RedrawElems redrawElems = new RedrawElems();
            redrawElems.SetDynamicsViewsFromActiveViewSet(Session.GetActiveViewport());
            redrawElems.DrawMode = DgnDrawMode.TEMPORARY_DYNAMICS;
            redrawElems.DrawPurpose = DrawPurpose.Dynamics;
            redrawElems.DoRedraw(lineString);
        }

        /// <summary>
        /// All item-type values come from saved settings. The extra pay items collected by
        /// PlaceSignalForm are appended after the main one.
        /// </summary>
        private void AttachItemType(Element element)
        {
            // Attach and apply Signal Item Type
            var signalItemType = new SignalItemType(element);
            signalItemType.Attach((PayItemType)Properties.Settings.Default.PayItemType, Signals.Properties.Settings.Default.Category, Signals.Properties.Settings.Default.Subcategory, 
                                  Signals.Properties.Settings.Default.AlignmentName, Signals.Properties.Settings.Default.PayItemDescription, Signals.Properties.Settings.Default.PayItemId,
                                  Signals.Properties.Settings.Default.QuantityFactor, Signals.Properties.Settings.Default.ExtraLength);
            signalItemType.AppendPayItems(Signals.PlaceSignalForm.AdditionalSignalPayItems);
        }
        
        /// <summary>
        /// Level symbology is applied only when a level name is given; otherwise the element keeps
        /// its default symbology. The element is added to the active model before it is returned,
        /// so AttachItemType works on an element that is already in the model.
        /// </summary>
        private static LineStringElement CreateLineString(List<DPoint3d> points, string levelName)
        {
            var lineString = new LineStringElement(Session.Instance.GetActiveDgnModel(), null, points.ToArray());
            if (!string.IsNullOrEmpty(levelName))
                ElementUtility.SetSymbologyByLevel(lineString, levelName);
            lineString.AddToModel();
            return lineString;
        }

        #endregion
    }
}
