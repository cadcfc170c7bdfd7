/*
 * Combines a reference object that implements IBooleanObject with an optional mesh cutter, and
 * writes boolean results back into that object. The constructor records both references and
 * evaluates the target once. The cuttees are the object's own mesh surfaces, and ConstructTarget
 * passes the mesh targets back through ApplyBooleanResultToObject. When a relationship on this
 * rule is deleted and no cutter remains, pre-evaluation raises a flag, and post-evaluation then
 * marks the rule for deletion.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel;
using static Bentley.RalmeNo.Model.EnhancedRule;

#nullable enable

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public class BooleanObjectBySurfaceRule : BooleanBySurfaceRule
    {
        private enum ReferenceTags
        {
            /// <summary>
            /// The tag value 10 is the key under which the boolean object is stored and looked up.
            /// </summary>
            ReferenceEntity = 10,
        }

        protected BooleanObjectBySurfaceRule() { }

        /// <summary>
        /// Uses the protected parameterless constructor, so no references are added and no target
        /// is built.
        /// </summary>
        internal static new BooleanObjectBySurfaceRule Create()
        {
            return new BooleanObjectBySurfaceRule();
        }

        public BooleanObjectBySurfaceRule(CivilModel civilModel, Entity referenceEntity, MeshSurfaceEntity? cutter, IObjectTracker objectSpace) : base(civilModel, null, objectSpace)
        {
            // An entity that does not implement IBooleanObject is not stored. The rule then has no
            // boolean object, no cuttees, and ConstructTarget applies nothing.
            if (referenceEntity != null && referenceEntity is IBooleanObject) //MAY be extended later to other types but for now it is just booleanObject
                AddMandatoryReferenceEntity((int)ReferenceTags.ReferenceEntity, referenceEntity);

            if (cutter != null)
                AddReferenceBooleanCutterReferenceEntity(cutter);

            // Runs after both references are added, so the first target build sees them.
            UpdataTarget();
        }

        public IBooleanObject? booleanObject => GetReferenceEntity<IBooleanObject>((int)ReferenceTags.ReferenceEntity);

        public override IEnumerable<GeometricEntity>? BooleanCutteeReferences
        {
            get
            {
                // Returns null rather than an empty sequence when the boolean object is missing.
                if (booleanObject != null)
                    return booleanObject.GetMeshSurfaceEntities();
                return null;
            }
        }

        public override bool BooleanEnabled => true;

        protected override void ConstructTarget()
        {
            List<MeshSurfaceEntity> meshes = new List<MeshSurfaceEntity>();
            // Non-mesh targets are skipped. An empty list is still handed to the boolean object.
            foreach (var t in TargetEntities)
            {
                if (t is MeshSurfaceEntity)
                    meshes.Add(t as MeshSurfaceEntity);
            }

            if (booleanObject != null)
                booleanObject.ApplyBooleanResultToObject(meshes);
        }

        protected override void OnPostEvaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            // m_killItself is set only in OnPreEvaluation, so deletion follows a pre-evaluation
            // that saw the qualifying change.
            if (m_killItself)
                objectSpace.MarkForDeletion(this);
        }

        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            // Looks only for a relationship Delete on this rule itself. Changes to other objects
            // never set the flag.
            foreach (ObjectChangeInfo item in changeEvents)
            {
                if (item.CLRObject == this)
                {
                    if (item.IsOnRelationship && item.RelationshipChangeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Delete)
                    {
                        // Self-deletion happens only when the cutter references are null after the
                        // delete. In every case the evaluation is accepted.
                        if (BooleanCutterReferences == null)
                        {
                            m_killItself = true;
                            return TargetEvaluationStatus.Accepted;
                        }
                    }
                }
            }

            return TargetEvaluationStatus.Accepted;
        }
    }
}
