/*
 * Runs an interactive MicroStation element tool that places end caps on arcs the user clicks,
 * installed by EcpUC when nothing is preselected. After install it starts element picking and
 * prompts for arcs. OnPostLocate accepts only arcs as locate hits. Each data click checks the
 * owning control's pay item and offset fields, locates the element under the cursor, and for an
 * arc reads its basis transform and geometry and hands them to the control's DrawNewArc. Reset
 * clears the stored arcs and exits, and restart installs a fresh instance bound to the same
 * control.
 */
using System;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using Bentley.MstnPlatformNET.InteropServices;
using System.Runtime.ExceptionServices;
using Bentley.MstnPlatformNET;

namespace PavementMarkingTool
{
    class EndCapPlacement : DgnElementSetTool
    {
        #region variables

        /// <summary>
        /// The owning control; its combo box, offset text and alignment name are read on each
        /// click, and it performs the drawing.
        /// </summary>
        EcpUC _curveP;

        public DPoint3d StartPoint { get; set; }
        public DPoint3d MidPoint { get; set; }
        public DPoint3d EndPoint { get; set; }
        public DPoint3d origin { get; set; }
        double length { get; set; }
        double radius { get; set; }
        double arcMinorRadius { get; set; }

        Bentley.GeometryNET.Angle arcStartAngle;
        Bentley.GeometryNET.Angle arcSweepAngle;

        Element el;

        /// <summary>
        /// Collects every arc clicked in this tool session; cleared on reset.
        /// </summary>
        List<ArcElement> selectedArcs = new List<ArcElement>();
        #endregion variables

        public EndCapPlacement(EcpUC curveP)
        {
            this._curveP = curveP;
        }
        protected override void OnRestartTool()
        {
            InstallNewInstance(_curveP);
        }
        /// <summary>
        /// Returns Success without changing the element.
        /// </summary>
        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Success;
        }
        /// <summary>
        /// Returning false with a reason rejects the hit, so only arcs are accepted during locate.
        /// </summary>
        protected override bool OnPostLocate(HitPath path, out string cantAcceptReason)
        {
            cantAcceptReason = string.Empty;
            if (path == null)
            {
                cantAcceptReason = "HitPath is null.";
                return false;
            }
            _ = path.Count;
            el = path.GetCursorElement();
            if (el == null || el.ElementType != MSElementType.Arc)
            {
                cantAcceptReason = "Please make a selection of an arc.";
                el = null;
                return false;
            }
            return true;
        }
        protected override void OnPostInstall()
        {
            base.BeginPickElements();
            AccuSnap.LocateEnabled = true;
            NotificationManager.OutputPrompt("Select arc(s).");
        }
        /// <summary>
        /// Reset clears the collected arcs and leaves the tool.
        /// </summary>
        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            selectedArcs.Clear();
            ExitTool();
            return true;
        }
        public static void InstallNewInstance(EcpUC curveP)
        {
            EndCapPlacement tool = new EndCapPlacement(curveP);
            tool.InstallTool();
        }
        /// <summary>
        /// Returning true reports the click as handled.
        /// </summary>
        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            DrawEndCapClick(ev);
            return true;
        }
        public void DrawEndCapClick(DgnButtonEvent ev)
        {
            Properties.Settings.Default.userAlignmentName = _curveP.ECPAlignmentName;
            // Both input checks run before any locate, so a click with an empty pay item or offset
            // draws nothing.
            if (String.IsNullOrEmpty(_curveP.EndCapPaintComboBox.Text))
            {
                NotificationManager.OutputPrompt("Please make an item type selection.");
                return;
            }
            if (String.IsNullOrEmpty(_curveP.OffSetDistanceText.Text))
            {
                NotificationManager.OutputPrompt("Offset distance is null.");
                return;
            }

            // Locates the element under the button event's point.
            var hitPath = DoLocate(ev, true, 1);
            if (hitPath == null || hitPath.Count == 0)
            {
                NotificationManager.OutputPrompt("Please make a selection of an arc.");
                return;
            }
            if (hitPath.GetPathElement(0) is ArcElement selectedArc)
            {
                selectedArcs.Add(selectedArc);
            }
            else
            {
                NotificationManager.OutputPrompt("Selected element is not an arc. Please select a valid arc element.");
                return;
            }
            (DMatrix3d rotation, DPoint3d origin) = EcpUC.GetArcRotationAndOrigin(selectedArc);
            _curveP.CurveValue(selectedArc, out var curveP);
            curveP.TryGetArc(out var arc);
            StartPoint = arc.PointAtFraction(0);
            MidPoint = arc.PointAtFraction(0.5);
            EndPoint = arc.PointAtFraction(1);
            length = arc.ArcLength();
            arc.GetMajorMinorData(out var center, out var rotationMatrix, out var majorRadius, out var minorRadius, out var startAngle, out var sweepAngle);
            radius = majorRadius;
            arcMinorRadius = minorRadius;
            this.origin = center;
            arcStartAngle = startAngle;
            arcSweepAngle = sweepAngle;
            // Passes center, major radius, start and sweep angles, and the basis rotation and
            // origin to the control's DrawNewArc.
            _curveP.DrawNewArc(center, radius, arcStartAngle, arcSweepAngle, rotation, origin);
        }
    }
}
