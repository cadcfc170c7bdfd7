namespace PELTELIN.CADD.Reports
{
    /// <summary>
    /// Unit-of-measure rules for report quantities, handed on to the reports core library's copy.
    /// </summary>
    public static class ExcelUtilities
    {
        public static int GetNumDecimalPlaces(string unitOfMeasure)
        {
            return PELTELIN.CADD.Reports.Core.Utilities.ExcelUtilities.GetNumDecimalPlaces(unitOfMeasure);
        }

        public static string GetUnitOfMeasureType(string unitOfMeasure)
        {
            return PELTELIN.CADD.Reports.Core.Utilities.ExcelUtilities.GetUnitOfMeasureType(unitOfMeasure);
        }
    }
}
