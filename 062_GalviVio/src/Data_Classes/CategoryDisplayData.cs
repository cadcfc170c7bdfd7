/*
 * Holds the rows of a pay item category tree for display. In a category record, PayItemId carries
 * the category title, and PayItemsList holds the pay items whose ids fall in that category's
 * numeric range. Both classes start every string as empty rather than null.
 */
using System.Collections.Generic;

namespace GalviVio.Data_Classes {
    class CategoryDisplayData {
        public CategoryDisplayData() {
            this.PayItemId = "";
            this.Description = "";
            this.UnitOfMeasure = "";
            this.ComputeMethod = "";
            this.PayItemsList = new List<PayItemDisplayData>();
        }
        public string PayItemId { get; set; }
        public string Description { get; set; }
        public string UnitOfMeasure { get; set; }
        public string ComputeMethod { get; set; }
        /// <summary>
        /// Replaced as a whole by the list GetCategoryPayItems returns, not appended to item by
        /// item.
        /// </summary>
        internal List<PayItemDisplayData> PayItemsList { get; set; }
    }
    class PayItemDisplayData {
        public PayItemDisplayData() {
            this.PayItemId = "";
            this.Description = "";
            this.UnitOfMeasure = "";
            this.ComputeMethod = "";
        }
        public string PayItemId { get; set; }
        public string Description { get; set; }
        public string UnitOfMeasure { get; set; }
        public string ComputeMethod { get; set; }
    }

}
