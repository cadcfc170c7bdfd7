/*
 * Rule-based terrain source: a DTMEntityRule that also serves as an IDTMSource for a target
 * DTMEntity. The constructors that take a target register the rule on it through AddSource, while
 * the parameterless constructor registers nothing. Before each evaluation, the rule caches how
 * many sources the target has. RollbackTargetDTM uses that count to strip only this rule's
 * features when other sources share the target. Delete unregisters the rule and retriangulates the
 * target; when an object space is given, it also persists the target and deletes the rule in the
 * current transaction.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;

using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    public abstract class DTMEntitySourceRule : DTMEntityRule, IDTMSource
        {
        #region Locals
        private long m_userTag;
        private int m_numberOfSources;
        #endregion Locals

        protected DTMEntitySourceRule (CivilModel civmodel)
            : base (civmodel)
            {
            }

        protected DTMEntitySourceRule (CivilModel civmodel, DTMEntity targetEntity)
            : base (civmodel, targetEntity)
            {
            targetEntity.AddSource (this);
            }

        protected DTMEntitySourceRule (DTMEntity targetEntity)
            : base (targetEntity)
            {
            targetEntity.AddSource(this);
            }

        //for ECObects instantiation
        public DTMEntitySourceRule ()
            {}

        #region IDTMSource Properties
        protected internal abstract DTMFeatureUserTagRange UserTagRange
            {
            get;
            }
        public abstract string SourceName
            {
            get;
            }

        public abstract string IconName
            {
            get;
            }

        /// <summary>
        /// The explicit implementation forwards to the internal UserTag, so code outside the
        /// assembly reaches the tag only through IDTMSource.
        /// </summary>
        long IDTMSource.UserTag
            {
            get
                {
                return UserTag;
                }
            set
                {
                UserTag = value;
                }
            }

        internal long UserTag
            {
            get
                {
                return m_userTag;
                }
            set
                {
                m_userTag = value;
                }
            }

        bool FeatureHandler (DTMFeatureInfo featureInfo, object oArg)
            {
            DTM dtm = (DTM)oArg;
            if (dtm != null)
                {
                DTMFeatureId featureId = featureInfo.DtmFeatureId;
                dtm.DeleteFeatureById (featureId);
                }

            return true;
            }

        DTMFeatureUserTagRange IDTMSource.UserTagRange => UserTagRange;

        public virtual void Delete (IObjectSpace objectSpace)
            {
            // With no target there is nothing to unregister, so nothing is retriangulated,
            // persisted or deleted.
            if (TargetDTMEntity == null)
                return;

            DTMEntity dtmEntity = TargetDTMEntity;
            dtmEntity.RemoveSource (this);
            DTM tmpDTM = dtmEntity.DTM;
            // Retriangulates the target after this source is removed, then touches it.
            TriangulateDTM (tmpDTM);
            dtmEntity.Touch ();

            // With a null object space, the in-memory changes still happen, but nothing is
            // persisted, the rule is not marked for deletion and no transaction is closed.
            if (objectSpace != null)
                {
                objectSpace.PersistChanges (dtmEntity);
                objectSpace.MarkForDeletion (this);
                objectSpace.PersistChanges (this);
                objectSpace.CloseCurrentTransaction ();
                }
            }

        #endregion

        protected override TargetEvaluationStatus OnPreEvaluation (IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
            {
            // Cached before each evaluation; RollbackTargetDTM and CurrentNumberOfSources read
            // this value rather than counting again.
            m_numberOfSources = TargetDTMEntity.GetAllDTMEntitySources (objectSpace).Count;
            return base.OnPreEvaluation (objectSpace, changeEvents);
            }

        protected override void CheckIntegrity (ModelIntegrityReport report)
            {
            base.CheckIntegrity (report);
            }

        public int CurrentNumberOfSources
            {
            get
                { return m_numberOfSources; }
            protected set
                { m_numberOfSources = value; }
            }

        /// <summary>
        /// Returns a rule-specific adapter, whereas the entity-based source returns a
        /// DTMEntitySourceErrorAdapter.
        /// </summary>
        DTMEntityErrorAdapter IDTMSource.GetDTMEntityErrorAdapter()
            {
            return new DTMEntityRuleErrorAdapter (this);
            }

        /// <summary>
        /// Routes the interface call to the protected virtual method so that derived rules can
        /// supply their own helper.
        /// </summary>
        DTMEntityReportHelper IDTMSource.GetDTMEntityReportHelper()
            {
            return GetDTMEntityReportHelper();
            }

        protected virtual DTMEntityReportHelper GetDTMEntityReportHelper()
            {
            return new DTMEntitySourceHelper (TargetDTMEntity);
            }

        protected DTM RollbackTargetDTM()
            {
            // With more than one source, only this rule's features are removed and the trimmed DTM
            // is returned. With a count of 1 or 0, nothing is removed and null is returned.
            if (CurrentNumberOfSources > 1)
                {
                TargetDTMEntity.RemoveSourceFeatures (this);
                return TargetDTMEntity.DTM;
                }
            return null;
            }

        public virtual bool DisableConflictResolution => false;

        public virtual bool AllowManualEdit => false;
        }
    }
