using System;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule to construct a ProfileEntity.
    /// </summary>
    public abstract class ProfileEntityRuleWithContext : SuperBaseProfileEntityRule
    {
        /// <summary>
        /// Evaluates the context of the target to be constructed.
        /// </summary>
        /// <param name="closedPlanGeometry">Force the planar section to be closed.</param>
        /// <param name="profileSpaceRange">The extent of the section used when generating complex profiles such as PointRangeProfileEntity.</param>
        protected abstract EvaluationContext ConstructTarget(bool closedPlanGeometry, double profileSpaceRange);

        /// <summary>
        /// Overridable method which allows correction/manipulation of the evalauted target after the generation rules.
        /// This method is symmetric to <see cref="ConstructTarget"/>.
        /// </summary>
        /// <param name="context">The context of the target evaluation.</param>
        protected abstract void PostConstructTarget(EvaluationContext context);

        /// <summary>
        /// Constructor which does not take ownership of target so should only be called when target exists outside the rule.
        /// When the rule is deleted as part of the Model in which it resides, it will delete its target.<see cref="SuperBaseProfileEntityRule"/>
        /// </summary>
        protected ProfileEntityRuleWithContext(CivilModel model) : base(model)
        {
        }

        protected ProfileEntityRuleWithContext() : base()
        {

        }

        /// <summary>
        /// PostConstructTarget must always run straight after ConstructTarget with the same
        /// context, for both creation and evaluation.
        /// </summary>
        private EvaluationContext ConstructTargetInternal(bool closedPlanGeometry, double profileSpaceRange)
        {
            var context = ConstructTarget(closedPlanGeometry, profileSpaceRange);
            PostConstructTarget(context);
            return context;
        }

        /// <summary>
        /// Builds the target entity; owned decides whether the rule takes ownership of it.
        /// </summary>
        protected void CreateGeometry(BaseProfileEntityFactory factory, Boolean owned)
        {
            if (factory == null)
            {
                throw new System.ArgumentNullException("factory");
            }

            ProfileElement profile = ConstructTargetInternal(factory.IsClosedPlanGeometry, factory.SectionSpaceExtent).ProfileElement;

            // A missing or zero-length profile becomes a 100-unit horizontal placeholder line
            // marked undefined, so a target entity always exists.
            if ((profile == null) || ((profile != null) && (profile.Length == 0)))
            {
                DPoint3d start = new DPoint3d(0.0, 0.0, 0.0);
                DPoint3d end = new DPoint3d(100.0, 0.0, 0.0);
                ProfileLine defaultProfile = new ProfileLine(start,end);
                ProfileEntity pe = null;

                pe = factory.CreateProfileEntity(defaultProfile);
                pe.State = State.UnDefined;
                pe.GeometryClass = GeometryClass;
                SetTargetEntity(pe, owned);
            }
            else
            {
                ProfileEntity pe = null;
                pe = factory.CreateProfileEntity(profile);
                pe.GeometryClass = GeometryClass;
                SetTargetEntity(pe, owned);
            }
        }

        /// <summary>
        /// Without a section space there is nothing to evaluate, so null is returned.
        /// </summary>
        protected sealed override ProfileElement EvaluateProfileTarget(IObjectTracker objectSpace)
        {
            var sectionSpace = SectionSpace;
            if (sectionSpace == null)
                return null;

            return ConstructTargetInternal(sectionSpace.IsOnClosedPlanGeometry, sectionSpace.Extent).ProfileElement;
        }
    }
}
