using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;

using Bentley.RalmeNo.LinearGeometry;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// BaseClass representing all geometry point rules. Derived rules will operate on, and
    /// drive a PointEntity2d in the XY space.
    /// </summary>
    public abstract class BasePointEntity2dRule : BaseEntity2dRule
    {
        /// <summary>
        /// TargetGeometry equals 0 and is the single tag under which the driven point is stored.
        /// </summary>
        private enum TargetTags
        {
            TargetGeometry,
        }

        private bool m_reverse = false;

        /// <summary>
        /// Called to construct the coordinates of target position based on current inputs.
        /// </summary>
        /// <returns>coordinates of the target position</returns>
        protected abstract DPoint3d ConstructTarget();

        #region Constructors

        internal protected BasePointEntity2dRule()
        {

        }

        /// <summary>
        ///  Constructor which takes XY PointEntity to drive.
        /// </summary>
        /// <param name="targetPointElement"></param>
        public BasePointEntity2dRule(PointEntity2d targetPointElement)
        {
            SetTargetEntity(targetPointElement);
        }

        /// <param name="targetPointElement"></param>
        /// <param name="targetIsOwned"></param>
        public BasePointEntity2dRule(PointEntity2d targetPointElement, bool targetIsOwned)
        {
            if (targetIsOwned)
                SetOwnedTargetEntity(targetPointElement);
            else
                SetTargetEntity(targetPointElement);
        }

        /// <summary>
	    /// Constructor specifying CivilModel.
	    /// </summary>
	    /// <param name="civilModel"></param>
        public BasePointEntity2dRule(RalmeNo.Model.CivilModel civilModel)
            : base(civilModel)
        {
        }

        /// <summary>
        ///  Constructor specifying PointEntity2d to drive and CivilModel.
        /// </summary>
        /// <param name="targetPointElement"></param>
        /// <param name="civilModel"></param>
        /// <param name="targetIsOwned"></param>
        public BasePointEntity2dRule(RalmeNo.Model.CivilModel civilModel, PointEntity2d targetPointElement, bool targetIsOwned)
            : base(civilModel)
        {
            if (targetIsOwned)
                SetOwnedTargetEntity(targetPointElement);
            else
                SetTargetEntity(targetPointElement);
        }
        #endregion

        public bool ReverseStatus
        {
            get { return m_reverse; }
            set { m_reverse = value; }
        }

        /// <summary>
        /// Resolves to TargetGeometricEntity as a PointEntity2d
        /// </summary>
        public PointEntity2d TargetPointEntity2d
        {
            get { return TargetEntity as PointEntity2d; }
        }

        /// <summary>
        /// The TwoDSpace of the target PointEntity2d.
        /// </summary>
        public override TwoDSpace TargetTwoDSpace
        {
            get
            {
                if (TargetPointEntity2d != null)
                {
                    return TargetPointEntity2d.GeometricSpace as TwoDSpace;
                }
                return null;
            }
        }

        /// <summary>
        /// Indicates whether the constraint is permanent i.e. can not be removed.
        /// </summary>
        public virtual bool IsPermanentConstraint
        {
            get { return false; }
        }

        /// <summary>
        /// Creates TargetPointEntity2d using factory method for points
        /// </summary>
        /// <param name="factory">Factory object to construct the PointEntity2d</param>
        protected void CreateGeometry(IPointEntity2dFactory factory)
        {
            // ConstructTarget runs before the null check on factory, so its side effects happen
            // even when the call then throws.
            DPoint3d targetPoint = ConstructTarget();
            if (factory == null)
                throw new ArgumentNullException("factory");

            PointEntity2d target = factory.CreatePointEntity2d(targetPoint);
            // Any previous target is dropped first, so the rule only ever drives one point.
            SetTargetPointEntity2d(target);
        }

        /// <summary>
        /// Updates the geomety of existing target PointEntity2d.
        /// </summary>
        protected void UpdateGeometry()
        {
            DPoint3d coordinates = ConstructTarget();
            // A null tracker means nothing is persisted here; callers outside evaluation rely on
            // that.
            SetTargetGeometry(null, coordinates);
        }

        protected void SetTargetGeometry(IObjectTracker objectSpace, DPoint3d coordinates)
        {
            // An undefined result marks the target Invalid and leaves its old coordinates
            // untouched.
            if (Helper.IsPointUndefined(coordinates))
            {
                TargetPointEntity2d.State = State.Invalid;
                if (objectSpace != null)
                    objectSpace.PersistChanges(this);
                return;
            }

            State oldState = this.TargetPointEntity2d.State;
            TargetPointEntity2d.State = State.Valid;

            // Coordinates are written and amended only when the point was invalid or has really
            // moved; near-equal results cause no change and no persist.
            if (oldState == State.Invalid || !ComparisonHelpers.PointsNearEqual(TargetPointEntity2d.Coordinates, coordinates))
            {
                TargetPointEntity2d.Coordinates = coordinates;

                // We will need to reamend the target after it has changed because this derived class target can now be handled by 
                // a generic accessor in the base class (GetTargetEntityCoordinates) which must more or 
                // less simply read the target and return the result.  It just got much simpler for everything:)
                AmendTarget(TargetPointEntity2d);

                if (objectSpace != null)
                    objectSpace.PersistChanges(this);
            }
        }

        /// <summary>
        /// Sets the target point of the rule to the given target point. Removes constraint on
        /// old target point if one exists.
        /// </summary>
        /// <param name="target">New target point. Expected to be owned.</param>
        protected virtual void SetTargetPointEntity2d(PointEntity2d target)
        {
            RemoveTargetEntity();
            SetTargetEntity(target);
        }

        #region BaseEntity2dRule implementation
        /// <summary>
        /// Evaluates the TargetPointEntity2d. Should NEVER be called for a rule who's ConstructTarget
        /// is "NotAvailable".
        /// </summary>
        /// <param name="objectSpace"></param>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            DPoint3d targetCoordinates = ConstructTarget();

            SetTargetGeometry(objectSpace, targetCoordinates);
        }

        /// <summary>
        /// Exposes TargetPointEntity2d as a CommonRuleTarget.
        /// </summary>
        public override GeometricEntity TargetGeometricEntity
        {
            get { return TargetPointEntity2d; }
        }

        protected override uint TargetEntityTag
        {
            get { return (uint)TargetTags.TargetGeometry; }
        }
        #endregion
        /// <summary>
        /// Rule specific instance intergrity checking
        /// </summary>
        /// <param name="report"> Model instance in the scope of Error Checking.
        ///        Implementor can call AddLog to add more logs to the report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Derived checks call this first, so a missing target is always reported.
            if (TargetPointEntity2d == null)
                report.AddLog(true, this, " : Missing TargetPointEntity2d.");
        }
    }
}
