using ClosedXML.Excel;
using PELTELIN.CADD.Common.Xml;
using System.Collections.Generic;

namespace GeotechDataManager
{
    public class SPTImporter
    {

        // check if all the fields that need a value are there, and are in the correct format
        public static bool IsValidSpreadSheet(string fileName, List<string> errorsList)
        {
            // The starting value is never returned. The result is decided after the loop purely
            // from the count of entries in errorsList.
            bool IsValid = false;

            // Nothing in this method catches exceptions, so a failure to open or read the workbook
            // reaches the caller.
            using (XLWorkbook workBook = new XLWorkbook(fileName))
            {
                foreach (IXLWorksheet workSheet in workBook.Worksheets)
                {
                    // The sheet name must match exactly, including case, to be skipped.
                    if (workSheet.Name == "SoilTypes")
                    {
                        continue;
                    }

                    // Each header value is checked only when it is non-blank, so an empty cell is
                    // accepted. The parsed numbers are discarded and only the messages matter.
                    if (!string.IsNullOrWhiteSpace(workSheet.Cell(7, "D").GetString()))
                    {
                        if (!double.TryParse(workSheet.Cell(7, "D").GetString(), out double ElevationValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + ", Elevation Must be a Numeric Value.");
                        }
                    }

                    if (!string.IsNullOrWhiteSpace(workSheet.Cell(12, "D").GetString()))
                    {
                        if (!double.TryParse(workSheet.Cell(12, "D").GetString(), out double casingLengthValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + ", Casing Length Must be a Numeric Value.");
                        }
                    }

                    if (!string.IsNullOrWhiteSpace(workSheet.Cell(13, "D").GetString()))
                    {
                        if (!double.TryParse(workSheet.Cell(13, "D").GetString(), out double ZeroHourWaterDepthValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + ", Zero Hour Water Depth Must be a Numeric Value.");
                        }
                    }

                    if (!string.IsNullOrWhiteSpace(workSheet.Cell(15, "D").GetString()))
                    {
                        if (!double.TryParse(workSheet.Cell(15, "D").GetString(), out double TwentyFourHourWaterDepthValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + ", Twenty Four Hour Water Depth Must be a Numeric Value.");
                        }
                    }

                    if (!string.IsNullOrWhiteSpace(workSheet.Cell(14, "D").GetString()))
                    {
                        if (!double.TryParse(workSheet.Cell(14, "D").GetString(), out double SeasonHiWaterDepthValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + ", Season Hi Water Depth Must be a Numeric Value.");
                        }
                    }

                    // Rows are read from 4 down to the first blank depth in column F. Column G
                    // only has to be non-blank and is not checked as a number.
                    for (int iRow = 4; !string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "F").GetString()); iRow++)
                    {
                        if (!double.TryParse(workSheet.Cell(iRow, "F").GetString(), out double blowcountDepthValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + " Row:  " + iRow + ", Blow Count Depth (ft) Must be a Numeric Value.");
                        }

                        if (string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "G").GetString()))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + " Row:  " + iRow + ", Blow Count Value (ft) Can Not be Left Blank.");
                        }
                    }

                    for (int iRow = 4; !string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "I").GetString()); iRow++)
                    {
                        if (!double.TryParse(workSheet.Cell(iRow, "I").GetString(), out double stratumDepthValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + " Row: " + iRow + ", Stratum Depth (ft) Must be a Numeric Value.");
                        }
                    }

                    // The loop runs while the sample type in column M is filled, but it checks the
                    // depths in columns N and O.
                    for (int iRow = 4; !string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "M").GetString()); iRow++)
                    {
                        if (!double.TryParse(workSheet.Cell(iRow, "N").GetString(), out double labTestStartDepthValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + " Row: " + iRow + ", Lab Testing Start Depth Must be a Numeric Value.");
                        }

                        if (!double.TryParse(workSheet.Cell(iRow, "O").GetString(), out double labTestEndDepthValue))
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + " Row: " + iRow + ", Lab Testing End Depth Must be a Numeric Value.");
                        }

                        // This runs whether or not the parses succeeded. A failed parse leaves its
                        // value at 0, so an unparsable end depth with a start depth above 0 also
                        // adds this message. For example, N = 10 and O = 8 adds this message
                        // alone.
                        if (labTestEndDepthValue < labTestStartDepthValue)
                        {
                            errorsList.Add("Error on Sheet: " + workSheet.Name + " Row: " + iRow + ", Lab Testing End Depth Can Not be Less Than Start Depth.");
                        }
                    }
                }
            }

            // Entries the caller already put in errorsList count too, so passing a non-empty list
            // always yields false.
            if (errorsList.Count > 0)
            {
                IsValid = false;
            }
            else
            {
                IsValid = true;
            }

            return IsValid;
        }

        public static BoreHolesXMLData GetBoreHoleData(string filename)
        {
            BoreHolesXMLData boreHolesData = new BoreHolesXMLData();


            // The workbook is opened separately from the validation pass and disposed when the
            // sheets have been read.
            using (XLWorkbook workBook = new XLWorkbook(filename))
            {
                foreach (IXLWorksheet workSheet in workBook.Worksheets)
                {
                    // dont add soil SoilTypes sheet as a bore hole
                    if (workSheet.Name == "SoilTypes")
                    {
                        continue;
                    }

                    // check if structure has a value of Yes or No. Otherwise ignore sheet. This check is to make sure a Bore Hole sheet is being imported
                    if (workSheet.Cell(1, 2).GetString().ToLower() == "yes" || workSheet.Cell(1, 2).GetString().ToLower() == "no")
                    {
                        // The type is always "SPT", and the identifying fields are kept as the
                        // cells' text.
                        BoreHole boreHole = new BoreHole
                        {
                            Type = "SPT",
                            BoreholeId = workSheet.Cell(3, "D").GetString(),
                            Station = workSheet.Cell(4, "D").GetString(),
                            Alignment = workSheet.Cell(5, "D").GetString(),
                            Offset = workSheet.Cell(6, "D").GetString(),
                            BoringDate = workSheet.Cell(8, "D").GetString()
                        };

                        // Each loader fills a different part of the same borehole from the same
                        // sheet, so their order does not affect the result.
                        LoadDescriptionData(boreHole, workSheet);
                        LoadLocationData(boreHole, workSheet);
                        LoadBlowCountData(boreHole, workSheet);
                        LoadStratumData(boreHole, workSheet);
                        LoadLabTestingData(boreHole, workSheet);

                        boreHolesData.BoreHoles.Add(boreHole);
                    }

                }
            }
            
            return boreHolesData;
        }

        private static void LoadDescriptionData(BoreHole borehole, IXLWorksheet workSheet)
        {

            borehole.Description.Driller = workSheet.Cell(9, "D").GetString();

            // A blank hammer cell is stored as "auto". Any other text is kept as entered.
            if (string.IsNullOrWhiteSpace(workSheet.Cell(10, "D").GetString()))
            {
                borehole.Description.Hammer = "auto";
            }
            else
            {
                borehole.Description.Hammer = workSheet.Cell(10, "D").GetString();
            }

            borehole.Description.Rig = workSheet.Cell(11, "D").GetString();
            // These depths are stored as text. IsValidSpreadSheet only checks that each non-blank
            // one parses as a number.
            borehole.Description.CasingLength = workSheet.Cell(12, "D").GetString();
            borehole.Description.ZeroHourWaterDepth = workSheet.Cell(13, "D").GetString();
            borehole.Description.SeasonHiWaterDepth = workSheet.Cell(14, "D").GetString();
            borehole.Description.TwentyFourWaterDepth = workSheet.Cell(15, "D").GetString();
            borehole.Description.GroutQuantity = workSheet.Cell(16, "D").GetString();


            // Custom pairs continue while either column C or column D has text, so a label with a
            // blank value, or a value with a blank label, is still added. The list stops at the
            // first row where both cells are blank.
            for (int iRow = 17; !string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "C").GetString()) || !string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "D").GetString()); iRow++)
            {
                string customLabel = workSheet.Cell(iRow, "C").GetString();
                string customValue = workSheet.Cell(iRow, "D").GetString();
                BoreHoleCustomLabel customLableData = new BoreHoleCustomLabel
                {
                    Label = customLabel,
                    Value = customValue
                };
                borehole.Description.CustomLabels.Add(customLableData);
            }

        }

        private static void LoadLocationData(BoreHole borehole, IXLWorksheet workSheet)
        {

            // Elevation is kept as the cell's text, which the validator checks from the same cell,
            // D7.
            borehole.Location.Elevation = workSheet.Cell(7, "D").GetString();
        }

        private static void LoadBlowCountData(BoreHole borehole, IXLWorksheet workSheet)
        {

            // The loop bounds match the validator's blow-count loop. Depth is read as a double,
            // and the count is kept as text.
            for (int iRow = 4; !string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "F").GetString()); iRow++)
            {
                BlowCount blowCount = new BlowCount
                {
                    Depth = workSheet.Cell(iRow, "F").GetDouble(),
                    Count = workSheet.Cell(iRow, "G").GetString()
                };
                borehole.BlowCounts.Add(blowCount);
            }
        }

        private static void LoadStratumData(BoreHole borehole, IXLWorksheet workSheet)
        {
            // Each stratum takes its depth as a double from column I, with its pattern and
            // description as text from J and K.
            for (int iRow = 4; !string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "I").GetString()); iRow++)
            {

                Stratum stratum = new Stratum
                {
                    Depth = workSheet.Cell(iRow, "I").GetDouble(),
                    SoilPattern = workSheet.Cell(iRow, "J").GetString(),
                    SoilDescription = workSheet.Cell(iRow, "K").GetString()
                };
                borehole.Strata.Add(stratum);
            }
        }

        private static void LoadLabTestingData(BoreHole borehole, IXLWorksheet workSheet)
        {
            // Rows follow the same column M rule as the validator. Start and end depths are stored
            // as text, not the parsed numbers.
            for (int iRow = 4; !string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "M").GetString()); iRow++)
            {
                LabTest labTesting = new LabTest
                {
                    SampleType = workSheet.Cell(iRow, "M").GetString(),
                    StartDepth = workSheet.Cell(iRow, "N").GetString(),
                    EndDepth = workSheet.Cell(iRow, "O").GetString(),
                    SampleNumber = workSheet.Cell(iRow, "P").GetString(),
                    Sample1 = workSheet.Cell(iRow, "Q").GetString(),
                    Sample2 = workSheet.Cell(iRow, "R").GetString(),
                    Sample3 = workSheet.Cell(iRow, "S").GetString(),
                    Sample4 = workSheet.Cell(iRow, "T").GetString(),
                    Sample5 = workSheet.Cell(iRow, "U").GetString(),
                    Sample6 = workSheet.Cell(iRow, "V").GetString(),
                    Sample7 = workSheet.Cell(iRow, "W").GetString(),
                };
                
                // Each lab test has two optional extra pairs, AJ/AK and AL/AM. A pair is added
                // only when its label cell is non-blank, and its value may be empty.
                if(!string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "AJ").GetString()))
                {
                    BoreHoleCustomLabel customLableData = new BoreHoleCustomLabel
                    {
                        Label = workSheet.Cell(iRow, "AJ").GetString(),
                        Value = workSheet.Cell(iRow, "AK").GetString()
                    };
                    labTesting.CustomLabels.Add(customLableData);
                }

                if (!string.IsNullOrWhiteSpace(workSheet.Cell(iRow, "AL").GetString()))
                {
                    BoreHoleCustomLabel customLableData = new BoreHoleCustomLabel
                    {
                        Label = workSheet.Cell(iRow, "AL").GetString(),
                        Value = workSheet.Cell(iRow, "AM").GetString()
                    };
                    labTesting.CustomLabels.Add(customLableData);
                }

                // Every row with a sample type becomes a lab test, even one with no custom pairs.
                borehole.LabTests.Add(labTesting);
            }
        }

    }
}
