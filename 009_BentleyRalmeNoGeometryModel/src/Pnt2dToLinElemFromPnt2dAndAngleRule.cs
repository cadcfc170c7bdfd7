/*
 * Places a 2D target point on a reference linear element by casting from a source point at a given
 * angle and choosing one of the resulting hits. The public constructor registers the linear
 * element and the source point as mandatory references and the angle as an entry, stores the user
 * point, then calls UpdateGeometry. ConstructTarget picks the hit nearest either a stored distance
 * along the element or a hint point. It writes that hit back into m_userPoint and m_distanceAlong,
 * so the next evaluation starts from it. IsValid reports whether the last evaluation chose a hit.
 */
using System;
using System.Reflection;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Represents a rule that constructs a PointEntity2d (Target) relative to a reference LinearEntity2d, a reference PointEntity2d(sorce) and angle.
    /// </summary>
    public class Pnt2dToLinElemFromPnt2dAndAngleRule : BasePointEntity2dRule
    {
        #region private members

        /// <summary>
        /// Values are cast to uint and used as keys for the two mandatory references, and the
        /// properties read them back with the same keys.
        /// </summary>
        private enum ReferenceTag
        {
            ReferencedLinearElement,
            ReferencedSourcePoint
        }

        /// <summary>
        /// Key under which the angle entry is stored and read back.
        /// </summary>
        private enum EntryTag
        {
            Angle
        }

        /// <summary>
        /// Hint used to choose among hits; it is also the value ConstructTarget returns, and it is
        /// overwritten with the chosen hit after each successful evaluation.
        /// </summary>
        private DPoint3d m_userPoint = new DPoint3d(0.0, 0.0, 0.0);

        /// <summary>
        /// Once true, ConstructTarget keeps m_userPoint instead of reloading it from the target,
        /// and it ignores m_distanceAlong; the public constructor and the UserPoint setter set it,
        /// and this class never clears it.
        /// </summary>
        private bool m_userPointIsSet = false;

        /// <summary>
        /// Reset to false at the start of every ConstructTarget and set true only when at least one
        /// hit was found.
        /// </summary>
        private bool m_isValid = false;

        /// <summary>
        /// NaN means no distance preference; otherwise it is the distance along the element to
        /// match, replaced by the chosen hit's distance after each successful evaluation.
        /// </summary>
        private double m_distanceAlong = double.NaN;

        private Logging.ILogger m_logger;

        #endregion

        /// <summary>
        /// Default constructor.
        /// </summary>
        protected Pnt2dToLinElemFromPnt2dAndAngleRule()
        {
        }

        /// <summary>
        ///  Rule constructor. This is called by CifLoader when streaming contents from CIF and during model cloning.
        /// </summary>
        internal static Pnt2dToLinElemFromPnt2dAndAngleRule Create()
        {
            // Leaves references and entries empty, and m_userPointIsSet stays false, so a later
            // evaluation can take its hint from the target or from DistanceAlong.
            return new Pnt2dToLinElemFromPnt2dAndAngleRule();
        }

        /// <summary>
        /// Constructor that takes ownership of the referenced entity.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="referenceLinElem"></param>
        /// <param name="source"></param>
        /// <param name="angle"></param>
        /// <param name="userPoint"></param>
        /// <param name="target"></param>
        /// <param name="holdTarget"></param>
        public Pnt2dToLinElemFromPnt2dAndAngleRule(CivilModel civilModel, LinearEntity2d referenceLinElem, PointEntity2d source, AngleEntry angle, DPoint3d userPoint, PointEntity2d target, bool holdTarget)
            : base(civilModel, target, holdTarget)
        {
            // Registration must happen before UpdateGeometry, because ConstructTarget reads the
            // references and the angle through these keys.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedSourcePoint, source);
            AddEntry((uint)EntryTag.Angle, angle);
            m_userPoint = userPoint;
            // Marking the point as set makes ConstructTarget rank hits against it rather than
            // against the target's coordinates or DistanceAlong.
            m_userPointIsSet = true;
            UpdateGeometry();
        }

        /// <summary>
        /// Provides access to the angle entry.
        /// </summary>
        public AngleEntry Angle
        {
            get
            {
                return (AngleEntry)GetEntry((uint)EntryTag.Angle);
            }
        }

        /// <summary>
        /// Provides access to the 3d coordinate of the user point.
        /// </summary>
        public DPoint3d UserPoint
        {
            get
            {
                return m_userPoint;
            }
            set
            {
                // Assigning any point also turns off distance-based selection in ConstructTarget
                // for good.
                m_userPoint = value;
                m_userPointIsSet = true;
            }
        }

        /// <summary>
        /// Indicates whether intersection was found.
        /// </summary>
        public bool IsValid
        {
            get
            {
                return m_isValid;
            }
        }

        /// <summary>
        /// Provides convenient access to the referenced LinearEntity2d.
        /// </summary>
        public LinearEntity2d ReferenceLinearElement
        {
            get
            {
                return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedLinearElement);
            }
        }

        /// <summary>
        /// Provides convenient access to the referenced PointEntity2d.
        /// </summary>
        public PointEntity2d ReferencePoint
        {
            get
            {
                return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedSourcePoint);
            }
        }

        /// <summary>
        /// Provides access to the distance along the linear element along which to constuct the target.
        /// </summary>
        public double DistanceAlong
        {
            get
            {
                return m_distanceAlong;
            }

            set
            {
                // Only consulted while no user point is set, and overwritten by every successful
                // evaluation.
                m_distanceAlong = value;
            }
        }

        #region Logging
        private Logging.ILogger Log
        {
            get
            {
                // Created on first use and cached for later calls.
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                }

                return m_logger;
            }
        }
        #endregion

        #region Mutators
        /// <summary>
        /// Sets the referenced geometry. The old element will be deleted if no longer in use.
        /// </summary>
        /// <param name="referenceLinElem"></param>
        protected void SetReferenceGeometry(LinearEntity2d referenceLinElem)
        {
            // The old reference is removed before the new one is added under the same key, so the
            // key holds a single linear element.
            RemoveReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, ReferenceLinearElement);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem);
        }

        /// <summary>
        /// Sets the referenced point. The old element will be deleted if no longer in use.
        /// </summary>
        /// <param name="referencePoint"></param>
        protected void SetReferencePoint(PointEntity2d referencePoint)
        {
            RemoveReferenceEntity((uint)ReferenceTag.ReferencedSourcePoint, ReferencePoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedSourcePoint, referencePoint);
        }
        #endregion

        #region Geometry Construction
        /// <summary>
        /// Constructs the target.
        /// </summary>
        protected override DPoint3d ConstructTarget()
        {
            // Cleared first so that every early return below leaves the rule reporting no hit.
            m_isValid = false;

            // Without either reference, the rule returns the hint point unchanged.
            if (ReferencePoint == null)
            {
                return m_userPoint;
            }

            if (ReferenceLinearElement == null)
            {
                return m_userPoint;
            }

            // An element that is not valid yields the undefined point rather than the hint.
            if (ReferenceLinearElement.State != State.Valid)
            {
                return Bentley.RalmeNo.Geometry.Helper.UndefinedPoint;
            }

            // With no explicit user point, the target's current position becomes the hint, so the
            // target stays on the hit nearest to where it already is.
            if ((TargetPointEntity2d != null) && (!m_userPointIsSet))
            {
                m_userPoint = TargetPointEntity2d.Coordinates;
            }

            LinearPointCollection raycastPoints;

            // Casts from the source point onto the extended reference element, skewed by the angle
            // entry; hits may lie on the extension.
            raycastPoints = Helpers.ProjectPointOnExtendedElementWithSkewAngle(ReferenceLinearElement.BaseGeometry, ReferencePoint.Coordinates, Angle.Value);

            if ((raycastPoints != null) && (raycastPoints.Count > 0))
            {
                // Distance mode runs only when a distance is stored and no user point is set. Hits
                // on the extension are skipped but still counted, so val stays an index into
                // raycastPoints. Ties go to the later hit because of <=. Example: hits at 10 (on
                // the extension), 40 and 60 with m_distanceAlong 50 give differences of 10 at
                // indices 1 and 2, so index 2 at 60 is chosen.
                if ((!Double.IsNaN(m_distanceAlong)) && (!m_userPointIsSet))
                {
                    Int32 ptCnt = 0;
                    Int32 val = 0;
                    // The value -1 marks that no candidate has been seen yet; the first hit not on
                    // the extension seeds it.
                    double minVal = -1.0;
                    foreach (LinearPoint point in raycastPoints)
                    {
                        if (point.IsOnExtension)
                        {
                            ptCnt++;
                            continue;
                        }
                        Double x = Math.Abs(point.DistanceAlong - m_distanceAlong);
                        if (minVal == -1.0)
                        {
                            minVal = x;
                        }
                        if (x <= minVal)
                        {
                            minVal = x;
                            val = ptCnt;
                        }
                        ptCnt++; 
                    }

                    // If every hit lies on the extension, val stays 0 and the first hit is used.
                    m_isValid = true;
                    m_userPoint = raycastPoints.Item(val).Coordinates;
                    m_distanceAlong = raycastPoints.Item(val).DistanceAlong;
                }
                else
                {
                    
                    // Point mode runs the same scan, but ranks hits by plain 2D distance from
                    // m_userPoint and ignores Z.
                    Int32 ptCnt = 0;
                    Int32 val = 0;
                    double minVal = -1.0;
                    foreach (LinearPoint point in raycastPoints)
                    {
                        if (point.IsOnExtension)
                        {
                            ptCnt++;
                            continue;
                        }
                        Double x = BCMath.Distance2d(m_userPoint.X, m_userPoint.Y, point.Coordinates.X, point.Coordinates.Y);
                        if (minVal == -1.0)
                        { 
                            minVal = x; 
                        }
                        if (x <= minVal)
                        { 
                            minVal = x;
                            val = ptCnt;
                        }
                        ptCnt++; 
                    }
                    m_isValid = true;
                    // The chosen hit replaces both the hint and the stored distance, so the next
                    // evaluation in either mode starts from this hit.
                    m_userPoint = raycastPoints.Item(val).Coordinates;
                    m_distanceAlong = raycastPoints.Item(val).DistanceAlong;
                }
            }

            // When there is no hit, this is the unchanged hint point and IsValid stays false.
            return m_userPoint;
        }

        protected override void CheckIntegrity(Objects.ModelIntegrityReport report)
        {
            // Each missing reference or entry adds its own log entry after the base checks.
            base.CheckIntegrity(report);

            if (ReferenceLinearElement == null)
            {
                report.AddLog(true, this,
                              " : Missing ReferenceLinearElement.");
            }

            if (ReferencePoint == null)
            {
                report.AddLog(true, this,
                              " : Missing ReferencePoint.");
            }

            if (Angle == null)
            {
                report.AddLog(true, this,
                              " : Missing Angle.");
            }
        }
        #endregion
    }
}
