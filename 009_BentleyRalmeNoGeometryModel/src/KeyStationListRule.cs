/*
 * Defines a deferred rule that ties a key station list to the alignment that holds it. Create
 * builds the rule with the alignment as its mandatory reference and a newly added key station list
 * as its owned, driven target. When evaluated, the rule marks that list through Touch and persists
 * the change.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.EC.Persistence;

namespace Bentley.RalmeNo.GeometryModel
    {
    public sealed class KeyStationListRule : EnhancedRule
        {
        // Tags for instignated relationships
        private enum ReferenceTag
            {
            Alignment = 1
            }
        private enum TargetTag
            {
            KeyStationListEntity = 1
            }

        // Constructors
        private KeyStationListRule()
            { }

        /// <summary>
        /// Provides a new instance of a KeyStationListRule
        /// </summary>
        /// <returns></returns>
        internal static KeyStationListRule Create()
            {
            return new KeyStationListRule();
            }

        /// <summary>
        /// horizontalReference must be non-null, because AddKeyStationList is called on it
        /// directly. The list is created on the alignment first and then registered as the rule's
        /// owned target.
        /// </summary>
        public static KeyStationListRule Create(IObjectTracker objectTracker, string name, LinearEntity2dInPlan horizontalReference)
            {
            KeyStationListRule rule = Create();
            rule.AddMandatoryReferenceEntity((uint)ReferenceTag.Alignment, horizontalReference);
            KeyStationListEntity keyStationList = horizontalReference.AddKeyStationList(objectTracker, name);
            rule.AddDrivenOwnedTargetEntity((uint)TargetTag.KeyStationListEntity, keyStationList);
            return rule;
            }

        // Public
        public KeyStationListEntity KeyStationListEntity
            {
            get
                {
                return GetTargetEntity<KeyStationListEntity>((uint)TargetTag.KeyStationListEntity);
                }
            }

        public LinearEntity2dInPlan Alignment
            {
            get
                {
                return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.Alignment);
                }
            }

        public LinearElement Geometry
            {
            get
                {
                // Null when the rule has no alignment reference.
                return Alignment?.PlanGeometry;
                }
            }

        public override EvaluationMode EvaluationMode
            {
            get
                {
                return EvaluationMode.Deferred;
                }
            }

        // Private
        private bool AlignmentWasModified(ObjectChangeInfo changeInfo)
            {
            if (changeInfo != null && changeInfo.CLRObject is LinearEntity2dInPlan && changeInfo.Action == ChangeSetElementState.Modified)
                {
                return true;
                }
            return false;
            }

        private bool AlignmentWasModified(IEnumerable<ObjectChangeInfo> changeEvents)
            {
            foreach (ObjectChangeInfo changeInfo in changeEvents)
                {
                if (AlignmentWasModified(changeInfo))
                    {
                    return true;
                    }
                }
            return false;
            }

        // Protected
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // Exceptions are not propagated; they become a Failure report at Error severity that
            // carries the exception's source and message.
            try
                {
                // A null object space, a null change list or a missing target list each give a
                // plain Failure report; an empty change list still goes on to touch the list.
                if (objectSpace != null && changeEvents != null)
                    {
                    KeyStationListEntity keyStationList = KeyStationListEntity;
                    if (keyStationList != null)
                        {
                        keyStationList.Touch();
                        // Persists with the rule itself as the argument, not the touched list.
                        objectSpace.PersistChanges(this);
                        return new RuleEvaluationReport(RuleProcessingStatus.Success);
                        }
                    }
                return new RuleEvaluationReport(RuleProcessingStatus.Failure);
                }
            catch (Exception ex)
                {
                return new RuleEvaluationReport(RuleProcessingStatus.Failure, LogSeverity.Error, ex.Source, ex.Message);
                }
            }

        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            }
        }
    }
