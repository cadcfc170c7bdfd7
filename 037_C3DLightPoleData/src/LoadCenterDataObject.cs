/*
 * Holds one load center's location data and writes a list of them to an Excel workbook, using
 * ClosedXML, at a path chosen in a save dialog. The report follows the light pole report's layout
 * but covers columns A to G. Each sheet has a merged title in row 1, headers in row 2 and load
 * centers in rows 3 to 60, after which a new sheet is added. The workbook is saved in one step at
 * the end and the user is then offered to open it; cancelling the dialog writes nothing.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using ClosedXML.Excel;

namespace C3DLightPoleData
{
    /// <summary>
    /// A data holder with unchecked auto-properties. The report reads the number, coordinates,
    /// alignment, station, offset and pay item from it.
    /// </summary>
    public class LoadCenterDataObject
    {
        public string strDBObjectId { get; set; }
        public string loadCenterNumber { get; set; }
        /// <summary>
        /// Northing and easting are doubles written as numbers with the 00.00 format, so 512.3
        /// displays as 512.30. The other values are strings copied into cells as given.
        /// </summary>
        public double northing { get; set; }
        public double easting { get; set; }
        public string alignment { get; set; }
        public string station { get; set; }
        public string offset { get; set; }
        public double latitude { get; set; }
        public double longitude { get; set; }
        public string payItemNumber { get; set; }
        /// <summary>The Bentley pole manager's element id.</summary>
        public long elementId { get; set; }


        /// <summary>
        /// Asks for a target file and, on OK, writes every load center in list order, 58 per sheet.
        /// On any other dialog result it returns with nothing built. An empty list yields a saved
        /// workbook holding one blank Sheet1, since the title and headers appear only when the
        /// first load center arrives.
        /// </summary>
        public static void WriteLoadCenterDataReport(List<LoadCenterDataObject> loadCenters, string folderPath)
        {
            SaveFileDialog sfdFile = new SaveFileDialog();

            // Uses folderPath as the dialog's starting folder only when that folder exists.
            if (Directory.Exists(folderPath)) sfdFile.InitialDirectory = folderPath;
            sfdFile.FileName = "LoadCenterDataTable.xlsx";
            if (sfdFile.ShowDialog() == DialogResult.OK)
            {
                var wbkReport = new XLWorkbook();

                // stepCount is the row about to be written on the current sheet, counted from 1.
                // fileCount supplies the number in each sheet's name.
                int stepCount = 1;
                int fileCount = 1;

                string rangeLetter = "";

                IXLWorksheet wsReport = wbkReport.Worksheets.Add("Sheet" + fileCount.ToString());
                wsReport.Style.Font.FontName = "PELTELIN";
                wsReport.Style.Font.FontSize = 9;
                wsReport.Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                foreach (LoadCenterDataObject loadCenter in loadCenters)
                {
                    // textValue holds the A1-style address of the cell being filled. It is rebuilt
                    // before each cell so that the calls that follow all target the same cell.
                    string textValue = "";
                    // Rows 1 and 2 are the title and headers, so rows 3 to 60 take 58 load
                    // centers. The 59th would land on row 61, so it starts a new sheet at row 1
                    // instead. For example, 60 load centers give 58 on Sheet1 and 2 on Sheet2.
                    if (stepCount > 60)
                    {
                        stepCount = 1;
                        fileCount++;
                        wsReport = wbkReport.Worksheets.Add("Sheet" + fileCount.ToString());
                    }

                    // Header pass for a fresh sheet, run with its first load center; it leaves
                    // stepCount at 3.
                    if (stepCount == 1)
                    {
                        // The title cell is merged across A1:G1 to match the seven data columns.
                        wsReport.Range("A1:G1").Row(1).Merge();
                        wsReport.Range("A1:G1").Style.Border.SetBottomBorder(XLBorderStyleValues.Thin);
                        wsReport.Range("A1:G1").Style.Border.SetTopBorder(XLBorderStyleValues.Thin);
                        wsReport.Range("A1:G1").Style.Border.SetLeftBorder(XLBorderStyleValues.Thin);
                        wsReport.Range("A1:G1").Style.Border.SetRightBorder(XLBorderStyleValues.Thin);
                        wsReport.Cell("A1").Value = "Load Center Data Table";
                        wsReport.Cell("A1").Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        stepCount++;

                        // Each column's width is set next to its header label. Widths must be set
                        // again on every sheet, since each new worksheet has its own columns.
                        wsReport.Column("A").Width = 8.5;
                        textValue = "A" + stepCount.ToString();
                        wsReport.Cell(textValue).Value = "Load\r\nCtr. No.";
                        wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        wsReport.Column("B").Width = 11;
                        textValue = "B" + stepCount.ToString();
                        wsReport.Cell(textValue).Value = "Easting";
                        wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        wsReport.Column("C").Width = 11;
                        textValue = "C" + stepCount.ToString();
                        wsReport.Cell(textValue).Value = "Northing";
                        wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        wsReport.Column("D").Width = 13;
                        textValue = "D" + stepCount.ToString();
                        wsReport.Cell(textValue).Value = "Baseline";
                        wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        wsReport.Column("E").Width = 13;
                        textValue = "E" + stepCount.ToString();
                        wsReport.Cell(textValue).Value = "Station";
                        wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        wsReport.Column("F").Width = 13;
                        textValue = "F" + stepCount.ToString();
                        wsReport.Cell(textValue).Value = "Offset";
                        wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);
                        wsReport.Column("G").Width = 11;
                        textValue = "G" + stepCount.ToString();
                        wsReport.Cell(textValue).Value = "Pay\r\nItem";
                        wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                        // Thin borders on all sides and between cells give the header row, here
                        // A2:G2, a full grid.
                        rangeLetter = "A" + stepCount.ToString() + ":G" + stepCount.ToString();
                        wsReport.Range(rangeLetter).Style.Border.SetBottomBorder(XLBorderStyleValues.Thin);
                        wsReport.Range(rangeLetter).Style.Border.SetTopBorder(XLBorderStyleValues.Thin);
                        wsReport.Range(rangeLetter).Style.Border.SetLeftBorder(XLBorderStyleValues.Thin);
                        wsReport.Range(rangeLetter).Style.Border.SetRightBorder(XLBorderStyleValues.Thin);
                        wsReport.Range(rangeLetter).Style.Border.SetInsideBorder(XLBorderStyleValues.Thin);

                        stepCount++;
                    }

                    // Each load center takes one row from A to G in the header order, with every
                    // cell centred explicitly.
                    textValue = "A" + stepCount.ToString();
                    wsReport.Cell(textValue).Value = loadCenter.loadCenterNumber;
                    wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                    textValue = "B" + stepCount.ToString();
                    // The number format shows the double with two decimals and at least two
                    // integer digits, while the stored value keeps its full precision.
                    wsReport.Cell(textValue).Style.NumberFormat.Format = "00.00";
                    wsReport.Cell(textValue).Value = loadCenter.easting;
                    wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                    textValue = "C" + stepCount.ToString();
                    wsReport.Cell(textValue).Style.NumberFormat.Format = "00.00";
                    wsReport.Cell(textValue).Value = loadCenter.northing;
                    wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                    textValue = "D" + stepCount.ToString();
                    wsReport.Cell(textValue).Value = loadCenter.alignment; ;
                    wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                    textValue = "E" + stepCount.ToString();
                    wsReport.Cell(textValue).Value = loadCenter.station; ;
                    wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                    textValue = "F" + stepCount.ToString();
                    wsReport.Cell(textValue).Value = loadCenter.offset;
                    wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                    textValue = "G" + stepCount.ToString();
                    wsReport.Cell(textValue).Value = loadCenter.payItemNumber;
                    wsReport.Cell(textValue).Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Center);

                    // The data row gets the same grid of thin borders as the header.
                    rangeLetter = "A" + stepCount.ToString() + ":G" + stepCount.ToString();
                    wsReport.Range(rangeLetter).Style.Border.SetBottomBorder(XLBorderStyleValues.Thin);
                    wsReport.Range(rangeLetter).Style.Border.SetTopBorder(XLBorderStyleValues.Thin);
                    wsReport.Range(rangeLetter).Style.Border.SetLeftBorder(XLBorderStyleValues.Thin);
                    wsReport.Range(rangeLetter).Style.Border.SetRightBorder(XLBorderStyleValues.Thin);
                    wsReport.Range(rangeLetter).Style.Border.SetInsideBorder(XLBorderStyleValues.Thin);

                    // The page check at the top of the loop compares this incremented row with 60.
                    stepCount++;
                }
                // Saving and the optional open share one try block. An exception in either ends in
                // a message box showing its text, and the method then returns normally.
                try
                {
                    wbkReport.SaveAs(sfdFile.FileName);
                    // The prompt to open the report appears only when the file exists after
                    // SaveAs.
                    if (File.Exists(sfdFile.FileName))
                    {
                        if (MessageBox.Show("Report Created, would you like to open the report?", "Report Created", MessageBoxButtons.YesNo) == DialogResult.Yes)
                        {
                            // Starts a process with the workbook path as its file name rather than
                            // a named program.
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
