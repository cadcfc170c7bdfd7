/*
 * Holds one pay item category row for display: the category's own id, description, unit and method
 * strings, and the pay items listed under it.
 */
namespace QuantityTakeoffManagerCore
{
    internal class CategoryDisplayData
    {
        public CategoryDisplayData()
        {
            PayItemId = "";
            Description = "";
            UnitOfMeasure = "";
            ComputeMethod = "";
            // Starting with an empty list lets callers add items without a null check.
            PayItemsList = new List<PayItemDisplayData>();
        }

        public string PayItemId { get; set; }
        public string Description { get; set; }
        public string UnitOfMeasure { get; set; }
        public string ComputeMethod { get; set; }
        internal List<PayItemDisplayData> PayItemsList { get; set; }
    }
}
