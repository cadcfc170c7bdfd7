/*
 * Builds a 3d linear element by combining a plan alignment with a profile, using the profile's X
 * coordinate as distance along the plan. Constructors run the base setup and then create geometry.
 * ConstructTarget later picks one of four builders, depending on whether the plan has an interval
 * definition and the profile has intervals. Each builder gets a stroked, Z-assigned point
 * collection from GetLinearPointCollection, clips it to a distance range and turns it into a
 * LineString3d. The interval builders join one line string per usable interval into a
 * LinearComplex, and all four return null when nothing usable comes out.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.CadSystem.Interfaces.Dgn;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Formatting.Quantities;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Computes a 3d linear element from a plan alignment and a profile.
    /// </summary>
    public class LinEnt3dByPlanProfileRule : BaseLinEnt3dByPlanProfileRule
        {
        /// <summary>
        /// constructor for <see cref="LinEnt3dByPlanProfileRule"/>
        /// </summary>
        protected LinEnt3dByPlanProfileRule () { }

        /// <summary>
        /// Uses the protected parameterless constructor, so the returned rule references nothing
        /// and CreateGeometry is not run.
        /// </summary>
        internal static LinEnt3dByPlanProfileRule Create()
            {
            return new LinEnt3dByPlanProfileRule ();
            }

        /// <summary>
        /// Constructor that takes a horizontal alignment and vertical alignment in which the vertical alignment 
        /// uses the settings from the parent's existing settings.
        /// </summary>
        public LinEnt3dByPlanProfileRule (CivilModel civilModel, LinearEntity2dInPlan refLinearEntity2dInPlan, ProfileEntity referenceProfile, ILinearEntity3dFactory factory) : base (civilModel, refLinearEntity2dInPlan, referenceProfile, false)
            {
            // C# runs the base constructor first, so the references and settings passed to it are
            // in place when CreateGeometry builds from the factory.
            CreateGeometry (factory, true);
            }
		
		/// <summary>
        /// Constructor that takes a horizontal alignment and vertical alignment in which the vertical alignment 
        /// has its own stroking parameters.
        /// </summary>
        protected LinEnt3dByPlanProfileRule (CivilModel civilModel, LinearEntity2dInPlan refLinearEntity2dInPlan, ProfileEntity referenceProfile, bool useReferenceStroking) : base (civilModel, refLinearEntity2dInPlan, referenceProfile, useReferenceStroking)
            {
            }
		
        /// <summary>
        /// Constructor that takes a horizontal alignment and vertical alignment in which the vertical alignment 
        /// has its own stroking parameters.
        /// </summary>
        public LinEnt3dByPlanProfileRule (CivilModel civilModel, LinearEntity2dInPlan refLinearEntity2dInPlan, ProfileEntity referenceProfile, OptionEntry<StrokingByStepMethod> stepStrokeMethod, double linearStroking, double curveStroking, double profileStroking, ILinearEntity3dFactory factory) : 
            base (civilModel, refLinearEntity2dInPlan, referenceProfile, stepStrokeMethod, linearStroking, curveStroking, profileStroking)
            {
            // The base receives the explicit step method and stroking distances before geometry is
            // created, and CreateGeometry gets false here where the first public constructor
            // passes true.
            CreateGeometry (factory, false);
            }

        /// <summary>
        /// Constructor that takes a horizontal alignment and vertical alignment in which the vertical alignment 
        /// has its own stroking parameters and the parent has a template defined.
        /// </summary>
        public LinEnt3dByPlanProfileRule (CivilModel civilModel, LinearEntity2dInPlan refLinearEntity2dInPlan, ProfileEntity referenceProfile, OptionEntry<StrokingByStepMethod> stepStrokeMethod, double linearStroking, double curveStroking, double profileStroking, LinearEntity3d template) : 
            base (civilModel, refLinearEntity2dInPlan, referenceProfile, stepStrokeMethod, linearStroking, curveStroking, profileStroking)
            {
            // Builds geometry from an existing LinearEntity3d template instead of a factory, after
            // the base has stored the explicit stroking values.
            CreateGeometry (template, false);
            }

        /// <summary>
        /// Produces a linear element when the base plan has no intervals and the referencing profile has no profile intervals.
        /// </summary>
        public override LinearElement BaseGeometry ()
            {
            // Strokes the rule's own CompoundElement rather than a new compound built from the
            // references as the interval builders do; the collection comes back already clipped to
            // the profile's distance range.
            LinearPointCollection pointCollection = GetLinearPointCollection (CompoundElement);

            // Null or empty means nothing to draw, and the caller gets null rather than an empty
            // line string.
            if ( null == pointCollection || 0 == pointCollection.Count )
                return null;

            return LineString3d.Create1 (pointCollection.GetVertices (), ComparisonHelpers.POINT_TOLERANCE);
            }

        /// <summary>
        /// Produces a linear element when the referencing plan has horizontal intervals and the referencing profile has no profile intervals.
        /// </summary>
        public LinearElement BaseGeometryWithPlanIntervals ()
            {
            List<LineString3d> lineStrings = new List<LineString3d> ();
            // The compound is built from the reference plan's and profile's base geometry, so the
            // interval parameters taken from that same plan geometry below line up with the
            // stroked collection.
            CompoundElement compoundElementRef = new CompoundElement (ReferenceLinearEntity2dInPlan.BaseGeometry, ReferenceProfileEntityBaseGeometry);
            foreach (LinearElement planInterval in ReferenceLinearEntity2dInPlan.GetIntervalGeometry ())
                {
                // Re-stroked for every interval because SetRangeByParam below trims the
                // collection, which would leave it unusable for the next interval.
                LinearPointCollection pointCollection = GetLinearPointCollection (compoundElementRef);
                // Interval ends are projected perpendicularly onto the full base plan, which turns
                // them into parameters on the same geometry the collection was stroked from.
                LinearPoint startPlanPoint = ReferenceLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular (planInterval.StartPoint.Coordinates);
                LinearPoint endPlanPoint = ReferenceLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular (planInterval.EndPoint.Coordinates);

                // Inserting the exact end points first makes the trimmed range begin and end on
                // the interval boundaries rather than on the nearest stroke points.
                pointCollection.InsertPoint (startPlanPoint.Coordinates, true);
                pointCollection.InsertPoint (endPlanPoint.Coordinates, true);
                pointCollection.SetRangeByParam (startPlanPoint.Parameter, endPlanPoint.Parameter);
                // Removes points that the insertions placed within tolerance of existing stroke
                // points.
                pointCollection.RemoveDuplicates (Helpers.DefaultPointToPointTolerance);
                // A range left with one point or fewer, such as a zero-length interval, cannot
                // form a line and is skipped.
                if (pointCollection.Count > 1)
                    {
                    LineString3d lnString = LineString3d.Create1 (pointCollection.GetVertices (), ComparisonHelpers.POINT_TOLERANCE);
                    // A null line string is dropped, so an interval can vanish from the result
                    // without any error.
                    if (null != lnString)
                        lineStrings.Add (lnString);
                    }
                }
            // Only intervals that produced a line string are joined; if none did, the method
            // returns null.
            if (lineStrings.Count > 0)
                {
                LinearElement[] lnEl = lineStrings.ToArray ();
                return new LinearComplex (lnEl);
                }

            return null;
            }

        /// <summary>
        /// Produces a linear element when the referencing profile has profile intervals and the referencing plan has no horizontal intervals.
        /// </summary>
        public LinearElement BaseGeometryWithProfileIntervals ()
            {
            List<LineString3d> lineStrings = new List<LineString3d> ();
            CompoundElement compoundElementRef = new CompoundElement (ReferenceLinearEntity2dInPlan.BaseGeometry, ReferenceProfileEntityBaseGeometry);
            // Profile interval ends are in profile coordinates, so their X values serve as
            // distances along the plan with zero offset. Example: an interval from X=40 to X=120
            // becomes the plan points at distance 40 and 120.
            foreach (LinearElement profileInterval in ReferenceProfileEntityIntervalGeometry)
                {
                // A fresh collection is made for each interval for the same reason as in the
                // plan-interval builder.
                LinearPointCollection pointCollection = GetLinearPointCollection (compoundElementRef);
                LinearPoint startPlanPoint = ReferenceLinearEntity2dInPlan.BaseGeometry.GetPointAtDistanceOffset (profileInterval.StartPoint.Coordinates.X, 0);
                LinearPoint endPlanPoint = ReferenceLinearEntity2dInPlan.BaseGeometry.GetPointAtDistanceOffset (profileInterval.EndPoint.Coordinates.X, 0);

                pointCollection.InsertPoint (startPlanPoint.Coordinates, true);
                pointCollection.InsertPoint (endPlanPoint.Coordinates, true);
                pointCollection.SetRangeByParam (startPlanPoint.Parameter, endPlanPoint.Parameter);
                // Clears duplicates that the two inserted interval ends created next to stroke
                // points.
                pointCollection.RemoveDuplicates (Helpers.DefaultPointToPointTolerance);
                if (pointCollection.Count > 1)
                    {
                    LineString3d lnString = LineString3d.Create1 (pointCollection.GetVertices (), ComparisonHelpers.POINT_TOLERANCE);
                    if (null != lnString)
                        lineStrings.Add (lnString);
                    }
                }
            // If every interval was too short or failed, the caller gets null instead of an empty
            // complex.
            if (lineStrings.Count > 0)
                {
                LinearElement[] lnEl = lineStrings.ToArray ();
                return new LinearComplex (lnEl);
                }

            return null;
            }

        /// <summary>
        /// Produces a linear element when the referencing profile has profile intervals and the referencing plan has horizontal intervals.
        /// </summary>
        public LinearElement BaseGeometryWithPlanAndProfileIntervals ()
            {
            List<LineString3d> lineStrings = new List<LineString3d> ();
            CompoundElement compoundElementRef = new CompoundElement (ReferenceLinearEntity2dInPlan.BaseGeometry, ReferenceProfileEntityBaseGeometry);
            // Each plan interval is paired with each profile interval, and one line string is
            // produced for every pair that overlaps along the plan.
            foreach (LinearElement planInterval in ReferenceLinearEntity2dInPlan.GetIntervalGeometry ())
                {
                LinearPoint startRefPlanPoint = ReferenceLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular (planInterval.StartPoint.Coordinates);
                LinearPoint endRefPlanPoint = ReferenceLinearEntity2dInPlan.BaseGeometry.ProjectPointOnPerpendicular (planInterval.EndPoint.Coordinates);
                LinearPoint overlapStartPlanPoint = startRefPlanPoint;
                foreach (LinearElement profileInterval in ReferenceProfileEntityIntervalGeometry)
                    {
                    LinearPointCollection pointCollection = GetLinearPointCollection (compoundElementRef);
                    // The end is reset to the plan interval's end for each profile interval before
                    // clipping.
                    LinearPoint overlapEndPlanPoint = endRefPlanPoint;
                    // Profile X values become plan distances here, so both intervals can be
                    // compared by DistanceAlong.
                    LinearPoint startPrfPlanPoint = ReferenceLinearEntity2dInPlan.BaseGeometry.GetPointAtDistanceOffset (profileInterval.StartPoint.Coordinates.X, 0);
                    LinearPoint endPrfPlanPoint = ReferenceLinearEntity2dInPlan.BaseGeometry.GetPointAtDistanceOffset (profileInterval.EndPoint.Coordinates.X, 0);
                    //If intervals do not overlap skip new line
                    if (endPrfPlanPoint.DistanceAlong < overlapStartPlanPoint.DistanceAlong || startPrfPlanPoint.DistanceAlong > overlapEndPlanPoint.DistanceAlong)
                        continue;

                    // The overlap is the later start and the earlier end of the two intervals.
                    // Example: plan interval 100 to 300 and profile interval 250 to 400 give 250
                    // to 300, while a profile interval 0 to 50 fails the test above and is
                    // skipped.
                    if (startPrfPlanPoint.DistanceAlong > overlapStartPlanPoint.DistanceAlong)
                        overlapStartPlanPoint = startPrfPlanPoint;
                    if (endPrfPlanPoint.DistanceAlong < overlapEndPlanPoint.DistanceAlong)
                        overlapEndPlanPoint = endPrfPlanPoint;

                    // Inserting the overlap ends makes the trimmed line start and stop exactly on
                    // them.
                    pointCollection.InsertPoint (overlapStartPlanPoint.Coordinates, true);
                    pointCollection.InsertPoint (overlapEndPlanPoint.Coordinates, true);
                    pointCollection.SetRangeByParam (overlapStartPlanPoint.Parameter, overlapEndPlanPoint.Parameter);
                    pointCollection.RemoveDuplicates (Helpers.DefaultPointToPointTolerance);
                    if (pointCollection.Count > 1)
                        {
                        LineString3d lnString = LineString3d.Create1 (pointCollection.GetVertices (), ComparisonHelpers.POINT_TOLERANCE);
                        if (null != lnString)
                            lineStrings.Add (lnString);
                        }
                    }
                }
            // Returns null when no pair overlapped with at least two points.
            if (lineStrings.Count > 0)
                {
                LinearElement[] lnEl = lineStrings.ToArray ();
                return new LinearComplex (lnEl);
                }

            return null;
            }

        /// <summary>
        /// Gets a linear point collection from the input compound element.
        /// </summary>
        public override LinearPointCollection GetLinearPointCollection (CompoundElement compound)
            {
            LinearPointCollection lpc = null;
            if (null == compound)
                return null;


            // Stroking passes are chained: each later pass is given the result of the earlier
            // ones, so positive step, chord and profile distances all contribute to one
            // collection.
            if (EffectiveLinearStroking > 0)
                lpc = compound.StrokeByStep (EffectiveLinearStroking, EffectiveStrokingByStepMethodOption);
            if (EffectiveCurveStroking > 0)
                lpc = compound.StrokeByChord (EffectiveCurveStroking, lpc);
            if (EffectiveProfileStroking > 0)
                lpc = compound.StrokeByProfileChord (EffectiveProfileStroking, lpc);

            // When all three distances are zero or negative, no pass ran, and a profile-chord
            // stroke with that distance is used as the fallback.
            if (null == lpc)
                lpc = compound.StrokeByProfileChord (EffectiveProfileStroking);

            // Assigns heights from the compound to the stroked points.
            compound.SetPointsZ (lpc);

            lpc.RemoveDuplicates (Helpers.DefaultPointToPointTolerance);

            // The range defaults to the full plan length and narrows to the profile's start and
            // end X when those differ from 0 and the plan length by more than the distance
            // tolerance. Example: plan length 500 and a profile from X=20 to X=480 give chainages
            // 20 to 480, while a profile starting at X=0 keeps 0.
            double startChainage = 0.0;
            double endChainage = compound.PlanDefinition.Length;
            if (!ComparisonHelpers.DistancesNearEqual (0, compound.ProfileDefinition.StartPoint.Coordinates.X))
                startChainage = compound.ProfileDefinition.StartPoint.Coordinates.X;
            if (!ComparisonHelpers.DistancesNearEqual (compound.PlanDefinition.Length, compound.ProfileDefinition.EndPoint.Coordinates.X))
                endChainage = compound.ProfileDefinition.EndPoint.Coordinates.X;

            LinearPoint startPt = compound.PlanDefinition.GetPointAtDistanceOffset (startChainage, 0);
            LinearPoint endPt = compound.PlanDefinition.GetPointAtDistanceOffset (endChainage, 0);

            // Inserting the exact range ends makes the trimmed collection start and end at the
            // profile's limits.
            lpc.InsertPoint (startPt.Coordinates, true);
            lpc.InsertPoint (endPt.Coordinates, true);

            // Drops the stroke points that lie outside the chosen chainage range.
            lpc.SetRangeByParam (startPt.Parameter, endPt.Parameter);

            lpc.RemoveDuplicates (Helpers.DefaultPointToPointTolerance);
            // Z is set again because the two inserted points came from the plan definition after
            // the first height pass.
            compound.SetPointsZ (lpc);

            return lpc;
            }


        /// <summary>
        /// Constructs the target object.
        /// </summary>
        protected override LinearElement ConstructTarget ()
            {
            // Without profile geometry there is nothing to supply heights, so no target is built.
            if (null == ReferenceProfileEntityGeometry)
                return null;
            //Handles horizontal interval as well as Profile interval.
            if (null != ReferenceLinearEntity2dInPlan.IntervalDefinition && ReferenceProfileHasIntervals)
                return BaseGeometryWithPlanAndProfileIntervals ();
            // Plan intervals only.
            if (null != ReferenceLinearEntity2dInPlan.IntervalDefinition)
                return BaseGeometryWithPlanIntervals ();
            // Profile intervals only.
            if (ReferenceProfileHasIntervals)
                return BaseGeometryWithProfileIntervals ();
            // Neither has intervals, so the whole clipped alignment becomes one line string.
            return BaseGeometry ();
            }
        }
    }
