/*
 * Keeps one pay item for each cell position in static properties, which are shared across the
 * process. GetPayItem maps a CellPosition to its slot, and an unset slot or an unlisted position
 * gives null.
 */
using Common;

namespace PlaceBlockGroupCore
{
    public static class PayItemUtility
    {
        public static PayItem UpstreamPayItem { get; set; }
        public static PayItem CenterPayItem { get; set; }
        public static PayItem DownstreamPayItem { get; set; }

        /// <summary>
        /// For example, CellPosition.Downstream returns whatever DownstreamPayItem currently holds,
        /// possibly null.
        /// </summary>
        public static PayItem GetPayItem(CellJustification.CellPosition cellPosition)
        {
            switch (cellPosition)
            {
                case CellJustification.CellPosition.Center:
                    return CenterPayItem;
                case CellJustification.CellPosition.Downstream:
                    return DownstreamPayItem;
                case CellJustification.CellPosition.Upstream:
                    return UpstreamPayItem;
                default:
                    return null;
            }
        }
    }
}
