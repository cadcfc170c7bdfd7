using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class DTMEntityRule : BaseGeometricRule
    {
        private bool m_isDirty;

        private enum TargetTags
            {
            TargetGeometry,
            }

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityRule"/> class.
        /// </summary>
        protected DTMEntityRule()
            {
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityRule"/> class.
        /// </summary>
        /// <param name="civilModel">The civil model.</param>
        /// <param name="targetDTMEntity">The target DTM entity.</param>
        public DTMEntityRule(Bentley.RalmeNo.Model.CivilModel civilModel, DTMEntity targetDTMEntity)
            :
            base(civilModel, targetDTMEntity, false)
            {
            }
        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityRule"/> class.
        /// </summary>
        /// <param name="targetDTMEntity">The target DTM entity.</param>
        public DTMEntityRule(DTMEntity targetDTMEntity)
            :
            base(null, targetDTMEntity, false)
            {
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMEntityRule"/> class.
        /// </summary>
        /// <param name="civilModel">The civil model.</param>
        public DTMEntityRule(Bentley.RalmeNo.Model.CivilModel civilModel)
            :
            base(civilModel)
            {
            }
            #endregion

        #region properties
        /// <summary>
        /// Gets the target geometric entity.
        /// </summary>
        /// <value>The target geometric entity.</value>
        public DTMEntity TargetDTMEntity { get { return this.TargetEntity as DTMEntity; } }

        /// <summary>
        /// Sets the target DTM entity.
        /// </summary>
        /// <param name="target">The target.</param>
        public void SetTargetDTMEntity(DTMEntity target)
            {
            // An entity that is already present is replaced rather than set again.
            if (this.TargetDTMEntity != null)
                this.ReplaceTargetEntity(target);
            else
                this.SetTargetEntity(target);
            }
        #endregion

        #region functions

        internal void AddObjectStatusInternal(uint tag, ObjectStatus objectStatus)
            {
            // Makes the protected AddObjectStatus available to other types in this assembly.
            this.AddObjectStatus(tag, objectStatus);
            }
        void ApplyAllEdits(Bentley.TerrainModelNET.DTM dtm, bool preTrianglution)
            {
            // Sources are applied in list order. A later source's edits act on the DTM as left by
            // the earlier ones.
            foreach (DTMEntitySource source in this.TargetDTMEntity.DTMEntitySourceList)
                {
                source.ApplyEdits(dtm, preTrianglution);
                }
            }

        /// <summary>
        /// Retriangulates the target DTM
        /// </summary>
        /// <returns></returns>
        public TriangulationReport Retriangulate()
            {
            // The order matters: pre-triangulation edits, then triangulation, then
            // post-triangulation edits. The returned report covers the triangulation before the
            // post edits are applied.
            ApplyAllEdits(this.TargetDTMEntity.DTM, true);
            var report = this.TargetDTMEntity.DTM.Triangulate();
            ApplyAllEdits(this.TargetDTMEntity.DTM, false);
            return report;
            }


        /// <summary>
        /// Updates the target DTM.
        /// </summary>
        /// <param name="geometricSpace">The geometric space.</param>
        protected void UpdateDTM(GeometricSpace geometricSpace)
            {
            // Tag 400 is the tag TriangulateDTM uses for its failure message, so a failure from an
            // earlier update is cleared before this one runs.
            this.RemoveObjectStatus(400);

            if (this.TargetDTMEntity.DTM != null)
                {
                // Pre-triangulation edits are applied to the DTM the entity already holds, and
                // only when it has one. The DTM built on the next line only gets the
                // post-triangulation edits.
                ApplyAllEdits(this.TargetDTMEntity.DTM, true);
                }
            
            Bentley.TerrainModelNET.DTM dtm = this.ConstructTarget();
            
            if (dtm != null)
                ApplyAllEdits(dtm, false);

            DTMEntity dtmEntity = this.TargetDTMEntity;
            if(dtm != null)
                {
                dtmEntity.AssignDTM(dtm);
                dtmEntity.State = Bentley.RalmeNo.GeometryModel.State.Valid;
                }
            else
                {
                // If construction fails, an existing DTM is kept as it is. A new empty DTM is
                // assigned only when there is none, so the entity always ends up with a DTM,
                // marked Invalid.
                if(dtmEntity.DTM == null)
                    {
                    dtm = new Bentley.TerrainModelNET.DTM();
                    dtmEntity.AssignDTM(dtm);
                    }
                dtmEntity.State = Bentley.RalmeNo.GeometryModel.State.Invalid;
                }
            }

        /// <summary>
        /// Removes the object status by 
        /// </summary>
        /// <param name="tag">The tag.</param>
        public void RemoveObjectStatus(uint tag)
            {
            base.RemoveObjectStatus(tag);
            }
        /// <summary>
        /// Triangulates the DTM.
        /// </summary>
        /// <param name="dtm">The DTM.</param>
        protected void TriangulateDTM(Bentley.TerrainModelNET.DTM dtm)
            {
            // triangulate the dtm
            bool isTriangulated = false;
            String errorMessage = "";
            // A failed triangulation shows up either as Success being false or as an exception.
            // Both cases lead to the same status message below.
            try
                {
                isTriangulated = dtm.Triangulate().Success;
                }
            catch (Exception e)
                {
                // Only the exception message is kept. When Success is false without an exception,
                // this stays empty and the long message ends in " - ".
                errorMessage = e.Message;
                }

            if (!isTriangulated)
            {
                // Tag 400 here must match the tag UpdateDTM removes. Otherwise old failure
                // messages would build up across updates.
                if (this.TargetDTMEntity != null)
                    this.AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error,
                                                400, this.TargetDTMEntity.Name,
                                                StringLocalizer.Instance.GetLocalizedString("TriangulationFailed"), StringLocalizer.Instance.GetLocalizedString("TriangulationFailed") + " - " +
                                                errorMessage);
                else
                    this.AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error,
                                                400, "Terrain Element",
                                                StringLocalizer.Instance.GetLocalizedString("TriangulationFailed"), StringLocalizer.Instance.GetLocalizedString("TriangulationFailed") + " - " +
                                                errorMessage);
                }
            }
        /// <summary>
        /// Makes the target dirty.
        /// </summary>
        protected void MakeTargetDirty()
            {
            // Does nothing when no target entity is set.
            if (this.TargetDTMEntity != null)
                this.TargetDTMEntity.Touch();
            }
        /// <summary>
        /// Creates the DTM.
        /// </summary>
        /// <param name="factory">The factory.</param>
        /// <exception cref="System.ArgumentNullException">factory</exception>
        protected void CreateDTM(IDTMEntityFactory factory)
            {
            this.SetTargetDTMEntity(this.CreateDTMEntity(factory));
            }
        /// <summary>
        /// Creates the DTM.
        /// </summary>
        /// <param name="template">The template.</param>
        /// <exception cref="System.ArgumentNullException">templateelement</exception>
        protected void CreateDTM(DTMEntity template)
            {
            this.SetTargetDTMEntity(this.CreateDTMEntity(template));
            }
        private DTMEntity CreateDTMEntity(IDTMEntityFactory factory)
            {
            if (factory == null)
                throw new ArgumentNullException("factory");

            DTMEntity dtmEntity = null;
            // If construction returns null, the entity is still created, with an empty DTM and the
            // Invalid state, so the caller always gets an entity.
            Bentley.TerrainModelNET.DTM dtm = this.ConstructTarget();
            if(dtm == null)
                {
                dtm = new Bentley.TerrainModelNET.DTM();
                dtmEntity = factory.CreateDTMEntity(dtm);
                dtmEntity.State = State.Invalid;
                }
            else
                {
                dtmEntity = factory.CreateDTMEntity(dtm);
                dtmEntity.State = State.Valid;
                }
            // This rule is added as a source only when it implements IDTMSource.
            if (dtmEntity != null && this is IDTMSource)
                dtmEntity.AddSource((IDTMSource) this);
            return dtmEntity;
            }
        private DTMEntity CreateDTMEntity(DTMEntity templateElement)
            {
            if (templateElement == null)
                throw new ArgumentNullException("templateElement");
            // The template itself gets the new DTM and state, and is returned. No copy is made.
            DTMEntity dtmEntity = templateElement;
            Bentley.TerrainModelNET.DTM dtm = this.ConstructTarget();
            if(dtm == null)
                {
                dtm = new Bentley.TerrainModelNET.DTM();
                dtmEntity.AssignDTM(dtm);
                dtmEntity.State = State.Invalid;
                }
            else
                {
                dtmEntity.AssignDTM(dtm);
                dtmEntity.State = State.Valid;
                }
            if (dtmEntity != null)
                dtmEntity.AddSource((IDTMSource) this);
            return dtmEntity;
            }
        /// <summary>
        /// Constructs the target dtm.
        /// </summary>
        /// <returns></returns>
        protected abstract TerrainModelNET.DTM ConstructTarget();
        /// <summary>
        /// Evaluates the target
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
            {
            GeometricModel geometricModel = this.TargetDTMEntity.GeometricSpace.GeometricModel;
            // The geometric model is persisted only when the 3D space was just created, before the
            // DTM is updated inside that space.
            if (geometricModel.CreateThreeDSpaceIfNotExist())
                objectSpace.PersistChanges(geometricModel);

            UpdateDTM(geometricModel.ThreeDSpace);
            CheckDTM(geometricModel.ThreeDSpace, objectSpace);
            // The rule is persisted after both the update and the checks, so the status messages
            // they add are saved with it.
            objectSpace.PersistChanges(this);
            }
        /// <summary>
        /// Checks the DTM.
        /// </summary>
        /// <param name="geometricSpace">The geometric space.</param>
        /// <param name="objectSpace">The object space.</param>
        public void CheckDTM(GeometricSpace geometricSpace, IObjectTracker objectSpace)
            {
            DTMEntityErrorFactory.CheckDTM(this.TargetDTMEntity.DTM, this.TargetDTMEntity, this, geometricSpace, objectSpace);
            }
        /// <summary>
        /// Checks the integrity.
        /// </summary>
        /// <param name="report">The report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // Only a missing target is reported. The DTM itself is not checked here.
            if (this.TargetDTMEntity == null)
                report.AddLog(true, this, " : Missing TargetDTMEntity.");
            }

        /// <summary>
        /// Called when [pre evaluation].
        /// </summary>
        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
            {
            // Every change set is accepted, so Evaluate always goes on to evaluate the target.
            return TargetEvaluationStatus.Accepted;
            }

        /// <summary>
        /// Called when [post evaluation].
        /// </summary>
        protected override void OnPostEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
            {
            }

        #endregion

        #region Properties
        /// <summary>
        /// Gets the evaluation mode of the rule.
        /// </summary>
        /// <value>Evaluation mode of the rule.</value>
        public override EvaluationMode EvaluationMode
            {
            get
                {
                // Manual evaluation mode.
                return EvaluationMode.Manual;
                }
            }
        /// <summary>
        /// Evaluates the specified object space.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        /// <param name="changeEvents">The change events.</param>
        /// <param name="info">The information.</param>
        /// <returns></returns>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            if (OnPreEvaluation(objectSpace, changeEvents) == TargetEvaluationStatus.Accepted)
                {
                try
                    {
                    // A NullReferenceException, for example from a missing target entity, turns
                    // the result into Invalid. Any other exception propagates to the caller.
                    EvaluateTarget(objectSpace);
                    }
                catch (NullReferenceException)
                    {
                    return new RuleEvaluationReport(RuleProcessingStatus.Rejected);
                    }
                finally
                    {
                    // Post-evaluation runs in every case, whether evaluation succeeds, returns
                    // Invalid, or throws.
                    OnPostEvaluation(objectSpace, changeEvents);
                    }
                }
            // This is also returned when pre-evaluation is not Accepted, even though the target
            // was then never evaluated.
            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
            }

        /// <summary>
        /// Gets the unique tag value of target geometry ing the selection sets. This is useful for querying information on rule from 
        /// target selection sets.
        /// </summary>
        /// <value>Unique wellknow tag.</value>
        protected override uint TargetEntityTag
            {
            // The target tag is the first enum member, which is 0.
            get { return (uint)TargetTags.TargetGeometry; }
            }


        // 
        //  Summary:
        //      Returns true if the DTM Entity is dirty.
        protected internal bool IsDirty
            {
            get { return m_isDirty; }
            set { m_isDirty = value; }
            }

        // 
        //  Summary:
        //      Returns the target dtm Entity
        public override GeometricEntity TargetGeometricEntity
            {
            get { return TargetDTMEntity; }
            }
        #endregion

        internal ObjectStatus AddObjectStatusMessage(String applicationId, ObjectStatusCategory.ObjectStatusCategoryType errorType, uint errorTag, String objectName, String shortMessage, String longMessage)
            {
            ObjectStatus objectStatus = this.AddObjectStatus(applicationId, errorType, errorTag, objectName, shortMessage, longMessage);
            return objectStatus;
            }

        internal ObjectStatus AddGeometricObjectStatusMessage(String applicationId, ObjectStatusCategory.ObjectStatusCategoryType errorType, uint errorTag, String objectName, String shortMessage, String longMessage, DPoint3d spriteLocation, GeometricSpace geometricSpace)
            {
            ObjectStatus objectStatus = this.AddGeometricObjectStatus(applicationId, errorType, errorTag, objectName, shortMessage, longMessage, spriteLocation, geometricSpace);
            return objectStatus;
            }
        } // End of Class
} // End of namespace
