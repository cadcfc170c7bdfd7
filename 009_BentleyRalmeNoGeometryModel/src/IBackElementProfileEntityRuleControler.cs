/*
 * Extends IProfileEntityRuleControler, so implementers also provide Install and
 * SetLongSectionSpace. It adds a delta-Z offset entry, a back profile entity with a setter and a
 * snap holder, a truncate option, and the target profile entity.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System.Diagnostics.CodeAnalysis;

    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;

    public interface IBackElementProfileEntityRuleControler : IProfileEntityRuleControler
    {
        EntryHolder<DeltaZEntry> Offset { get; }

        ProfileEntity BackElement { get; }

        void SetBackElement(ProfileEntity element);

        ValidablePointEntryHolder BackSnap { get; }

        OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> TruncateOption { get; }

        ElementExtendOrTrimElementOption SetTruncateOption(
            IObjectTracker objectSpace,
            ElementExtendOrTrimElementOption trimOpt);

        ProfileEntity TargetProfileEntity { get; }
    }
}
