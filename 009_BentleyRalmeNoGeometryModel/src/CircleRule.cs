using Bentley.GeometryNET;
using Bentley.GeometryNET.Structs;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>Base rule for constructing a circle from a center point and a radius.</summary>
    public abstract class CircleRule : BaseGeometricRule
    {

        //
        // Logging
        //
        internal class Logger
        {
            /// <summary>
            /// A single static logger shared by every circle rule.
            /// </summary>
            private static ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Geometry.Model.CircleRule");
            public static ILogger Log
            {
                get { return Logger.s_logger; }
            }
        }

        /// <summary>
        /// Defines the side on which a circle is constructed.
        /// </summary>
        public enum CircleSide
        {
            /// <summary>Left side.</summary>
            Left = 0,
            /// <summary>Right side.</summary>
            Right = 1
        }

        /// <summary>
        /// Defines the target entity tags used by <c>CircleRule</c>.
        /// </summary>
        private enum TargetTag
        {
            /// <summary>Tag for the target geometry to be constructed.</summary>
            TargetGeometry = 1,
            /// <summary>Tag for the target radius to be constructed.</summary>
            TargetRadius = 2,
        }

        /// <summary>
        /// Never read in this class.
        /// </summary>
        private IObjectHolder m_circularArcRuleHolder = new ObjectHolder();

        /// <summary> 
        /// Internal default Constructor for persistence
        /// </summary>
        protected internal CircleRule()
            : base()
        {
        }

        /// <summary>
        /// Circle with a origin and a radius
        /// </summary>
        public CircleRule(CivilModel civilModel, PointEntity2d centerPoint, DistanceParameter radius)
            : base(civilModel)
        {
            SetTargetEntity(centerPoint);
            // A new DistanceParameter is created, so the target radius is not shared with the
            // caller's parameter.
            AddMandatoryOwnedTargetEntity((uint)TargetTag.TargetRadius, new DistanceParameter(radius.Distance));
        }

        /// <summary>
        /// Circle with  a origin and a radius of 0
        /// </summary>
        public CircleRule(CivilModel civilModel, PointEntity2d centerPoint)
            : base(civilModel)
        {
            SetTargetEntity(centerPoint);
            AddMandatoryOwnedTargetEntity((uint)TargetTag.TargetRadius, new DistanceParameter(0));
        }

        /// <summary>
        /// Circle wit a radius
        /// </summary>
        public CircleRule(CivilModel civilModel, DistanceParameter radius)
            : base(civilModel)
        {
            // Unlike the other constructors, this stores the caller's parameter itself as the
            // owned target.
            AddMandatoryOwnedTargetEntity((uint)TargetTag.TargetRadius, radius);
        }

        /// <summary>
        /// Circle with no origin and no radius defined
        /// </summary>
        public CircleRule(CivilModel civilModel)
            : base(civilModel)
        {
        }

        //
        // Targets
        //
        #region Targets

        internal PointEntity2d TargetCenterPoint { get { return TargetEntity as PointEntity2d; } }
        internal DistanceParameter TargetRadius { get { return GetTargetEntity<DistanceParameter>((int)TargetTag.TargetRadius); } }

        #endregion

        /// <summary>
        /// Is the CircleRule solution valid.
        /// </summary>
        public bool IsValid
        {
            get
            {
                // Runs the full construction on every call, so reading this property can be
                // costly.
                return ConstructCircle() != null;
            }
        }


        //
        // Methods
        //

        /// <summary>
        /// Check integrity for CircleRule
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (TargetCenterPoint == null)
            { report.AddLog(true, this, " : Missing TargetCenterPoint."); }

            if (TargetRadius == null)
            { report.AddLog(true, this, " : Missing TargetRadius."); }
        }

        /// <summary>
        /// Construct targets for circle
        /// </summary>
        protected void ConstructTargets(IPointEntity2dFactory factory)
        {
            // A center is created only if none exists yet, so calling this twice does not add a
            // second point.
            if (TargetCenterPoint == null)
            {
                PointEntity2d ppe = factory.CreatePointEntity2d(DPoint3d.Zero);
                SetOwnedTargetEntity(ppe);
            }
            // Evaluates with no tracker, so nothing is persisted during construction.
            EvaluateTarget(null);
        }

        /// <summary>
        /// Evaluate target
        /// </summary>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // On failure the center goes to the origin, but an existing radius keeps its last
            // value and is not reset to 0.
            CircularArc arc = ConstructCircle();
            DPoint3d center = (arc != null) ? arc.CenterPoint : new DPoint3d(0, 0);
            double radius = (arc != null) ? arc.Radius : 0;
            // Update target with result.
            TargetCenterPoint.Coordinates = center;
            // Persisted rules can lack the radius target, so it is created here on first
            // evaluation.
            if (TargetRadius == null)
            {
                AddMandatoryOwnedTargetEntity((uint)TargetTag.TargetRadius, new DistanceParameter(radius));
            }
            else
            {
                if (arc != null)
                    TargetRadius.Distance = radius;
            }
            // Changes are persisted only when a tracker is supplied.
            if (objectSpace != null)
                objectSpace.PersistChanges(this);
        }

        /// <summary>
        /// Construct circle
        /// </summary>
        /// <returns>LinearElement</returns>
        protected abstract CircularArc ConstructCircle();

        //
        // LinearGeometry.LinearElement2d implementation
        //
        #region LinearGeometry.LinearElement2d implementation

        /// <summary>
        /// The even then the target CircleRule is geometrically constructed or updated.
        /// </summary>
        public override GeometricEntity TargetGeometricEntity
        {
            get
            {
                // Returns null on purpose: the circle is exposed through its center and radius
                // targets, not through a single geometric entity.
                return null;   // Defines by the linear constructions differently in this class.
            }
        }

        /// <summary>
        /// The target entity tag of the CircleRule target entity.
        /// </summary>
        /// <returns>target entity tag</returns>
        protected override uint TargetEntityTag
        {
            get
            {
                return (uint)TargetTag.TargetGeometry;
            }
        }
        #endregion
    }
}
