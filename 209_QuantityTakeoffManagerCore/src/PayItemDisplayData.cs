/*
 * Holds one pay item's id, description, unit and compute method as display strings, each starting
 * empty rather than null.
 */
namespace QuantityTakeoffManagerCore
{
    internal class PayItemDisplayData
    {
        public PayItemDisplayData()
        {
            PayItemId = "";
            Description = "";
            UnitOfMeasure = "";
            ComputeMethod = "";
        }

        public string PayItemId { get; set; }
        public string Description { get; set; }
        public string UnitOfMeasure { get; set; }
        public string ComputeMethod { get; set; }
    }
}
