/*
 * Wraps two areas of desktop plumbing: reading manifest resources and locating loaded assemblies
 * for the running program, and driving Excel through COM interop. ExcelDocument starts its own
 * Excel instance in Load and keeps the opened workbook along with a cached list of its worksheets.
 * Each sheet operation resolves its 1-based sheet index against that cached list, and operations
 * that add, remove or copy sheets rebuild the list through RefreshSheets so positions stay aligned
 * with the workbook. Cell addresses are built as A1 strings with GetColumnName, and Exit closes
 * the workbook and ends the Excel process that Load started.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using System.Windows.Forms;

namespace BELTALOR.Helpers
{
    class AssemblyHelper
    {
        internal AssemblyHelper()
        {
        }

        /// <summary>
        /// Writes the first manifest resource whose name equals embeddedResourceName, ignoring
        /// case, to filepath, and FileMode.Create replaces any existing file. If no name matches,
        /// nothing is written, and any exception is caught and discarded, so the caller gets no
        /// signal either way.
        /// </summary>
        internal static void SaveEmbeddedResource(string embeddedResourceName, string filepath)
        {
            try
            {

                // The instance exists only to call GetAssembly, which resolves to the assembly
                // that defines AssemblyHelper rather than the caller's assembly.
                AssemblyHelper a = new AssemblyHelper();
                System.Reflection.Assembly assembly = a.GetAssembly();
                string[] lstResources = assembly.GetManifestResourceNames();

                foreach (string rname in lstResources)
                {
                    if (rname.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        System.IO.Stream resourceToSave = assembly.GetManifestResourceStream(rname);
                        System.IO.BinaryReader binRdr2 = new System.IO.BinaryReader(resourceToSave);
                        System.IO.FileStream fileStream = new System.IO.FileStream(filepath, System.IO.FileMode.Create);
                        System.IO.BinaryWriter binWrtr = new System.IO.BinaryWriter(fileStream);
                        // The whole resource is read in one call sized by the stream length, so it
                        // must fit in an int-sized byte array.
                        binWrtr.Write(binRdr2.ReadBytes((int)resourceToSave.Length));
                        binWrtr.Flush();
                        binWrtr.Close();
                        fileStream.Close();
                        binRdr2.Close();
                        resourceToSave.Close();
                        // Stops at the first case-insensitive match, even if several resource
                        // names differ only in case.
                        return;
                    }
                }
            }
            catch (System.Exception)
            {
            }

        }

        /// <summary>
        /// Reads the first resource whose name matches, ignoring case, as text through a
        /// StreamReader and returns the whole text.
        /// </summary>
        internal static string GetEmbeddedResource(string embeddedResourceName)
        {
            try
            {
                AssemblyHelper a = new AssemblyHelper();
                System.Reflection.Assembly assembly = a.GetAssembly();
                string[] lstResources = assembly.GetManifestResourceNames();

                foreach (string rname in lstResources)
                {
                    if (rname.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        System.IO.Stream psi = assembly.GetManifestResourceStream(rname);
                        System.IO.StreamReader sr = new System.IO.StreamReader(psi);
                        string psScriptText = sr.ReadToEnd();
                        sr.Close();
                        psi.Close();
                        return psScriptText;

                    }
                }
            }
            catch (System.Exception)
            {
            }
            // A missing resource and a read failure both end here, so an empty string cannot tell
            // them apart from an empty resource.
            return "";
        }

        /// <summary>
        /// Starts program with the given argument string. When wait_for_exit is true the call
        /// blocks until that process ends; otherwise it returns right after the start, and the exit
        /// code is never read.
        /// </summary>
        internal static void RunProgram(string program, string arguments, bool wait_for_exit)
        {
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            p.EnableRaisingEvents = false;
            p.StartInfo.FileName = program;
            p.StartInfo.Arguments = arguments;
            p.Start();
            if (wait_for_exit)
            {
                p.WaitForExit();
            }
        }

        /// <summary>
        /// Finds the first assembly loaded in the current AppDomain whose simple name equals
        /// assembly_name, ignoring case, and returns the folder of its CodeBase. Returns "" if no
        /// such assembly is loaded or its location cannot be converted.
        /// </summary>
        internal static string GetAssemblyFolderPath(string assembly_name)
        {
            string folderpath = "";
            System.Reflection.Assembly[] assys = System.AppDomain.CurrentDomain.GetAssemblies();
            foreach (System.Reflection.Assembly assy in assys)
            {
                System.Reflection.AssemblyName an = assy.GetName();
                if (an.Name.ToUpper() == assembly_name.ToUpper())
                {
                    try
                    {
                        // CodeBase is a file URI, so Uri.LocalPath turns it into a normal
                        // file-system path before FileInfo takes its directory.
                        string filepath = new Uri(an.CodeBase).LocalPath;
                        System.IO.FileInfo fi = new System.IO.FileInfo(filepath);
                        folderpath = fi.DirectoryName;
                    }
                    catch
                    {
                    }
                    // The break also runs after a failed conversion, so later assemblies with the
                    // same name are never tried.
                    break;
                }
            }
            return folderpath;
        }

        internal System.Reflection.Assembly GetAssembly()
        {
            return this.GetType().Assembly;
        }
    }
}



namespace BELTALOR.Helpers
{
    using DocumentFormat.OpenXml.Spreadsheet;
    using Excel = Microsoft.Office.Interop.Excel;
    using System.Runtime.InteropServices;

    internal class DebugHelper
    {
        public DebugHelper()
        {
        }

        /// <summary>
        /// Replaces filename with the text plus a trailing line break; any I/O error is caught and
        /// ignored.
        /// </summary>
        internal static void SaveToFile(string stringToSave, string filename)
        {
            try
            {
                System.IO.FileInfo fi = new System.IO.FileInfo(filename);
                System.IO.StreamWriter w = fi.CreateText();
                w.WriteLine(stringToSave);
                w.Flush();
                w.Close();
            }
            catch (System.Exception ex)
            {
            }

        }
    }
    /// <summary>
    /// Holds one Excel application, one workbook and its worksheet list between Load and Exit.
    /// Sheet, row and column numbers passed to its methods are 1-based, as in Excel.
    /// </summary>
    public class ExcelDocument
    {
        /// <summary>
        /// Used by Exit to map Excel's main window handle to the id of the process that owns it.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern uint GetWindowThreadProcessId(IntPtr hWnd, out uint lpdwProcessId);

        private Excel.Application excelApp = null;
        private Excel.Workbook Workbook = null;
        /// <summary>
        /// Snapshot of Workbook.Worksheets in workbook order: list item n holds sheet index n + 1,
        /// so the list must be rebuilt after any change to the set of sheets.
        /// </summary>
        private List<Excel._Worksheet> Worksheets = new List<Excel._Worksheet>();

        public ExcelDocument()
        {
        }

        #region Workseet

        /// <summary>
        /// Each call starts a new Excel instance, hidden unless visible is true, and opens filePath
        /// with readOnly as its read-only flag. The sheet cache is filled last, so sheet methods
        /// work only after Load returns.
        /// </summary>
        public void Load(string filePath, bool readOnly = false, bool visible = false)
        {
            excelApp = new Excel.Application();
            Workbook = excelApp.Workbooks.Open(filePath, Type.Missing, readOnly, Type.Missing, Type.Missing, Type.Missing, true, Type.Missing, Type.Missing, false, false);
            excelApp.Visible = visible;
            RefreshSheets();
        }


        private void RefreshSheets()
        {
            Worksheets.Clear();
            // COM collections start at 1, hence the loop from 1 through Count inclusive.
            for (int iSheet = 1; iSheet <= Workbook.Worksheets.Count; iSheet++)
            {
                Excel._Worksheet Sheet = Workbook.Worksheets[iSheet] as Excel._Worksheet;
                Worksheets.Add(Sheet);
            }
        }

        #endregion Workseet

        #region Methods

        /// <summary>
        /// Sets the line style of one border edge of a single cell, e.g. row 2, column 3 is cell
        /// C2.
        /// </summary>
        public void SetCellBorder(int row, int col, Excel.XlBordersIndex borderIndex, Excel.XlLineStyle borderLineStyle, int sheetIndex)
        {
            Excel.Range wRange = GetRange(row, col, sheetIndex);
            wRange.Borders[borderIndex].LineStyle = borderLineStyle;
        }

        /// <summary>
        /// Copies the cells from one CELL to anotherCELL.  You need to select 1 cell where you want it to copy to.
        /// </summary>
        /// <param name="colStartSrc"></param>
        /// <param name="rowStartSrc"></param>
        /// <param name="colEndSrc"></param>
        /// <param name="rowEndSrc"></param>
        /// <param name="sheetIndexSrc"></param>
        /// <param name="colStartDst"></param>
        /// <param name="rowStartDst"></param>
        /// <param name="colEndDst"></param>
        /// <param name="rowEndDst"></param>
        /// <param name="sheetIndexDst"></param>
        public void CopyCells(int colStartSrc, int rowStartSrc, int colEndSrc, int rowEndSrc, int sheetIndexSrc,
                                int colStartDst, int rowStartDst, int colEndDst, int rowEndDst, int sheetIndexDst)
        {
            // Each rectangle is built from its own sheet index, so source and destination may lie
            // on different sheets.
            Excel.Range wRangeSrc = GetRange(rowStartSrc, colStartSrc, rowEndSrc, colEndSrc, sheetIndexSrc);
            Excel.Range wRangeDst = GetRange(rowStartDst, colStartDst, rowEndDst, colEndDst, sheetIndexDst);

            wRangeSrc.Copy(wRangeDst);
        }

        /// <summary>
        /// Deletes a worksheet
        /// </summary>
        /// <param name="sheetIndex">Index of the Sheet to delete</param>
        public void DeleteWorksheet(int sheetIndex)
        {
            Excel._Worksheet sheet = Worksheets[sheetIndex - 1];
            // Alerts are switched off so Excel does not ask for confirmation before deleting, then
            // switched back on.
            excelApp.DisplayAlerts = false;
            sheet.Delete();
            excelApp.DisplayAlerts = true;
            // Deleting moves every later sheet up one place, so the cache is rebuilt to keep
            // indices aligned.
            RefreshSheets();

        }

        /// <summary>
        /// Copies a Worksheet
        /// </summary>
        /// <param name="sheetIndexSource">Index of Sheet to Copy</param>
        /// <param name="newSheetName">New Sheet Name</param>
        public void CopyWorksheet(int sheetIndexSource, int sheetNewIndex, string newSheetName)
        {
            Excel._Worksheet sheet = Worksheets[sheetIndexSource - 1];
            // To land at position sheetNewIndex, the copy goes after the sheet now at
            // sheetNewIndex - 1, which is list item sheetNewIndex - 2; e.g. 3 copies after the
            // second sheet. A value of 1 or less copies before the first sheet.
            if (sheetNewIndex > 1)
                sheet.Copy(Type.Missing, Worksheets[sheetNewIndex - 2]);
            else
                sheet.Copy(Worksheets[0], Type.Missing);
            // The copy only appears in the list after this rebuild, where it now sits at list item
            // sheetNewIndex - 1 and can be renamed.
            RefreshSheets();
            Worksheets[sheetNewIndex - 1].Name = newSheetName;
        }

        /// <summary>
        /// Adds a sheet that ends up at position sheetIndex: before the first sheet for 1 or less,
        /// otherwise after sheet sheetIndex - 1. It indexes Workbook.Sheets directly rather than
        /// the cache.
        /// </summary>
        public void CreateWorksheet(int sheetIndex, string sheetName)
        {
            Excel.Sheets sheets = Workbook.Sheets;
            Excel._Worksheet newSheet = null;
            if (sheetIndex <= 1)
                newSheet = (Excel._Worksheet)sheets.Add(sheets[1], Type.Missing);
            else
                newSheet = (Excel._Worksheet)sheets.Add(Type.Missing, sheets[sheetIndex - 1]);
            newSheet.Name = sheetName;
            RefreshSheets();
        }

        /// <summary>
        /// Gets the index of a Worksheet
        /// </summary>
        /// <param name="sheetName">Name of the Sheet</param>
        /// <returns>Index of the Sheet, -1 if it does not exist</returns>
        public int GetWorksheetIndex(string sheetName)
        {
            // The name comparison is exact and case-sensitive; a + 1 turns the 0-based list
            // position back into a 1-based sheet index.
            for (int a = 0; a < Worksheets.Count; a++)
            {
                if (Worksheets[a].Name == sheetName)
                    return a + 1;
            }
            return -1;
        }

        /// <summary>
        /// Gets the name of a Worksheet
        /// </summary>
        /// <param name="sheetIndex">Index of the Sheet</param>
        /// <returns>Name of the Worksheet</returns>
        public string GetWorksheetName(int sheetIndex)
        {
            return Worksheets[sheetIndex - 1].Name;
        }

        /// <summary>
        /// Gets the count of Worksheets
        /// </summary>
        /// <returns>Number of Worksheets</returns>
        public int GetWorksheetCount()
        {
            return Worksheets.Count;
        }

        /// <summary>
        /// Deletes a column
        /// </summary>
        /// <param name="col">Index of the column</param>
        /// <param name="sheetIndex">Index of the Sheet that the column is on</param>

        public void DeleteColumn(int col, int sheetIndex)
        {
            // Row 1 only anchors a cell in the column, and EntireColumn widens it to the whole
            // column. The COM reference is released after the delete.
            Excel.Range wRange = GetRange(1, col, sheetIndex);
            wRange.EntireColumn.Delete(Type.Missing);
            Marshal.ReleaseComObject(wRange);

        }

        /// <summary>
        /// Deletes every listed column on every listed sheet. All ranges, one per column and sheet
        /// pair, are resolved before the first delete runs.
        /// </summary>
        public void DeleteColumns(int[] columns, int[] sheetIndices)
        {
            List<Excel.Range> rangeToDeleteCols = new List<Excel.Range>();

            foreach (int col in columns)
            {
                foreach (int i in sheetIndices)
                    rangeToDeleteCols.Add(GetRange(1, col, i));
            }

            foreach (Excel.Range range in rangeToDeleteCols)
            {
                range.EntireColumn.Delete(Type.Missing);
                Marshal.ReleaseComObject(range);

            }

        }

        /// <summary>
        /// Deletes a Row 
        /// </summary>
        /// <param name="row">Index of the row</param>
        /// <param name="sheetIndex">Index of the Sheet that the row is on</param>
        public void DeleteRow(int row, int sheetIndex)
        {
            // Column 1 only anchors a cell; EntireRow deletes the whole row, and the rows below
            // move up.
            Excel.Range wRange = GetRange(row, 1, sheetIndex);
            wRange.EntireRow.Delete(Type.Missing);
            Marshal.ReleaseComObject(wRange);
        }

        /// <summary>
        /// Returns the live COM range, so writes through it change the workbook directly.
        /// </summary>
        public Excel.Range GetCell(int row, int col, int sheetIndex)
        {
            return GetRange(row, col, sheetIndex);
        }

        public void SetCellValue(string value, int row, int col)
        {
            SetCellValue(value, row, col, 1);
        }

        public void SetCellValue(string value, int row, int col, int sheetIndex)
        {
            // A negative row, column or sheet index makes the call return without doing anything.
            if (row < 0 || col < 0 || sheetIndex < 0)
                return;
            Excel.Range wRange = GetRange(row, col, sheetIndex);
            wRange.Value2 = value;
        }

        public void SetCellValue(double value, string numberFormat, int row, int col, int sheetIndex)
        {
            if (row < 0 || col < 0 || sheetIndex < 0)
                return;
            Excel.Range wRange = GetRange(row, col, sheetIndex);
            wRange.Value2 = value;
            // The format is applied after the value, e.g. "0.00" shows 3.14159 as 3.14 while the
            // stored value keeps full precision.
            wRange.NumberFormat = numberFormat;
        }

        public string GetCellValue(int row, int col)
        {
            return GetCellValue(row, col, 1);
        }

        public string GetCellValue(int row, int col, int sheetIndex)
        {
            Excel.Range wRange = GetRange(row, col, sheetIndex);
            // Value2 is null for an empty cell, which is returned as an empty string.
            object cellValue = wRange.Value2;
            return cellValue == null ? "" : cellValue.ToString();
        }

        #endregion Methods

        #region Helpers

        private Excel.Range GetRange(int row, int col, int sheetIndex)
        {
            // Builds the A1 address, e.g. row 5, column 28 gives "AB5", then looks it up on cached
            // list item sheetIndex - 1.
            string alphaCol = GetColumnName(col) + row;
            return Worksheets[sheetIndex - 1].Range[alphaCol, Type.Missing];
        }

        /// <summary>
        /// As in the single-cell overload, sheetIndex is 1-based.
        /// </summary>
        private Excel.Range GetRange(int rowStart, int colStart, int rowEnd, int colEnd, int sheetIndex)
        {
            // The two corners form one rectangle, e.g. rows 2 to 4 and columns 1 to 3 give A2 to
            // C4.
            string alphaColStart = GetColumnName(colStart) + rowStart;
            string alphaColEnd = GetColumnName(colEnd) + rowEnd;
            return Worksheets[sheetIndex - 1].Range[alphaColStart, alphaColEnd];
        }


        #endregion Helpers
        public void Save()
        {
            // Saves whichever workbook is active in this Excel instance rather than going through
            // the Workbook field.
            this.excelApp.ActiveWorkbook.Save();
        }


        public void Exit()
        {
            if (excelApp == null)
                return;

            try
            {
                // The window handle is read first, while the application object still answers,
                // because the owning process is looked up from it after Quit.
                IntPtr intHwnd = new IntPtr(excelApp.Parent.Hwnd);
                excelApp.Workbooks.Close();

                excelApp.Quit();

                uint pid = 0;
                // Fills pid with the owning process id. When pid is 0 the method returns, and
                // because that return is inside the try block the fields below are left set.
                uint rslt = GetWindowThreadProcessId(intHwnd, out pid);
                if (pid == 0)
                {
                    return;
                }
                System.Diagnostics.Process process = System.Diagnostics.Process.GetProcessById((Int32)pid);
                if (process == null)
                {
                    return;
                }
                // The process is first asked to close its main window; after Refresh updates its
                // state, it is killed only if it has not exited.
                process.CloseMainWindow();
                process.Refresh();
                if (!process.HasExited)
                {
                    process.Kill();
                }
            }
            catch
            {
            }

            // Reached after success or after a caught exception. Worksheets becomes null, so this
            // instance cannot be loaded again: Load would fail when RefreshSheets clears the list.
            excelApp = null;
            Workbook = null;
            Worksheets.Clear();
            Worksheets = null;

        }

        /// <summary>
        /// Converts a 1-based column number to Excel letters. E.g. 28 becomes 27 after the
        /// decrement; the loop takes 27 - 26 = 1 for 'B' and leaves 27/26 - 1 ≈ 0.04, whose integer
        /// part 0 gives 'A', so the result is "AB". Likewise 26 gives "Z" and 27 gives "AA".
        /// </summary>
        public static string GetColumnName(double colNum)
        {
            colNum--;
            string retval = "";
            const string base26 = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";
            while (colNum >= 26)
            {
                // The quotient keeps its fraction; only the int casts truncate it when a letter is
                // picked.
                double firstLetter = colNum / 26;
                double temp = colNum - (Math.Floor(firstLetter) * 26);
                retval = base26[(int)temp] + retval;
                colNum = firstLetter - 1;
            }
            retval = base26[(int)colNum] + retval;

            return retval;
        }// convert integer value to Excel's column name


        /// <summary>
        /// Works the other way from GetColumnName: each letter is weighted by a power of 26, with
        /// 'A' = 1, so "AB" = 1·26 + 2 = 28. Offsets are measured from 'A', so only uppercase
        /// letters give these values.
        /// </summary>
        public static int GetColNum(string colName)
        {
            // convert Excel's column name to integer

            double columnNumber = 0;
            for (int i = colName.Length; i > 0; i--)
            {
                char letter = colName[colName.Length - i];
                int offset = Convert.ToInt32(letter) - Convert.ToInt32('A') + 1;
                columnNumber = columnNumber + (offset * Math.Pow(26, Convert.ToDouble(i - 1)));
            }
            return Convert.ToInt32(columnNumber);
        }


    }
}
