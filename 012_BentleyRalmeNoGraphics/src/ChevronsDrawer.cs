/*
 * Draws V-shaped chevrons at regular intervals along a plan linear element so its direction can be
 * seen. Both Draw overloads call EvaluateChevronPoints, which may clip the element to a range,
 * strokes each piece at a fixed step and calls ChevronPoints at each stroke point that reaches the
 * next spacing mark. Each chevron comes back as a three-point line string that the caller draws.
 * The element, line width and scale are set once in the constructor and read on every draw.
 */
using System;
using System.Collections.Generic;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
namespace Bentley.RalmeNo.Graphics
{
    public class ChevronsDrawer
    {
        private LinearElement PlanElement { get; set; }
        private double LineWidth { get; set; }
        private double Scale { get; set; }

        public ChevronsDrawer(LinearElement planElement, double lineWidth, double scale = 1.0)
        {
            PlanElement = planElement;
            LineWidth = lineWidth;
            Scale = scale;
        }

        /// <summary>
        /// Half the line width in model units; with LineWidth 4 and Scale 2 it is 1. It is used as
        /// the chevron arm length and as the unit for the spacing.
        /// </summary>
        private double RectSizeMax
        {
            get { return LineWidth/Scale/2; }
        }
    
        public void Draw(IViewContext viewcontext)
        {
            // NullRange makes EvaluateChevronPoints skip clipping and use the whole element.
            IList<DPoint3d[]> chevronPointsList = EvaluateChevronPoints(DRange3d.NullRange, RectSizeMax);
            if (chevronPointsList.Count > 0)
            {
                foreach (DPoint3d[] chevronPoints in chevronPointsList)
                {
                    viewcontext.DrawGeom.DrawLineString2d(chevronPoints, 0.0);
                }
            }
        }

        public void Draw(IViewport viewport)
        {
            LinearElement planElement = PlanElement;
            // The size comes from the viewport's X scale instead of the Scale given to the
            // constructor.
            double chevronSize = LineWidth / viewport.Scale.X / 2;
            DRange3d range;
            if (null != planElement && viewport.GetRangeInViewportFromRange(planElement.Range, out range))
            {
                // Pad the range by one chevron size on each side, e.g. X 0..100 with size 2
                // becomes -2..102, so the element is clipped a little beyond what
                // GetRangeInViewportFromRange returned.
                range.ExtendX(range.High.X + chevronSize);
                range.ExtendX(range.Low.X - chevronSize);
                range.ExtendY(range.High.Y + chevronSize);
                range.ExtendY(range.Low.Y - chevronSize);
                IList<DPoint3d[]> chevronPointsList = EvaluateChevronPoints(range, chevronSize);
                if (chevronPointsList.Count > 0)
                {
                    foreach (DPoint3d[] chevronPoints in chevronPointsList)
                    {
                        // Index 1 is the tip, which lies on the line; only chevrons whose tip is
                        // inside the padded range in XY are drawn.
                        DPoint3d centerPoint = chevronPoints[1];
                        if (range.ContainsXY(centerPoint))
                        {
                            viewport.ViewDraw.DrawLineString2d(chevronPoints, 0.0);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns an empty list when the element is null or not longer than two steps.
        /// </summary>
        private IList<DPoint3d[]> EvaluateChevronPoints(DRange3d range, double rectSizeMax)
        {
            LinearElement planElement = PlanElement;
            DPoint3d[] chevronPoints = new DPoint3d[3];
            double rectSize = rectSizeMax;
            IList<DPoint3d[]> totalPoints = new List<DPoint3d[]>();

            if (planElement != null)
            {
                // Cap the stroke count at about 500: with Length 10000 and rectSize 2 the ratio is
                // 5000, so the step becomes 20. Arm size and spacing still use rectSizeMax.
                if (planElement.Length / rectSize > 500)
                {
                    rectSize = planElement.Length / 500;
                }
                if (planElement.Length - (rectSize * 2) > 0)
                {
                    List<LinearElement> LinearElements = new List<LinearElement>();

                    if (!range.IsEmpty())
                    {
                        CurveVector overall = planElement.GetCurveVector();

                        CurveVector split = new CurveVector(CurveVector.BoundaryType.Open);
                        CurveVector clip = new CurveVector(CurveVector.BoundaryType.Closed);

                        DPoint3d[] box = new DPoint3d[5];
                        box[0] = range.Low;
                        box[1] = new DPoint3d(range.Low.X, range.High.Y);
                        box[2] = range.High;
                        box[3] = new DPoint3d(range.High.X, range.Low.Y);
                        box[4] = range.Low;
                        clip.Add(CurvePrimitive.CreateLineString(box));
                        // Split the element's curves against the closed rectangle built from the
                        // range corners, collecting the pieces in split.
                        overall.AppendSplitCurvesByRegion(clip, split, null, null);

                        DPoint3d lastPoint = new DPoint3d();
                        CurveVector lastCurveVector = null;

                        // Rejoin the split primitives into continuous pieces: a primitive that
                        // starts within 1E-3 in XY of the previous end extends the current piece,
                        // and a gap closes it as its own LinearElement. The last piece is added
                        // after the loop.
                        foreach (CurvePrimitive cp in split)
                        {
                            cp.GetStartEnd(out DPoint3d startPoint, out DPoint3d endPoint);

                            if (lastCurveVector != null)
                            {
                                if (!lastPoint.IsWithinToleranceXY(startPoint, 1E-3))
                                {
                                    LinearElements.Add(LinearElement.CreateFromCurveVector(lastCurveVector, false));
                                    lastCurveVector = new CurveVector(CurveVector.BoundaryType.Open);
                                }
                            }
                            else
                            {
                                lastCurveVector = new CurveVector(CurveVector.BoundaryType.Open);
                            }
                            lastPoint = endPoint;
                            lastCurveVector.Add(cp);
                        }
                        if (lastCurveVector != null)
                        {
                            LinearElements.Add(LinearElement.CreateFromCurveVector(lastCurveVector, false));
                        }
                    }
                    else
                    {
                        LinearElements.Add(planElement);
                    }

                    foreach (LinearElement singularLine in LinearElements)
                    {
                        if (singularLine != null)
                        {
                            LinearPointCollection points = singularLine.StrokeByStep(rectSize, StrokingByStepMethod.ByChord);

                            double rectStart = rectSizeMax;
                            // When the whole element is shorter than ten steps, the first mark
                            // moves to half its length, e.g. Length 15 with step 2 gives 7.5.
                            if (planElement.Length - (rectSize * 10) < 0)
                            {
                                rectStart = planElement.Length / 2;
                            }
                            List<DPoint3d> TestPoints = new List<DPoint3d>();

                            for (int i = 0; i < points.Count; i++)
                            {
                                LinearPoint point = points.Item(i);
                                TestPoints.Add(point.Coordinates);


                                // A chevron is built at the first stroke point at or past each
                                // mark, and the mark then moves on by eight arm lengths; with
                                // rectSizeMax 2 the marks are 2, 18, 34 and so on.
                                if (point.DistanceAlong >= rectStart)
                                {
                                    chevronPoints = ChevronPoints(point, points.Item(i - 1), rectSizeMax);
                                    totalPoints.Add(chevronPoints);
                                    rectStart = rectStart + (rectSizeMax * 8);
                                }
                            }
                        }
                    }
                }
            }
            return totalPoints;
        }

        /// <summary>
        /// Returns [arm, tip, arm]: the tip is lp, and both arms sit size away from previous on
        /// either side, perpendicular to previous's tangent. The V therefore opens back toward
        /// previous and points in the direction of increasing distance.
        /// </summary>
        public static DPoint3d[] ChevronPoints(LinearPoint lp, LinearPoint previous, double size)
        {
            DPoint3d[] chevronPoints = new DPoint3d[] { default, lp.Coordinates, default };
            DPoint3d start = previous.Coordinates;
            Angle rotationAngle = Angle.FromRadians(previous.TangentDirection + (Math.PI / 2));
            chevronPoints[0] = start + DPoint3d.Polar(size, rotationAngle);
            rotationAngle = Angle.FromRadians(previous.TangentDirection - (Math.PI / 2));
            chevronPoints[2] = start + DPoint3d.Polar(size, rotationAngle);

            return chevronPoints;
        }
    }
}
