using System;
using System.Collections.Generic;
using System.Linq;
using PELTELIN.CADD.Common.Xml;
using System.Windows.Forms;
using PELTELIN.CADD.Reports;

namespace GeotechDataManager
{
    /// <summary>
    /// Helper class to hold values imported from rows on excel worksheets.
    /// </summary>
    class BoreholeExcelImporter
    {
        /// <summary> Class to hold the Borehole Data read from the Excel document on the Borehole tab. </summary>
        class BoreholeData : IComparable<BoreholeData>
        {
            /// <summary>
            /// Orders boreholes by ordinal-insensitive string comparison of ID under the current
            /// culture, via string.CompareTo. The comparison assumes the other value is non-null.
            /// </summary>
            public int CompareTo(BoreholeData b)
            {
                return this.BoreholeId.CompareTo(b.BoreholeId);
            }
            public string BoreholeId { get; set; } = string.Empty;
            public string BoreholeType { get; set; } = string.Empty;
            public string BoreholeDate { get; set; } = string.Empty;
            public string Elevation { get; set; } = string.Empty;
            public string VerticalDatum { get; set; } = string.Empty;
            public string CasingLength { get; set; } = string.Empty;
            public string GroutQuantity { get; set; } = string.Empty;
            public string Driller { get; set; } = string.Empty;
            public string Company { get; set; } = string.Empty;
            public string HammerType { get; set; } = string.Empty;
            public string Rig { get; set; } = string.Empty;
            public string Alignment { get; set; } = string.Empty;
            public string Station { get; set; } = string.Empty;
            public string Offset { get; set; } = string.Empty;
            public string StatePlaneZone { get; set; } = string.Empty;
            public string Northing { get; set; } = string.Empty;
            public string Easting { get; set; } = string.Empty;
            public string Latitude { get; set; } = string.Empty;
            public string Longitude { get; set; } = string.Empty;
            public string WaterElevationType { get; set; } = string.Empty;
            public string ZeroHourWaterDepth { get; set; } = string.Empty;
            public string ZeroHourWaterDate { get; set; } = string.Empty;
            public string TwentyFourWaterDepth { get; set; } = string.Empty;
            public string TwentyFourWaterDate { get; set; } = string.Empty;
            public string SeasonHiWaterDepth { get; set; } = string.Empty;
            public string ArtesianDepth { get; set; } = string.Empty;
            public string ArtesianHead { get; set; } = string.Empty;
        }
        /// <summary> Class to hold the Stratum Data read from the Excel document on the Materials tab. </summary>
        public class StratumData : IComparable<StratumData>
        {
            /// <summary>
            /// Sort keys are numeric depths. NaN, the default for unread depths, sorts before every
            /// number.
            /// </summary>
            public int CompareTo(StratumData b)
            {
                return this.Depth.CompareTo(b.Depth);
            }
            public string BoreholeId { get; set; } = string.Empty;
            public string StratumId { get; set; } = string.Empty;
            public string ElevationType { get; set; } = string.Empty;
            /// <summary>
            /// NaN marks a depth that was never set by the importer.
            /// </summary>
            public Double Depth { get; set; } = Double.NaN;
            public string AASHTO { get; set; } = string.Empty;
            public string USCS { get; set; } = string.Empty;
            public string SoilDescription { get; set; } = string.Empty;
            public string SoilPattern { get; set; } = string.Empty;
        }
        /// <summary> Class to hold the Blow Count  Data read from the Excel document on the Blow Counts tab. </summary>
        public class BlowCountData : IComparable<BlowCountData>
        {
            public int CompareTo(BlowCountData b)
            {
                return this.Depth.CompareTo(b.Depth);
            }
            public string BoreholeId { get; set; } = string.Empty;
            public Double Depth { get; set; } = Double.NaN;
            public string Count { get; set; } = string.Empty;
        }
        /// <summary> Class to hold the Fluid Loss Data read from the Excel document on the Fluid Losses tab. </summary>
        public class FluidLossData : IComparable<FluidLossData>
        {

            public string BoreholeId { get; set; } = string.Empty;
            /// <summary>
            /// No default is set here, so a missing value reads as 0.
            /// </summary>
            public double Depth { get; set; }
            public double Percentage { get; set; }
            public int CompareTo(FluidLossData b)
            {
                return this.Depth.CompareTo(b.Depth);
            }
        }
        /// <summary> Class to hold the Sample and Undisturbed Lab Data read from the Excel document on the Sample Data, Core Data, and Undisturbed tabs. </summary>
        public class LabData : IComparable<LabData>
        {
            /// <summary>
            /// StartDepth is text, so sorting is alphabetical: "10" comes before "9".
            /// </summary>
            public int CompareTo(LabData b)
            {
                return this.StartDepth.CompareTo(b.StartDepth);
            }
            public string BoreholeId { get; set; } = string.Empty;
            public string SampleId { get; set; } = string.Empty;
            public string SampleType { get; set; } = string.Empty;
            public string StartDepth { get; set; } = string.Empty;
            public string EndDepth { get; set; } = string.Empty;
            public string Sample1 { get; set; } = string.Empty;
            public string Sample2 { get; set; } = string.Empty;
            public string Sample3 { get; set; } = string.Empty;
            public string Sample4 { get; set; } = string.Empty;
            public string Sample5 { get; set; } = string.Empty;
            public string Sample6 { get; set; } = string.Empty;
            public string Sample7 { get; set; } = string.Empty;
        }
        /// <summary>
        /// Generated the Lab Data from the given sampleType (Sample, Core, or Undisturbed) from the associated Excel worksheet
        /// </summary>
        /// <param name="excelFilePath">File path to the Excel document containing the Lab Data</param>
        /// <param name="sheetName">Name of the sheet to read the data from</param>
        /// <param name="sampleType">Type of Data that has to be imported</param>
        /// <returns>
        /// List of Sample Lab Data, Core Lab Data, or Undisturbed Lab Data from the Excel Document and associated tab
        /// </returns>
        private static List<LabData> GetLabData(string excelFilePath, string sheetName, string sampleType)
        {
            // Reads one lab worksheet into LabData rows, tagging each row with the given
            // sampleType.
            List<LabData> labData = new List<LabData>();

            // The workbook is opened again for each lab sheet and disposed when the read finishes.
            using (var xlWorkbook = new ClosedXML.Excel.XLWorkbook(excelFilePath))
            {
                // First() throws InvalidOperationException when no sheet has this exact name. The
                // caller's catch block reports it, and from then on no further sheets or boreholes
                // are processed.
                var worksheet = xlWorkbook.Worksheets.Where(w => w.Name == sheetName).First();
                // RowsUsed skips fully empty rows, and the first used row is taken as the header.
                // A sheet holding only a header gives an empty list.
                var dataRows = worksheet.RowsUsed().Skip(1); //skip header row

                foreach (var row in dataRows)
                {
                    // Columns are read by position: 1 is the ID, 2 the sample ID, 3 and 4 the
                    // depths, and 5 to 9 the first five sample values. Reordering sheet columns
                    // silently shifts these values. Depths are kept as text, so they are not
                    // parsed here.
                    LabData lab = new LabData()
                    {
                        BoreholeId = row.Cell(1).Value.ToString(),
                        SampleId = row.Cell(2).Value.ToString(),
                        SampleType = sampleType,
                        StartDepth = row.Cell(3).Value.ToString(),
                        EndDepth = row.Cell(4).Value.ToString(),
                        Sample1 = row.Cell(5).Value.ToString(),
                        Sample2 = row.Cell(6).Value.ToString(),
                        Sample3 = row.Cell(7).Value.ToString(),
                        Sample4 = row.Cell(8).Value.ToString(),
                        Sample5 = row.Cell(9).Value.ToString()
                    };
                    //modify for input of known additional data
                    if (sampleType == "Sample")
                    {
                        lab.Sample6 = row.Cell(10).Value.ToString();
                    }
                    else if (sampleType == "Undisturbed")
                    {
                        lab.Sample6 = row.Cell(10).Value.ToString();
                        lab.Sample7 = row.Cell(11).Value.ToString();
                    }
                    labData.Add(lab);
                }
            }
            return labData;
        }
        /// <summary>
        /// Generate Borehole Data from the inputted Excel Data
        /// </summary>
        /// <param name="excelFilePath">File path to the Excel document containing the Borehole Data</param>
        /// <returns>
        /// Borehole Data read from the given document
        /// </returns>
        public static BoreHolesXMLData GetBorholeData(string excelFilePath)
        {
            BoreHolesXMLData boreholeData = new BoreHolesXMLData(); // Data to pass to the boring log viewer from the program
            // These lists are created before the try block. If reading or validating throws, they
            // stay empty, and the message code after the catch still runs without showing any ID
            // warnings.
            List<string> stratIds = new List<string>();
            List<string> bcIds = new List<string>();
            List<string> fdlIds = new List<string>();
            List<string> spdlIds = new List<string>();
            List<string> cdlIds = new List<string>();
            List<string> udlIds = new List<string>();
            List<string> ndbhIds = new List<string>();

            // Any exception from the imports, validation or building steps is shown to the user
            // and swallowed. Boreholes added before the failure stay in the returned data set, so
            // a caller can receive partial data with no other sign of the error.
            try
            {

                List<BoreholeData> boreholes = PELTELIN.CADD.Reports.ExcelUtilities.ImportExcel<BoreholeData>(excelFilePath, "Boreholes");
                List<StratumData> strata = PELTELIN.CADD.Reports.ExcelUtilities.ImportExcel<StratumData>(excelFilePath, "Materials");
                List<BlowCountData> blowCounts = ExcelUtilities.ImportExcel<BlowCountData>(excelFilePath, "BlowCounts");
                List<FluidLossData> fluidLosses = PELTELIN.CADD.Reports.ExcelUtilities.ImportExcel<FluidLossData>(excelFilePath, "FluidLosses");
                List<LabData> sampleLabData = GetLabData(excelFilePath, "SampleData", "Sample");
                List<LabData> coreLabData = GetLabData(excelFilePath, "CoreData", "Core");
                List<LabData> undisturbedLabData = GetLabData(excelFilePath, "Undisturbed", "Undisturbed");

                //Try check for errors in the Excel input
                stratIds = ValidateStrataData(boreholes, strata);
                bcIds = ValidateBlowCountData(boreholes, blowCounts);
                fdlIds = ValidateFluidLossData(boreholes, fluidLosses);
                spdlIds = ValidateSampleLabData(boreholes, sampleLabData);
                cdlIds = ValidateCoreLabData(boreholes, coreLabData);
                udlIds = ValidateUndisturbedLabData(boreholes, undisturbedLabData);
                ndbhIds = ValidateBoreholeData(boreholes);


                foreach (BoreholeData boreholeDataItem in boreholes)
                {
                    BoreHole borehole = new BoreHole();


                    borehole.BoreholeId = boreholeDataItem.BoreholeId;
                    borehole.Type = boreholeDataItem.BoreholeType;
                    borehole.BoringDate = boreholeDataItem.BoreholeDate;
                    borehole.Location.Elevation = boreholeDataItem.Elevation;
                    borehole.Location.VerticalDatum = boreholeDataItem.VerticalDatum;
                    borehole.Description.CasingLength = boreholeDataItem.CasingLength;
                    borehole.Description.GroutQuantity = boreholeDataItem.GroutQuantity;
                    borehole.Description.Driller = boreholeDataItem.Driller;
                    borehole.Description.Hammer = boreholeDataItem.HammerType;
                    borehole.Description.Rig = boreholeDataItem.Rig;
                    borehole.Alignment = boreholeDataItem.Alignment;
                    borehole.Station = boreholeDataItem.Station;
                    borehole.Offset = boreholeDataItem.Offset;
                    borehole.Location.StatePlaneZone = boreholeDataItem.StatePlaneZone;
                    borehole.Location.Northing = boreholeDataItem.Northing;
                    borehole.Location.Easting = boreholeDataItem.Easting;
                    borehole.Location.Latitude = boreholeDataItem.Latitude;
                    borehole.Location.Longitude = boreholeDataItem.Longitude;
                    borehole.Description.WaterElevationType = boreholeDataItem.WaterElevationType;
                    borehole.Description.ZeroHourWaterDepth = boreholeDataItem.ZeroHourWaterDepth;
                    borehole.Description.ZeroHourWaterDate = boreholeDataItem.ZeroHourWaterDate;
                    borehole.Description.TwentyFourWaterDepth = boreholeDataItem.TwentyFourWaterDepth;
                    borehole.Description.TwentyFourWaterDate = boreholeDataItem.TwentyFourWaterDate;
                    borehole.Description.SeasonHiWaterDepth = boreholeDataItem.SeasonHiWaterDepth;
                    borehole.Description.ArtesianDepth = boreholeDataItem.ArtesianDepth;
                    borehole.Description.ArtesianHead = boreholeDataItem.ArtesianHead;

                    // Rows are matched by exact, case-sensitive string equality on the borehole
                    // ID. Rows whose ID appears on no Boreholes row are never attached to any
                    // borehole; the validators above only report them.
                    List<Stratum> boreholeStrata = strata
                        .Where(x => x.BoreholeId == borehole.BoreholeId)
                        .Select(x =>
                        new Stratum
                        {
                            StratumId = x.StratumId,
                            Depth = x.Depth,
                            ElevationType = x.ElevationType,
                            SoilPattern = x.SoilPattern,
                            SoilDescription = x.SoilDescription,
                            USCS = x.USCS,
                            AASHTO = x.AASHTO
                        }).ToList();
                    borehole.Strata = boreholeStrata;

                    List<BlowCount> boreholeBlowCounts = blowCounts
                        .Where(x => x.BoreholeId == borehole.BoreholeId)
                        .Select(x =>
                        new BlowCount
                        {
                            Depth = x.Depth,
                            Count = x.Count
                        }).ToList();
                    borehole.BlowCounts = boreholeBlowCounts;

                    List<FluidLoss> boreholeFluidLosses = fluidLosses
                        .Where(x => x.BoreholeId == borehole.BoreholeId)
                        .Select(x =>
                        new FluidLoss
                        {
                            Depth = x.Depth,
                            Percentage = x.Percentage
                        }).ToList();
                    borehole.FluidLosses = boreholeFluidLosses;

                    List<LabTest> boreholeSampleLabData = sampleLabData
                        .Where(x => x.BoreholeId == borehole.BoreholeId)
                        .Select(x =>
                        new LabTest
                        {
                            SampleNumber = x.SampleId,
                            SampleType = x.SampleType,
                            StartDepth = x.StartDepth,
                            EndDepth = x.EndDepth,
                            Sample1 = x.Sample1,
                            Sample2 = x.Sample2,
                            Sample3 = x.Sample3,
                            Sample4 = x.Sample4,
                            Sample5 = x.Sample5,
                            Sample6 = x.Sample6,
                            Sample7 = x.Sample7
                        }).ToList();

                    List<LabTest> boreholeCoreLabData = coreLabData
                        .Where(x => x.BoreholeId == borehole.BoreholeId)
                        .Select(x =>
                        new LabTest
                        {
                            SampleNumber = x.SampleId,
                            SampleType = x.SampleType,
                            StartDepth = x.StartDepth,
                            EndDepth = x.EndDepth,
                            Sample1 = x.Sample1,
                            Sample2 = x.Sample2,
                            Sample3 = x.Sample3,
                            Sample4 = x.Sample4,
                            Sample5 = x.Sample5,
                            Sample6 = x.Sample6,
                            Sample7 = x.Sample7
                        }).ToList();

                    List<LabTest> boreholeUndisturbedLabData = undisturbedLabData
                        .Where(x => x.BoreholeId == borehole.BoreholeId)
                        .Select(x =>
                        new LabTest
                        {
                            SampleNumber = x.SampleId,
                            SampleType = x.SampleType,
                            StartDepth = x.StartDepth,
                            EndDepth = x.EndDepth,
                            Sample1 = x.Sample1,
                            Sample2 = x.Sample2,
                            Sample3 = x.Sample3,
                            Sample4 = x.Sample4,
                            Sample5 = x.Sample5,
                            Sample6 = x.Sample6,
                            Sample7 = x.Sample7
                        }).ToList();

                    // Lab tests are appended in a fixed order: sample, then core, then
                    // undisturbed. Within each group they keep worksheet row order and are not
                    // sorted by depth.
                    borehole.LabTests.AddRange(boreholeSampleLabData);
                    borehole.LabTests.AddRange(boreholeCoreLabData);
                    borehole.LabTests.AddRange(boreholeUndisturbedLabData);
                    
                    //Sometimes the last row has no Borhole ID value, this happens when the tab is unused and the template isn't properly set up
                    if (borehole.BoreholeId != "")
                    {
                        boreholeData.BoreHoles.Add(borehole);
                    }
                }


            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: " + ex.Message);
            }


            // The message starts empty and only gains a section for each list that has IDs, so its
            // length stays 0 exactly when every record matched a borehole. The final warning
            // depends on that.
            string strataMess = "";
            if (stratIds.Count > 0)
            {
                strataMess += "\nMaterials: \n";
                int index = 0;
                foreach (string id in stratIds)
                {
                    strataMess = strataMess + stratIds[index] + ", ";
                    index++;
                }
                // Each ID was appended with a trailing ", ", so the last two characters are cut
                // before the newline. For IDs "B-1" and "B-2" the section ends "B-1, B-2\n". This
                // block only runs when the list is non-empty, so the Substring never gets a
                // negative length.
                strataMess = strataMess.Substring(0, strataMess.Length - 2) + "\n";
            }

            if (bcIds.Count > 0)
            {
                strataMess += "\nBlow Counts: \n";
                int index = 0;
                foreach (string id in bcIds)
                {
                    strataMess = strataMess + bcIds[index] + ", ";
                    index++;
                }
                strataMess = strataMess.Substring(0, strataMess.Length - 2) + "\n";
            }

            if (fdlIds.Count > 0)
            {
                strataMess += "\nFluid Losses: \n";
                int index = 0;
                foreach (string id in fdlIds)
                {
                    strataMess = strataMess + fdlIds[index] + ", ";
                    index++;
                }
                strataMess = strataMess.Substring(0, strataMess.Length - 2) + "\n";
            }

            if (spdlIds.Count > 0)
            {
                strataMess += "\nSample Data: \n";
                int index = 0;
                foreach (string id in spdlIds)
                {
                    strataMess = strataMess + spdlIds[index] + ", ";
                    index++;
                }
                strataMess = strataMess.Substring(0, strataMess.Length - 2) + "\n";
            }

            if (cdlIds.Count > 0)
            {
                strataMess += "\nCore Data: \n";
                int index = 0;
                foreach (string id in cdlIds)
                {
                    strataMess = strataMess + cdlIds[index] + ", ";
                    index++;
                }
                strataMess = strataMess.Substring(0, strataMess.Length - 2) + "\n";
            }

            if (udlIds.Count > 0)
            {
                strataMess += "\nUndisturbed: \n";
                int index = 0;
                foreach (string id in udlIds)
                {
                    strataMess = strataMess + udlIds[index] + ", ";
                    index++;
                }
                strataMess = strataMess.Substring(0, strataMess.Length - 2) + "\n";
            }

            if (ndbhIds.Count > 0)
            {
                // Only the number of ID-less rows is shown. The row positions collected by
                // ValidateBoreholeData are not listed.
                MessageBox.Show("Warning!\n\n" + ndbhIds.Count().ToString() + " non-borehole data entrie(s) removed from the Borehole tab", "Removed Data!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            //Alert the user that there is data being missed during the import
            if (strataMess.Length > 0)
            {
                // This warning is shown after the removed-rows warning, so the user sees both in
                // sequence when both apply.
                MessageBox.Show("Warning!\n\nThe following Borehole IDs were encountered that have no matching Borehole ID defined on the Borehole tab: \n" + strataMess, "Ambiguous Data!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            return boreholeData;

        }
        /// <summary>
        /// Check the Strata Data for missing Borehole IDs
        /// </summary>
        /// <param name="boreholes">List of Borhole data to pair Strata data to</param>
        /// <param name="strata">List of Strata data to check for missing Borehole IDs</param>
        /// <returns>A list of the Borehole IDs that have no matching Borehole</returns>
        private static List<string> ValidateStrataData(List<BoreholeData> boreholes, List<StratumData> strata)
        {
            List<string> stratIds = new List<string>();
            bool found;

            foreach (StratumData stratum in strata)
            {
                found = false;
                // The inner loop doesn't stop at the first match, so the cost is strata count
                // times borehole count.
                foreach (BoreholeData bh in boreholes)
                {
                    if (bh.BoreholeId == stratum.BoreholeId)
                    {
                        found = true;
                    }
                }
                //Check if the Borehole ID present in the Strata Data matches any present in the Borehole Data
                if (found == false)
                {
                    // Contains keeps the list free of duplicates when many rows share one unknown
                    // ID.
                    if (stratIds.Contains(stratum.BoreholeId) == false)
                    {
                        stratIds.Add(stratum.BoreholeId);
                    }
                }
            }
            return stratIds;
        }
        /// <summary>
        /// Check the Blow Count Data for missing Borehole IDs
        /// </summary>
        /// <param name="boreholes">List of Borhole data to pair Blow Count data to</param>
        /// <param name="blowCounts">List of Blow Count data to check for missing Borehole IDs</param>
        /// <returns>A list of the Borehole IDs that have no matching Borehole</returns>
        private static List<string> ValidateBlowCountData(List<BoreholeData> boreholes, List<BlowCountData> blowCounts)
        {
            List<string> bcIds = new List<string>();
            bool found;

            foreach (BlowCountData bc in blowCounts)
            {
                found = false;
                foreach (BoreholeData bh in boreholes)
                {
                    if (bh.BoreholeId == bc.BoreholeId)
                    {
                        found = true;
                    }
                }
                //Check if the Borehole ID present in the Blow Count Data matches any present in the Borehole Data
                if (found == false)
                {
                    if (bcIds.Contains(bc.BoreholeId) == false)
                    {
                        bcIds.Add(bc.BoreholeId);
                    }
                }
            }
            return bcIds;
        }
        /// <summary>
        /// Check the Fluid Loss Data for missing Borehole IDs
        /// </summary>
        /// <param name="boreholes">List of Borhole data to pair Fluid Loss data to</param>
        /// <param name="fluidLosses">List of Fluid Loss data to check for missing Borehole IDs</param>
        /// <returns>A list of the Borehole IDs that have no matching Borehole</returns>
        private static List<string> ValidateFluidLossData(List<BoreholeData> boreholes, List<FluidLossData> fluidLosses)
        {
            List<string> stratIds = new List<string>();
            bool found;

            foreach (FluidLossData fl in fluidLosses)
            {
                found = false;
                foreach (BoreholeData bh in boreholes)
                {
                    if (bh.BoreholeId == fl.BoreholeId)
                    {
                        found = true;
                    }
                }
                //Check if the Borehole ID present in the Fluid Loss Data matches any present in the Borehole Data
                if (found == false)
                {
                    if (stratIds.Contains(fl.BoreholeId) == false)
                    {
                        stratIds.Add(fl.BoreholeId);
                    }
                }
            }
            return stratIds;
        }
        /// <summary>
        /// Check the Sample Lab Data for missing Borehole IDs
        /// </summary>
        /// <param name="boreholes">List of Borhole data to pair Lab data to</param>
        /// <param name="labData">List of Lab data to check for missing Borehole IDs</param>
        /// <returns>A list of the Borehole IDs that have no matching Borehole</returns>
        private static List<string> ValidateSampleLabData(List<BoreholeData> boreholes, List<LabData> labData)
        {
            List<string> spdlIds = new List<string>();
            bool found;

            foreach (LabData sl in labData)
            {
                found = false;
                foreach (BoreholeData bh in boreholes)
                {
                    if (bh.BoreholeId == sl.BoreholeId)
                    {
                        found = true;
                    }

                }
                //Check if the Borehole ID present in the Sample Lab Data matches any present in the Borehole Data
                if (found == false)
                {
                    if (spdlIds.Contains(sl.BoreholeId) == false)
                    {
                        spdlIds.Add(sl.BoreholeId);
                    }
                }
            }
            return spdlIds;
        }
        /// <summary>
        /// Check the Core Lab Data for missing Borehole IDs
        /// </summary>
        /// <param name="boreholes">List of Borhole data to pair Lab data to</param>
        /// <param name="labData">List of Lab data to check for missing Borehole IDs</param>
        /// <returns>A list of the Borehole IDs that have no matching Borehole</returns>
        private static List<string> ValidateCoreLabData(List<BoreholeData> boreholes, List<LabData> labData)
        {
            List<string> cdlIds = new List<string>();
            bool found;

            foreach (LabData cl in labData)
            {
                found = false;
                foreach (BoreholeData bh in boreholes)
                {
                    if (bh.BoreholeId == cl.BoreholeId)
                    {
                        found = true;
                    }

                }
                //Check if the Borehole ID present in the Core Lab Data matches any present in the Borehole Data
                if (found == false)
                {
                    if (cdlIds.Contains(cl.BoreholeId) == false)
                    {
                        cdlIds.Add(cl.BoreholeId);
                    }
                }
            }
            return cdlIds;
        }
        /// <summary>
        /// Check the Undisturbed Lab Data for missing Borehole IDs
        /// </summary>
        /// <param name="boreholes">List of Borhole data to pair Lab data to</param>
        /// <param name="labData">List of Lab data to check for missing Borehole IDs</param>
        /// <returns>A list of the Borehole IDs that have no matching Borehole</returns>
        private static List<string> ValidateUndisturbedLabData(List<BoreholeData> boreholes, List<LabData> labData)
        {
            List<string> udlIds = new List<string>();
            bool found;

            foreach (LabData ul in labData)
            {
                found = false;
                foreach (BoreholeData bh in boreholes)
                {
                    if (bh.BoreholeId == ul.BoreholeId)
                    {
                        found = true;
                    }
                }
                //Check if the Borehole ID present in the Undisturbed Data matches any present in the Borehole Data
                if (found == false)
                {
                    if (udlIds.Contains(ul.BoreholeId) == false)
                    {
                        udlIds.Add(ul.BoreholeId);
                    }
                }
            }
            return udlIds;
        }
        /// <summary>
        /// Check the Borehole Data for missing Borehole IDs
        /// </summary>
        /// <param name="boreholes">List Borhole the Data to check for missing Borehole IDs</param>
        /// <returns>A list of the positions of the entries that have no Borehole ID</returns>
        private static List<string> ValidateBoreholeData(List<BoreholeData> boreholes)
        {
            List<string> ndbhIds = new List<string>();
            int startingIndex = 1;

            foreach (BoreholeData bh in boreholes)
            {
                // Only an exactly empty string counts as missing. An ID made of whitespace passes
                // this check and is kept as a borehole.
                if (bh.BoreholeId == "")
                {
                    ndbhIds.Add(startingIndex.ToString());
                }
                startingIndex++;
            }
            return ndbhIds;
        }

    }
}
