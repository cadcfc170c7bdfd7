/*
 * Runs the stripe command, which either locates a line, arc or complex string or, when built with
 * an alignment, works straight from that alignment's element. The active striping method in
 * StripeUtility decides what happens next. Perpendicular stripes are drawn at once. Element-point
 * and alignment stripes are previewed in Dynamics and committed on reset. Otherwise the located
 * element becomes the first separation element on Program.fdotpmt, and a placement primitive for
 * its type is started. LocateFilter writes the hovered element's type, end points and identifier
 * to user settings. State is shared with the placement primitives through Program.fdotpmt, whose
 * separation elements Start clears.
 */
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.SDK.Edit;
using Bentley.Interop.MicroStationDGN;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace PavementMarkingTool
{
    /// <summary>
    /// Locate command; the host calls Start, LocateFilter for candidate elements, Accept on a pick,
    /// Dynamics while the cursor moves and LocateReset on reset.
    /// </summary>
    internal class StripeCommand : ILocateCommandEvents
    {
        private string StartStation { get; set; } = string.Empty;
        private string EndStation { get; set; } = string.Empty;
        /// <summary>
        /// Set only by the alignment constructor; Start uses a non-null Alignment to skip element
        /// location.
        /// </summary>
        private Alignment Alignment { get; set; }
        /// <summary>
        /// Positions on the alignment for the saved start and end stations.
        /// </summary>
        private LinearPoint StartPoint { get; set; }
        private LinearPoint EndPoint { get; set; }

        //Used for StripingMethod ElementPoints
        private Bentley.Interop.MicroStationDGN.Element SelectedElement { get; set; }
        /// <summary>
        /// Cursor position and view from the latest Dynamics call; LocateReset places the stripe on
        /// the side this point gives.
        /// </summary>
        private Point3d SelectedPoint { get; set; }
        private Bentley.Interop.MicroStationDGN.View SelectedView { get; set; }

        /// <summary>
        /// Start and end points are looked up from the saved userStartStation and userEndStation
        /// settings. The buffers are stored in master units with three decimals; e.g. on a 1000 m
        /// alignment with points at 50 m and 900 m they are 50 m and 100 m, each converted before
        /// formatting.
        /// </summary>
        public StripeCommand(Alignment alignment, string startStation, string endStation)
        {
            Alignment = alignment;
            StartStation = startStation;
            EndStation = endStation;
            StartPoint = Common.AlignmentUtility.GetLinearPointFromStation(Alignment, Properties.Settings.Default.userStartStation);
            EndPoint = Common.AlignmentUtility.GetLinearPointFromStation(Alignment, Properties.Settings.Default.userEndStation);
            Properties.Settings.Default.userStripeStartBuffer = Common.AlignmentUtility.ConvertMeterToMaster(StartPoint.DistanceAlong).ToString("F3");
            Properties.Settings.Default.userStripeEndBuffer = Common.AlignmentUtility.ConvertMeterToMaster(Alignment.BaseLinearGeometry.Length - EndPoint.DistanceAlong).ToString("F3");
        }

        /// <summary>
        /// Locate-driven form: Alignment stays null, so Start sets up element location.
        /// </summary>
        public StripeCommand()
        {}

        /// <summary>
        /// Draws a stripe along SelectedElement on the side of SelectedPoint, with the stripe type
        /// chosen by kind: two-vertex line, longer line string, arc or complex string; other kinds
        /// draw nothing. A view is set only in Dynamics, so nothing is drawn before the cursor has
        /// moved.
        /// </summary>
        private void StripeElementPoints(MsdDrawingMode drawMode)
        {
            if (SelectedElement == null || SelectedView == null) { return; }

            if (SelectedElement.IsLineElement())
            {
                if (SelectedElement.AsLineElement().VerticesCount == 2)
                {
                    var stripe = new StripeFromLinePoints(SelectedElement.AsLineElement(), SelectedView.Index, SelectedPoint);
                    stripe.Draw(drawMode);
                }
                else
                {
                    var stripe = new StripeFromLineString(SelectedElement.AsLineElement(), SelectedView.Index, SelectedPoint);
                    stripe.Draw(drawMode);
                }
            }
            else if (SelectedElement.IsArcElement())
            {
                var stripe = new StripeFromArc(SelectedElement.AsArcElement(), SelectedView.Index, SelectedPoint);
                stripe.Draw(drawMode);
            }
            else if (SelectedElement.Type == MsdElementType.msdElementTypeComplexString)
            {
                var stripe = new StripeFromComplexString(SelectedElement.AsComplexStringElement(), SelectedView.Index, SelectedPoint);
                stripe.Draw(drawMode);
            }
        }

        /// <summary>
        /// Handles a pick. Perpendicular mode draws at once and restarts location with this command
        /// so further elements can be picked. Element-point mode keeps only the first picked
        /// element and starts dynamics; later picks do nothing while SelectedElement is set.
        /// Otherwise, once LocateFilter has stored a first separation element, a placement
        /// primitive matching the picked element's kind takes over.
        /// </summary>
        public void Accept(Bentley.Interop.MicroStationDGN.Element element, ref Point3d point, Bentley.Interop.MicroStationDGN.View view)
        {
            var alignmentFromSelectedElement = Common.AlignmentUtility.GetAlignment(element);
            if (alignmentFromSelectedElement != null)
            {
                Program.microstation.MessageCenter.AddMessage($"Alignment {alignmentFromSelectedElement.Name} selected.", "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
            }

            if (StripeUtility.StripingMethodDrawPerpendicular)
            {
                var stripePerpendicular = new StripePerpendicular(element, view.Index, point);
                stripePerpendicular.Draw();
                Program.microstation.CommandState.StartLocate(this);
            }
            else if (StripeUtility.StripingMethodElementPoints)
            {
                if (SelectedElement == null)
                {
                    SelectedElement = element;
                    Program.microstation.ShowPrompt("Enter reset to select side to place stripe");
                    Program.microstation.CommandState.StartDynamics();
                }
            }
            else if (Program.fdotpmt.separation_firstline != null)
            {
                if (element.IsLineElement())
                {
                    Program.microstation.CommandState.StartPrimitive(new StripeLinePlacement(), false);
                }
                else if (element.IsArcElement())
                {
                    Program.microstation.CommandState.StartPrimitive(new StripeArcPlacement(), false);
                }
                else if (element.Type == MsdElementType.msdElementTypeComplexString)
                {
                    Program.microstation.CommandState.StartPrimitive(new StripeComplexStringPlacement(), false);
                }
                else
                {
                    Program.microstation.MessageCenter.AddMessage("Select a line, arc, or complex elememt. ", "", MsdMessageCenterPriority.msdMessageCenterPriorityWarning, true);
                }
            }
        }

        public void LocateFailed()
        {
        }

        private void DisplayControlPoints(ComplexStringElement line)
        {
            DisplayControlPoints(line.StartPoint, line.EndPoint);
        }

        private void DisplayControlPoints(LineElement line)
        {
            DisplayControlPoints(line.StartPoint, line.EndPoint);
        }

        /// <summary>
        /// Arc start and end come from its chainable interface.
        /// </summary>
        private void DisplayControlPoints(ArcElement arc)
        {
            DisplayControlPoints(arc.AsChainableElement().StartPoint, arc.AsChainableElement().EndPoint);
        }

        /// <summary>
        /// Writes the two points to settings as "X, Y, Z" with one decimal each, e.g. "10.0, 0.0,
        /// 0.0".
        /// </summary>
        private void DisplayControlPoints(Point3d startPoint, Point3d endPoint)
        {
            Properties.Settings.Default.userStripeStartPoint = $"{startPoint.X:F1}, {startPoint.Y:F1}, {startPoint.Z:F1}";
            Properties.Settings.Default.userStripeEndPoint = $"{endPoint.X:F1}, {endPoint.Y:F1}, {endPoint.Z:F1}";
        }

        /// <summary>
        /// Replaces the element-id setting with the name of the alignment the element belongs to.
        /// If no element or alignment is found, a log entry and a message are written and the
        /// setting keeps its earlier value.
        /// </summary>
        private void DisplayAlignmentName(Bentley.Interop.MicroStationDGN.Element dgnElement)
        {
            var element = Common.ElementUtility.GetElement(dgnElement);

            if (element == null)
            {
                Program.Log("Unable to locate the alignment. Halting Place Panel command.");
                Program.microstation.MessageCenter.AddMessage("Unable to locate the alignment. Halting Place Panel command.", "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
                return;
            }

            var activeConnection = ConsensusConnectionEdit.GetActive();
            // An element with a parent is resolved through the parent element.
            var alignment = element.ParentElement == null
                ? Alignment.CreateFromElement(activeConnection, element)
                : Alignment.CreateFromElement(activeConnection, element.ParentElement);

            if (alignment == null)
            {
                Program.Log("Unable to locate the alignment. Halting Place Panel command.");
                Program.microstation.MessageCenter.AddMessage("Unable to locate the alignment. Halting Place Panel command.", "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
                return;
            }

            // A blank or whitespace-only name keeps the numeric id written by LocateFilter.
            if (alignment.Name.Trim() == string.Empty)
            {
                return;
            }

            Properties.Settings.Default.userStripeElementId = alignment.Name;            
        }

        /// <summary>
        /// Called for each candidate under the cursor: stores its id, kind and end points in
        /// settings and records it as the first separation element. Kinds other than line, arc and
        /// complex string return without setting Accepted.
        /// </summary>
        public void LocateFilter(Bentley.Interop.MicroStationDGN.Element dgnElement, ref Point3d Point, ref bool Accepted)
        {
            // Written first so the numeric id remains when no alignment name is found.
            Properties.Settings.Default.userStripeElementId = dgnElement.ID64.ToString();

            DisplayAlignmentName(dgnElement);

            if (dgnElement.IsLineElement())
            {
                Program.fdotpmt.firstelementtype = mainuserform.ElementType.line;
                // For a line or line string, the first and last vertices are the end points.
                DisplayControlPoints(dgnElement.AsLineElement().GetVertices()[0], dgnElement.AsLineElement().GetVertices()[dgnElement.AsLineElement().VerticesCount - 1]);
            }
            else if (dgnElement.IsArcElement())
            {
                Program.fdotpmt.firstelementtype = mainuserform.ElementType.arc;
                DisplayControlPoints(dgnElement.AsArcElement());
            }
            else if (dgnElement.Type == MsdElementType.msdElementTypeComplexString)
            {
                Program.fdotpmt.firstelementtype = mainuserform.ElementType.linecomplex;

                // need to gather up the points and filter the points where there are only one and they define the start and the end of the complex string
                var sourceList = new List<Point3d>();
                // Collects both ends of every line, nested complex string and arc member.
                var subElement = dgnElement.AsComplexElement().GetSubElements();
                subElement.Reset();
                while (subElement.MoveNext())
                {
                    if (subElement.Current.IsLineElement())
                    {
                        sourceList.Add(subElement.Current.AsLineElement().StartPoint);
                        sourceList.Add(subElement.Current.AsLineElement().EndPoint);
                    }
                    else if (subElement.Current.IsComplexStringElement())
                    {
                        sourceList.Add(subElement.Current.AsComplexStringElement().StartPoint);
                        sourceList.Add(subElement.Current.AsComplexStringElement().EndPoint);
                    }
                    if (subElement.Current.IsArcElement())
                    {
                        sourceList.Add(subElement.Current.AsArcElement().AsChainableElement().StartPoint);
                        sourceList.Add(subElement.Current.AsArcElement().AsChainableElement().EndPoint);
                    }
                }

                if (sourceList.Count > 0)
                {
                    var destinationList = new List<Point3d>();
                    // Keeps only points that occur once, as matched by Point3dEqual; where two
                    // members join, the shared point appears twice and is dropped. Example:
                    // (0,0)-(10,0) and (10,0)-(20,5) leave (0,0) and (20,5).
                    for (int i = 0; i < sourceList.Count; ++i)
                    {
                        if (sourceList.Where(x => { var current = sourceList[i]; return Program.microstation.Point3dEqual(ref current, ref x); }).ToList().Count == 1)
                        {
                            destinationList.Add(sourceList[i]);
                        }
                    }

                    // Shown only when at least two free ends remain; a closed chain leaves none,
                    // and the earlier settings stay as they were.
                    if (destinationList.Count > 1)
                    {
                        DisplayControlPoints(destinationList[0], destinationList[1]);
                    }
                }
            }
            else
            {
                return;
            }

            // Stored on Program.fdotpmt so Accept and the placement primitives it starts can read
            // it, together with firstelementtype set above.
            Program.fdotpmt.separation_firstline = dgnElement;
            Accepted = true;
        }

        /// <summary>
        /// In element-point mode, or in alignment mode once Dynamics has set a view, commits the
        /// stripe in normal mode at the last cursor position, then ends the command.
        /// </summary>
        public void LocateReset()
        {
            if (StripeUtility.StripingMethodElementPoints)
            {
                StripeElementPoints(MsdDrawingMode.msdDrawingModeNormal);
            }
            else if (StripeUtility.StripingMethodAlignment && SelectedView != null)
            {
                DrawUsingAlignment(MsdDrawingMode.msdDrawingModeNormal);
            }

            Program.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
        }

        /// <summary>
        /// Draws along the alignment's own element. Element-point and alignment modes both treat it
        /// as a complex string, while perpendicular mode draws at once. A missing element shows a
        /// message box with the alignment's element id. SelectedView must already be set by
        /// Dynamics.
        /// </summary>
        private void DrawUsingAlignment(MsdDrawingMode drawMode)
        {
            var elementFromAlignment = Common.ElementUtility.GetElement(Alignment.Element);
            if (elementFromAlignment == null)
            {
                System.Windows.Forms.MessageBox.Show($"Invalid Alignment: ElementId = {Alignment.Element.ElementId}", "Error", MessageBoxButtons.OK);
                return;
            }

            if (StripeUtility.StripingMethodDrawPerpendicular)
            {
                var stripePerpendicular = new StripePerpendicular(elementFromAlignment, SelectedView.Index, SelectedPoint);
                stripePerpendicular.Draw();
            }
            else if (StripeUtility.StripingMethodElementPoints)
            { 
                var stripe = new StripeFromComplexString(elementFromAlignment.AsComplexStringElement(), SelectedView.Index, SelectedPoint);
                stripe.Draw(drawMode);
            }
            else if (StripeUtility.StripingMethodAlignment)
            {
                var stripe = new StripeFromComplexString(elementFromAlignment.AsComplexStringElement(), SelectedView.Index, SelectedPoint);
                stripe.Draw(drawMode);
            }
        }

        public void Start()
        {
            // Both separation elements are cleared so a pick from an earlier run is not reused.
            Program.fdotpmt.separation_firstline = null;
            Program.fdotpmt.separation_secondline = null;
            // With an alignment the element is already known, so location is skipped and dynamics
            // starts at once.
            if (null != Alignment)
            {
                Properties.Settings.Default.userPointBuffer = true;
                SelectedElement = Common.ElementUtility.GetElement(Alignment.Element);
                Program.microstation.ShowPrompt("Enter reset to select side to place stripe");
                Program.microstation.CommandState.StartDynamics();
            }
            else
            {
                StripeUtility.ClearElementData();
                LocateCriteria queryCriteria;
                // Only lines, arcs and complex strings can be located, the kinds LocateFilter and
                // Accept handle.
                queryCriteria = Program.microstation.CommandState.CreateLocateCriteria(false);
                queryCriteria.IncludeType(MsdElementType.msdElementTypeLine);
                queryCriteria.IncludeType(MsdElementType.msdElementTypeArc);
                queryCriteria.IncludeType(MsdElementType.msdElementTypeComplexString);
                Program.microstation.CommandState.SetLocateCriteria(queryCriteria);
                Program.microstation.CommandState.EnableAccuSnap();
                Program.microstation.ShowCommand("Stripe");
                Program.microstation.ShowPrompt("Select Element");
            }
        }

        /// <summary>
        /// Records the cursor and view for LocateReset and previews in the host's draw mode; modes
        /// other than element-point and alignment preview nothing.
        /// </summary>
        public void Dynamics(ref Point3d point, Bentley.Interop.MicroStationDGN.View view, MsdDrawingMode drawMode)
        {
            if (StripeUtility.StripingMethodElementPoints)
            {
                SelectedPoint = point;
                SelectedView = view;
                StripeElementPoints(drawMode);
            }
            else if (StripeUtility.StripingMethodAlignment)
            {
                SelectedPoint = point;
                SelectedView = view;
                DrawUsingAlignment(drawMode);
            }
        }
    }
}
