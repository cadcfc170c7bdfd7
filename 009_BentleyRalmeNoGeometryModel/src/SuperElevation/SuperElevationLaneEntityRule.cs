/*
 * A rule that ties a superelevation named entity, registered as a mandatory reference, to a target
 * lane entity. It also stores the lane's display settings (color index, section name, visibility),
 * the plan element with its superelevation space, and an optional name set for finding lanes by
 * name. It declares EvaluationMode.Both, reports impact for every change, and lists its target as
 * the single entity it updates. On evaluation it increments the target's touch count and persists
 * the rule, then the target, through the supplied object tracker. Any missing input, missing
 * target or exception becomes a failure report.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.EC.Persistence;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public sealed class SuperElevationLaneEntityRule : EnhancedRule
    {

        /// <summary>
        /// The key under which the named entity is registered with the base rule. The constructor
        /// and the SuperElevationNamedEntity getter both cast it to UInt32, so they must use the
        /// same member.
        /// </summary>
        private enum ReferenceTag
        {
            SuperElevationNamedEntity
        };

        private SuperElevationLaneEntityRule()
            : base()
        {
        }

        internal static SuperElevationLaneEntityRule Create()
        {
            return new SuperElevationLaneEntityRule();
        }

        /// <summary>
        /// The constructor shows the lane as visible by default. It sets no target lane, so the
        /// target holder keeps its initial ObjectHolder until TargetSuperElevationLaneEntityHolder
        /// is assigned. The plan element is dereferenced, so a null one throws.
        /// </summary>
        public SuperElevationLaneEntityRule(CivilModel civilModel, LinearEntity2dInPlan planElement, SuperElevationNamedEntity superElevationNamedEntity, UInt32 colorIndex, String sectionName)
            : base(civilModel)
        {

            m_colorIndex = colorIndex;
            m_sectionName = sectionName;
            m_displayInView = true;

            m_superElevationSpaceHolder.ObjectReference = planElement.SuperElevationSpace;
            m_linearEntity2dInPlanHolder.ObjectReference = planElement;

            // The named entity is stored by the base rule, not in a field, and is read back
            // through GetReferenceEntity with the same tag.
            AddMandatoryReferenceEntity((UInt32)ReferenceTag.SuperElevationNamedEntity, superElevationNamedEntity);
        }

        public UInt32 LaneColorIndex 
        {
            get
            {
                return m_colorIndex;
            }

            set
            {
                m_colorIndex = value;
            }
        }

        public bool DisplayInView
        {
            get
            {
                return m_displayInView;
            }

            set
            {
                m_displayInView = value;
            }
        }

        public String SectionName
        {
            get 
            {
                return m_sectionName;
            }
            set 
            {
                m_sectionName = value;
            }
        }

        public SuperElevationNamedEntity SuperElevationNamedEntity
        {
            get
            {
                return GetReferenceEntity<SuperElevationNamedEntity>((UInt32)ReferenceTag.SuperElevationNamedEntity);
            }
        }

        /// <summary>
        /// Null when the target holder holds no lane entity, in which case EvaluateTarget returns
        /// false and Evaluate reports Failure.
        /// </summary>
        public SuperElevationLaneEntity TargetSuperElevationLaneEntity
        {
            get
            {
                return m_targetSuperElevationLaneEntityHolder.ObjectReference as SuperElevationLaneEntity;
            }
        }

        public LinearEntity2dInPlan BaseHorizontal
        {
            get
            {
                return m_linearEntity2dInPlanHolder.ObjectReference as LinearEntity2dInPlan;
            }
        }

        public SuperElevationLaneEntityNameSet SuperElevationLaneNameEnitySet
        {
            get 
            {
                return m_superElevationLaneEntityNameSetHolder.ObjectReference as SuperElevationLaneEntityNameSet;
            }

            set
            {
                m_superElevationLaneEntityNameSetHolder.ObjectReference = value;
            }
        }

        /// <summary>
        /// ExistName is checked before Get, so a missing set or an unknown name gives null. The
        /// property is read anew on each use.
        /// </summary>
        public SuperElevationLaneEntity GetSuperElevationLaneEntityByName(string name)
        {
            if (SuperElevationLaneNameEnitySet != null && SuperElevationLaneNameEnitySet.ExistName(name))
            {
                return SuperElevationLaneNameEnitySet.Get(name);
            }
            else
            {
                return null;
            }
        }

        public SuperElevationSpace SuperElevationSpace
        {
            get
            {
                return m_superElevationSpaceHolder.ObjectReference as SuperElevationSpace;
            }
        }

        /// <summary>
        /// Always Both, regardless of state.
        /// </summary>
        public override EvaluationMode EvaluationMode
        {
            get 
            {
                return EvaluationMode.Both;
            }
        }

        protected override System.Collections.Generic.IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            // A single entry marks the target lane for update. The target is read from its holder
            // at enumeration time, since the method is an iterator.
            RuleImpactOnTarget impactInfo = new RuleImpactOnTarget(ChangeSetElementState.Update, TargetSuperElevationLaneEntity, false, false);
            yield return impactInfo;
        }

        /// <summary>
        /// Every change counts as having impact. The change info is not inspected.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            return true;
        }

        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo>  changeEvents, DependencyCycleInfo info)
        {
            // Status mapping: a null tracker or null event list gives Failure; a false result from
            // EvaluateTarget gives Failure; otherwise Success. The change events themselves are
            // only null-checked, never read.
            try
            {
                if (objectSpace != null && changeEvents != null)
                {
                    if (!EvaluateTarget(objectSpace))
                    {
                        return new RuleEvaluationReport(RuleProcessingStatus.Failure);
                    }
                }
                else
                {
                    return new RuleEvaluationReport(RuleProcessingStatus.Failure);
                }
                return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }
            catch (Exception e)
            {
                // Any exception from evaluation is turned into a Failure report carrying Error
                // severity, the exception's source and its message, so it does not escape
                // Evaluate.
                return new RuleEvaluationReport(RuleProcessingStatus.Failure, LogSeverity.Error, e.Source, e.Message);
            }
        }


        /// <summary>
        /// The order is: check for a target, increment its touch count, persist this rule, then
        /// persist the target. If there is no target, nothing is touched or persisted.
        /// </summary>
        internal bool EvaluateTarget(IObjectTracker objectSpace)
        {
            if (TargetSuperElevationLaneEntity == null)
            {
                return false;
            }

            TargetSuperElevationLaneEntity.Touch();
           
            objectSpace.PersistChanges(this);
            objectSpace.PersistChanges(TargetSuperElevationLaneEntity);

            return true;
        }

        internal IObjectHolder TargetSuperElevationLaneEntityHolder
        {
            get
            {
                return m_targetSuperElevationLaneEntityHolder;
            }

            set
            {
                m_targetSuperElevationLaneEntityHolder = value;
            }
        }

        /// <summary>
        /// The override leaves the integrity report untouched.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }

        /// <summary>
        /// The color index defaults to 0, the section name to empty, and visibility to true. The
        /// constructor overwrites all three.
        /// </summary>
        private UInt32 m_colorIndex = 0;
        private String m_sectionName = "";
        private bool m_displayInView = true;

        private IObjectHolder m_targetSuperElevationLaneEntityHolder = new ObjectHolder();
        private IObjectHolder m_superElevationSpaceHolder = new ObjectHolder();
        private IObjectHolder m_linearEntity2dInPlanHolder = new ObjectHolder();
        private IObjectHolder m_superElevationLaneEntityNameSetHolder = new ObjectHolder();
    }
}
