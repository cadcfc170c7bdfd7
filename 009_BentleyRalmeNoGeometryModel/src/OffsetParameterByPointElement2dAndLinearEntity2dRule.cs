using System;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Model;
using System.Collections.Generic;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Geometry;
using Bentley.EC.Persistence;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class OffsetParameterByPointElement2dAndLinearEntity2dRule : OffsetParameterRule, IParameterReferencingLinearEntity2dRule
        {
        private enum ReferenceTag { ReferencePoint = 0, ReferencedLinearEntity2d = 1 };

        protected OffsetParameterByPointElement2dAndLinearEntity2dRule () {}
        internal static OffsetParameterByPointElement2dAndLinearEntity2dRule Create ()
            {
            return new OffsetParameterByPointElement2dAndLinearEntity2dRule ();
            }

        //Public constructors to generate the offset from the speciied point and linear element
        public OffsetParameterByPointElement2dAndLinearEntity2dRule (PointEntry point, LinearEntity referenceElem, OffsetParameter targetOffsetParameter, CivilModel civilModel)
                                                                    : base (targetOffsetParameter, civilModel)
            {
            // The point entry is stored as a shallow copy, in the same way as in the
            // distance-along rule.
            AddEntry ((uint)ReferenceTag.ReferencePoint, point.ShallowCopy ());
            AddMandatoryReferenceEntity ((uint)ReferenceTag.ReferencedLinearEntity2d, referenceElem);
            // Runs after both references are set, because ComputeDistance reads them.
            ConstructTarget ();
            }
        public override SignedDistanceParameter ConstructTarget()
            {
            SetTargetDistanceParameter(ComputeDistance());
            return TargetDistanceParameter;
            }
        //API to get the reference points entity which will be needed to create the remapping file
        public PointEntity2d ReferencePoint
            {
            get
                {
                PointEntry pointEntry = (PointEntry) GetEntry((uint)ReferenceTag.ReferencePoint);
                if (pointEntry != null)
                    return pointEntry.PointElement;
                return null;
                }
            }
        //API to get the reference point entry which will be needed to update the point very easily.
        public PointEntry ReferencePointEnttry
            {
            get { return (PointEntry) GetEntry((uint)ReferenceTag.ReferencePoint); }
            }
        //API to get the LinearEntity2d element entity which might be need to create the remapping file
        public LinearEntity2d ReferenceElement
            {
            get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedLinearEntity2d); }
            }

        //interface method must via parameterRule
        public void ReplaceReferenceElement(LinearEntity2d newReference, bool reverse)
            {
           // The reverse flag is not used, so the offset sign is not flipped here.
           ReplaceReferenceEntity((uint) ReferenceTag.ReferencedLinearEntity2d, ReferenceElement, newReference);
            }
        // The core computation happens here.
        private double ComputeDistance()
            {
            if (ReferencePoint != null)
                {
                LinearPoint onLineRefPoint = ReferenceElement.PlanGeometry.ProjectPointOnPerpendicular (ReferencePoint.Coordinates);
                // When the projection falls beyond the element's ends, the extension offset is
                // used, so points past either end still get an offset.
                if (onLineRefPoint.IsOnExtension)
                    return onLineRefPoint.OffsetOnExtension;
                return onLineRefPoint.Offset;
                }
            // With no reference point the offset is 0, not NaN as in the distance-along rule.
            return 0;
            }
        //Function to help evaluate the rule based on the associativity to the changeEvents
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // Missing references make the rule fail before the loop, which would otherwise
            // dereference them.
            if (ReferenceElement == null || ReferencePoint == null)
                return new RuleEvaluationReport(RuleProcessingStatus.Failed);

            // The rule recomputes only when the point or the element was changed or newly related.
            // It recomputes at most once, and deletions are ignored.
            foreach (ObjectChangeInfo evt in changeEvents)
                if (evt.Action != ChangeSetElementState.Deleted)//we don't care if it was deleted
                    if (!evt.IsOnRelationship || evt.RelationshipChangeInfo.Action == ChangeSetElementState.Added)//for relationships we care only if they were added
                           if (evt.CLRObject == ReferencePoint || evt.CLRObject == ReferenceElement)
                              {
                              SetDistanceParameter(objectSpace, ComputeDistance ());
                              break;                    
                              }
            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
            }
        //Integrity check to make sure everything is need - thus a must have has been forgotten before saving to the file else invalid returned.
        protected override void  CheckIntegrity (ModelIntegrityReport report)
            {
            base.CheckIntegrity (report);
        
            if (ReferenceElement == null)
                report.AddLog (true, this, " : Missing LinearElementReference.");
            if (ReferencePoint == null)
                report.AddLog (true, this, " : Missing PointElementReference.");
            }
        }
    }
