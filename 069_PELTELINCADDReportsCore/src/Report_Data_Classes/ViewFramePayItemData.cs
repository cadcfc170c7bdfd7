/*
 * Plain holder pairing a view frame group and sheet number with one pay item's description, unit
 * and quantity; strings start empty, quantity zero.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes
{
    public class ViewFramePayItemData
    {
        //Public Fields
        public string ViewFrameGroupName = "";
        public string SheetNumber = "";
        public string PayItemId = "";
        public string PayItemDescription = "";
        public string UnitOfMeasure = "";
        public double Quantity = 0;
    }
}
