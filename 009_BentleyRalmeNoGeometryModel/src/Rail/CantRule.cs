/*
 * Rule that keeps a driven CantEntity in step with the objects it references: an alignment plus a
 * speed table, an optional cant table, or a mainline cant. Each public Create overload adds a new
 * CantEntity to the model's CantEntityNameSet under the given name, makes it the rule's owned
 * target, and registers the references under fixed tags. Evaluation is deferred. HasImpact lets
 * through only speed table modifications, non-embedded alignment modifications and certain cant
 * entity modifications. Evaluate then sorts the whole batch of events into flags, runs at most one
 * update on the target, touches it and persists the rule.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Bentley.RalmeNo.GeometryModel.Rail
{
    [Serializable]
    public sealed class CantRule : BaseConstrainedPointOwnerRule
    {
        #region Strongly Type Tags
        /// <summary>
        /// Each value is the key used both when a reference is registered in Create and when it is
        /// read back through GetReferenceEntity, so a value changed on one side breaks that lookup.
        /// </summary>
        private enum ReferenceTag
        {
            Alignment = 1,
            SpeedTable = 2,
            MainlineCant = 3,
            CantTable = 4
        }
        /// <summary>
        /// There is a single target slot, which holds the CantEntity that the rule drives.
        /// </summary>
        private enum TargetTag
        {
            Cant = 1
        }
        #endregion
        private CantRule()
            : base(false)
        {

        }
        /// <summary>
        /// Parameterless factory used by the public Create overloads, which then attach the target
        /// and references to the instance it returns.
        /// </summary>
        internal static CantRule Create()
        {
            return new CantRule();
        }

        /// <summary>
        /// Speed-table variant: the cant entity's alignment is taken from speedTable.Alignment, so
        /// the speed table must already have an alignment. Only the alignment and the speed table
        /// are registered, both as mandatory references.
        /// </summary>
        public static CantRule Create(string name, GeometricModel geomModel, ILinearEntity2dFactory factory, SpeedTable speedTable, DistanceDefinition distanceDefintion)
        {
            // The entity is created and named in the model's set before the rule exists, and the
            // rule then takes it as its owned target.
            CantEntity summaryCant = geomModel.CantEntityNameSet.Add(name, geomModel, factory, speedTable.Alignment, distanceDefintion);

            CantRule cantRule = Create();

            cantRule.AddDrivenOwnedTargetEntity((uint)TargetTag.Cant, summaryCant);
            cantRule.AddMandatoryReferenceEntity((uint)ReferenceTag.Alignment, speedTable.Alignment);
            cantRule.AddMandatoryReferenceEntity((uint)ReferenceTag.SpeedTable, speedTable);

            return cantRule;
        }


        /// <summary>
        /// Same as the speed-table variant, but it also accepts a cant table. The table is
        /// registered as a non-mandatory reference only when it is non-null, so passing null gives
        /// the same rule as the shorter overload.
        /// </summary>
        public static CantRule Create(string name, GeometricModel geomModel, ILinearEntity2dFactory factory, SpeedTable speedTable, DistanceDefinition distanceDefintion, CantTableBase cantTable)
        {
            CantEntity summaryCant = geomModel.CantEntityNameSet.Add(name, geomModel, factory, speedTable.Alignment, distanceDefintion);

            CantRule cantRule = Create();

            cantRule.AddDrivenOwnedTargetEntity((uint)TargetTag.Cant, summaryCant);
            cantRule.AddMandatoryReferenceEntity((uint)ReferenceTag.Alignment, speedTable.Alignment);
            cantRule.AddMandatoryReferenceEntity((uint)ReferenceTag.SpeedTable, speedTable);
            if (cantTable != null)
            {
                cantRule.AddNotMandatoryReferenceEntity((uint)ReferenceTag.CantTable, cantTable, false);
            }


            return cantRule;
        }

        /// <summary>
        /// Mainline variant: it takes an explicit alignment and an existing cant entity as the
        /// mainline reference instead of a speed table. No SpeedTable reference is registered, so a
        /// speed table change can never be matched against this rule's references.
        /// </summary>
        public static CantRule Create(string name, GeometricModel geomModel, ILinearEntity2dFactory factory, LinearEntity2dInPlan alignment,
                                        CantEntity mainlineCant, DistanceDefinition distanceDefintion)
        {
            CantEntity cantEntity = geomModel.CantEntityNameSet.Add(name, geomModel, factory, alignment, distanceDefintion);

            CantRule cantRule = Create();
            cantRule.AddDrivenOwnedTargetEntity((uint)TargetTag.Cant, cantEntity);
            cantRule.AddMandatoryReferenceEntity((uint)ReferenceTag.Alignment, alignment);
            cantRule.AddMandatoryReferenceEntity((uint)ReferenceTag.MainlineCant, mainlineCant);
            return cantRule;
        }

        #region Properties
        internal CantTableBase CantTable
        {
            get
            {
                return GetReferenceEntity<CantTableBase>((uint)ReferenceTag.CantTable);
            }
        }
        public CantEntity TargetCant
        {
            get
            {
                return GetTargetEntity<CantEntity>((int)TargetTag.Cant);
            }
        }
        /// <summary>
        /// Get the SpeedTable for this Cant
        /// </summary>
        internal SpeedTable SpeedTable
        {
            get
            {
                return this.GetReferenceEntity<SpeedTable>((uint)ReferenceTag.SpeedTable);
            }
        }

        /// <summary>
        /// Get the Alignment for thie Cant.
        /// </summary>
        internal LinearEntity2dInPlan Alignment
        {
            get { return this.GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.Alignment); }
        }

        /// <summary>
        /// Uses the null-conditional operator, so it yields null when no alignment reference is
        /// present instead of throwing.
        /// </summary>
        internal LinearElement Geometry
        {
            get { return this.Alignment?.PlanGeometry; }
        }

        /// <summary>
        /// Get the main line cant that this cant is attached to.
        /// </summary>
        internal CantEntity MainlineCant
        {
            get
            {
                return GetReferenceEntity<CantEntity>((uint)ReferenceTag.MainlineCant);
            }
        }

        public override EvaluationMode EvaluationMode
        {
            get
            {
                return EvaluationMode.Deferred;
            }
        }
        #endregion

        #region  Private Methods

        /// <summary>
        /// True only for a Modified action on a SpeedTable object. A null change, an addition or a
        /// deletion all give false.
        /// </summary>
        private bool SpeedTableWasModified(ObjectChangeInfo changeInfo)
        {
            bool isSpeedTableChange = false;

            if (changeInfo != null)
            {
                // Modify event occurred on a SpeedTable object.
                if (changeInfo.CLRObject is SpeedTable && changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified)
                    isSpeedTableChange = true;
            }

            return isSpeedTableChange;
        }

        /// <summary>
        /// Like the speed table check, but a change reported on an embedded object of the alignment
        /// is excluded, so only direct alignment modifications count.
        /// </summary>
        private bool AlignmentWasModified(ObjectChangeInfo changeInfo)
        {
            bool isAlignmentChange = false;

            if (changeInfo != null)
            {
                // Modify event occurred on an alignment object.
                if (changeInfo.CLRObject is LinearEntity2dInPlan && changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified && !changeInfo.IsOnEmbedded)
                {
                    // Modifications on embedded objects are ignored.
                    isAlignmentChange = true;
                }
            }

            return isAlignmentChange;
        }

        /// <summary>
        /// Indicates whether the change has an impact on the AlignmentCant.
        /// </summary>
        /// <param name="changeInfo">Information about the change that took place.</param>
        /// <returns>True if the change has an impact on the AlignmentCant entity, false otherwise.</returns>
        private bool CantEntityWasModified(ObjectChangeInfo changeInfo)
        {
            // Decision for a Modified action on a CantEntity. If the change is embedded, it counts
            // only when the embedded object is a LinElemToLinElemStartEndDistanceRule or an
            // ObjectSettingsRule. A relationship-only change does not count. A direct modification
            // always counts. Any other object type or action gives false.
            bool isCantEntityChange = false;
            if (changeInfo != null)
            {
                // Object modified event occurred on a cant entity object.
                if (changeInfo.CLRObject is CantEntity && changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified)
                {
                    // There are all the other potential changes that are relevant but don't have a backlink on the entity.
                    // 1. Geometry has changed (link)
                    // 2. SpeedTable has changed (link)
                    // 3. SpeedTable content has changed (EC content)

                    // We touch our CantEntity when one of our LinElemToLinElemStartEndDistanceRules evaluates ,
                    //  which will cause this rule to evaluate following the LinElemToLinElemStartEndDistanceRule.
                    if (changeInfo.EmbeddedObjectChange != null)
                    {
                        // Any other embedded object type is ignored here, so a change to such an
                        // object alone does not re-run the rule.
                        if (changeInfo.EmbeddedObjectChange.CLRObject is LinElemToLinElemStartEndDistanceRule ||
                            changeInfo.EmbeddedObjectChange.CLRObject is RalmeNo.ContentManagementModel.ObjectSettingsRule)
                        {
                            isCantEntityChange = true;
                        }
                        else
                        {
                            isCantEntityChange = false;
                        }
                    }
                    // We touch our CantEntity when one of our CantStationPoint's properties is modified instead of setting the relationship modified when an embedded
                    //   node is modified.
                    else if (changeInfo.RelationshipChangeInfo != null)
                    {
                        // Relationship changes on the entity are deliberately not treated as cant
                        // changes.
                        isCantEntityChange = false;
                    }
                    else
                    {
                        isCantEntityChange = true;// the modification is not embedded.
                    }

                }
            }
            return isCantEntityChange;
        }

        /// <summary>
        /// Verify that the change warrants this rule being re-evaluated.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            // The checks short-circuit, so the first match returns true. The order does not change
            // the outcome, and a null changeInfo fails all three checks.
            if (SpeedTableWasModified(changeInfo))
            {
                return true;
            }
            if (AlignmentWasModified(changeInfo))
            {
                return true;
            }
            if (CantEntityWasModified(changeInfo))
            {
                return true;
            }
            return false;
        }


        /// <summary>
        /// Applies the batched changes to the target cant. Failures are reported through
        /// RuleEvaluationReport, not thrown.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            try
            {
                if (objectSpace != null && changeEvents != null)
                {
                    // The target is resolved through the Cant tag that every Create overload
                    // registers.
                    CantEntity cant = this.TargetCant;

                    // When application object settings of the cant type exist, their
                    // LinearGeometryAspect is copied onto the cant before any update runs, so the
                    // update sees the current aspect.
                    if (cant.ObjectSettings != null)
                    {
                        ContentManagement.CantObjectSettings objectSettings = null;
                        cant.ObjectSettings.TryGetApplicationObjectSettings<ContentManagement.CantObjectSettings>(out objectSettings);
                        if (objectSettings != null)
                        {
                            // get the LinearGeometry aspect from Object Settings
                            cant.SetGeometryAspect(objectSettings.LinearGeometryAspect);
                        }
                    }

                    // The target must exist and have geometry; otherwise execution falls through
                    // to the Rejected report below.
                    if (cant != null && cant.Geometry != null)
                    {
                        bool speedChanged = false;
                        bool geomChanged = false;
                        bool cantChanged = false;

                        // With no station points, the classification loop is skipped and no update
                        // method runs, but the entity is still touched and persisted.
                        if (cant.CantStationPointList.Count > 0)
                        {

                            // Each event sets at most one flag, tested in the order speed table,
                            // alignment, cant. For example, an event that is both a speed table
                            // change and something else only sets speedChanged.
                            foreach (ObjectChangeInfo objChangeInfo in changeEvents)
                            {
                                if (SpeedTableWasModified(objChangeInfo))
                                {
                                    speedChanged = true;
                                }
                                else if (AlignmentWasModified(objChangeInfo))
                                {
                                    geomChanged = true;
                                }
                                else if (CantEntityWasModified(objChangeInfo))
                                {
                                    cantChanged = true;
                                }
                            }
                        }
                        // Only one update runs per evaluation, chosen by priority: geometry, then
                        // cant, then speed. For example, a batch containing both an alignment
                        // modification and a speed table modification calls only UpdateGeometry.
                        if (geomChanged)
                        {
                            cant.UpdateGeometry();
                        }
                        else if( cantChanged)
                        {
                            cant.UpdateCant();
                        }
                        else if (speedChanged)
                        {
                            cant.UpdateSpeed();
                        }

                        // The touch happens on every accepted evaluation, including when no flag
                        // was set.
                        cant.Touch();

                        // Changes are persisted before the Accepted report is returned.
                        objectSpace.PersistChanges(this);
                        return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
                    }
                }
                // Reached when the object space or the event list is null, or when the target or
                // its geometry is missing.
                return new RuleEvaluationReport(RuleProcessingStatus.Rejected);
            }
            catch (Exception exception)
            {
                // Any exception becomes a Rejected report with error severity that carries the
                // exception's source and message, so it does not escape to the caller.
                return new RuleEvaluationReport(RuleProcessingStatus.Rejected, LogSeverity.Error, exception.Source, exception.Message);
            }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
        #endregion
    }
}
