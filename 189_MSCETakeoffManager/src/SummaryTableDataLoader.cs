/*
 * Turns element quantity data into summary table rows, one per pay item of each element, copying
 * the element's attributes and the pay item's number, description, computed quantity and unit.
 * Lump-sum pay items are reported as 1 LS, with any non-LS computed quantity moved to the
 * secondary columns. Each row's side comes from its begin and end offsets, text fields can be
 * upper-cased, and the list is sorted by pay item number, alignment, phase and sort station.
 */
using Bentley.DgnPlatformNET;
using PELTELIN.CADD.Bentley.Connect;
using PELTELIN.CADD.Reports;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace MSCETakeoffManager
{
    class SummaryTableDataLoader
    {
        /// <summary>
        /// Description and UnitOfMeasure are the fields that PayItemXmlDataLoader.LoadPayItemData
        /// fills from the catalogues.
        /// </summary>
        public static List<SummaryTableData> GetSummaryTableData(List<ElementQuantityData> elementQuantityDataList, bool outputUpperCase)
        {
            List<SummaryTableData> summarytableDataList = new List<SummaryTableData>();
            // One try covers the whole loop, so the first exception stops all further rows; after
            // the message, the rows built so far are still sorted and returned.
            try
            {
                foreach (ElementQuantityData elementQuantityData in elementQuantityDataList)
                {
                    foreach (PayItemData payItemData in elementQuantityData.PayItemDataList)
                    {
                        SummaryTableData summaryTableData = new SummaryTableData();

                        summaryTableData.Label = elementQuantityData.FeatureName;
                        summaryTableData.PayItemNumber = payItemData.PayItemNumber;
                        summaryTableData.PayItemDescription = payItemData.Description;

                        summaryTableData.WorkZoneSpeed = elementQuantityData.WorkZoneSpeed;
                        summaryTableData.TestLevel = elementQuantityData.TestLevel;
                        summaryTableData.Cycles = elementQuantityData.Cycles;
                        summaryTableData.Duration = elementQuantityData.Duration;
                        summaryTableData.Frequency = elementQuantityData.Frequency;
                        summaryTableData.AcresPerCycle = elementQuantityData.AcresPerCycle;
                        // Length is rounded to one decimal place before conversion, so 12.34
                        // becomes "12.3", written in the current culture's number format.
                        summaryTableData.Length = Math.Round(elementQuantityData.Length, 1).ToString();
                        summaryTableData.LengthRestriction = elementQuantityData.LengthRestriction;
                        summaryTableData.Width = elementQuantityData.Width;
                        summaryTableData.BarrierWidth = elementQuantityData.BarrierWidth;
                        summaryTableData.HazardWidth = elementQuantityData.HazzardWidth;
                        summaryTableData.Thickness = elementQuantityData.Thickness;
                        summaryTableData.ConstructionPhase = elementQuantityData.ConstructionPhase;
                        summaryTableData.AlignmentName = elementQuantityData.AlignmentName;
                        summaryTableData.BeginStation = elementQuantityData.BeginStation;
                        summaryTableData.EndStation = elementQuantityData.EndStation;
                        summaryTableData.LocationDescription = elementQuantityData.LocationDescription;
                        // Only the begin offset is shown; the end offset is used just for Side
                        // below.
                        summaryTableData.Offset = elementQuantityData.BeginOffset.ToString();
                        // Element must be set on every item, or this line throws and row building
                        // stops.
                        summaryTableData.ObjectId = elementQuantityData.Element.ElementId.ToString();
                        summaryTableData.ObjectHandle = elementQuantityData.Element.ElementHandle.ToString();
                        summaryTableData.DesignNotes = elementQuantityData.DesignNotes;
                        summaryTableData.ConstructionRemarks = elementQuantityData.ConstructionRemarks;

                        summaryTableData.QuantityP = payItemData.ComputedQuantity;
                        summaryTableData.UnitOfMeasure = payItemData.ComputeMethodData.UnitOfMeasure;

                        if (payItemData.IsLumpSum)
                        {
                            summaryTableData.IsLumpSum = payItemData.IsLumpSum;

                            // A computed quantity of 250 in "SY" becomes 1 LS with 250 SY as the
                            // secondary quantity, while an item already in "LS" gets no secondary
                            // values. The comparison is case-sensitive, so it relies on the
                            // upper-cased unit stored by LoadPayItemData.
                            if (payItemData.ComputeMethodData.UnitOfMeasure != "LS")
                            {
                                summaryTableData.SecondaryQuantityP = payItemData.ComputedQuantity;
                                summaryTableData.SecondaryQuantityUnit = payItemData.ComputeMethodData.UnitOfMeasure;
                            }

                            summaryTableData.QuantityP = 1;
                            summaryTableData.UnitOfMeasure = "LS";
                        }


                        summaryTableData.SortValue = elementQuantityData.SortStation;

                        // Offsets of -12 and -3 give LT, 0 and 5 give RT, and -4 and 6 give LT/RT.
                        // Both offsets at 0 match neither test, since 0 is neither below nor above
                        // 0, so that case also gives LT/RT.
                        if (elementQuantityData.BeginOffset < 0 && elementQuantityData.EndOffset <= 0)
                        {
                            summaryTableData.Side = "LT";
                        }
                        else if (elementQuantityData.BeginOffset >= 0 && elementQuantityData.EndOffset > 0)
                        {
                            summaryTableData.Side = "RT";
                        }
                        else
                        {
                            summaryTableData.Side = "LT/RT";
                        }

                        // ToUpper throws on null, so with this flag set every field listed here
                        // must be non-null, including Function, which this method never assigns.
                        if (outputUpperCase)
                        {                            
                            summaryTableData.Label = summaryTableData.Label.ToUpper();
                            summaryTableData.PayItemDescription = summaryTableData.PayItemDescription.ToUpper();
                            summaryTableData.ConstructionPhase = summaryTableData.ConstructionPhase.ToUpper();
                            summaryTableData.AlignmentName = summaryTableData.AlignmentName.ToUpper();
                            summaryTableData.LocationDescription = summaryTableData.LocationDescription.ToUpper();
                            summaryTableData.DesignNotes = summaryTableData.DesignNotes.ToUpper();
                            summaryTableData.ConstructionRemarks = summaryTableData.ConstructionRemarks.ToUpper();
                             summaryTableData.Function = summaryTableData.Function.ToUpper();
                            summaryTableData.UnitOfMeasure = summaryTableData.UnitOfMeasure.ToUpper();
                        }
                        summarytableDataList.Add(summaryTableData);
                    }
                }
            } catch (Exception e)
            {
                MessageBox.Show("Unable to load Summary Table Data!" + "\n\nMessage: " + e.Message, "GetSummaryTableData", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            #region Sorting
            // OrderBy and ThenBy are stable and compare strings with the default comparer, so rows
            // with equal keys keep the order in which they were built.
            summarytableDataList = summarytableDataList.OrderBy(o => o.PayItemNumber).ThenBy(o => o.AlignmentName).ThenBy(o => o.ConstructionPhase).ThenBy(o => o.SortValue).ToList();
            #endregion

            return summarytableDataList;
        }
    }
}
