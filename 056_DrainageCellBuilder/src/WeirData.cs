/*
 * Plain mutable container holding a weir's width and depth values.
 */
namespace DrainageCellBuilder
{
    public class WeirData
    {
        public double width { get; set; }
        public double depth { get; set; }
    }
}
