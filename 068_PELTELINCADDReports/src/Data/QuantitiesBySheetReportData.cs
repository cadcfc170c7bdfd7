/*
 * Plain row types for quantity reports: one pay-item quantity on a sheet, and one takeoff row per
 * object with its stations and offsets kept as text. Takeoff rows sort by pay item id, then by
 * SortValue.
 */
using System;

namespace PELTELIN.CADD.Reports.Data
{
	public class QuantitiesBySheetReportData
	{
		public string ViewFrameGroupName = "";
		public string SheetNumber = "";

		public string PayItemId = "";
		public string PayItemDescription = "";
		public string UnitOfMeasure = "";
		public double Quantity = 0;

		public QuantitiesBySheetReportData()
		{

		}
	}

	public class QuantityTakeoffReportData : IComparable<QuantityTakeoffReportData>
	{
		/// <summary>
		/// All strings start empty, so default-built rows compare without a null PayItemId.
		/// </summary>
		public QuantityTakeoffReportData()
		{
			ObjectTypeName =		"";
			ObjectName =			"";
			PayItemId =				"";
			PayItemDescription =	"";
			UnitOfMeasure =			"";
			BaselineAlignment =     "";
			StartStation =			"";
			EndStation =			"";
			MinOffset =				"";
			MaxOffset =				"";
        }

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

		public double SortValue { get; set; }

		/// <summary>
		/// Ids compare with culture-sensitive string.CompareTo, and equal ids fall back to
		/// SortValue. For example, two rows with id A and SortValues 12.5 and 3.0 put the 3.0 row
		/// first.
		/// </summary>
		public int CompareTo(QuantityTakeoffReportData other)
		{
			if (PayItemId == other.PayItemId)
			{
				return SortValue.CompareTo(other.SortValue);
			}
			else
				return PayItemId.CompareTo(other.PayItemId);
		}
		
    }
}
