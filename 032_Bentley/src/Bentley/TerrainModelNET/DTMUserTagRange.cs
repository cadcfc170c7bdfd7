namespace Bentley.TerrainModelNET
{
    using System;

    /// <summary>
    /// A range of feature user tags, Low to High inclusive; a single tag gives a range of one.
    /// </summary>
    public struct DTMUserTagRange
    {
        public DTMUserTagRange(Int64 userTag)
            : this(userTag, userTag)
        {
        }

        public DTMUserTagRange(Int64 low, Int64 high)
        {
            Low = low;
            High = high;
        }

        public Int64 Low { get; }

        public Int64 High { get; }
    }
}
