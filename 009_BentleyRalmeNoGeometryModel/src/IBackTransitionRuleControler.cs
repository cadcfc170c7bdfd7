/*
 * Exposes a back offset entry, the back linear element with its setter and snap holder, and the
 * target linear entity. A truncate option setter takes an object tracker and returns an
 * ElementExtendOrTrimElementOption.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;

    public interface IBackTransitionRuleControler
    {
        EntryHolder<OffsetEntry> BackOffset { get; }

        LinearEntity2d BackElement { get; }

        void SetBackElement(LinearEntity2d element);

        ValidablePointEntryHolder BackSnap { get; }

        OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> TruncateOption { get; }

        ElementExtendOrTrimElementOption SetTruncateOption(IObjectTracker objectSpace,
                                                           ElementExtendOrTrimElementOption val);

        LinearEntity2d TargetLinearEntity { get; }
    }
}
