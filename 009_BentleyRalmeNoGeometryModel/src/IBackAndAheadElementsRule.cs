/*
 * Exposes a back and an ahead linear element, their interval marker definitions and a reversed
 * flag. Paired swap methods each take an object tracker, a new element and a reverse flag, and
 * return an int.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;

    public interface IBackAndAheadElementsRule
    {
        int SwapToNewAheadReference(IObjectTracker objectSpace, LinearEntity2d newAheadElement, bool reverse);

        int SwapToNewBackReference(IObjectTracker objectSpace, LinearEntity2d newBackElement, bool reverse);

        LinearEntity2d BackElement { get; }

        LinearEntity2d AheadElement { get; }

        IntervalMarkerDefinition GetBackElementIntervalMarkerDefinition();

        IntervalMarkerDefinition GetAheadElementIntervalMarkerDefinition();

        bool IsReversed { get; }
    }
}
