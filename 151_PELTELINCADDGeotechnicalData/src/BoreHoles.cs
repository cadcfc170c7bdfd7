/*
 * Reads boring logs from an Excel workbook through ClosedXML, one worksheet per boring, into plain
 * data objects. IsValidSpreadSheet and GetBoreHoleData each open the file on their own. The first
 * only collects error messages, and the second only builds data. A caller that wants bad values
 * reported, rather than silently skipped or zeroed, must run the check before loading. Both
 * methods scan the same layout: header values in column D from row 3, then three tables that start
 * at row 4 in columns F–G, I–K and M onward, each read downward until its key column goes empty.
 */
using ClosedXML.Excel;
using System;
using System.Collections.Generic;
using System.Text;

namespace PELTELIN.CADD.GeotechnicalData
{
    /// <summary>
    /// Holds the result of GetBoreHoleData. The static methods do all of the reading, and an
    /// instance only carries the list they fill.
    /// </summary>
    public class BoreHoles
    {
        /// <summary>
        /// One entry per worksheet whose cell B1 reads yes or no, in workbook sheet order.
        /// </summary>
        public List<BoreHoleData> boreHoleDataList = new List<BoreHoleData>();

        /// <summary>
        /// Checks every worksheet, not just those GetBoreHoleData would load, and appends one
        /// message per bad cell to errorsList. The result is false whenever errorsList ends
        /// non-empty, including entries the caller put there before the call. The workbook is
        /// opened and disposed inside this call.
        /// </summary>
        public static bool IsValidSpreadSheet(string fileName, List<string> errorsList)
        {
            using (XLWorkbook workBook = new XLWorkbook(fileName))
            {
                foreach (IXLWorksheet ws in workBook.Worksheets)
                {
                    // Each TryParse leaves 0 when the text is not a number, so the negative checks
                    // below only catch real negatives, and non-numeric text is caught by
                    // IsBlankOrDouble instead. A blank cell gives 0 and passes both tests.
                    double currentDouble;
                    double.TryParse(ws.Cell(11, "D").Value.ToString(), out currentDouble);
                    double casingLength;
                    double.TryParse(ws.Cell(16, "D").Value.ToString(), out casingLength);
                    double GroundWaterDepth;
                    double.TryParse(ws.Cell(17, "D").Value.ToString(), out GroundWaterDepth);
                    double SeasonHiWaterDepth;
                    double.TryParse(ws.Cell(18, "D").Value.ToString(), out SeasonHiWaterDepth);
                    double TwentyFourWaterDepth;
                    double.TryParse(ws.Cell(19, "D").Value.ToString(), out TwentyFourWaterDepth);

                    // D11 is the cell LoadHeaderFooterData reads as Elevation; D16 to D19 are read
                    // as CasingLength and the three water depths.
                    if(!IsBlankOrDouble(ws.Cell(11, "D")) || currentDouble < 0)
                    {
                        errorsList.Add("Error on tab: " + ws.Name + " Row: 11 of Header/Footer");
                    }
                    if (!IsBlankOrDouble(ws.Cell(16, "D")) || casingLength < 0)
                    {
                        errorsList.Add("Error on tab: " + ws.Name + " Row: 16 of Header/Footer");
                    }                    
                    if (!IsBlankOrDouble(ws.Cell(17, "D")) || GroundWaterDepth < 0)
                    {
                        errorsList.Add("Error on tab: " + ws.Name + " Row: 17 of Header/Footer");
                    }
                    if (!IsBlankOrDouble(ws.Cell(18, "D")) || SeasonHiWaterDepth < 0)
                    {
                        errorsList.Add("Error on tab: " + ws.Name + " Row: 18 of Header/Footer");
                    }
                    if (!IsBlankOrDouble(ws.Cell(19, "D")) || TwentyFourWaterDepth < 0)
                    {
                        errorsList.Add("Error on tab: " + ws.Name + " Row: 19 of Header/Footer");
                    }

                    // Rows are scanned from 4 until a row where both F and G are empty, the same
                    // stop rule LoadBlowCountData uses. For example, with F4:G6 filled and row 7
                    // blank, rows 4 to 6 are checked and row 8 is ignored even if filled.
                    int currentRow = 4;
                    while (!ws.Cell(currentRow, "F").IsEmpty() || !ws.Cell(currentRow, "G").IsEmpty())
                    {
                        Double BlowCountDepth;
                        double.TryParse(ws.Cell(currentRow, "F").Value.ToString(), out BlowCountDepth);

                        // Check if one cell is empty not other

                        if (ws.Cell(currentRow, "F").IsEmpty() && !ws.Cell(currentRow, "G").IsEmpty())
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row:  " + currentRow + " of Blow Count: Depth (ft)");
                        }
                        else if (ws.Cell(currentRow, "G").IsEmpty() && !ws.Cell(currentRow, "F").IsEmpty())
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row:  " + currentRow + " of Blow Count: Depth (ft)");
                        }

                        // A blank F gives empty text, which fails TryParse. A row with only G
                        // filled therefore gets this message as well as the one-sided message
                        // above, so two entries for the same row.
                        double currentDoubleValue;
                        if(ws.Cell(currentRow, "F").Value == null || !double.TryParse((ws.Cell(currentRow, "F").Value).ToString(),out currentDoubleValue))
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row: " + currentRow + " of Blow Count: Depth (ft)");
                        }
                        else if (BlowCountDepth < 0)
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row:  " + currentRow + " of Blow Count: Depth (ft)");
                        }
                        currentRow++;
                    }

                    int currentStratumRow = 4;
                    while (!ws.Cell(currentStratumRow, "I").IsEmpty())
                    {
                        Double StratumDepth;
                        double.TryParse(ws.Cell(currentStratumRow, "I").Value.ToString(), out StratumDepth);                        

                        double currentDoubleValue;
                        if (ws.Cell(currentStratumRow, "I").Value == null  || !double.TryParse((ws.Cell(currentStratumRow, "I").Value).ToString(), out currentDoubleValue))
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row: " + currentStratumRow + " of Stratum: Depth (ft)");
                        }
                        else if(StratumDepth < 0)
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row: " + currentStratumRow + " of Stratum: Depth (ft)");
                        }
                        currentStratumRow++;
                    }

                    // Lab rows run while M is filled. N and O must both parse, so a blank start or
                    // end depth is reported here, while LoadLabData would quietly keep 0 for it.
                    int currentLabRow = 4;
                    while (!ws.Cell(currentLabRow, "M").IsEmpty())
                    {
                        double startDepth;
                        double.TryParse(ws.Cell(currentLabRow, "N").Value.ToString(), out startDepth);
                        double endDepth;
                        double.TryParse(ws.Cell(currentLabRow, "O").Value.ToString(), out endDepth);

                        double currentDoubleValue;
                        if (ws.Cell(currentLabRow, "N").Value == null || !double.TryParse((ws.Cell(currentLabRow, "N").Value).ToString(), out currentDoubleValue))
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row: " + currentLabRow + " of Lab Testing: Start Depth (ft) ");
                        }
                        else if (startDepth < 0)
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row: " + currentLabRow + " of Lab Testing: Start Depth (ft)");
                        }

                        // The end depth is checked independently, so one row can add both a start
                        // and an end message. Nothing compares the start depth against the end
                        // depth.
                        if (ws.Cell(currentLabRow, "O").Value == null || !double.TryParse((ws.Cell(currentLabRow, "O").Value).ToString(), out currentDoubleValue))
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row: " + currentLabRow + " of Lab Testing: End Depth (ft)");
                        }
                        else if (endDepth < 0)
                        {
                            errorsList.Add("Error on tab: " + ws.Name + " Row: " + currentLabRow + " of Lab Testing: End Depth (ft)");
                        }
                        currentLabRow++;
                    }
                }
            }

            if (errorsList.Count > 0)
                return false;
            else
                return true;
        }
        /// <summary>
        /// Opens the workbook and builds one BoreHoleData per qualifying sheet, without validating.
        /// Unparseable blow count and stratum rows are dropped, and unparseable header or lab
        /// depths keep their defaults, so problems only surface through IsValidSpreadSheet.
        /// </summary>
        public static BoreHoles GetBoreHoleData(string filename)
        {
            BoreHoles boreHoles = new BoreHoles();

            using (XLWorkbook workBook = new XLWorkbook(filename))
            {
                foreach (IXLWorksheet ws in workBook.Worksheets)
                {
                    // B1 acts as a flag: lowercased text equal to yes or no admits the sheet, and
                    // anything else, including blank text or text with surrounding spaces, skips
                    // it entirely. Only no turns PlotBoring off, so that sheet is still loaded but
                    // marked not to plot.
                    if (ws.Cell(1, 2).Value.ToString().ToLower() == "yes" || ws.Cell(1, 2).Value.ToString().ToLower() == "no" )
                    {
                        BoreHoleData boreHoleData = new BoreHoleData();
                        if (ws.Cell(1, 2).Value.ToString().ToLower() == "no")
                        {
                            boreHoleData.PlotBoring = false;
                        }
                        // The four loaders read separate columns and each fills its own part of
                        // boreHoleData, so their order does not change the result.
                        LoadHeaderFooterData(boreHoleData, ws);
                        LoadBlowCountData(boreHoleData, ws);
                        LoadStratumData(boreHoleData, ws);
                        LoadLabData(boreHoleData, ws);
                        boreHoles.boreHoleDataList.Add(boreHoleData);
                    }
                }
            }
            return boreHoles;
        }

        /// <summary>
        /// Maps the fixed cells D3 to D20 onto header fields. Text fields take the cell text as it
        /// is. Numeric fields are assigned only when the text parses; otherwise they keep the
        /// HeaderFooterData defaults.
        /// </summary>
        private static void LoadHeaderFooterData(BoreHoleData boreHoleData, IXLWorksheet workSheet)
        {
            boreHoleData.headerFooterData.BoringNumber = workSheet.Cell(3, "D").Value.ToString();
            boreHoleData.headerFooterData.Station = workSheet.Cell(4, "D").Value.ToString();
            boreHoleData.headerFooterData.ReferenceAlignment = workSheet.Cell(5, "D").Value.ToString();
            boreHoleData.headerFooterData.Offset = workSheet.Cell(6, "D").Value.ToString();
            boreHoleData.headerFooterData.StatePlaneZone = workSheet.Cell(7, "D").Value.ToString();

            boreHoleData.headerFooterData.Datum = workSheet.Cell(8, "D").Value.ToString();
            boreHoleData.headerFooterData.Northing = workSheet.Cell(9, "D").Value.ToString();
            boreHoleData.headerFooterData.Easting = workSheet.Cell(10, "D").Value.ToString();
            // A blank or non-numeric elevation leaves the field at its default of 0;
            // IsValidSpreadSheet reports a non-numeric value.
            double elevation;
            if (workSheet.Cell(11, "D").Value != null && double.TryParse(workSheet.Cell(11, "D").Value.ToString(), out elevation))
            {
                boreHoleData.headerFooterData.Elevation = elevation;
            }
            boreHoleData.headerFooterData.Date = workSheet.Cell(12, "D").Value.ToString();
            boreHoleData.headerFooterData.Driller = workSheet.Cell(13, "D").Value.ToString();
            boreHoleData.headerFooterData.Hammer = workSheet.Cell(14, "D").Value.ToString();
            boreHoleData.headerFooterData.Rig = workSheet.Cell(15, "D").Value.ToString();

            double casingLength;
            if (workSheet.Cell(16, "D").Value != null && double.TryParse(workSheet.Cell(16, "D").Value.ToString(),out casingLength))
            {
                boreHoleData.headerFooterData.CasingLength = casingLength;
            }

            Double GroundWaterDepth;
            if (workSheet.Cell(17, "D").Value != null && Double.TryParse(workSheet.Cell(17, "D").Value.ToString(), out GroundWaterDepth))
            {
                boreHoleData.headerFooterData.GroundWaterDepth = GroundWaterDepth;
            }

            Double SeasonHiWaterDepth;
            if (workSheet.Cell(18, "D").Value != null && Double.TryParse((workSheet.Cell(18, "D").Value).ToString(), out SeasonHiWaterDepth))
            {
                boreHoleData.headerFooterData.SeasonHiWaterDepth = SeasonHiWaterDepth;
            }

            Double TwentyFourWaterDepth;
            if (workSheet.Cell(19, "D").Value != null && Double.TryParse((workSheet.Cell(19, "D").Value).ToString(), out TwentyFourWaterDepth))
            {
                boreHoleData.headerFooterData.TwentyFourWaterDepth = TwentyFourWaterDepth;
            }


            // Grout quantity is stored as text, unlike the depths above, so any content is
            // accepted.
            boreHoleData.headerFooterData.GroutQuantity = workSheet.Cell(20, "D").Value.ToString();

            // Below the fixed header, rows from 21 down are free label/value pairs in C and D,
            // read until a row where both are empty. A pair with only one side filled is still
            // added.
            int currentRow = 21;
            while (!workSheet.Cell(currentRow, "C").IsEmpty() || !workSheet.Cell(currentRow, "D").IsEmpty())
            {
                string currentLabel = workSheet.Cell(currentRow, "C").Value.ToString();
                string currentValue = workSheet.Cell(currentRow, "D").Value.ToString();

                CustomLabelData newCustomLabelData = new CustomLabelData(currentLabel, currentValue);
                boreHoleData.headerFooterData.CustomLabelList.Add(newCustomLabelData);

                currentRow++;
            }
        }

        /// <summary>
        /// Reads the F–G table from row 4 with the same stop rule as IsValidSpreadSheet. Only rows
        /// whose F parses as a number are kept, so a row with G filled but F blank or text is
        /// skipped without notice. The blow count is stored as G's text, so non-numeric entries are
        /// kept as written.
        /// </summary>
        private static void LoadBlowCountData(BoreHoleData boreHoleData, IXLWorksheet workSheet)
        {
            int currentRow = 4;
            while (!workSheet.Cell(currentRow, "F").IsEmpty() || !workSheet.Cell(currentRow, "G").IsEmpty())
            {
                Double blowCountDepth;
                if (workSheet.Cell(currentRow, "F").Value != null && double.TryParse(workSheet.Cell(currentRow, "F").Value.ToString(), out blowCountDepth))
                {                        
                    var currentDepth = blowCountDepth;
                    string currentBlowCount = workSheet.Cell(currentRow, "G").GetString();
                    BlowCountData newBlowCountData = new BlowCountData(currentDepth, currentBlowCount);
                    boreHoleData.blowCountDataList.Add(newBlowCountData);
                }
                currentRow++;
            }
        }

        private static void LoadStratumData(BoreHoleData boreHoleData, IXLWorksheet workSheet)
        {
            int currentStratumRow = 4;
            while (!workSheet.Cell(currentStratumRow, "I").IsEmpty())
            {
                Double blowCountDepth;
                if (workSheet.Cell(currentStratumRow, "I").Value != null && Double.TryParse(workSheet.Cell(currentStratumRow, "I").Value.ToString(),out blowCountDepth))
                {
                   
                        var currentDepth = blowCountDepth;
                        string currentSoilPattern = workSheet.Cell(currentStratumRow, "J").GetString();
                        string currentSoilDescription = workSheet.Cell(currentStratumRow, "K").GetString();
                        StratumData newStratumData = new StratumData(currentDepth, currentSoilPattern, currentSoilDescription);
                        boreHoleData.stratumDataList.Add(newStratumData);
                }
                currentStratumRow++;
            }
        }

        /// <summary>
        /// Reads one LabTestingData per row from row 4 while M is filled. Unlike the other tables,
        /// every visited row is added, and start and end depths that do not parse stay at 0. P
        /// through W are copied as text.
        /// </summary>
        private static void LoadLabData(BoreHoleData boreHoleData, IXLWorksheet workSheet)
        {
            int currentLabRow = 4;
            while (!workSheet.Cell(currentLabRow, "M").IsEmpty())
            {
                LabTestingData newLabTestingData = new LabTestingData();

                newLabTestingData.SampleType = workSheet.Cell(currentLabRow, "M").GetString();
                Double currentDouble;
                // currentDouble is reused for the end depth. It is only assigned after a
                // successful parse, so a failed start parse cannot carry a value into EndDepth.
                if (workSheet.Cell(currentLabRow, "N").Value != null && Double.TryParse(workSheet.Cell(currentLabRow, "N").Value.ToString(),out currentDouble))
                {
                    newLabTestingData.StartDepth = currentDouble;
                }
                if (workSheet.Cell(currentLabRow, "O").Value != null && Double.TryParse(workSheet.Cell(currentLabRow, "O").Value.ToString(), out currentDouble))
                {
                    newLabTestingData.EndDepth = currentDouble;
                }
                newLabTestingData.SampleNumber = workSheet.Cell(currentLabRow, "P").GetString();
                newLabTestingData.w_REC_omega = workSheet.Cell(currentLabRow, "Q").GetString();
                newLabTestingData.gamma_RQD_200 = workSheet.Cell(currentLabRow, "R").GetString();
                newLabTestingData.Cr_gamma_PI = workSheet.Cell(currentLabRow, "S").GetString();
                newLabTestingData.Cc_qu_LL = workSheet.Cell(currentLabRow, "T").GetString();
                newLabTestingData.Calpha_qt_Organic = workSheet.Cell(currentLabRow, "U").GetString();
                newLabTestingData.Cv_D50 = workSheet.Cell(currentLabRow, "V").GetString();
                newLabTestingData.OCR_Cr = workSheet.Cell(currentLabRow, "W").GetString();

                // Each lab row holds at most two custom pairs, from AJ–AK and AL–AM. A pair is
                // added when either of its cells is filled, and columns between W and AJ are not
                // read.
                if (!workSheet.Cell(currentLabRow, "AJ").IsEmpty() || !workSheet.Cell(currentLabRow, "AK").IsEmpty())
                {
                    string currentLabel = workSheet.Cell(currentLabRow, "AJ").Value.ToString();
                    string currentValue = workSheet.Cell(currentLabRow, "AK").Value.ToString();

                    CustomLabelData newCustomLabelData = new CustomLabelData(currentLabel, currentValue);
                    newLabTestingData.CustomLabelList.Add(newCustomLabelData);
                }

                if (!workSheet.Cell(currentLabRow, "AL").IsEmpty() || !workSheet.Cell(currentLabRow, "AM").IsEmpty())
                {
                    string currentLabel = workSheet.Cell(currentLabRow, "AL").Value.ToString();
                    string currentValue = workSheet.Cell(currentLabRow, "AM").Value.ToString();

                    CustomLabelData newCustomLabelData = new CustomLabelData(currentLabel, currentValue);
                    newLabTestingData.CustomLabelList.Add(newCustomLabelData);
                }
                boreHoleData.labTestingDataList.Add(newLabTestingData);
                currentLabRow++;
            }
        }
        
        /// <summary>
        /// Returns true for a blank cell or for text that parses as a double, and false for a null
        /// Value or any other text. For example, empty text gives true, 12.5 gives true, and n/a
        /// gives false. Callers test for negative values separately.
        /// </summary>
        private static bool IsBlankOrDouble(IXLCell currentCell)
        {
            if (currentCell.Value == null)
            {
                return false;
            }
            else
            {
                if (currentCell.Value.ToString() != "")
                {
                    double number;
                    if (!double.TryParse(currentCell.Value.ToString(), out number))
                    {
                        return false;
                    }
                }
                return true;
            }
        }
    }

    /// <summary>
    /// One boring, as loaded from one worksheet.
    /// </summary>
    public class BoreHoleData
    {
        /// <summary>
        /// Starts as true, and GetBoreHoleData sets it to false only when B1 reads no.
        /// </summary>
        public bool PlotBoring = true;
        public HeaderFooterData headerFooterData = new HeaderFooterData();
        public List<BlowCountData> blowCountDataList = new List<BlowCountData>();
        public List<StratumData> stratumDataList = new List<StratumData>();
        public List<LabTestingData> labTestingDataList = new List<LabTestingData>();
    }

    public class HeaderFooterData
    {
        public string BoringNumber = string.Empty;
        public string Station = string.Empty;
        public string StatePlaneZone = string.Empty;
        public string Datum = string.Empty;
        public string Northing = string.Empty;
        public string Easting = string.Empty;
        public string ReferenceAlignment = string.Empty;
        public string Offset = string.Empty;

        /// <summary>
        /// Elevation has no NaN default, so a blank or non-numeric D11 leaves it at 0. CasingLength
        /// and the water depths start at NaN and stay NaN when their cells do not parse.
        /// </summary>
        public double Elevation;
        public string Date = string.Empty;
        public string Driller = string.Empty;
        public string Hammer = string.Empty;
        public string Rig = string.Empty;
        public double CasingLength = double.NaN;

        public double GroundWaterDepth = double.NaN;
        public double SeasonHiWaterDepth = double.NaN;
        public double TwentyFourWaterDepth = double.NaN;
        public string GroutQuantity = string.Empty;
        /// <summary>
        /// Label/value pairs from header rows 21 downward, in sheet order.
        /// </summary>
        public List<CustomLabelData> CustomLabelList = new List<CustomLabelData>();
    }
    /// <summary>
    /// Depth comes from column F and the blow count text from column G. The parameterless
    /// constructor leaves BlowCount null.
    /// </summary>
    public class BlowCountData
    {
        public double Depth;
        public string BlowCount;

        public BlowCountData() { }
        public BlowCountData(double depth, string blowCount)
        {
            Depth = depth;
            BlowCount = blowCount;
        }

    }

    /// <summary>
    /// One stratum row: the depth from I, with the pattern and description taken as text from J and
    /// K.
    /// </summary>
    public class StratumData
    {
        public double Depth;
        public string SoilPattern;
        public string SoilDescription;

        public StratumData(double depth, string soilPattern, string soidDescription)
        {
            Depth = depth;
            SoilPattern = soilPattern;
            SoilDescription = soidDescription;
        }
    }

    /// <summary>
    /// One lab testing row. SampleType comes from M, the depths are 0 when their cells do not
    /// parse, and the remaining string fields hold columns P to W as written.
    /// </summary>
    public class LabTestingData
    {
        public double StartDepth;
        public double EndDepth;
        public string SampleType;
        public string SampleNumber;
        public string w_REC_omega;
        public string gamma_RQD_200;
        public string Cr_gamma_PI;
        public string Cc_qu_LL;
        public string Calpha_qt_Organic;
        public string Cv_D50;
        public string OCR_Cr;
        public List<CustomLabelData> CustomLabelList = new List<CustomLabelData>();

    }

    /// <summary>
    /// A free label/value pair, used both for header rows and for lab rows.
    /// </summary>
    public class CustomLabelData
    {
        public string Label;
        public string Value;

        public CustomLabelData(string label, string value)
        {
            Label = label;
            Value = value;
        }
    }
}
