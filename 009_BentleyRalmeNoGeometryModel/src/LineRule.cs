/*
 * Abstract base for rules that own a line direction: subclasses supply ConstructLine, Reverse and
 * the origin point, and this class turns the built line into the owned TargetDirection parameter.
 * EvaluateTarget builds the line and copies its direction into TargetDirection; it is reached
 * through ConstructTargets without persistence, or with an object tracker that persists the
 * change. IsValid is simply whether ConstructLine returns a line. ReverseByMethod advances
 * ReverseStatus and then lets the subclass apply the reversal, and subclasses read ReverseStatus
 * inside ConstructLine to choose endpoint order.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class LineRule : BaseGeometricRule
    {
        internal class Logger
        {
            public static ILogger Log
            {
                get
                {
                    return s_logger; 
                }
            }

            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.LineRule");
        }
        public enum ReverseStatusState
        {
            None,
            ByDistance,
            ByPoint
        }

        protected enum LineRuleTargetTag
        {
            TargetGeometry = 1,
            TargetDirection = 2
        }

        private ReverseStatusState m_reverse = ReverseStatusState.None;

        internal abstract PointEntity2d OriginPointEntity { get; }
        internal abstract Entry OriginPointEntry { get; }

        protected abstract Line ConstructLine();
        protected abstract void Reverse(SegmentDefinitionMethod method);

        protected internal LineRule() : base() { }

        public LineRule(Model.CivilModel civilModel) 
            : base(civilModel)
        {
            // Every rule built here owns a mandatory DirectionParameter under TargetDirection; it
            // starts at 0.0 until EvaluateTarget writes the built line's direction.
            AddMandatoryOwnedTargetEntity((uint)LineRuleTargetTag.TargetDirection, new DirectionParameter(0.0));
        }

        public LineRule(Model.CivilModel civilModel, DirectionParameter direction) 
            : base(civilModel)
        {
            // A new DirectionParameter is made from the given one's value, so later writes to
            // TargetDirection do not touch the caller's parameter.
            AddMandatoryOwnedTargetEntity((uint)LineRuleTargetTag.TargetDirection, new DirectionParameter(direction.Direction));
        }

        public ReverseStatusState ReverseStatus
        {
            get
            {
                return m_reverse;
            }
            set
            {
                m_reverse = value;
            }
        }

        internal DirectionParameter TargetDirection 
        { 
            get 
            { 
                return GetTargetEntity<DirectionParameter>((int)LineRuleTargetTag.TargetDirection); 
            }
        }

        public bool IsValid
        {
            get
            {
                return (null != ConstructLine());
            }
        }

        protected void SetTargetOriginPoint(PointEntity2d targetOriginPoint)
        {
            SetTargetEntity(targetOriginPoint);
        }

        protected override bool VetoTarget(Entity target)
        {
            // Returns true only for the entity currently returned by OriginPointEntity; any other
            // target passes.
            if (target == OriginPointEntity)
            {
                return true;
            }
            return false;
        }

        protected void ConstructTargets()
        {
            // Passing null rebuilds the direction without persisting, since EvaluateTarget calls
            // PersistChanges only when given a tracker.
            EvaluateTarget(null);
        }

        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            Line baseLine = ConstructLine();
            // A null line, such as from a through-point rule with an undefined point, leaves
            // TargetDirection at its previous value.
            if (null != baseLine)
            {
                DPoint3d lineSP = baseLine.StartPoint.Coordinates;
                if (ReverseStatus == ReverseStatusState.ByDistance)
                {
                    DPoint3d lineEP = baseLine.EndPoint.Coordinates;
                }
                double direction = baseLine.Direction;
                TargetDirection.Direction = direction;

                // For a LineBy2LinElemConstraintRule the built line's endpoints are also copied
                // into that rule's start and end points.
                LineBy2LinElemConstraintRule overLappedLineRule = this as LineBy2LinElemConstraintRule;
                if (null != overLappedLineRule)
                {
                    overLappedLineRule.StartPoint.SetCoordinates(baseLine.StartPoint.Coordinates);
                    overLappedLineRule.EndPoint.SetCoordinates(baseLine.EndPoint.Coordinates);
                }
            }

            if (null != objectSpace)
            {
                objectSpace.PersistChanges(this);
            }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (null == TargetDirection)
            {
                report.AddLog(true, this, " : Missing TargetDirection.");
            }

            if (null == OriginPointEntity)
            {
                report.AddLog(true, this, " : Missing OriginPointEntity.");
            }
        }

        public void ReverseByMethod(SegmentDefinitionMethod method)
        {
            // Transitions: None goes to ByDistance for the Distance method and to ByPoint for any
            // other; a LineByOriginDirectionRule in ByPoint goes to ByDistance; every other state
            // returns to None. Example: an origin-direction rule reversed by Point, then Distance,
            // then Distance goes None, ByPoint, ByDistance, None.
            if (ReverseStatusState.None == ReverseStatus)
            {
                if (method == SegmentDefinitionMethod.Distance)
                {
                    ReverseStatus = ReverseStatusState.ByDistance;
                }
                else
                {
                    ReverseStatus = ReverseStatusState.ByPoint;
                }
            }
            else if (this is LineByOriginDirectionRule && ReverseStatusState.ByPoint == ReverseStatus)
            {
                ReverseStatus = ReverseStatusState.ByDistance;
            }
            else
            {
                ReverseStatus = ReverseStatusState.None;
            }

            // The subclass Reverse runs after the status change, so any rebuild it does sees the
            // new ReverseStatus.
            Reverse(method); // Do change to the owned entity
        }

        public override GeometricEntity TargetGeometricEntity
        {
            get
            {
                return null;
            }
        }

        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if(false == base.HasImpact(changeInfo))
            {
                return false;
            }
            // Beyond the base decision, a change matters only while the owned direction parameter
            // exists.
            return null != TargetDirection;
        }

        protected override uint TargetEntityTag
        {
            get
            {
                return (uint)LineRuleTargetTag.TargetGeometry;
            }
        }
    }
}
