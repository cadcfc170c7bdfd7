/*
 * Adds to the linear-element horizontal rule two optional references, a start and an end linear
 * element, kept under reference tags 3 and 4. Each setter first moves constrained points from the
 * current reference onto the new element, then replaces the existing reference or, if there is
 * none, adds the new one as a non-mandatory reference. The two references are reported to the base
 * rule as needed for base geometry only.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary> This abstract base class allows handling of end conditions with a start and end linear element. </summary>
    public abstract class BaseStartAndEndLinElemRefHorizontalRule : BaseLinElemHorizontalRule
    {
        /// <summary> The different reference tags that can be found in this rule. </summary>
        private enum ReferenceTag
        {
            StartElement = 3,
            EndElement = 4,
        }

#pragma warning disable 1591
        public BaseStartAndEndLinElemRefHorizontalRule()
            : base()
        {
        }

        public BaseStartAndEndLinElemRefHorizontalRule(CivilModel civilModel)
            : base(civilModel)
        {
        }

        public LinearEntity2d StartReferencedElement
        {
            get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.StartElement); }
        }

        /// <summary>
        /// The constrained-point loop compares against the current start reference, so it has to
        /// run before that reference is replaced.
        /// </summary>
        public void SetStartReferencedElement(LinearEntity2d refElement)
        {
            foreach (ConstrainedPointEntity2d constPoint in GetConstrainedPoints())
            {
                // While no start reference is set, this matches constrained points whose base
                // element is null, so they also get refElement.
                if (constPoint.BaseElement == StartReferencedElement)
                {
                    constPoint.BaseElement = refElement;
                }
            }
            if (StartReferencedElement != null)
            {
                // Setting the same element again leaves the reference list unchanged.
                if (StartReferencedElement != refElement)
                {
                    ReplaceReferenceEntity(StartReferencedElement, refElement);
                }
            }
            else
            {
                // The first assignment registers the element under the start tag as non-mandatory,
                // so the rule may exist without a start element.
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.StartElement, refElement);
            }
        }

        public LinearEntity2d EndReferencedElement
        {
            get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.EndElement); }
        }

        /// <summary>
        /// Same steps as SetStartReferencedElement, applied to the end reference and the end tag.
        /// </summary>
        public void SetEndReferencedElement(LinearEntity2d refElement)
        {
            foreach (ConstrainedPointEntity2d constPoint in GetConstrainedPoints())
            {
                if (constPoint.BaseElement == EndReferencedElement)
                {
                    constPoint.BaseElement = refElement;
                }
            }
            if (EndReferencedElement != null)
            {
                if (EndReferencedElement != refElement)
                {
                    ReplaceReferenceEntity(EndReferencedElement, refElement);
                }
            }
            else
            {
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.EndElement, refElement);
            }
        }

        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Start and end references only supply base geometry to this rule; any other entity
            // gets the base class's answer.
            if (entity == StartReferencedElement || entity == EndReferencedElement)
            {
                return Bentley.RalmeNo.GeometryModel.GeometricEntityReferencingRule.Linear2dReferenceInterest.BaseGeometryOnly;
            }
            return base.GetLinear2dReferenceInterest(entity);
        }
    }
}
