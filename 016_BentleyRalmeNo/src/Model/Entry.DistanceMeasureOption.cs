namespace Bentley.RalmeNo.Model
{
    public abstract partial class Entry
    {
        /// <summary>How a distance entry's value was come by (the geometry model's controllers name a distance projected from a point, not given, tentative).</summary>
        public enum DistanceMeasureOption
        {
            Tentative = 0,
        }
    }
}
