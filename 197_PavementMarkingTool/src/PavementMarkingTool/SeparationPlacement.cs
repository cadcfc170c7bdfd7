/*
 * Places separation stripes across the gap between two previously picked elements held on
 * Program.fdotpmt, along a span the user marks with two data points. Each element may be a line,
 * an arc or a complex string. The midpoints of the segments joining matching ends of the two
 * elements define a center line, and both user points are projected onto it. Stripes are spaced
 * along the projected segment at the configured spacing, and each runs between the points where a
 * turned throat line through its station meets the first and the second element. Dynamics previews
 * that layout as the cursor moves, and the second data point draws it, adds it to the model and
 * tags it.
 */
using Bentley.Interop.MicroStationDGN;
using System;

namespace PavementMarkingTool
{
    /// <summary>
    /// Primitive command driven by the host: Start, then DataPoint twice with Dynamics in between;
    /// Reset ends the command.
    /// </summary>
    public class SeparationPlacement : IPrimitiveCommandEvents
    {
        /// <summary>
        /// 0 until the first data point is taken, then 1; it is not set back after stripes are
        /// placed, so later data points keep measuring from the same StartPoint.
        /// </summary>
        private int PointCount { get; set; }
        /// <summary>
        /// The first data point; every preview and placement measures from its projection onto the
        /// center line.
        /// </summary>
        private Bentley.Interop.MicroStationDGN.Point3d StartPoint { get; set; }

        private Element FirstElement
        {
            get
            {
                return Program.fdotpmt.separation_firstline;
            }
        }
        private Element SecondElement
        {
            get
            {
                return Program.fdotpmt.separation_secondline;
            }
        }
        public void Keyin(string Keyin)
        {
        }

        public void DataPoint(ref Point3d Point, View View)
        {
            // The first click only records the start and turns on dynamics so Dynamics can
            // preview; any later click draws in normal mode, which is the only mode that adds
            // stripes to the model.
            if (PointCount == 0)
            {
                PointCount = 1;
                StartPoint = Point;
                Program.microstation.ShowPrompt("Select Second Point");
                Program.microstation.CommandState.StartDynamics();
            }
            else
            {
                DrawStripesBetweenElements(ref Point, View, MsdDrawingMode.msdDrawingModeNormal);
                ElementUtility.RemoveAllHighlightsFromDrawing();
            }
        }

        /// <summary>
        /// Ends the command: clears highlights left in the drawing and returns to the default
        /// command.
        /// </summary>
        public void Reset()
        {
            ElementUtility.RemoveAllHighlightsFromDrawing();
            Program.microstation.CommandState.StartDefaultCommand();
        }

        public void Cleanup()
        {
        }

        /// <summary>
        /// Called as the cursor moves after StartDynamics; the host's draw mode is passed through,
        /// so stripes are only shown, because the add step in DrawStripesBetweenElements runs in
        /// normal mode alone.
        /// </summary>
        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            DrawStripesBetweenElements(ref Point, View, DrawMode);
        }

        public void Start()
        {
            PointCount = 0;
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand("Draw Stripes");
            Program.microstation.ShowPrompt("Select First Point");
        }

        /// <summary>
        /// Start point of the first element, read through the interface that matches
        /// firstelementtype; any type other than line or arc is read as a complex string.
        /// </summary>
        private Point3d P0
        {
            get
            {
                if (Program.fdotpmt.firstelementtype == mainuserform.ElementType.line)
                {
                    return Program.fdotpmt.separation_firstline.AsLineElement().StartPoint;
                }
                else if (Program.fdotpmt.firstelementtype == mainuserform.ElementType.arc)
                {
                    return Program.fdotpmt.separation_firstline.AsArcElement().AsChainableElement().StartPoint;
                }
                else
                {
                    return Program.fdotpmt.separation_firstline.AsComplexStringElement().StartPoint;
                }
            }
        }

        /// <summary>
        /// End point of the first element, chosen by type the same way as P0.
        /// </summary>
        private Point3d P1
        {
            get
            {
                if (Program.fdotpmt.firstelementtype == mainuserform.ElementType.line)
                {
                    return Program.fdotpmt.separation_firstline.AsLineElement().EndPoint;
                }
                else if (Program.fdotpmt.firstelementtype == mainuserform.ElementType.arc)
                {
                    return Program.fdotpmt.separation_firstline.AsArcElement().AsChainableElement().EndPoint;
                }
                else
                {
                    return Program.fdotpmt.separation_firstline.AsComplexStringElement().EndPoint;
                }
            }
        }

        /// <summary>
        /// Start point of the second element, chosen by secondelementtype.
        /// </summary>
        private Point3d P2
        {
            get
            {
                if (Program.fdotpmt.secondelementtype == mainuserform.ElementType.line)
                {
                    return Program.fdotpmt.separation_secondline.AsLineElement().StartPoint;
                }
                else if (Program.fdotpmt.secondelementtype == mainuserform.ElementType.arc)
                {
                    return Program.fdotpmt.separation_secondline.AsArcElement().AsChainableElement().StartPoint;
                }
                else
                {
                    return Program.fdotpmt.separation_secondline.AsComplexStringElement().StartPoint;
                }
            }
        }

        /// <summary>
        /// End point of the second element, chosen by secondelementtype.
        /// </summary>
        private Point3d P3
        {
            get
            {
                if (Program.fdotpmt.secondelementtype == mainuserform.ElementType.line)
                {
                    return Program.fdotpmt.separation_secondline.AsLineElement().EndPoint;
                }
                else if (Program.fdotpmt.secondelementtype == mainuserform.ElementType.arc)
                {
                    return Program.fdotpmt.separation_secondline.AsArcElement().AsChainableElement().EndPoint;
                }
                else
                {
                    return Program.fdotpmt.separation_secondline.AsComplexStringElement().EndPoint;
                }
            }
        }

        /// <summary>
        /// True when the first element's start lies nearer the second element's start than its end,
        /// so P0 pairs with P2 and P1 with P3; otherwise the pairs are P0-P3 and P1-P2. Example:
        /// first (0,0)-(100,0), second (0,10)-(100,10): 10 is less than about 100.5, so true.
        /// </summary>
        private bool SeparationLinesHaveSameDirection
        {
            get
            {
                Point3d p0 = P0;
                Point3d p1 = P1;
                Point3d p2 = P2;
                Point3d p3 = P3;
                return Program.microstation.Point3dDistance(ref p0, ref p2) < Program.microstation.Point3dDistance(ref p0, ref p3);
            }
        }

        private LineElement EntranceLine
        {
            get
            {
                Point3d p0 = P0;
                Point3d p3 = P3;
                var line = Program.microstation.CreateLineElement2(null, ref p0, ref p3);
                if (SeparationLinesHaveSameDirection)
                {
                    Point3d p2 = P2;
                    line = Program.microstation.CreateLineElement2(null, ref p0, ref p2);
                }
                return line;
            }
        }
        private LineElement ExitLine
        {
            get
            {
                Point3d p1 = P1;
                Point3d p2 = P2;
                var line = Program.microstation.CreateLineElement2(null, ref p1, ref p2);
                if (SeparationLinesHaveSameDirection)
                {
                    Point3d p3 = P3;
                    line = Program.microstation.CreateLineElement2(null, ref p1, ref p3);
                }
                return line;
            }
        }
        /// <summary>
        /// Midpoint of the segment from P0 to its paired end of the second element; in the example
        /// above that segment is (0,0)-(0,10), giving (0,5).
        /// </summary>
        private Point3d Sp
        {
            get
            {
                Point3d p0 = P0;
                Point3d p3 = P3;
                var entranceLine = Program.microstation.CreateLineElement2(null, ref p0, ref p3);
                if (SeparationLinesHaveSameDirection)
                {
                    Point3d p2 = P2;
                    entranceLine = Program.microstation.CreateLineElement2(null, ref p0, ref p2);
                }
                return entranceLine.PointAtDistance(entranceLine.Length * 0.5);
            }
        }
        /// <summary>
        /// Midpoint of the segment from P1 to its paired end of the second element; in the example,
        /// (100,0)-(100,10) gives (100,5).
        /// </summary>
        private Point3d Ep
        {
            get
            {
                Point3d p1 = P1;
                Point3d p2 = P2;
                var exitLine = Program.microstation.CreateLineElement2(null, ref p1, ref p2);
                if (SeparationLinesHaveSameDirection)
                {
                    Point3d p3 = P3;
                    exitLine = Program.microstation.CreateLineElement2(null, ref p1, ref p3);
                }
                return exitLine.PointAtDistance(exitLine.Length * 0.5);
            }
        }

        /// <summary>
        /// Reread from user settings on each access; text that does not parse gives 0, which makes
        /// DrawStripesBetweenElements draw nothing.
        /// </summary>
        private double SeparationSpacing
        {
            get
            {
                double spacing;
                return double.TryParse(Properties.Settings.Default.userSeparationSpacing, out spacing) ? spacing : 0;
            }
        }
        /// <summary>
        /// The setting is in degrees and is returned in radians; unparsable text counts as 0.
        /// Example: 30 gives π·30/180 ≈ 0.5236.
        /// </summary>
        private double RotationAngle
        {
            get
            {
                double angle;
                if (!double.TryParse(Properties.Settings.Default.userSeparationAngle, out angle)) { angle = 0.0; }
                return Math.PI * angle / 180.0;
            }
        }        
        
        /// <summary>
        /// Line from Sp to Ep, rebuilt on each access from the current elements; with the example
        /// ends this is (0,5)-(100,5).
        /// </summary>
        private LineElement FullCenterLine
        {
            get
            {
                Point3d sp = Sp;
                Point3d ep = Ep;
                return Program.microstation.CreateLineElement2(null, ref sp, ref ep);
            }
        }

        

        /// <summary>
        /// Finds where a line through point, turned by the configured angle, meets
        /// interceptElement; the Intercept type does the actual intersection for the given element
        /// type.
        /// </summary>
        private Point3d GetLineIntercept(Point3d point, Element interceptElement, LineElement centerLine, mainuserform.ElementType elementType)
        {
            Point3d v0 = centerLine.StartPoint;
            Point3d v1 = centerLine.EndPoint;
            // With the "Fixed" separation type the chord is flattened to the X direction, e.g.
            // centerLine (0,0)-(10,5) is treated as (0,0)-(10,0).
            if (Properties.Settings.Default.userSeparationType == "Fixed")
            {
                v1.Y = v0.Y;
            }
            Point3d zVector = Program.microstation.Point3dFromXYZ(0, 0, 0);
            // zVector is the unit Z direction, so the cross product is a perpendicular in the
            // XY plane. The rotation that follows sets the final angle.
            zVector.Z = zVector.Z + 1;

            Point3d chordVector = Program.microstation.Point3dSubtract(ref v0, ref v1);
            Point3d perpVector = Program.microstation.Point3dCrossProduct(ref chordVector, ref zVector);
            // The perpendicular is as long as the chord, so before turning, the throat line
            // reaches 10000 chord lengths to each side of point.
            Point3d throatLineFirstPoint = Program.microstation.Point3dAddScaled(ref point , ref perpVector, 10000);
            Point3d throatLineSecondPoint = Program.microstation.Point3dAddScaled(ref point, ref perpVector, -10000);
            var throatLine = Program.microstation.CreateLineElement2(null, ref throatLineFirstPoint, ref throatLineSecondPoint);
            // throatLineElement is the same element object as throatLine, so the transform below
            // changes the line handed to Intercept.
            LineElement throatLineElement = throatLine;
            Point3d zAxis = Program.microstation.Point3dFromXYZ(0, 0, 1);
            // Turns about a vertical axis through point by π/2 plus RotationAngle; point is the
            // fixed point, so the line still passes through the stripe station.
            Matrix3d rotation = Program.microstation.Matrix3dFromVectorAndRotationAngle(ref zAxis, Math.PI / 2 + RotationAngle);
            Transform3d t = Program.microstation.Transform3dFromMatrix3dAndFixedPoint3d(ref rotation, ref point);
            throatLineElement.Transform(ref t);

            var i = new Intercept(interceptElement, throatLine, point, elementType);
            return i.Point;
        }

        /// <summary>
        /// Level for new stripes: the layer of the current pay item's attributes when
        /// Program.iStripe is set, else the level named "Default".
        /// </summary>
        private string StripeLevel
        {
            get
            {
                if (Program.iStripe != null)
                {
                    return Program.iStripe.PavementPayItem.attributes.Layer;
                }
                return "Default";
            }
        }

        /// <summary>
        /// Shared by Dynamics and DataPoint, with DrawMode deciding whether stripes are only drawn
        /// or also stored. Any exception is logged and the pass abandoned, so the command keeps
        /// running.
        /// </summary>
        private void DrawStripesBetweenElements(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
            try
            {
                var centerLine = FullCenterLine;
                Point3d startPoint = StartPoint;
                Matrix3d identity = Program.microstation.Matrix3dIdentity();
                // Both points are dropped perpendicularly onto the center line; a fresh identity
                // matrix is passed to each call because the argument is by reference.
                var startProj = centerLine.ProjectPointOnPerpendicular(ref startPoint, ref identity);
                identity = Program.microstation.Matrix3dIdentity();
                var endProj = centerLine.ProjectPointOnPerpendicular(ref Point, ref identity);

                // Projected ends go to settings with one decimal each, e.g. "12.3, 45.0, 0.0", on
                // every dynamics pass as well, so they follow the cursor.
                Properties.Settings.Default.userSeparationStartPoint = $"{startProj.X:F1}, {startProj.Y:F1}, {startProj.Z:F1}";
                Properties.Settings.Default.userSeparationEndPoint = $"{endProj.X:F1}, {endProj.Y:F1}, {endProj.Z:F1}";

                var line = Program.microstation.CreateLineElement2(null, ref startProj, ref endProj);

                // A new graphic group number is taken only for real placement, so all stripes of
                // one placement share it; previews use 0 and consume no numbers.
                int graphicGroup = 0;
                if (DrawMode == MsdDrawingMode.msdDrawingModeNormal)
                {
                    graphicGroup = Program.microstation.UpdateGraphicGroupNumber();
                }
                System.Console.WriteLine($"SeparationSpacing = {SeparationSpacing}");
                // Guards the division below, so zero or unparsable spacing draws nothing.
                if (Math.Abs(SeparationSpacing) < 0.0001) { return; }
                // Example: length 25 and spacing 10 give 2 stripes, at 10 and 20; the first stripe
                // sits one spacing from the start, and none is placed at the start point.
                double numStripes = Math.Floor(line.Length / SeparationSpacing);
                double separationDistance = SeparationSpacing;
                for (int i = 0; i < numStripes; ++i)
                {
                    if (separationDistance <= line.Length)
                    {
                        var stripeStart = line.PointAtDistance(separationDistance);
                        // Each stripe runs from its intercept with the first element to its
                        // intercept with the second, both found from the same station on the
                        // projected line.
                        var separationLineStart = GetLineIntercept(stripeStart, Program.fdotpmt.separation_firstline, line, Program.fdotpmt.firstelementtype);
                        var separationLineEnd = GetLineIntercept(stripeStart, Program.fdotpmt.separation_secondline, line, Program.fdotpmt.secondelementtype);
                        var seperationLine = Program.microstation.CreateLineElement2(null, ref separationLineStart, ref separationLineEnd);
                        // A stripe shorter than 0.0001 is skipped, and the distance still
                        // advances, so later turns of the loop move on to the next point.
                        if (seperationLine.Length >= 0.0001)
                        {
                            seperationLine.Level = Levels.LevelFromName(StripeLevel);
                            seperationLine.Redraw(DrawMode);

                            // Only normal mode writes: the stripe is added, then given the graphic
                            // group and rewritten so the group is stored, then tagged with the
                            // "inside" pay item type.
                            if (DrawMode == MsdDrawingMode.msdDrawingModeNormal)
                            {
                                Program.microstation.ActiveModelReference.AddElement(seperationLine);
                                seperationLine.GraphicGroup = graphicGroup;
                                seperationLine.Rewrite();

                                var itemType = new PayItemItemTypes("inside");
                                itemType.Attach(seperationLine);
                            }
                        }
                        separationDistance += SeparationSpacing;
                    }
                }
            }
            catch (Exception ex) { Program.LogEx(ex); return; }
        }
    }
}
