using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A point creation rule where the profile point coordinates are given by the distance along of the
    /// projection of an input point on a given reference element(corresponding to the cant at this location) and
    /// the elevation is given by another linear element intersected in plan with the reference profile.
    /// </summary>
    public class ProfilePointByPointProjectionRule : BasePointEntity2dRule
    {
        /// <summary>
        /// Each tag is the key a referenced entity is stored under, so changing a value breaks
        /// lookup of references already stored under it.
        /// </summary>
        private enum ReferenceTag
        {
            ReferenceElement = 1,
            ReferencedPoint,
            ReferencedIntersectElement2d,
            ReferencedIntersectElement3d
        };

        /// <summary>
        /// Creates a new instance of a ProfilePointByPointProjectionRule.
        /// </summary>
        protected ProfilePointByPointProjectionRule()
            : base()
        {
        }

        /// <summary>
        /// Builds an empty rule with no references, so every property getter returns null until
        /// references are added.
        /// </summary>
        internal static ProfilePointByPointProjectionRule Create()
        {
            return new ProfilePointByPointProjectionRule();
        }

        /// <summary>
        /// Creates a new instance of a ProfilePointByPointProjectionRule.
        /// </summary>
        /// <param name="civilModel">The civil model this rule belongs to.</param>
        /// <param name="referenceElement">A 2d linear element, its cant represents the horizontal coordinates(chord distances) of the profile point to be created.</param>
        /// <param name="referencePoint">A point whose plan position is used to calculate the horizontal coordinates of projection on the reference element.</param>
        /// <param name="intersectElement">A linear element intersected with the reference element in plan, its vertical profile gives the vertical coordinates of the profile point to be created.</param>
        /// <param name="factory">The point creation factory to use.</param>
        public ProfilePointByPointProjectionRule(CivilModel civilModel, LinearEntity2dInPlan referenceElement, PointEntity2d referencePoint, LinearEntity2dInPlan intersectElement, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            // Only one of the 2d or 3d intersect tags is ever filled, depending on which
            // constructor is used.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceElement, referenceElement);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPoint, referencePoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedIntersectElement2d, intersectElement);
            // References must be registered before geometry is created, because target
            // construction reads them through the tags.
            CreateGeometry(factory);
        }

        /// <summary>
        /// Creates a new instance of a ProfilePointByPointProjectionRule.
        /// </summary>
        /// <param name="civilModel">The civil model this rule belongs to.</param>
        /// <param name="referenceElement">A 2d linear element, its cant represents the horizontal coordinates(chord distances) of the profile point to be created.</param>
        /// <param name="pointEntity">A point whose plan position is used to calculate the horizontal coordinates of projection on the reference element.</param>
        /// <param name="intersectElement">A linear element intersected with the reference element in plan, its vertical profile gives the vertical coordinates of the profile point to be created.</param>
        /// <param name="factory">The point creation factory to use.</param>
        public ProfilePointByPointProjectionRule(CivilModel civilModel, LinearEntity2dInPlan referenceElement, PointEntity2d pointEntity, LinearEntity3d intersectElement, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceElement, referenceElement);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPoint, pointEntity);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedIntersectElement3d, intersectElement);
            CreateGeometry(factory);
        }

        #region Public Properties

        /// <summary>
        /// Gets if this rule is a permanent constraint
        /// </summary>
        public override bool IsPermanentConstraint { get { return true; } }

        /// <summary>
        /// Gets the reference point whose position in plan is used to calculate the horizontal coordinates(distance along) of projection on
        /// the reference element.
        /// </summary>
        public PointEntity2d ReferencePoint { get { return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPoint); } }

        /// <summary>
        /// Gets the 2d linear element whose cant (geometry representing the element's cross-section) the new profile point will project on.
        /// </summary>
        public LinearEntity2dInPlan ReferenceElement { get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceElement); } }

        /// <summary>
        /// Gets the 2d linear element where the vertical profile is used to calculate the vertical coordinate(elevation) of the new profile
        /// point.
        /// </summary>
        public LinearEntity2dInPlan ReferenceIntersectElement2d {
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferencedIntersectElement2d); }
        }

        /// <summary>
        /// Gets the 3d linear element whose profile gives the elevation; when set, it takes
        /// precedence over the 2d intersect element.
        /// </summary>
        public LinearEntity3d ReferenceIntersectElement3d {
            get { return GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferencedIntersectElement3d); }
        }

        #endregion Public Properties

        #region Protected Methods

        /// <summary>
        /// Indicates the interest level of the referenced Linear2d entity in term of 2d and 3d data.
        /// </summary>
        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // The intersect element supplies elevation, so its active 3d geometry matters, while
            // the reference element only supplies distance along its base geometry.
            if (entity == ReferenceIntersectElement2d)
            {
                return Linear2dReferenceInterest.Active3dGeometry;
            }
            else if (entity == ReferenceElement)
            {
                return Linear2dReferenceInterest.BaseGeometryOnly;
            }
            return base.GetLinear2dReferenceInterest(entity);
        }

        #endregion Protected Methods

        #region Evaluation

        /// <summary>
        /// Builds the profile point as X = distance along the reference element and Y = elevation
        /// on the intersect element, with Z always 0.
        /// </summary>
        protected override Bentley.GeometryNET.DPoint3d ConstructTarget()
        {
            DPoint3d targetPoint = Helper.UndefinedPoint;

            // Any missing reference leaves the point undefined instead of throwing.
            if (ReferencePoint == null || ReferenceElement == null || (ReferenceIntersectElement2d == null && ReferenceIntersectElement3d == null))
                return targetPoint;

            LinearElement intersectGeometry; ;
            // The 3d intersect element wins if both are present.
            if (ReferenceIntersectElement3d != null)
            {
                intersectGeometry = ReferenceIntersectElement3d.PlanGeometry;
            }
            else
            {
                intersectGeometry = ReferenceIntersectElement2d.PlanGeometry;
            }

            // The same plan point is projected separately onto both elements, so X and the
            // elevation may come from different plan locations.
            LinearPoint referenceProj = ReferenceElement.BaseGeometry.ProjectPointOnPerpendicular(ReferencePoint.Coordinates);
            if (referenceProj == null)
                return targetPoint;

            LinearPoint intersectProj = intersectGeometry.ProjectPointOnPerpendicular(ReferencePoint.Coordinates);
            if (intersectProj == null)
                return targetPoint;

            // Elevation stays 0 when the 2d element has no active profile, so the point is placed
            // at Y = 0, not undefined.
            double dZ = 0;
            // The null-conditional chain makes this null for the 2d case, which then falls through
            // to the 2d active profile.
            ProfiledElement profiledElement = ReferenceIntersectElement3d?.BaseGeometry?.GetAsProfiledElement();
            if (profiledElement != null)
            {
                dZ = profiledElement.GetZAtDistance(intersectProj.DistanceAlong);
            }
            else if (ReferenceIntersectElement2d == null)
            {
                return targetPoint;
            }
            else if (ReferenceIntersectElement2d.ActiveProfileGeometry != null)
            {
                // Reaching here means the 3d element gave no profile, so the 2d element is
                // dereferenced; a 3d element with no profiled geometry and no 2d element
                // leaves the point undefined above.
                dZ = ReferenceIntersectElement2d.ActiveProfileGeometry.GetYAtX(intersectProj.DistanceAlong);
            }

            targetPoint.X = referenceProj.DistanceAlong;
            targetPoint.Y = dZ;
            targetPoint.Z = 0;

            return targetPoint;
        }

        /// <summary>
        /// Marks the created point as representing whichever intersect element supplies its
        /// elevation, with the 3d element preferred as in ConstructTarget.
        /// </summary>
        protected override void AmendTarget(GeometricEntity target)
        {
            if (ReferenceIntersectElement3d != null)
                target.SetRepresentionOf(ReferenceIntersectElement3d);
            else
                target.SetRepresentionOf(ReferenceIntersectElement2d);
        }

        /// <summary>
        /// performs a general integrity check for point on longitudinal profile: makes sure geometric references are defined (i.e. not undefined).
        /// This method can be overriden in derived classes to add additional specific integrity checks.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Errors are logged as blocking (first argument true), matching the references
            // ConstructTarget requires.
            base.CheckIntegrity(report);
            if (ReferenceIntersectElement2d == null && ReferenceIntersectElement3d == null)
                report.AddLog(true, this, " : Missing ReferenceIntersectElement.");
            if (ReferencePoint == null)
                report.AddLog(true, this, " : Missing ReferencePoint.");
        }

        #endregion Evaluation
    }
}
