namespace PELTELIN.CADD.Reports.Core.Utilities
{
    /// <summary>
    /// Unit-of-measure rules for report and spreadsheet quantities: the kind of unit (Count, Length,
    /// Area, Volume, Weight, Time, as in the pay-item unit definitions) and the decimal places its
    /// quantities are rounded to.
    /// </summary>
    public static class ExcelUtilities
    {
        /// <summary>
        /// The kind of a unit of measure, or an empty string for a unit that is not known.
        /// </summary>
        public static string GetUnitOfMeasureType(string unitOfMeasure)
        {
            switch ((unitOfMeasure ?? string.Empty).Trim().ToUpperInvariant())
            {
                case "EA":
                case "LS":
                    return "Count";
                case "LF":
                case "GM":
                    return "Length";
                case "SF":
                case "SY":
                case "AC":
                    return "Area";
                case "CY":
                case "CYE":
                case "GA":
                    return "Volume";
                case "TN":
                case "LB":
                    return "Weight";
                case "DA":
                    return "Time";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Whole numbers for counted and day units, two places for measured ones.
        /// </summary>
        public static int GetNumDecimalPlaces(string unitOfMeasure)
        {
            string type = GetUnitOfMeasureType(unitOfMeasure);
            return (type == "Count" || type == "Time") ? 0 : 2;
        }
    }
}
