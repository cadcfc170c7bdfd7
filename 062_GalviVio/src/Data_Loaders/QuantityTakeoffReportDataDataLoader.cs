/*
 * Turns computed pay-item quantities into report rows for one report type. An embedded
 * units-of-measure XML supplies each unit's decimal precision and the set of units that belong to
 * the requested type. Each pay item of each takeoff object whose unit is in that set becomes one
 * row, rounded to its unit's precision, and gets station and offset text when a baseline alignment
 * is set. The rows are sorted with their own comparison before being returned. Any exception shows
 * an error dialog, and the rows built before it are still sorted and returned.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using GalviVio.Data_Classes;
using PELTELIN.CADD.Reports;
using Autodesk.Civil.DatabaseServices;

namespace GalviVio.Data_Loaders
{
    internal class QuantityTakeoffReportDataDataLoader
    {
        public static List<QuantityTakeoffReportData> GetQuantityTakeoffReportData(QuantityTakeoffData quantityTakeoffData, string reportType,
            bool outputUpperCase)
        {
            // Processing quantity take data to Quantity takeoff report data
            List<QuantityTakeoffReportData> quantityTakeoffReportDataList = new List<QuantityTakeoffReportData>();
            IEnumerable<string> unitTypes = null;

            try
            {
                // load Overall Results attribute values
                XDocument unitsDescription = XDocument.Load(new StreamReader(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("GalviVio.UnitsOfMeasure.xml")));

                // A UnitOfMeasure element without a units or precision attribute makes .Value
                // throw once the query is enumerated in the loop below.
                var unitsOfMeasurePrecisions =
                    from item in unitsDescription.Descendants("UnitOfMeasure")
                    select new
                    {
                        units = item.Attribute("units").Value,
                        precision = item.Attribute("precision").Value,
                    };

                //Add Units with their precision into dictionary so post process can access
                Dictionary<string, string> unitsPrecions = new Dictionary<string, string>();
                foreach (var item in unitsOfMeasurePrecisions)
                {
                    // A units value that appears twice makes Add throw, which ends processing
                    // through the catch.
                    unitsPrecions.Add(item.units, item.precision);
                }

                // Matching is exact and case-sensitive; only these four names set unitTypes.
                switch (reportType)
                {
                    case "Area Takeoff Report":
                        // The query is deferred, so it is re-run over the XML each time a pay item
                        // is tested below.
                        unitTypes =
                            from item in unitsDescription.Descendants("UnitOfMeasure")
                            where item.Attribute("type").Value == "Area"
                            select item.Attribute("units").Value;
                        break;
                    case "Count Takeoff Report":
                        unitTypes =
                            from item in unitsDescription.Descendants("UnitOfMeasure")
                            where item.Attribute("type").Value == "Count"
                            select item.Attribute("units").Value;
                        break;
                    case "Linear Takeoff Report":
                        unitTypes =
                            from item in unitsDescription.Descendants("UnitOfMeasure")
                            where item.Attribute("type").Value == "Linear"
                            select item.Attribute("units").Value;
                        break;
                    case "Volume Takeoff Report":
                        unitTypes =
                            from item in unitsDescription.Descendants("UnitOfMeasure")
                            where item.Attribute("type").Value == "Volume"
                            select item.Attribute("units").Value;
                        break;
                }

                foreach (QuantityTakeoffObjectData quantityTakeoffObjectData in quantityTakeoffData.QuantityTakeoffObjectsList)
                {
                    // Produces one row per matching pay item, so an object with two pay items of
                    // the report's kind yields two rows.
                    foreach (PayItemData payItemData in quantityTakeoffObjectData.PayItemDataList
                        .Where(payItemData => unitTypes.Contains(payItemData.ComputeMethodData.UnitOfMeasure)))
                    {
                        QuantityTakeoffReportData quantityTakeoffReportData = new QuantityTakeoffReportData();

                        // load ComputeQuantityData attribute values
                        quantityTakeoffReportData.ObjectTypeName = quantityTakeoffObjectData.ObjectTypeName;
                        quantityTakeoffReportData.ObjectName = quantityTakeoffObjectData.ObjectName;
                        quantityTakeoffReportData.PayItemId = payItemData.PayItemId;
                        quantityTakeoffReportData.PayItemDescription = payItemData.Description;
                        quantityTakeoffReportData.UnitOfMeasure = payItemData.ComputeMethodData.UnitOfMeasure;
                        quantityTakeoffReportData.Quantity = Math.Round(payItemData.ComputedQuantity, 2);

                        string precision;
                        // A unit missing from the map leaves precision null, which fails to parse
                        // and falls back to two decimals. With precision "3", 12.34567 becomes
                        // 12.346.
                        unitsPrecions.TryGetValue(quantityTakeoffReportData.UnitOfMeasure, out precision);
                        int precisionInt;
                        if (int.TryParse(precision, out precisionInt))
                        {
                            quantityTakeoffReportData.Quantity = Math.Round(payItemData.ComputedQuantity, precisionInt);
                        }
                        else
                        {
                            quantityTakeoffReportData.Quantity = Math.Round(payItemData.ComputedQuantity, 2);
                        }

                        // Without a baseline alignment, the alignment, station, offset and sort
                        // fields keep their defaults. SortValue holds the numeric start station,
                        // while the stations and offsets shown in the report are formatted text.
                        if (quantityTakeoffData.BaselineAlignment != null)
                        {
                            quantityTakeoffReportData.BaselineAlignment = quantityTakeoffData.BaselineAlignment.Name;
                            quantityTakeoffReportData.SortValue = quantityTakeoffObjectData.StartStation;
                            quantityTakeoffReportData.StartStation = Utilities.ConvertStationToReportFormat(quantityTakeoffObjectData.StartStation);
                            quantityTakeoffReportData.EndStation = Utilities.ConvertStationToReportFormat(quantityTakeoffObjectData.EndStation);
                            quantityTakeoffReportData.MinOffset = Utilities.ConvertDoubleToOffsetFormat(quantityTakeoffObjectData.MinOffset);
                            quantityTakeoffReportData.MaxOffset = Utilities.ConvertDoubleToOffsetFormat(quantityTakeoffObjectData.MaxOffset);
                        }

                        // Uppercases only the text fields, after all values are set.
                        if (outputUpperCase)
                        {
                            quantityTakeoffReportData.BaselineAlignment = quantityTakeoffReportData.BaselineAlignment.ToUpper();
                            quantityTakeoffReportData.ObjectName = quantityTakeoffReportData.ObjectName.ToUpper();
                            quantityTakeoffReportData.ObjectTypeName = quantityTakeoffReportData.ObjectTypeName.ToUpper();
                            quantityTakeoffReportData.PayItemDescription = quantityTakeoffReportData.PayItemDescription.ToUpper();
                        }

                        quantityTakeoffReportDataList.Add(quantityTakeoffReportData);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to load Quantity Takeoff Report Data!\n\nMessage: " + ex.Message,
                    "GetQuantityTakeoffReportData",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            // Sorting runs even after an exception, over the rows built so far.
            quantityTakeoffReportDataList.Sort();

            return quantityTakeoffReportDataList;
        }
    }
}
