/*
 * Keeps one shared pay item per cell position in static properties and returns the one for a given
 * position.
 */
using Common;


namespace PlaceBlockGroup
{
    public static class PayItemUtility
    {
        public static PayItem UpstreamPayItem { get; set; }
        public static PayItem CenterPayItem { get; set; }
        public static PayItem DownstreamPayItem { get; set; }

        /// <summary>
        /// Returns null for an unset slot or for any position other than Upstream, Center and
        /// Downstream.
        /// </summary>
        public static PayItem GetPayItem(CellJustification.CellPosition cellPosition)
        {
            switch (cellPosition)
            {
                case CellJustification.CellPosition.Upstream:
                    return UpstreamPayItem;

                case CellJustification.CellPosition.Center:
                    return CenterPayItem;

                case CellJustification.CellPosition.Downstream:
                    return DownstreamPayItem;
            }
            return null;
        }
    }
}
