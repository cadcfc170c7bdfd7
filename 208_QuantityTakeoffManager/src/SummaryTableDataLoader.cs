/*
 * Flattens takeoff results into summary table rows: each takeoff object contributes one row per
 * pay item, built from pay item, compute method, entity manager and object fields. Each row also
 * gets a left/right side code from the object's offset range and, when requested, upper-cased text
 * fields. The finished list is sorted before it is returned. Any exception while building is shown
 * in a message box instead of being thrown, and the rows added before it are kept.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;

using PELTELIN.CADD.Reports;

using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace QuantityTakeoffManager
{
    internal class SummaryTableDataLoader
    {
        /// <summary>
        /// The caller gets a list whether or not building failed, possibly empty or only partly
        /// built, so it must judge completeness itself.
        /// </summary>
        public static List<SummaryTableData> GetSummaryTableData(
            QuantityTakeoffData quantityTakeoffData, bool outputUpperCase)
        {
            List<SummaryTableData> summaryTableDataList = new List<SummaryTableData>();
            SummaryTableData summaryTableData;
            
            try
            {
                foreach(QuantityTakeoffObjectData qto in quantityTakeoffData.QuantityTakeoffObjectsList)
                {
                    foreach(PayItemData payItemData in qto.PayItemDataList)
                    {
                        summaryTableData = new SummaryTableData();

                        summaryTableData.PayItemNumber = payItemData.PayItemId;
                        summaryTableData.PayItemDescription = payItemData.Description;
                        summaryTableData.Cycles = payItemData.ComputeMethodData.Cycles;
                        summaryTableData.Duration = payItemData.ComputeMethodData.Days;
                        summaryTableData.Function = qto.EntityManagerData.Function;
                        // Rounds to one decimal with the default to-even midpoint rule before
                        // converting to text, so 12.25 becomes "12.2" and 12.36 becomes "12.4".
                        summaryTableData.Length = Math.Round(qto.Length,1).ToString();
                        summaryTableData.LengthRestriction = qto.EntityManagerData.LengthRestriction;
                        summaryTableData.BarrierWidth = qto.EntityManagerData.BarrierWidth;
                        summaryTableData.Thickness = payItemData.ComputeMethodData.Thickness;
                        summaryTableData.ConstructionPhase = qto.EntityManagerData.ConstructionPhase;
                        summaryTableData.AlignmentName = qto.EntityManagerData.AlignmentName;
                        summaryTableData.BeginStation = qto.StartStation.ToString();
                        summaryTableData.EndStation = qto.EndStation.ToString();
                        summaryTableData.Offset = qto.MinOffset.ToString();
                        // ObjectId and ObjectHandle both receive the object's handle, so the two
                        // columns carry the same value.
                        summaryTableData.ObjectId = qto.ObjectHandle;
                        summaryTableData.ObjectHandle = qto.ObjectHandle;
                        summaryTableData.DesignNotes = qto.EntityManagerData.DesignNotes;
                        summaryTableData.QuantityP = payItemData.ComputedQuantity;
                        summaryTableData.UnitOfMeasure = payItemData.ComputeMethodData.UnitOfMeasure;
                        summaryTableData.SortValue = qto.SortStation;
                        // Side comes from the signs of the offset range: -5 to -1 or -3 to 0 gives
                        // LT, 0 to 4 or 2 to 6 gives RT, and -2 to 3 gives LT/RT. An object whose
                        // offsets are both zero matches none of these and is marked ???.
                        if (qto.MinOffset < 0 && qto.MaxOffset <= 0)
                        {
                            summaryTableData.Side = "LT";
                        }
                        else if (qto.MinOffset >= 0 && qto.MaxOffset > 0)                        
                        {
                            summaryTableData.Side = "RT";
                        }
                        else if (qto.MinOffset < 0 && qto.MaxOffset > 0)
                        {
                            summaryTableData.Side = "LT/RT";
                        }
                        else
                        {
                            summaryTableData.Side = "???";
                        }

                        // Label, ConstructionRemarks and LocationDescription are not set above, so
                        // they are upper-cased from whatever SummaryTableData holds after
                        // construction. An exception here, as anywhere in the loop, stops the load
                        // and skips the remaining pay items.
                        if(outputUpperCase)
                        {
                            summaryTableData.Label = summaryTableData.Label.ToUpper();
                            summaryTableData.AlignmentName = summaryTableData.AlignmentName.ToUpper();
                            summaryTableData.ConstructionPhase = summaryTableData.ConstructionPhase.ToUpper();
                            summaryTableData.ConstructionRemarks = summaryTableData.ConstructionRemarks.ToUpper();
                            summaryTableData.DesignNotes = summaryTableData.DesignNotes.ToUpper();
                            summaryTableData.Function = summaryTableData.Function.ToUpper();
                            summaryTableData.UnitOfMeasure = summaryTableData.UnitOfMeasure.ToUpper();
                            summaryTableData.LocationDescription = summaryTableData.LocationDescription.ToUpper();
                            summaryTableData.PayItemDescription = summaryTableData.PayItemDescription.ToUpper();
                        }

                        summaryTableDataList.Add(summaryTableData);
                    }
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Unable to load Summary Table Data!" +
                    "\n\nMessage: " + ex.Message,
                    "GetSummaryTableData",
                    System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Error);
            }

            // Sorting runs after the catch, so a partial list is sorted too. BeginStation is text,
            // so stations compare as strings: "100.5" comes before "20" within the same pay item
            // and alignment.
            summaryTableDataList = 
                summaryTableDataList.OrderBy(o => o.PayItemNumber)
            .ThenBy(o => o.AlignmentName).ThenBy(o => o.BeginStation).ToList();
            return summaryTableDataList;
        }
    }
}
