/*
 * Holds one quantity takeoff row: object, pay item, unit, station and offset strings plus a
 * numeric quantity. Rows are ordered by pay item id and then by a numeric sort key that XmlIgnore
 * keeps out of XML serialization. The constructor sets all ten string properties to empty so none
 * starts as null.
 */
using System;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes
{
    public class QuantityTakeoffReportData : IComparable<QuantityTakeoffReportData>
    {
        //Default Constructor
        public QuantityTakeoffReportData()
        {
            //Initialize the strings to prevent warnings
            ObjectTypeName = "";
            ObjectName = "";
            PayItemId = "";
            PayItemDescription = "";
            UnitOfMeasure = "";
            BaselineAlignment = "";
            StartStation = "";
            EndStation = "";
            MinOffset = "";
            MaxOffset = "";
}

        //Public Properties
        public string ObjectTypeName { get; set; }
        public string ObjectName { get; set; }
        public string PayItemId { get; set; }
        public string PayItemDescription { get; set; }
        public double Quantity { get; set; }
        public string UnitOfMeasure { get; set; }
        public string BaselineAlignment { get; set; }
        public string StartStation { get; set; }
        public string EndStation { get; set; }
        public string MinOffset { get; set; }
        public string MaxOffset { get; set; }

        //Sorting Properties
        [XmlIgnore]
        public double SortValue { get; set; }

        //Method to sort by pay item number
        public int CompareTo(QuantityTakeoffReportData b)
        {
            // Rows with equal pay item ids fall back to SortValue, so within one pay item they
            // come out in ascending numeric order. Otherwise the ids compare as text, so "10"
            // sorts before "9". b must not be null.
            if (PayItemId == b.PayItemId)
            {
                return SortValue.CompareTo(b.SortValue);
            }
            else
                return PayItemId.CompareTo(b.PayItemId);
        }
    }
}
