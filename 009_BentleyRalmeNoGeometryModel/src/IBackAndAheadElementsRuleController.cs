/*
 * Install takes the object tracker, the civil model, the plan space and a 2D linear entity
 * factory. Alongside it sit a setter for each of the back and ahead elements, a snap holder for
 * each, and a truncate option holder.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using static Bentley.RalmeNo.Model.EnhancedRule;
    using Bentley.RalmeNo.Objects;

    public interface IBackAndAheadElementsRuleController
    {
        LinearEntity2d AheadElement { get; }

        LinearEntity2d BackElement { get; }

        void Install(
            IObjectTracker objectSpace,
            CivilModel civilModel,
            PlanSpace planSpace,
            ILinearEntity2dFactory factory);

        void SetAheadElement(LinearEntity2d element);

        void SetBackElement(LinearEntity2d element);

        ValidablePointEntryHolder BackSnap { get; }

        ValidablePointEntryHolder AheadSnap { get; }

        /// <summary>
        /// Both truncate setters take an IObjectSpace, not the IObjectTracker that Install takes,
        /// and return a TransitionExtendOrTrimElementOption; the name of the second adds
        /// persisting.
        /// </summary>
        TransitionExtendOrTrimElementOption SetTruncateOptionValue(
            IObjectSpace objectSpace,
            TransitionExtendOrTrimElementOption val);

        TransitionExtendOrTrimElementOption SetTruncateOptionValueAndPersist(
            IObjectSpace objectSpace,
            TransitionExtendOrTrimElementOption val);

        OptionEntryHolder<OptionEntry<TransitionExtendOrTrimElementOption>> TruncateOption { get; }
    }
}
