/*
 * Defines plain data holders for pay items: the pay item itself, with its number, category and
 * computed quantity, and the compute-method parameters that come with it. A separate class repeats
 * ten of those parameter names, and ElementQuantityData keeps one of it for each element.
 * Parameter values are held as strings that default to empty.
 */
namespace PELTELIN.CADD.Bentley.Connect
{
	public class PayItemData
	{
        public string CategoryTitle { get ; set ; } = "";
        public string CategoryDescription { get; set; } = "";
        /// <summary>
        /// Backing field for PayItemNumber; once a number is set, it holds at least 10 characters.
        /// </summary>
        private string payItemNumber = "";
        public bool IsLumpSum = false;
        public string PayItemNumber
        {
            get { return payItemNumber; }
            // PadRight adds trailing spaces to short numbers, so "123" (3 characters) is stored as
            // "123" followed by 7 spaces. Values of 10 or more characters are stored unchanged.
            set { payItemNumber=value.PadRight(10); }
        }
        public string PayItemType { get ; set ; } = "";
        public string Description { get; set; } = "";
        public double ComputedQuantity { get ; set ; }
        public string GroupId { get ; set ; } = "";
        public string SpecBookVersion { get ; set; } = "";

        /// <summary>
        /// Created with each pay item so its compute-method fields can be filled in directly.
        /// </summary>
        public PayItemComputeMethodData ComputeMethodData = new PayItemComputeMethodData();
    };

    public class PayItemComputeMethodData
	{
	    public string ComputeMethod { get; set ; } = "";
	    public string ComputeMethod3D { get; set ; } = "";
        public string ComputeMethodDescription { get; set; } = "";
        public string UnitOfMeasure { get; set; } = "";
        public string QuantityFactor { get; set; } = "";
        public string QuantityValue { get; set; } = "";

        public string AddQty { get; set; } = "";
        public string Days { get; set; } = "";
        public string Layers { get; set; } = "";
        public string Pounds { get; set; } = "";
        public string Rate { get; set; } = "";
        public string Skip { get; set; } = "";
        public string Slope { get; set; } = "";
        public string Stripe { get; set; } = "";
        public string Thickness { get;set ; } = "";
        public string Weight { get;set ; } = "";
    };

    /// <summary>
    /// Uses the same names as the last ten fields of PayItemComputeMethodData, but has no compute
    /// method, description or unit of measure.
    /// </summary>
    public class ComputeMethodAdhocData
	{
        public string AddQty { get; set; } = "";
        public string Days { get; set; } = "";
        public string Layers { get; set; } = "";
        public string Pounds { get; set; } = "";
        public string Rate { get; set; } = "";
        public string Skip { get; set; } = "";
        public string Slope { get; set; } = "";
        public string Stripe { get; set; } = "";
        public string Thickness { get; set; } = "";
        public string Weight { get; set; } = "";
    }
}
