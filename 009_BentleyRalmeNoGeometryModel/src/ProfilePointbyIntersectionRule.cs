using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A point creation rule where the profile point coordinates are given by the intersection of two linear elements: the first gives the distance along of the point, the second gives either the elevation of the point
    /// </summary>
    public class ProfilePointbyIntersectionRule : BasePointEntity2dRule
    {
        /// <summary>
        /// Nearest point hint used to choose among several crossings; after each construction it
        /// moves to the chosen crossing.
        /// </summary>
        internal DPoint3d NearPoint { get; set; } = Helper.UndefinedPoint;
        /// <summary>
        /// Records whether the tangents at the chosen crossing point in similar directions, so
        /// later evaluations stay on a crossing with the same orientation.
        /// </summary>
        private bool m_crossProduct;
        /// <summary>
        /// True only until the first construction, which selects the crossing nearest the near
        /// point.
        /// </summary>
        private bool m_onCreate;
        private bool m_useActiveProfile = true;
        private ProfileEntity m_selectedProfileEnt;

        private enum ReferenceTag
        {
            ReferencedElement = 1,
            ReferencedIntersectElement2d,
            ReferencedIntersectElement3d
        }

        /// <summary>
        /// Creates a new instance of a ProfilePointbyIntersectionRule.
        /// </summary>
        protected ProfilePointbyIntersectionRule()
            : base()
        {
        }

        internal static ProfilePointbyIntersectionRule Create()
        {
            return new ProfilePointbyIntersectionRule();
        }

        /// <summary>
        /// Creates a new instance of a ProfilePointbyIntersectionRule.
        /// </summary>
        /// <param name="civilModel">The civil model this rule belongs to.</param>
        /// <param name="referenceElement">A linear element, its distance along (cant) gives the horizontal coordinate of the resulting point</param>
        /// <param name="intersectElement">A 2d linear element, whose profile gives either the elevation of the point</param>
        /// <param name="nearPoint">The cartesian coordinate at which the new point will be created.</param>
        /// <param name="factory">The point creation factory to use.</param>
        public ProfilePointbyIntersectionRule(CivilModel civilModel, LinearEntity2dInPlan referenceElement, LinearEntity2dInPlan intersectElement, DPoint3d nearPoint, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            NearPoint = nearPoint;
            m_onCreate = true;
            m_useActiveProfile = true;
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, referenceElement);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedIntersectElement2d, intersectElement);
            CreateGeometry(factory);
        }

        /// <summary>
        /// Creates a new instance of a ProfilePointbyIntersectionRule.
        /// </summary>
        /// <param name="civilModel">The civil model this rule belongs to.</param>
        /// <param name="referenceElement">A linear element, its distance along (cant) gives the horizontal coordinate of the resulting point</param>
        /// <param name="intersectElement">A 2d linear element, whose profile gives either the elevation of the point</param>
        /// <param name="nearPoint">The cartesian coordinate at which the new point will be created.</param>
        /// <param name="factory">The point creation factory to use.</param>
        public ProfilePointbyIntersectionRule(CivilModel civilModel, LinearEntity2dInPlan referenceElement, LinearEntity2dInPlan intersectElement, ProfileEntity selectedProfileEnt, DPoint3d nearPoint, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            NearPoint = nearPoint;
            m_onCreate = true;
            if(selectedProfileEnt != null)
            {
                m_useActiveProfile = false;
                m_selectedProfileEnt = selectedProfileEnt;
            }
            else
                m_useActiveProfile = true;
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, referenceElement);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedIntersectElement2d, intersectElement);
            CreateGeometry(factory);
        }

        /// <summary>
        /// The 3d intersect element always supplies its own profile, so no separate profile is
        /// selected.
        /// </summary>
        public ProfilePointbyIntersectionRule(CivilModel civilModel, LinearEntity2dInPlan referenceElement, LinearEntity3d intersectElement, DPoint3d nearPoint, IPointEntity2dFactory factory)
            : base(civilModel)
        {
            NearPoint = nearPoint;
            m_onCreate = true;
            m_useActiveProfile = true;
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, referenceElement);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedIntersectElement3d, intersectElement);
            CreateGeometry(factory);
        }

        #region Public Properties

        public override bool IsPermanentConstraint { get { return true; } }

        public LinearEntity2dInPlan ReferenceElement { get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferencedElement); } }

        public LinearEntity2dInPlan ReferenceIntersectElement2d { get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferencedIntersectElement2d); } }

        public LinearEntity3d ReferenceIntersectElement3d { get { return GetReferenceEntity<LinearEntity3d>((uint)ReferenceTag.ReferencedIntersectElement3d); } }

        #endregion Public Properties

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

        #region Evaluation

        /// <summary>
        /// Among crossings whose tangent dot-product sign matches crossProduct, picks the one
        /// nearest nearPoint, or the last match when nearPoint is undefined. When none match, it
        /// returns the first crossing.
        /// </summary>
        private static LinearIntersection SameCrossProductIntersectionPoint(LinearIntersectionCollection lInts, bool crossProduct, DPoint3d nearPoint)
        {
            double minDist = double.MaxValue;
            LinearIntersection found = lInts.Item(0);
            foreach (LinearIntersection lInt in lInts)
            {
                DVector3d tan1 = lInt.PointOn1.TangentVector;
                DVector3d tan2 = lInt.PointOn2.TangentVector;
                // Only the X and Y of the second tangent are used, so orientation is judged in
                // plan.
                if ((tan1.DotProduct(tan2.X, tan2.Y) > 0) == crossProduct)
                {
                    if (!Helper.IsPointUndefined(nearPoint))
                    {
                        double thisDist = nearPoint.DistanceSquared(lInt.PointOn1.Coordinates); if (thisDist < minDist)
                        {
                            minDist = thisDist;
                            found = lInt;
                        }
                    }
                    else
                    {
                        found = lInt;
                    }
                }
            }
            return found;
        }

        protected override DPoint3d ConstructTarget()
        {
            DPoint3d targetPoint = Helper.UndefinedPoint;

            if (ReferenceElement == null || (ReferenceIntersectElement2d == null && ReferenceIntersectElement3d == null))
                return targetPoint;
            
            LinearElement intersectGeometry;;
            if (ReferenceIntersectElement3d != null)
            {
                intersectGeometry = ReferenceIntersectElement3d.PlanGeometry;
            }
            else
            {
                intersectGeometry = ReferenceIntersectElement2d.PlanGeometry;
            }

            if (intersectGeometry == null)
                return targetPoint;

            // No crossing in plan leaves the point undefined.
            LinearIntersectionCollection intersections = ReferenceElement.PlanGeometry.Intersect(intersectGeometry);
            if (intersections.Count == 0)
                return targetPoint;

            LinearIntersection targetIntersection = null;
            if (m_onCreate)
            {
                // On first construction the crossing nearest the picked point is chosen and its
                // orientation is recorded for later evaluations.
                targetIntersection = Helpers.NearestIntersectToPoint(intersections, NearPoint);
                m_crossProduct = targetIntersection.PointOn1.TangentVector.DotProduct(targetIntersection.PointOn2.TangentVector.X, targetIntersection.PointOn2.TangentVector.Y) > 0;
            }
            else
            {
                targetIntersection = SameCrossProductIntersectionPoint(intersections, m_crossProduct, NearPoint);
            }

            if (targetIntersection != null)
            {
                // Moving the near point to the chosen crossing makes the next evaluation follow it
                // when the geometry moves.
                NearPoint = targetIntersection.PointOn1.Coordinates;
            }

            m_onCreate = false;

            // NaN marks that no profile supplied an elevation; in that case the target stays
            // undefined.
            var dZ = double.NaN;
            // A 3d element's own profile is used before any 2d active or selected profile.
            ProfiledElement profiledElement = ReferenceIntersectElement3d?.BaseGeometry?.GetAsProfiledElement();
            if(profiledElement != null)
            {
                dZ = profiledElement.GetZAtDistance(targetIntersection.PointOn2.ChordDistance);
            }
            else if (ReferenceIntersectElement2d?.ActiveProfileBaseGeometry != null)
            {
                if (m_useActiveProfile)
                {
                    dZ = ReferenceIntersectElement2d.ActiveProfileBaseGeometry.GetYAtX(targetIntersection.PointOn2.ChordDistance);
                }
                else if (!m_useActiveProfile && m_selectedProfileEnt != null)
                {
                    dZ = m_selectedProfileEnt.ProfileGeometry.GetYAtX(targetIntersection.PointOn2.ChordDistance);
                }
            }
            else if (m_selectedProfileEnt != null && !m_useActiveProfile)
            {
                dZ = m_selectedProfileEnt.ProfileGeometry.GetYAtX(targetIntersection.PointOn2.ChordDistance);
            }

            // Equals treats NaN as equal to NaN, so this check works where == would not.
            if (!dZ.Equals(double.NaN))
            {
                // The crossing's distance on the reference element is converted to base distance
                // so X matches the profile's stationing.
                targetPoint.X = ReferenceElement.AdjustDistanceAlongThisToDistanceAlongBase(targetIntersection.PointOn1.ChordDistance); ;
                targetPoint.Y = dZ;
                targetPoint.Z = 0.0;
            }

            return targetPoint;
        }

        /// <summary>
        /// Marks the created point as representing whichever intersect element supplies its
        /// elevation, with the 3d element preferred.
        /// </summary>
        protected override void AmendTarget(GeometricEntity target)
        {
            if (ReferenceIntersectElement3d != null)
                target.SetRepresentionOf(ReferenceIntersectElement3d);
            else
                target.SetRepresentionOf(ReferenceIntersectElement2d);
        }

        internal bool CrossProduct
        {
            get { return m_crossProduct; }
            set { m_crossProduct = value; }
        }

        /// <summary>
        /// performs a general integrity check for point on longitudinal profile: makes sure geometric references are defined (i.e. not undefined).
        /// This method can be overriden in derived classes to add additional specific integrity checks.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // Errors are logged as blocking (first argument true), matching the references
            // ConstructTarget requires.
            if (ReferenceIntersectElement2d == null && ReferenceIntersectElement3d == null)
                report.AddLog(true, this, " : Missing ReferenceIntersectElement.");
            if (ReferenceElement == null)
                report.AddLog(true, this, " : Missing ReferenceElement.");
        }
        #endregion Evaluation
    }
}
