using System.Reflection;
using Bentley.RalmeNo.Geometry.Transitions;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Represents a rule that constructs a PointEntity2d (Target) relative to a reference LinearEntity2d and a reference PointEntity2d.
    /// </summary>
    public class Pnt2dToPnt2dCoordinateTransitionRule : BasePointEntity2dRule, ISnapMode
    {
        private enum ReferenceTag
        {
           ReferencedPoint,
           ReferencedLine
        }

        private Logging.ILogger m_logger;

        /// <summary>
        /// Default constructor.
        /// </summary>
        protected Pnt2dToPnt2dCoordinateTransitionRule()
        {
        }

        internal static Pnt2dToPnt2dCoordinateTransitionRule Create()
        {
            return new Pnt2dToPnt2dCoordinateTransitionRule();
        }

        /// <summary>
        /// Constructor that takes ownership of the referenced entity.
        /// </summary>
        /// <param name="referencePnt">Referenced PointEntity2d.</param>
        public Pnt2dToPnt2dCoordinateTransitionRule(PointEntry referencePnt, IPointEntity2dFactory factory)
        {
            AddEntry((uint)ReferenceTag.ReferencedPoint, referencePnt);
            CreateGeometry(factory);
        }

        /// <summary>
        /// Constructor that does not take ownership of the referenced entity.
        /// </summary>
        /// <param name="referencePnt">Referenced PointEntity2d.</param>
        public Pnt2dToPnt2dCoordinateTransitionRule(PointEntry referencePnt, PointEntity2d target) :base(target)
        {
            AddEntry((uint)ReferenceTag.ReferencedPoint, referencePnt);
            UpdateGeometry();
        }

        /// <summary>
        /// Constructor that takes ownership of the referenced entity.
        /// </summary>
        /// <param name="referencePnt"></param>
        public Pnt2dToPnt2dCoordinateTransitionRule(LinearEntity2dInPlan linearEntity, PointEntry referencePnt, PointEntity2d target)
            : base(target)
        {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLine, linearEntity);
            AddEntry((uint)ReferenceTag.ReferencedPoint, referencePnt);
            UpdateGeometry();
        }

        /// <summary>
        /// Provides convenient access to the PointEntity2d referenced by the rule.
        /// </summary>
        public PointEntity2d ReferencePoint
        {
            get
            {
                // Throws if the point entry is missing; CheckIntegrity reports that case.
                return ReferencePointEntry.PointElement;
            }
        }

        public PointEntry ReferencePointEntry
        {
            get
            {
                return GetEntry((uint)ReferenceTag.ReferencedPoint) as PointEntry;
            }
        }

        #region Logging
        private Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                }

                return m_logger;
            }
        }
        #endregion

        #region Geometry Construction
        /// <summary>
        /// Constructs the target.
        /// </summary>
        /// <returns>The coordinates of the target.</returns>
        protected override DPoint3d ConstructTarget()
        {
            DPoint3d targetGeometry = Bentley.RalmeNo.Geometry.Helper.UndefinedPoint;

            if (TargetPointEntity2d != null)
            {
                targetGeometry = GeometricSpaceCoordinateConverter.ConvertCoordinates(ReferencePoint.GeometricSpace,
                                                                                      ReferencePoint.Coordinates,
                                                                                      TargetPointEntity2d.GeometricSpace,
                                                                                      TargetPointEntity2d.Coordinates.Y);
            }
            else
            {
                // Before a target exists the reference coordinates are used as they are.
                targetGeometry = ReferencePoint.Coordinates;
            }
            return targetGeometry;
        }

        #endregion

        /// <summary>
        /// <see cref="ISnapMode.SnapMode"/>
        /// </summary>
        SnapPositionType ISnapMode.SnapMode
        {
            // Snaps to the origin of the reference point, with no second reference.
            get { return SnapPositionType.Origin; }
        }

        /// <summary>
        /// <see cref="ISnapMode.Reference1"/>
        /// </summary>
        GeometricEntity ISnapMode.Reference1
        {
            get { return ReferencePoint; }
        }

        /// <summary>
        /// <see cref="ISnapMode.Reference2"/>
        /// </summary>
        GeometricEntity ISnapMode.Reference2
        {
            get { return null; }
        }

        protected override void CheckIntegrity(Objects.ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (ReferencePointEntry == null)
            {
                report.AddLog(true, this,
                              " : Missing ReferencePointEntry.");
            }
        }

    }
}
