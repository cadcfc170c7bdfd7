/*
 * Loads a box culvert's dimensions from an Excel workbook through ClosedXML into one barrel
 * record, two head/cutoff wall records and four wing wall records. ReadBoxCulvertDataFile opens
 * the file once and passes the workbook to three reader methods: the head wall reader runs once
 * per side and the wing wall reader once per side and location. Each reader finds a tag cell on
 * its own sheet, takes that cell's row, and reads numbers from column 2 onward, dividing some of
 * them by 12. ValidData is the only sign of a failed read, since a missing tag or a bad cell
 * leaves zeros or partly read values.
 */
using ClosedXML.Excel;
using System.Globalization;
using System.IO;
using System.Linq;
using System;
using System.Windows.Forms;

namespace BoxCulvertBuilder
{
    internal class BoxCulvertData
    {
        /// <summary>
        /// One record per culvert part, each set by ReadBoxCulvertDataFile; a record stays null if
        /// that method throws before reaching it.
        /// </summary>
        public BarrelData barrelData;
        public HeadCutoffWallData LeftHeadCutoffWallData;
        public HeadCutoffWallData RightHeadCutoffWallData;
        public WingWallData LeftBeginWingWallData;
        public WingWallData LeftEndWingWallData;
        public WingWallData RightBeginWingWallData;
        public WingWallData RightEndWingWallData;
        /// <summary>
        /// Returns null when the file does not exist. Otherwise it returns an object even when
        /// reading throws, so callers must check both for null records and for each record's
        /// ValidData flag.
        /// </summary>
        public static BoxCulvertData ReadBoxCulvertDataFile(string filename)
        {
            BoxCulvertData boxCulvertData = null;
            if (File.Exists(filename))
            {
                try
                {
                    // Created before the workbook is opened, so an exception in any later step
                    // still returns this object rather than null.
                    boxCulvertData = new BoxCulvertData();
                    // Open the excel file
                    XLWorkbook xlWorkbook = new XLWorkbook(filename);
                    // Read the Barrel data
                    BarrelData barrelData = ReadBoxData(xlWorkbook);
                    if (barrelData != null)
                    {
                        boxCulvertData.barrelData = barrelData;
                    }
                    // Read Left Head Cutoff wall data
                    HeadCutoffWallData lhcData = ReadHeadCutoffWallData(xlWorkbook, Side.Left);
                    if (lhcData != null)
                    {
                        boxCulvertData.LeftHeadCutoffWallData = lhcData;
                    }
                    // Read Right Head Cutoff wall data
                    HeadCutoffWallData rhcData = ReadHeadCutoffWallData(xlWorkbook, Side.Right);
                    if (rhcData != null)
                    {
                        boxCulvertData.RightHeadCutoffWallData = rhcData;
                    }
                    // Read Left Begin wing wall data
                    WingWallData lbwData = ReadWingWallData(xlWorkbook, Side.Left, Location.Begin);
                    if (lbwData != null)
                    {
                        boxCulvertData.LeftBeginWingWallData = lbwData;
                    }
                    // Read Left End wing wall data
                    WingWallData lewData = ReadWingWallData(xlWorkbook, Side.Left, Location.End);
                    if (lewData != null)
                    {
                        boxCulvertData.LeftEndWingWallData = lewData;
                    }
                    // Read Right Begin wing wall data
                    WingWallData rbwData = ReadWingWallData(xlWorkbook, Side.Right, Location.Begin);
                    if (rbwData != null)
                    {
                        boxCulvertData.RightBeginWingWallData = rbwData;
                    }
                    // Read Right End wing wall data
                    WingWallData rewData = ReadWingWallData(xlWorkbook, Side.Right, Location.End);
                    if (rewData != null)
                    {
                        boxCulvertData.RightEndWingWallData = rewData;
                    }
                }
                catch (Exception ex)
                {
                    // Reports the error to the user instead of rethrowing, then falls through to
                    // return whatever was read before the failure.
                    MessageBox.Show("Error processing input \r\n" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            return boxCulvertData;
        }
        /// <summary>
        /// Reads the barrel row from the BoxCulvert sheet. The sheet lookup and search sit outside
        /// the try, so anything they throw reaches the caller's handler, while a missing tag
        /// returns a record with ValidData false.
        /// </summary>
        internal static BarrelData ReadBoxData(IXLWorkbook workbook)
        {
            BarrelData barrelData = new BarrelData();
            barrelData.ValidData = false;
            IXLWorksheet worksheet = workbook.Worksheet("BoxCulvert");
            // Matches cells against the tag while ignoring case; only the first match's row is
            // used, so a later copy of the tag has no effect.
            IXLCells boxDataCell = worksheet.Search("BoxData", CompareOptions.IgnoreCase);
            if (boxDataCell.Count() > 0)
            {
                try
                {
                    barrelData = new BarrelData();
                    IXLCell headerCell = boxDataCell.First();
                    int headerRow = headerCell.Address.RowNumber;
                    // Columns 2 to 13 of the tag row hold the values in a fixed order. A cell that
                    // is not a number fails its double cast and jumps to the catch, leaving the
                    // fields read before it set.
                    barrelData.LengthCLCulvert = (double)worksheet.Cell(headerRow, 2).Value;
                    // The sheet stores the count as a double; Convert.ToInt32 rounds to the
                    // nearest integer with ties to even, so 2.5 becomes 2 and 3.5 becomes 4.
                    barrelData.NumberOfBarrels = Convert.ToInt32((double)worksheet.Cell(headerRow, 3).Value);
                    barrelData.BarrelWidth = (double)worksheet.Cell(headerRow, 4).Value;
                    barrelData.BarrelHeight = (double)worksheet.Cell(headerRow, 5).Value;
                    // Columns 6 to 10 are divided by 12 before storing, so a cell of 9 becomes
                    // 0.75; the other columns are stored as read.
                    barrelData.BarrelThicknessTop = (double)worksheet.Cell(headerRow, 6).Value / 12;
                    barrelData.BarrelThicknessBottom = (double)worksheet.Cell(headerRow, 7).Value / 12;
                    barrelData.BarrelThicknessSide = (double)worksheet.Cell(headerRow, 8).Value / 12;
                    barrelData.BarrelThicknessInternal = (double)worksheet.Cell(headerRow, 9).Value / 12;
                    barrelData.BarrelChamfer = (double)worksheet.Cell(headerRow, 10).Value / 12;
                    // Left skew comes from column 11 and right skew from column 12, the reverse of
                    // their order in BarrelData.
                    barrelData.LeftSkew = (double)worksheet.Cell(headerRow, 11).Value;
                    barrelData.RightSkew = (double)worksheet.Cell(headerRow, 12).Value;
                    barrelData.Slope = (double)worksheet.Cell(headerRow, 13).Value;
                    // Set last, so it is true only if every cast above succeeded.
                    barrelData.ValidData = true;
                }
                catch (Exception)
                {
                    barrelData.ValidData = false;
                }
            }
            return barrelData;
        }
        /// <summary>
        /// Reads one side's row from the HeadCutoffWall sheet, using tag LHCData for Side.Left and
        /// RHCData for any other side value.
        /// </summary>
        internal static HeadCutoffWallData ReadHeadCutoffWallData(IXLWorkbook workbook, Side side)
        {
            HeadCutoffWallData headCutoffWallData = new HeadCutoffWallData();
            headCutoffWallData.ValidData = false;
            IXLWorksheet worksheet = workbook.Worksheet("HeadCutoffWall");
            IXLCells headCutoffWallDataCell = null;
            if (side == Side.Left)
            {
                headCutoffWallDataCell = worksheet.Search("LHCData", CompareOptions.IgnoreCase);
            }
            else
            {
                headCutoffWallDataCell = worksheet.Search("RHCData", CompareOptions.IgnoreCase);
            }
            if (headCutoffWallDataCell.Count() > 0)
            {
                try
                {
                    headCutoffWallData = new HeadCutoffWallData();
                    IXLCell headerCell = headCutoffWallDataCell.First();
                    int headerRow = headerCell.Address.RowNumber;
                    // All five values in columns 2 to 6 are divided by 12, so a cell of 18 becomes
                    // 1.5.
                    headCutoffWallData.HeadwallWidth = (double)worksheet.Cell(headerRow, 2).Value / 12;
                    headCutoffWallData.HeadwallHeight = (double)worksheet.Cell(headerRow, 3).Value / 12;
                    headCutoffWallData.CutoffWidth = (double)worksheet.Cell(headerRow, 4).Value / 12;
                    headCutoffWallData.CutoffHeight = (double)worksheet.Cell(headerRow, 5).Value / 12;
                    headCutoffWallData.CutoffExtension = (double)worksheet.Cell(headerRow, 6).Value / 12;
                    headCutoffWallData.ValidData = true;
                }
                catch (Exception)
                {
                    headCutoffWallData.ValidData = false;
                }
            }
            return headCutoffWallData;
        }
        /// <summary>
        /// Reads one wing wall row from the WingWalls sheet. Side and location pick one of four
        /// tags, and any side other than Left or any location other than Begin selects the Right or
        /// End tag.
        /// </summary>
        internal static WingWallData ReadWingWallData(IXLWorkbook workbook, Side side, Location location)
        {
            WingWallData wingWallData = new WingWallData();
            wingWallData.ValidData = false;
            IXLWorksheet worksheet = workbook.Worksheet("WingWalls");
            IXLCells wingWallDataCell = null;
            if (side == Side.Left)
            {
                if (location == Location.Begin)
                {
                    wingWallDataCell = worksheet.Search("LBWData", CompareOptions.IgnoreCase);
                }
                else
                {
                    wingWallDataCell = worksheet.Search("LEWData", CompareOptions.IgnoreCase);
                }
            }
            else
            {
                if (location == Location.Begin)
                {
                    wingWallDataCell = worksheet.Search("RBWData", CompareOptions.IgnoreCase);
                }
                else
                {
                    wingWallDataCell = worksheet.Search("REWData", CompareOptions.IgnoreCase);
                }
            }
            if (wingWallDataCell.Count() > 0)
            {
                try
                {
                    wingWallData = new WingWallData();
                    IXLCell headerCell = wingWallDataCell.First();
                    int headerRow = headerCell.Address.RowNumber;
                    // Columns 2 to 5 are stored as read, while columns 6 to 11 are divided by 12,
                    // so a wall width cell of 12 becomes 1.
                    wingWallData.SkewAngle = (double)worksheet.Cell(headerRow, 2).Value;
                    wingWallData.WallLength = (double)worksheet.Cell(headerRow, 3).Value;
                    wingWallData.WallHeight = (double)worksheet.Cell(headerRow, 4).Value;
                    wingWallData.TipHeight = (double)worksheet.Cell(headerRow, 5).Value;
                    wingWallData.WallWidth = (double)worksheet.Cell(headerRow, 6).Value / 12;
                    wingWallData.BaseDepth = (double)worksheet.Cell(headerRow, 7).Value / 12;
                    wingWallData.ToeHeight = (double)worksheet.Cell(headerRow, 8).Value / 12;
                    wingWallData.ToeWidth = (double)worksheet.Cell(headerRow, 9).Value / 12;
                    wingWallData.ToeExtension = (double)worksheet.Cell(headerRow, 10).Value / 12;
                    wingWallData.BackExtension = (double)worksheet.Cell(headerRow, 11).Value / 12;
                    // Reached only when all ten casts succeed; an earlier failure leaves ValidData
                    // false with the preceding fields already set.
                    wingWallData.ValidData = true;
                }
                catch (Exception)
                {
                    wingWallData.ValidData = false;
                }
            }
            return wingWallData;
        }
        internal static void ValidateBarrelData(BarrelData barrelData)
        {
        }
    }
}
