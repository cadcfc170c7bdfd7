/*
 * Builds a target profile for a reference linear element from a 3D reference point, a slope and a
 * delta Z, where profile X is distance along the element and profile Y is elevation.
 * ConstructTarget picks one of two paths: the Centroid selection option gives a single flat line,
 * and every other option samples points along the extended interval geometry and gives each one an
 * elevation. The sampled path computes that elevation in one of two ways: radially from the
 * reference point in plan, or by distance along the element from the reference point's
 * perpendicular projection. Both paths end by shifting the profile along X by the offset the
 * helper reports between the base geometry and the extended geometry. The option setters only
 * replace the stored entries, and nothing here rebuilds the geometry.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using LinearGeometry = Bentley.RalmeNo.LinearGeometry;
using Regression = Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Solids;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// PROVISIONAL! DON'T REFERENCE THIS CLASS.
    /// </summary>
    public class ProfileByPnt3dSlopeRule : BaseProfileByPnt3dSlopeRule
    {
        /// <summary>
        /// These defaults stay in effect for instances made through the protected constructor or
        /// Create, which never assign the options.
        /// </summary>
        private OptionEntry<PointSelectionOption>  m_pointSelection   = new OptionEntry<PointSelectionOption>(PointSelectionOption.DensifyGeometry);
        private OptionEntry<PointProjectionOption> m_pointProjection  = new OptionEntry<PointProjectionOption>(PointProjectionOption.Radial);
        private OptionEntry<ProfileAdjustment>     m_profileAdjustment = new OptionEntry<ProfileAdjustment>(ProfileAdjustment.None);

        /// <summary>.</summary>
        protected ProfileByPnt3dSlopeRule()
        {
        }

        /// <summary>.</summary>
        internal static ProfileByPnt3dSlopeRule Create()
        {
             // Returns an instance with the default options, and builds no geometry here.
             return new ProfileByPnt3dSlopeRule();
        }

        /// <summary>.</summary>
        public ProfileByPnt3dSlopeRule(
            CivilModel    civilModel,
            PointEntity3d referencePoint,
            LinearEntity2d referenceLinear,
            OptionEntry<PointSelectionOption> pointSelection,
            OptionEntry<PointProjectionOption> pointprojection,
            OptionEntry<ProfileAdjustment> profileAdjustment,
            SlopeEntry slope,
            DeltaZEntry deltaZ,
            BaseProfileEntityFactory factory)
        :   base(civilModel, referencePoint, referenceLinear, slope, deltaZ)
        {
            // The options are stored before CreateGeometry runs, so any construction it triggers
            // reads the caller's options and not the field defaults.
            m_pointSelection   = pointSelection;
            m_pointProjection  = pointprojection;
            m_profileAdjustment = profileAdjustment;

            // Now we are ready to create geometry.
            CreateGeometry(factory, false);
        }

        /// <summary>.</summary>
        public OptionEntry<PointSelectionOption> PointSelection
        {
            get { return m_pointSelection; }
            set { m_pointSelection = value; }
        }

        /// <summary>.</summary>
        public OptionEntry<PointProjectionOption> PointProjection
        {
            get { return m_pointProjection; }
            set { m_pointProjection = value; }
        }

        /// <summary>.</summary>
        public OptionEntry<ProfileAdjustment> ProfileAdjustmentOption
        {
            get { return m_profileAdjustment; }
            set { m_profileAdjustment = value; }
        }

        /// <summary>.</summary>
        public void SetPointSelection(OptionEntry<PointSelectionOption> pointSelection)
        {
            m_pointSelection  = pointSelection;
        }

        /// <summary>.</summary>
        public void SetProfileAdjustment(OptionEntry<ProfileAdjustment> profileAdjustment)
        {
            m_profileAdjustment = profileAdjustment;
        }

        /// <summary>.</summary>
        public void SetPointProjection(OptionEntry<PointProjectionOption> pointProjection)
        {
            m_pointProjection = pointProjection;
        }

        /// <summary>.</summary>
        protected override ProfileElement ConstructTarget(
            bool closedPlanGeometry,
            double profileSpaceRange)
        {
            // Only Centroid takes the flat-line path, and every other selection option samples
            // points on the element.
            if (m_pointSelection.Value == PointSelectionOption.Centroid)
                return ConstructCentroidMethod();
            else
                return ConstructElementMethod(DeterminePointsOnTargetElement());
        }

        /// <summary>.</summary>
        private LinearPointCollection DeterminePointsOnTargetElement()
        {
            // Points are taken on the extended interval geometry, not the base geometry, so their
            // distances along are measured on that extended span.
            LinearPointCollection points = ReferenceElement.BaseIntervalExtendedGeometry.GetLinearPointCollectionBySelection(m_pointSelection.Value, 0,
                                                                                Helpers.DefaultCurveStroking, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);
            points.ResetToUseChordDistanceAlong();

            return points;
        }

        // This handles the Profile Corridor point selection options
        //      such as  DensifyGeometry, ResampledDirectionArea & ResampledSameDistance
        //      with PointProjection options such as Radial and PerpendicularFromEndPoint
        /// <summary>.</summary>
        private ProfileElement ConstructElementMethod(
            LinearPointCollection targetPts)
        {
            // A null point collection yields a null target and no profile.
            if (targetPts == null)
                return null;

            ProfileElement         targetProfile = null;
            // The output holds one profile vertex per sampled point, in the same order, with X set
            // to the point's distance along.
            DPoint3d[] pts = new DPoint3d[targetPts.Count];
            int index = 0;

            // Radial projection: elevation = reference elevation + deltaZ + plan distance × slope.
            // For example, a reference at (0,0) with elevation 100, a sample at (30,40), deltaZ 2
            // and slope 0.02 give a distance of 50 and an elevation of 100 + 2 + 1 = 103.
            if (PointProjection.Value == PointProjectionOption.Radial)
            {
                double ptZ = ReferencePoint.Elevation;

                foreach (LinearPoint linearPt in targetPts)
                {
                    DPoint3d pt = linearPt.Coordinates;

                    double radialDist, ptZ2;
                    radialDist = ReferencePoint.Coordinates.DistanceXY(pt);
                    ptZ2       = ptZ + DeltaZ.Value;

                    // A sample lying at the reference point in plan gets just the reference
                    // elevation plus deltaZ.
                    if (radialDist != 0)
                        ptZ2 += (radialDist * Slope.Value);

                    pts[index].X = linearPt.DistanceAlong;
                    pts[index].Y = ptZ2;

                    index++;
                }

                // The adjustment helper can return null, and that case is handled after both
                // branches.
                targetProfile = Helpers.ApplyProfileAdjustment(new ProfileLineString(pts), ProfileAdjustmentOption.Value); 
            }
            else
            {
                // Any non-radial projection measures a signed distance along the element from the
                // point where the reference point projects perpendicularly onto it. For example, a
                // projection at 120 and a sample at 150 give dist 30, so with slope −0.01 the
                // elevation is refZ + deltaZ − 0.3. Samples behind the projection get a negative
                // dist, so the slope acts in the opposite direction there.
                double refDistAlong = ReferenceElement.BaseIntervalExtendedGeometry.ProjectPointOnPerpendicular(
                                                                    ReferencePoint.Coordinates).DistanceAlong;
                double refZ         = ReferencePoint.Elevation;

                foreach (LinearPoint linearPt in targetPts)
                {
                    double dist, ptZ;
                    dist = linearPt.DistanceAlong - refDistAlong;
                    ptZ  = refZ + DeltaZ.Value + (dist * Slope.Value);

                    pts[index].X = linearPt.DistanceAlong;
                    pts[index].Y = ptZ;

                    index++;
                }

                targetProfile = Helpers.ApplyProfileAdjustment(new ProfileLineString(pts), ProfileAdjustmentOption.Value);
            }

            if (targetProfile == null)
                return null;

            // A nonzero shift moves the whole profile along X, and a zero shift leaves it as
            // built.
            double shiftX = Helpers.GetProfileShiftForExtendedGeoemtry(ReferenceElement.BaseGeometry,
                                                       ReferenceElement.BaseIntervalExtendedGeometry);

            if (shiftX != 0)
                targetProfile = targetProfile.GetShiftedProfileAlongX(shiftX);

            return targetProfile;
        }

        /// <summary>.</summary>
        private ProfileElement ConstructCentroidMethod()
        {
            DPoint3d centroid;

            // The exact type test means only these two closed types use the true centroid. Any
            // other type, including subclasses of these two, falls through to the mid-length
            // point.
            if (ReferenceElement.BaseGeometry.GetType() == typeof(Bentley.RalmeNo.LinearGeometry.ClosedLinearComplex) ||
                ReferenceElement.BaseGeometry.GetType() == typeof(Bentley.RalmeNo.LinearGeometry.ClosedLineString))
            {
                centroid = ReferenceElement.BaseGeometry.GetCentroid(.001);
            }
            else
            {
                // For open geometry the point at half the base length is used with zero offset.
                // For example, a 200-long element uses the point at distance 100.
                centroid = ReferenceElement.BaseGeometry.GetPointAtDistanceOffset(ReferenceElement.BaseGeometry.Length / 2, 0).Coordinates;
            }

            double refZ, centroidZ;
            refZ = ReferencePoint.Elevation;
            DPoint3d pnt2 = ReferencePoint.Coordinates;
            double dist = centroid.DistanceXY(pnt2);
            centroidZ = refZ;

            // With no DeltaZ entry the flat line sits at the reference elevation plus only the
            // slope term.
            if (DeltaZ != null)
                centroidZ += DeltaZ.Value;

            if (dist != 0)
                centroidZ += (dist * Slope.Value);

            // The flat line runs from X 0 to the extended geometry's length at one constant
            // elevation, which is then shifted like the sampled profile.
            DPoint3d profStart = new DPoint3d(0, centroidZ, 0);
            DPoint3d profEnd = new DPoint3d(ReferenceElement.BaseIntervalExtendedGeometry.Length, centroidZ, 0);

            ProfileElement target = new ProfileLine(profStart, profEnd);

            double shiftX = Helpers.GetProfileShiftForExtendedGeoemtry(ReferenceElement.BaseGeometry,
                                                                      ReferenceElement.BaseIntervalExtendedGeometry);

            if (shiftX != 0)
                target = target.GetShiftedProfileAlongX(shiftX);

            return target;
        }
    }
}
