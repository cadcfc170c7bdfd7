/*
 * Builds a circle from two reference elements and a through point. ConstructCircle first asks a
 * TLCLTFromAnyToAnyConstructor, through Helpers.CalculateTLCLTThroughPointSolution, for a solution
 * in the sector nearest the through point, and takes its first arc. If that yields no arc, it
 * tries a fallback for elements whose tangents are parallel. GetCircleParalleleElementSolution
 * finds an arc spanning the gap, and ConstructCircle moves its center along the first element's
 * heading to the side given by Side. The fallback then returns a full circle. Either way, the two
 * inherited constrained points are moved to the found arc's ends.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.GeometryNET;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    public class CircleByThroughPoint2ElementsRule : CircleBy2ElementsRule
    {
        public enum EntryTag
        {
            ThruPoint = 0
        }

        #region Constructors
        protected CircleByThroughPoint2ElementsRule()
            : base()
        {
        }
        internal static CircleByThroughPoint2ElementsRule Create()
        {
            return new CircleByThroughPoint2ElementsRule();
        }
        public CircleByThroughPoint2ElementsRule(CivilModel civilModel, LinearEntity2d refElement1, LinearEntity2d refElement2, OptionEntry<CircleSide> side, PointEntry thruPoint, IPointEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
        : base (civilModel, refElement1, refElement2, side, constrainedPointEntity2dFactory)
        {
            // The through point is stored via ShallowCopy under tag 0 before ConstructTargets
            // runs.
            AddEntry(((uint)EntryTag.ThruPoint), thruPoint.ShallowCopy());
            ConstructTargets(factory);
        }
        #endregion
        #region Protected methods
        public PointEntry ThruPoint
        {
            get { return ((PointEntry)(GetEntry(((uint)EntryTag.ThruPoint)))); }
        }

        protected override CircularArc ConstructCircle()
        {
            CircularArc circularArc = null;

            TLCLTFromAnyToAnyConstructor constructor = new TLCLTFromAnyToAnyConstructor(ReferencedElement1.BaseGeometry, ReferencedElement2.BaseGeometry, true);
            // The through point serves both as the near point that picks the sector and as the
            // point handed to the helper.
            constructor.NearPoint = ThruPoint.PointElement.Coordinates;

            TransitionSector sector = constructor.GetNearPointSector();

            LinearElement el = Helpers.CalculateTLCLTThroughPointSolution(constructor, FilletMethod.Curve, sector, ThruPoint.PointElement.Coordinates);

            if(el != null)
            {
                if(el is LinearComplex)
                {
                    circularArc = (el as LinearComplex).GetSubLinearElements()[0] as CircularArc;
                }
                else
                {
                    circularArc = el as CircularArc;
                }
            }

            // Reached when the first construction gives no element or an element that is not a
            // CircularArc.
            if(circularArc == null)
            {
                //check the parallel 2 element cases
                DPoint3d thruPnt = ThruPoint.PointElement.Coordinates;
                circularArc = GetCircleParalleleElementSolution(ReferencedElement1.BaseGeometry, ReferencedElement2.BaseGeometry, thruPnt);
                if (circularArc != null)
                {
                    double radius = circularArc.Radius;
                    // From here thruPnt holds the center of the fallback arc, not the through
                    // point.
                    thruPnt =  circularArc.CenterPoint;

                    double headingFrom = ReferencedElement1.BaseGeometry.StartPoint.TangentDirection;
                    LinearPoint lpOnReference = ReferencedElement1.BaseGeometry.ProjectPointOnPerpendicular(thruPnt);
                    // Station of the center on the first element, counting distance beyond its
                    // ends on the extension; it is the reference for choosing a side.
                    double refKeyStation = lpOnReference.DistanceAlong + lpOnReference.DistanceOnExtension;

                    DPoint3d positiveSolutionCenter = thruPnt;
                    DPoint3d negativeSolutionCenter = thruPnt;
                    DPoint3d expectedCenter = thruPnt;


                    double x, y;
                    // Two candidate centers, each computed at the arc radius from the found
                    // center, one with headingFrom and one with headingFrom + π.
                    BCMath.LocateByDistanceDirection2d(out x, out y, thruPnt.X, thruPnt.Y, radius, headingFrom);
                    positiveSolutionCenter = new DPoint3d(x,y,0);

                    BCMath.LocateByDistanceDirection2d(out x, out y, thruPnt.X, thruPnt.Y, radius, headingFrom + Math.PI);
                    negativeSolutionCenter = new DPoint3d(x, y, 0);

                    LinearPoint lPP = ReferencedElement1.BaseGeometry.ProjectPointOnPerpendicular(positiveSolutionCenter);
                    // The positive candidate's station is compared with the center's. For Right, a
                    // lower station picks the positive candidate, and for Left it picks the
                    // negative one; otherwise the other candidate is taken. Example: if the
                    // positive candidate projects to station 95 and the center to 100, Right gives
                    // the positive center and Left the negative.
                    if (Side.Value == CircleSide.Right)
                    {
                        if (lPP.DistanceOnExtension + lPP.DistanceAlong < refKeyStation)
                            expectedCenter = positiveSolutionCenter;
                        else
                            expectedCenter = negativeSolutionCenter;
                    }
                    else
                    {
                        if (lPP.DistanceOnExtension + lPP.DistanceAlong < refKeyStation)
                            expectedCenter = negativeSolutionCenter;
                        else
                            expectedCenter = positiveSolutionCenter;
                    }

                    // Constrained points are the found arc's ends, moved with the center onto
                    // the full circle returned below.
                    double shiftX = expectedCenter.X - thruPnt.X;
                    double shiftY = expectedCenter.Y - thruPnt.Y;
                    DPoint3d arcStart = circularArc.StartPoint.Coordinates;
                    DPoint3d arcEnd = circularArc.EndPoint.Coordinates;
                    StartPoint.SetCoordinates(new DPoint3d(arcStart.X + shiftX, arcStart.Y + shiftY, arcStart.Z));
                    EndPoint.SetCoordinates(new DPoint3d(arcEnd.X + shiftX, arcEnd.Y + shiftY, arcEnd.Z));
                    // A full circle from angle 0 to 2π around the chosen center, with the fallback
                    // arc's radius.
                    return CircularArc.Create1(expectedCenter, radius, 0, 2 * Math.PI);
                }
            }

            // The main solution's arc ends become the two constrained points; a null result leaves
            // them unchanged.
            if (circularArc != null)
            {
                StartPoint.SetCoordinates(circularArc.StartPoint.Coordinates);
                EndPoint.SetCoordinates(circularArc.EndPoint.Coordinates);    
            }
            
            return circularArc;
        }

        private CircularArc GetCircleParalleleElementSolution(LinearElement startEl, LinearElement endEl, DPoint3d thruPoint)
        {
            LinearElement resultOftThruPoint = null;

            // Both elements are extended by 1000000 at each end, so projections and intersections
            // are not cut off at the original ends.
            LinearElement tmpStartEl = startEl.ExtendOrTrimBegin(1000000);
             tmpStartEl = tmpStartEl.ExtendOrTrimEnd(1000000);
            LinearElement tmpEndEl = endEl.ExtendOrTrimBegin(1000000);
             tmpEndEl = tmpEndEl.ExtendOrTrimEnd(1000000);

            LinearPoint lpStart = tmpStartEl.ProjectPointOnPerpendicular(thruPoint);

            // Line from the through point's foot on the first element to the through point itself,
            // which is then extended both ways; if Create8 gives no line, the method returns null.
            Line lpPerpendicularLine = Line.Create8(lpStart.Coordinates, thruPoint, ComparisonHelpers.POINT_TOLERANCE);
            if (lpPerpendicularLine == null)
            {
                return null;
            }

            lpPerpendicularLine = lpPerpendicularLine.ExtendOrTrimBegin(1000000) as Line;
            lpPerpendicularLine = lpPerpendicularLine.ExtendOrTrimEnd(1000000) as Line;

            // Every crossing of that perpendicular with the extended second element is a candidate
            // for measuring the gap between the elements.
            LinearIntersectionCollection linearIntersectionCollection = lpPerpendicularLine.Intersect(tmpEndEl);

            if(linearIntersectionCollection.Count > 0)
            {
                DVector3d lpPerTanVec = lpStart.TangentVector;
                DVector3d parallelByClockwise = lpPerTanVec;
                double minDistanceOfClockWise = Double.MaxValue;
                double oErr = 0.001;
                for (int i = 0; i < linearIntersectionCollection.Count; i++)
                {
                    DVector3d intersectTanVec = linearIntersectionCollection.Item(i).PointOn2.TangentVector;
                    // For tangents with no Z component the cross product has only a Z part, so a Z
                    // below 0.001 in size marks the second element as parallel to the first at
                    // that crossing.
                    parallelByClockwise = lpPerTanVec.CrossProduct(intersectTanVec);
                    if(parallelByClockwise.X == 0 && parallelByClockwise.Y == 0 && (Math.Abs(parallelByClockwise.Z) < oErr))
                    {
                        DPoint3d intersectPosition =  linearIntersectionCollection.Item(i).PointOn2.Coordinates;
                        double distance = lpStart.Coordinates.Distance(intersectPosition);
                        // The nearest parallel crossing sets the gap; with none,
                        // minDistanceOfClockWise stays at Double.MaxValue.
                        if (distance < minDistanceOfClockWise)
                        {
                            minDistanceOfClockWise = distance;
                        }
                    }
                }

                if (parallelByClockwise.X == 0 && parallelByClockwise.Y == 0 && (Math.Abs(parallelByClockwise.Z) < oErr))
                {
                    double distanceAlongOfStart = tmpStartEl.ProjectPointOnPerpendicular(thruPoint).DistanceAlong;
                    DPoint3d newStartPos = tmpStartEl.GetPointAtDistanceOffset(distanceAlongOfStart, 0.0).Coordinates;

                    double distanceAlongOfEnd = tmpEndEl.ProjectPointOnPerpendicular(thruPoint).DistanceAlong;
                    DPoint3d newEndPos = tmpEndEl.GetPointAtDistanceOffset(distanceAlongOfEnd, 0.0).Coordinates;

                    double startOffsetDistance = tmpStartEl.ProjectPointOnPerpendicular(newEndPos).Offset;
                    double endOffsetDistance = tmpEndEl.ProjectPointOnPerpendicular(newStartPos).Offset;
                    double value0 = 0;
                    double value1 = 0;

                    LinearElement linearResultStart = tmpStartEl.GetOffsetElement(value0);
                    LinearElement linearResultEnd = tmpEndEl.GetOffsetElement(value1);

                    // Half the gap is the radius: two parallel elements 10 apart give a radius of
                    // 5.
                    double resultRadius = minDistanceOfClockWise / 2.0;
                    DPoint3d linePoint0 = linearResultStart.ProjectPointOnPerpendicular(thruPoint).Coordinates;
                    DPoint3d linePoint1 = linearResultEnd.ProjectPointOnPerpendicular(thruPoint).Coordinates;
                    Hand hand = Hand.Left;
                    // Built from the through point's feet on both elements, the half-gap radius
                    // and Hand.Left.
                    resultOftThruPoint
                         = CircularArc.Create4(linePoint0, linePoint1, resultRadius, hand);
                }
            }
            return resultOftThruPoint as CircularArc;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // Adds the through point check to the base checks for both constrained points and
            // elements.
            if (ThruPoint == null)
                report.AddLog(true, this, " : Missing ThruPoint.");
        }
        #endregion
    }
}
