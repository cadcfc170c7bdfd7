/*
 * Reads and replaces the back linear element and gets and sets a truncate flag. It builds an
 * interval definition rule from a trimmed flag and swaps the reference through an object tracker.
 * It also exposes the back interval tag, the marker definition and a reverse-connection flag.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;

    public interface IBackElementRule
    {
        LinearEntity2d BackElement { get; }

        void SetBackElement(LinearEntity2d newBackElement, bool reverse);

        bool GetTruncateBackElement();

        void SetTruncateBackElement(bool isTruncated);

        IntervalDefinitionRule SetBackElementExtendOrTrimRule(bool isTrimmed);

        int SwapToNewBackReference(IObjectTracker objectSpace, LinearEntity2d newBackElement, bool reverse);

        int GetBackElementIntervalTag();

        IntervalMarkerDefinition GetBackElementIntervalMarkerDefinition();

        bool IsTargetConnectingReverseToBackElement { get; }
    }
}
