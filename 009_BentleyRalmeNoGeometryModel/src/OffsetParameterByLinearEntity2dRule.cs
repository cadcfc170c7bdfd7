using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Rule whose target offset is measured from a referenced linear entity. The reference is
    /// registered under a fixed tag so it can be fetched and replaced later.
    /// </summary>
    public class OffsetParameterByLinearEntity2dRule : OffsetParameterRule, IParameterReferencingLinearEntity2dRule
        {
        private enum ReferenceTag : uint
            {
            ReferencedLinearEntity = 1,
            }
        
        /// <summary>
        /// Called by ServiceFactory.DoCreate to persist a transient instance.
        /// </summary>
        protected OffsetParameterByLinearEntity2dRule ()
            {
            }

        /// <summary>
        /// Exposes static version of object create to enable function of Officeobject CreateInstance mechanism.
        /// </summary>
        /// <returns></returns>
        internal static OffsetParameterByLinearEntity2dRule Create ()
            {
            return new OffsetParameterByLinearEntity2dRule ();
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="referenceElem"></param>
        /// <param name="targetOffsetParameter"></param>
        /// <param name="civilModel"></param>
        public OffsetParameterByLinearEntity2dRule
            (
            LinearEntity referenceElem,
            OffsetParameter targetOffsetParameter,
            CivilModel civilModel
            ) : base (targetOffsetParameter, civilModel)
            {
            // The reference is mandatory and has to be registered before ConstructTarget, so the
            // reference is in place when the target is set up.
            AddMandatoryReferenceEntity ((uint)ReferenceTag.ReferencedLinearEntity, referenceElem);
            this.ConstructTarget ();
            }

        /// <summary>
        /// Used to validate that rule  could be successfully re-evaluated based on current state of referenced source. Override to stipulate
        /// different / additional validation rules for a derived rule type.
        /// </summary>
        /// <param name="objectSpace">The space in which references may be resolved.</param>
        /// <param name="changeEvents">See rule definition.</param>
        /// <param name="info">See rule definition.</param>
        /// <returns>Report object used in evaluation.</returns>
        protected override RuleEvaluationReport Evaluate (IObjectTracker objectSpace, System.Collections.Generic.IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // Always reports Repairable and does no check of the referenced source.
            return new RuleEvaluationReport (RuleProcessingStatus.Repairable);
            }

        /// <summary>
        /// Constructs or initializes the rule target. Note that this can be done on transient rule instances prior to Save.
        /// </summary>
        /// <returns>Returns the target constructed.</returns>
        public override SignedDistanceParameter ConstructTarget ()
            {
            // Builds nothing new; it returns the distance parameter the base already holds.
            return this.TargetDistanceParameter;
            }

        public LinearEntity2d ReferenceElement
            {
            get
                {
                // The constructor accepts any LinearEntity but reads it back as LinearEntity2d. A
                // reference of another type will come back from this generic getter as whatever it
                // returns for a mismatch.
                return this.GetReferenceEntity<LinearEntity2d> ((uint)ReferenceTag.ReferencedLinearEntity);
                }
            }

        /// <summary>
        /// Swaps the stored reference. With reverse set, the target's side is flipped to keep the
        /// offset on the same physical side relative to a reference that runs the other way.
        /// </summary>
        public void ReplaceReferenceElement (LinearEntity2d newReference, bool reverse)
            {
            this.ReplaceReferenceEntity ((uint)ReferenceTag.ReferencedLinearEntity, this.ReferenceElement, newReference);
            // Any value other than Left becomes Left, so only Left maps to Right.
            if (reverse)
                this.TargetOffsetParameter.Side = (this.TargetOffsetParameter.Side == Side.Left) ? Side.Right : Side.Left;
            }
        }
    }
