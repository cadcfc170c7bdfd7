/*
 * Flattens takeoff results into report rows, one for each pay item on each object, adds station,
 * side and descriptive fields, and returns the rows sorted. Station and side are filled only when
 * the takeoff has a baseline alignment. An exception stops the loop and is shown in a message box,
 * and the rows built up to that point are still sorted and returned.
 */
using System.Collections.Generic;
using System;
using System.Windows.Forms;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Reports;
using GalviVio.Data_Classes;

namespace GalviVio.Data_Loaders
{
    class SummaryTableDataLoader
    {
        public static List<SummaryTableData> GetSummaryTableData(QuantityTakeoffData quantityTakeoffData, bool outputUpperCase)
        {
            List<SummaryTableData> summaryTableDataList = new List<SummaryTableData>();

            try
            {
                foreach (var quantityTakeoffObjectData in quantityTakeoffData.QuantityTakeoffObjectsList)
                {
                    foreach (var payItemData in quantityTakeoffObjectData.PayItemDataList)
                    {
                        // Quantities are rounded to two places here, so 12.3456 becomes 12.35.
                        // Math.Round's default rounds exact midpoints to the even digit.
                        var summaryTableData = new SummaryTableData()
                        {
                            ObjectId = quantityTakeoffObjectData.ObjectId.ToString(),
                            ObjectHandle = quantityTakeoffObjectData.ObjectHandle,
                            PayItemNumber = payItemData.PayItemId,
                            PayItemDescription = payItemData.Description,
                            UnitOfMeasure = payItemData.ComputeMethodData.UnitOfMeasure,
                            QuantityP = Math.Round(payItemData.ComputedQuantity, 2)
                        };

                        // Without a baseline alignment, SortValue, BeginStation, EndStation and
                        // Side keep SummaryTableData's defaults.
                        if (quantityTakeoffData.BaselineAlignment != null)
                        {
                            summaryTableData.SortValue = quantityTakeoffObjectData.StartStation;

                    
                            summaryTableData.BeginStation = Utilities.ConvertStationToReportFormat(quantityTakeoffObjectData.StartStation);
                            
                        
                            summaryTableData.EndStation = Utilities.ConvertStationToReportFormat(quantityTakeoffObjectData.EndStation);

                            // Side is derived from the object's offset range. A min of -5 and a
                            // max of -1 gives LT, a min of 0 and a max of 3 gives RT, and a min of
                            // -2 and a max of 4 gives LT/RT. The remaining case, a min at or above
                            // zero with a max at or below zero (for example both 0.0), gives ???.
                            if (quantityTakeoffObjectData.MinOffset < 0.0 && quantityTakeoffObjectData.MaxOffset <= 0.0)
                            {
                                summaryTableData.Side = "LT";
                            }
                            else if (quantityTakeoffObjectData.MinOffset >= 0.0 && quantityTakeoffObjectData.MaxOffset > 0.0)
                            {
                                summaryTableData.Side = "RT";
                            }
                            else if (quantityTakeoffObjectData.MinOffset < 0.0 && quantityTakeoffObjectData.MaxOffset > 0.0)
                            {
                                summaryTableData.Side = "LT/RT";
                            }
                            else
                            {
                                summaryTableData.Side = "???";
                            }
                        }

                        summaryTableData.BarrierWidth = quantityTakeoffObjectData.EntityManagerData.BarrierWidth;

                        summaryTableData.ConstructionPhase = quantityTakeoffObjectData.EntityManagerData.ConstructionPhase;
                        
                        summaryTableData.DesignNotes = quantityTakeoffObjectData.EntityManagerData.DesignNotes;

                        summaryTableData.Function = quantityTakeoffObjectData.EntityManagerData.Function;

                        summaryTableData.LengthRestriction = quantityTakeoffObjectData.EntityManagerData.LengthRestriction;

                        // Only these five text fields are uppercased. A null in any of them throws
                        // here, which ends the loop through the catch.
                        if (outputUpperCase)
                        {
                            summaryTableData.BarrierWidth = summaryTableData.BarrierWidth.ToUpper();
                            summaryTableData.ConstructionPhase = summaryTableData.ConstructionPhase.ToUpper();
                            summaryTableData.DesignNotes = summaryTableData.DesignNotes.ToUpper();
                            summaryTableData.PayItemDescription = summaryTableData.PayItemDescription.ToUpper();
                            summaryTableData.LengthRestriction = summaryTableData.LengthRestriction.ToUpper();
                        }

                        summaryTableDataList.Add(summaryTableData);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(@"Unable to load Summary Table Data!" + "\n\n" + @"Message: " + ex.Message, @"GetSummaryTableData",
                     MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
  
            // The ordering comes from SummaryTableData's own default comparison. This call sits
            // outside the try, so an exception from it reaches the caller.
            summaryTableDataList.Sort();
            return summaryTableDataList;
        }
    }
}
