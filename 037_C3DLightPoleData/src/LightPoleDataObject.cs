/*
 * Holds one light pole's attributes and writes a list of them to an Excel workbook, using
 * ClosedXML, at a path the user picks in a save dialog. The static report method spreads the poles
 * over sheets named Sheet1, Sheet2 and so on. Each sheet gets a merged title row, a header row and
 * up to 58 data rows, one pole per row across columns A to W. The workbook is built in memory and
 * written to disk in one step after all poles are placed, and the user is then offered to open it.
 * Nothing is written if the dialog is cancelled.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using ClosedXML.Excel;

namespace C3DLightPoleData
{
    /// <summary>
    /// A plain data holder: every property is an auto-property with no checks, and the report
    /// copies the values into cells as they are.
    /// </summary>
    public class LightPoleDataObject
    {
        public string strDBObjectId { get; set; }
        /// <summary>
        /// Most pole attributes, including lengths, heights and counts, are kept as strings, so the
        /// report writes them as given and applies no number format to them.
        /// </summary>
        public string armLength { get; set; }
        public string circuitNumber { get; set; }
        public string foundationType { get; set; }
        public string loadCenterNumber { get; set; }
        public string luminaireCCT { get; set; }
        public string luminaireIESDistributionType { get; set; }
        public string luminaireLumens { get; set; }
        public string luminaireMakeModel { get; set; }
        public string luminaireMountingHeight { get; set; }
        public string luminaireTilt { get; set; }
        public string luminaireType { get; set; }
        public string luminaireVoltage { get; set; }
        public string luminaireWattage { get; set; }
        public string maintainingAgency { get; set; }
        public string numberOfLuminaires { get; set; }
        public string poleNumber { get; set; }
        public string poleOwner { get; set; }
        public string poleType { get; set; }
        /// <summary>
        /// Northing and easting are doubles, unlike the other report values. The report writes them
        /// as numbers with the format 00.00, so 1234.5 shows as 1234.50 and 7.25 as 07.25.
        /// </summary>
        public double northing { get; set; }
        public double easting { get; set; }
        public double latitude { get; set; }
        public double longitude { get; set; }
        /// <summary>
        /// Alignment fills the column headed Baseline. Station and offset are strings, so whatever
        /// text they carry is shown unchanged.
        /// </summary>
        public string alignment { get; set; }
        public string station { get; set; }
        public string offset { get; set; }
        public string armRise { get; set; }
        public string payItemNumber { get; set; }
        /// <summary>The Bentley pole manager's element id and luminaire angle.</summary>
        public long elementId { get; set; }
        public string luminaireAngle { get; set; }


        /// <summary>
        /// Asks for a target file, then lays the poles out in list order and starts a new sheet
        /// whenever the row counter passes 60. If the dialog returns anything but OK, the method
        /// returns without building a workbook. An empty list still produces a saved workbook with
        /// one blank Sheet1, because the title and headers are written only when a pole arrives.
        /// </summary>
        public static void WriteLightPoleDataReport(List<LightPoleDataObject> lightPoles, string folderPath)
        {
            SaveFileDialog sfdFile = new SaveFileDialog();

            // The folder becomes the dialog's starting point only when it exists; otherwise the
            // dialog keeps its own default.
            if (Directory.Exists(folderPath)) sfdFile.InitialDirectory = folderPath;
            sfdFile.FileName = "LightPoleDataTable.xlsx";
            if (sfdFile.ShowDialog() == DialogResult.OK)
            {
                // The workbook lives only in memory until SaveAs below, so nothing reaches disk
                // while the rows are being filled.
                var wbkReport = new XLWorkbook();

                // stepCount is the next worksheet row to write, counted from 1. fileCount supplies
                // the number in each sheet's name.
                int stepCount = 1;
                int fileCount = 1;

                string rangeLetter = "";

                // Font, size and centring are set on this first worksheet as a whole.
                IXLWorksheet wsReport = wbkReport.Worksheets.Add("Sheet" + fileCount.ToString());
                wsReport.Style.Font.FontName = "PELTELIN";
                wsReport.Style.Font.FontSize = 9;
                wsReport.Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                foreach (LightPoleDataObject lightPole in lightPoles)
                {
                    // Rows 1 and 2 hold the title and headers, so a sheet takes poles at rows 3 to
                    // 60, which is 58 poles. After the 58th, stepCount is 61, and the next pole
                    // opens a new sheet and resets the counter to row 1. For example, 130 poles
                    // put 58 each on Sheet1 and Sheet2 and 14 on Sheet3.
                    if (stepCount > 60)
                    {
                        stepCount = 1;
                        fileCount++;
                        wsReport = wbkReport.Worksheets.Add("Sheet" + fileCount.ToString());
                    }

                    // Runs once per sheet, on the first pole that sheet receives, and moves
                    // stepCount from 1 to 3 before that pole's own row is written.
                    if (stepCount == 1)
                    {
                        // The title spans A to W, the same 23 columns as the header and data rows,
                        // merged into one cell with a thin outline.
                        wsReport.Range("A1:W1").Row(1).Merge();
                        wsReport.Range("A1:W1").Style.Border.SetBottomBorder(XLBorderStyleValues.Thin);
                        wsReport.Range("A1:W1").Style.Border.SetTopBorder(XLBorderStyleValues.Thin);
                        wsReport.Range("A1:W1").Style.Border.SetLeftBorder(XLBorderStyleValues.Thin);
                        wsReport.Range("A1:W1").Style.Border.SetRightBorder(XLBorderStyleValues.Thin);
                        wsReport.Cell("A1").Value = "Lighting Data Table";
                        stepCount++;

                        // Widths are in Excel character units and are set on each sheet, since
                        // every new worksheet starts with its own default widths.
                        wsReport.Column("A").Width = 4.15;
                        wsReport.Column("B").Width = 11;
                        wsReport.Column("C").Width = 11;
                        wsReport.Column("D").Width = 8.45;
                        wsReport.Column("E").Width = 9.45;
                        wsReport.Column("F").Width = 8.45;
                        wsReport.Column("G").Width = 18.45;
                        wsReport.Column("H").Width = 6.45;
                        wsReport.Column("I").Width = 6.45;
                        wsReport.Column("J").Width = 6.45;
                        wsReport.Column("K").Width = 9.57;
                        wsReport.Column("L").Width = 11.3;
                        wsReport.Column("M").Width = 14.6;
                        wsReport.Column("N").Width = 9.71;
                        wsReport.Column("O").Width = 4.45;
                        wsReport.Column("P").Width = 7;
                        wsReport.Column("Q").Width = 4.6;
                        wsReport.Column("R").Width = 8.75;
                        wsReport.Column("S").Width = 8.75;
                        wsReport.Column("T").Width = 6.15;
                        wsReport.Column("U").Width = 6.15;
                        wsReport.Column("V").Width = 6.3;
                        wsReport.Column("W").Width = 10.87;

                        // Header labels go in row 2, and some contain CRLF pairs between words to
                        // split them into lines. The column order here must match the data writes
                        // below, for example easting in B before northing in C.
                        wsReport.Cell("A" + stepCount.ToString()).Value = "Pole\r\nNo.";
                        wsReport.Cell("B" + stepCount.ToString()).Value = "Easting";
                        wsReport.Cell("C" + stepCount.ToString()).Value = "Northing";
                        wsReport.Cell("D" + stepCount.ToString()).Value = "Baseline";
                        wsReport.Cell("E" + stepCount.ToString()).Value = "Station";
                        wsReport.Cell("F" + stepCount.ToString()).Value = "Offset";
                        wsReport.Cell("G" + stepCount.ToString()).Value = "Foundation";
                        wsReport.Cell("H" + stepCount.ToString()).Value = "Arm\r\nLength";
                        wsReport.Cell("I" + stepCount.ToString()).Value = "Arm\r\nRise";
                        wsReport.Cell("J" + stepCount.ToString()).Value = "Mount\r\nHeight";
                        wsReport.Cell("K" + stepCount.ToString()).Value = "Quantity\r\nLuminaires";
                        wsReport.Cell("L" + stepCount.ToString()).Value = "Type";
                        wsReport.Cell("M" + stepCount.ToString()).Value = "Make\\Model";
                        wsReport.Cell("N" + stepCount.ToString()).Value = "Lumens";
                        wsReport.Cell("O" + stepCount.ToString()).Value = "IES\r\nDist\r\nType";
                        wsReport.Cell("P" + stepCount.ToString()).Value = "CCT(K)";
                        wsReport.Cell("Q" + stepCount.ToString()).Value = "Tilt\r\n(deg)";
                        wsReport.Cell("R" + stepCount.ToString()).Value = "Luminaire\r\nWatts";
                        wsReport.Cell("S" + stepCount.ToString()).Value = "Luminaire\r\nVolts";
                        wsReport.Cell("T" + stepCount.ToString()).Value = "Load\r\nCenter\r\nNo.";
                        wsReport.Cell("U" + stepCount.ToString()).Value = "Circuit\r\nNo.";
                        wsReport.Cell("V" + stepCount.ToString()).Value = "Maint.\r\nAgency";
                        wsReport.Cell("W" + stepCount.ToString()).Value = "Pay Item";

                        // rangeLetter holds an A1-style range for the current row, here A2:W2. The
                        // inside border adds lines between the cells, which the four outer borders
                        // alone would not draw.
                        rangeLetter = "A" + stepCount.ToString() + ":W" + stepCount.ToString();
                        wsReport.Range(rangeLetter).Style.Border.SetBottomBorder(XLBorderStyleValues.Thin);
                        wsReport.Range(rangeLetter).Style.Border.SetTopBorder(XLBorderStyleValues.Thin);
                        wsReport.Range(rangeLetter).Style.Border.SetLeftBorder(XLBorderStyleValues.Thin);
                        wsReport.Range(rangeLetter).Style.Border.SetRightBorder(XLBorderStyleValues.Thin);
                        wsReport.Range(rangeLetter).Style.Border.SetInsideBorder(XLBorderStyleValues.Thin);

                        stepCount++;
                    }

                    // Each pole fills one row from A to W in the same order as the headers;
                    // stepCount is at least 3 by this point.
                    wsReport.Cell("A" + stepCount.ToString()).Value = lightPole.poleNumber;
                    wsReport.Cell("B" + stepCount.ToString()).Value = lightPole.easting;
                    // The format is applied to the cell, so the full double is stored and only its
                    // display is limited to two decimals.
                    wsReport.Cell("B" + stepCount.ToString()).Style.NumberFormat.Format = "00.00";

                    wsReport.Cell("C" + stepCount.ToString()).Value = lightPole.northing;
                    wsReport.Cell("C" + stepCount.ToString()).Style.NumberFormat.Format = "00.00";

                    wsReport.Cell("D" + stepCount.ToString()).Value = lightPole.alignment;
                    wsReport.Cell("E" + stepCount.ToString()).Value = lightPole.station;
                    wsReport.Cell("F" + stepCount.ToString()).Value = lightPole.offset;
                    wsReport.Cell("G" + stepCount.ToString()).Value = lightPole.foundationType;
                    wsReport.Cell("H" + stepCount.ToString()).Value = lightPole.armLength;
                    wsReport.Cell("I" + stepCount.ToString()).Value = lightPole.armRise;
                    wsReport.Cell("J" + stepCount.ToString()).Value = lightPole.luminaireMountingHeight;
                    wsReport.Cell("K" + stepCount.ToString()).Value = lightPole.numberOfLuminaires;
                    wsReport.Cell("L" + stepCount.ToString()).Value = lightPole.luminaireType;
                    wsReport.Cell("M" + stepCount.ToString()).Value = lightPole.luminaireMakeModel;
                    wsReport.Cell("N" + stepCount.ToString()).Value = lightPole.luminaireLumens;
                    wsReport.Cell("O" + stepCount.ToString()).Value = lightPole.luminaireIESDistributionType;
                    wsReport.Cell("P" + stepCount.ToString()).Value = lightPole.luminaireCCT;
                    wsReport.Cell("Q" + stepCount.ToString()).Value = lightPole.luminaireTilt;
                    wsReport.Cell("R" + stepCount.ToString()).Value = lightPole.luminaireWattage;
                    wsReport.Cell("S" + stepCount.ToString()).Value = lightPole.luminaireVoltage;
                    wsReport.Cell("T" + stepCount.ToString()).Value = lightPole.loadCenterNumber;
                    wsReport.Cell("U" + stepCount.ToString()).Value = lightPole.circuitNumber;
                    wsReport.Cell("V" + stepCount.ToString()).Value = lightPole.maintainingAgency;
                    wsReport.Cell("W" + stepCount.ToString()).Value = lightPole.payItemNumber;

                    // The data row gets the same thin grid as the header, so each cell is boxed.
                    rangeLetter = "A" + stepCount.ToString() + ":W" + stepCount.ToString();
                    wsReport.Range(rangeLetter).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                    wsReport.Range(rangeLetter).Style.Border.SetBottomBorder(XLBorderStyleValues.Thin);
                    wsReport.Range(rangeLetter).Style.Border.SetTopBorder(XLBorderStyleValues.Thin);
                    wsReport.Range(rangeLetter).Style.Border.SetLeftBorder(XLBorderStyleValues.Thin);
                    wsReport.Range(rangeLetter).Style.Border.SetRightBorder(XLBorderStyleValues.Thin);
                    wsReport.Range(rangeLetter).Style.Border.SetInsideBorder(XLBorderStyleValues.Thin);

                    // The paging check at the top of the loop tests this incremented row.
                    stepCount++;
                }
                // Only saving and opening sit inside the try block. A failure there is shown in a
                // message box with the exception text and does not propagate.
                try
                {
                    wbkReport.SaveAs(sfdFile.FileName);
                    // The offer to open the report is made only when the file is found on disk
                    // after the save.
                    if (File.Exists(sfdFile.FileName))
                    {
                        if (MessageBox.Show("Report Created, would you like to open the report?", "Report Created", MessageBoxButtons.YesNo) == DialogResult.Yes)
                        {
                            // Starts a process whose file name is the saved workbook path rather
                            // than a named program.
                            System.Diagnostics.Process fileOpener = new System.Diagnostics.Process();
                            fileOpener.StartInfo.FileName = sfdFile.FileName;
                            fileOpener.Start();
                        }
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Report could not be created:\r\n" + ex.Message);
                }
            }
        }
    }
}
