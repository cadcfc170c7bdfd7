/*
 * Builds level-usage reports for MicroStation cell libraries: a key-in command finds every library
 * named by the MS_CELLLIST configuration variable, scans each cell model for visible graphic
 * elements, and writes one CSV per library listing each distinct cell, level and whether that
 * level is among the names from Levels.GetLevelNames. The add-in class only stores the host's COM
 * application when it runs, while KeyinCommands does the reporting. GetCellLibraryFilenames turns
 * the variable into concrete file paths. Rows build up in the shared static FileOutputList, which
 * is cleared before the run and again after each CSV is written.
 */
using System;
using Bentley.MicroStation.InteropServices;
using Bentley.Interop.MicroStationDGN;

namespace CellLevelReporter
{
    using Bentley.MicroStation;
    using PELTELIN.CADD.Standards;
    using System.Collections.Generic;
    using System.IO;
    using System.Resources;
    // PELTELIN.CADD.Standards also has a Utilities class; the key-ins mean the host's COM bridge.
    using Utilities = Bentley.MicroStation.InteropServices.Utilities;

    /// <summary>
    /// MdlTaskID identifies the loaded task to the host, and KeyinTree names the key-in table
    /// resource that routes typed commands into this assembly.
    /// </summary>
    [AddIn(MdlTaskID = "CellLevelReporter", KeyinTree = "CellLevelReporter.keyins")]
    sealed class CellLevelReporter : AddIn
    {
        /// <summary>
        /// Assigned the instance the host creates through the private constructor.
        /// </summary>
        static CellLevelReporter s_addin = null;

        private CellLevelReporter(IntPtr mdlDesc) : base(mdlDesc)
        {
            s_addin = this;
        }

        protected override int Run(String[] commandLine)
        {
            // The host calls Run once after loading; the reporting code reads Utilities.ComApp
            // directly rather than this field.
            s_comApp = Utilities.ComApp;

            return 0;
        }

        public static Bentley.Interop.MicroStationDGN.Application s_comApp = null;
    }

    public class KeyinCommands
    {
        /// <summary>
        /// Static, so its contents persist between key-in calls; during a run it holds only the
        /// rows of the library currently being processed.
        /// </summary>
        static public List<string> FileOutputList = new List<string>();
        /// <summary>
        /// The key-in argument text is not read; the libraries come from MS_CELLLIST and the CSVs
        /// go next to the active design file.
        /// </summary>
        public static void CreateReport(string unparsed)
        {
            ApplicationObjectConnector applicationObjectConnector = new ApplicationObjectConnectorClass();
            Bentley.Interop.MicroStationDGN.Application application = applicationObjectConnector.Application;

            // Passing true asks for the expanded value, so nested variable references are resolved
            // into real paths before splitting.
            string ms_celllist = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("MS_CELLLIST", true);
            // Only the *.cel pattern is tried when an entry is not itself an existing file.
            List<string> CellLibraryFiles = GetCellLibraryFilenames(ms_celllist, new List<string>() { "*.cel" });
            List<string> LevelNames = Levels.GetLevelNames(true);

            // Path gives the folder of the open design file, so that folder must be writable for
            // the reports.
            string OutputPath = Utilities.ComApp.ActiveDesignFile.Path;
                FileOutputList.Clear();
                foreach (string CellLibraryFile in CellLibraryFiles)
                {
                    string CellLibraryName = Path.GetFileNameWithoutExtension(CellLibraryFile);
                    // The report name comes from the library file name, e.g. C:\cells\Signs.cel
                    // becomes SignsLevelReport.csv.
                    string CSVName = CellLibraryName;
                    // A listed library that does not exist produces no rows, but the writer below
                    // still creates its CSV with just the header line.
                    if (File.Exists(CellLibraryFile))
                    {
                        // The library is opened in the background without becoming the active
                        // design file; each of its models is reported as one cell.
                        DesignFile file = Utilities.ComApp.OpenDesignFileForProgram(CellLibraryFile, false);
                        foreach (ModelReference model in file.Models)
                        {
                            string CellName = model.Name;
                            ElementScanCriteria elementScanCriteria = new ElementScanCriteriaClass();
                            // Starting from no types and adding only these means elements of any
                            // other type, such as cell headers, never reach the report.
                            elementScanCriteria.ExcludeAllTypes();
                            elementScanCriteria.IncludeOnlyVisible();
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeLine);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeLineString);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeShape);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeTextNode);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeCurve);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeComplexString);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeConic);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeComplexShape);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeEllipse);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeArc);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeText);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeSurface);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeSolid);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypePointString);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeCone);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeBsplineSurface);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeBsplineBoundary);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeBsplineCurve);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeDimension);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeTag);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeMultiLine);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeTableEntry);
                            elementScanCriteria.IncludeType(MsdElementType.msdElementTypeMeshHeader);

                            ElementEnumerator elementEnumerator = (ElementEnumerator)model.Scan(elementScanCriteria);
                            while (elementEnumerator.MoveNext())
                            {
                                try
                                {
                                    // If reading the element's level throws, the empty catch skips
                                    // that element, so it adds no row and the scan goes on.
                                    string LevelName = elementEnumerator.Current.Level.Name;
                                    string LevelValue = "";
                                    // List.Contains compares exactly and case-sensitively, so a
                                    // level named Border is NOT VALID when the list holds only
                                    // BORDER.
                                    if (LevelNames.Contains(LevelName))
                                    {
                                        LevelValue = "VALID";
                                    }
                                    else
                                    {
                                        LevelValue = "NOT VALID";
                                    }
                                    // Fields are joined by " , " without quoting, e.g. "Signs ,
                                    // Stop , Text , VALID".
                                    string CellReport = CSVName + " , " + CellName + " , " + LevelName + " , " + LevelValue;
                                    // Many elements of one cell on the same level collapse into a
                                    // single row; the check scans the whole list, so cost grows
                                    // with the row count.
                                    if (!FileOutputList.Contains(CellReport))
                                    {
                                        FileOutputList.Add(CellReport);
                                    }
                                }
                                catch (Exception)
                                {
                                }
                                   
                            }
                        }
                        // The library is closed once all its models are scanned and before its CSV
                        // is written.
                        file.Close();
                    }
                    // The StreamWriter replaces any existing report of the same name.
                    using (StreamWriter writer = new StreamWriter(Path.Combine(OutputPath, CSVName + "LevelReport.csv")))
                    {
                        writer.WriteLine("Cell Library , Cell Name , Level Name , Is Valid");
                        foreach (string SingleOutput in FileOutputList)
                        {
                            writer.WriteLine (SingleOutput);
                        }
                        // Clearing after each write keeps the next library's CSV free of this
                        // library's rows.
                        FileOutputList.Clear();
                    }
                }
            }

        /// <summary>
        /// Splits the list on splitChar and keeps entries that are existing files as they are;
        /// otherwise it removes each search pattern from the entry and, if what remains is a
        /// directory, adds every matching file from it and its subfolders. For example,
        /// C:\cells\*.cel becomes C:\cells\, which is searched for *.cel, and a bare directory
        /// entry passes through Replace unchanged. Entries that are neither are ignored.
        /// </summary>
        private static List<string> GetCellLibraryFilenames(string ms_celllist, List<string> searchPatterns, char splitChar = ';')
        {
            List<string> filenames = new List<string>();

            // If the passed variable is Null or Empty, return the empty list.
            if (String.IsNullOrEmpty(ms_celllist))
            {
                return filenames;
            }


            // Split the MS_CELLLIST variable into one or more entries.
            var lines = ms_celllist.Split(splitChar);

            // Foreach entry...
            foreach (string line in lines)
            {
                // ...if the entry is an existing filepath...
                if (File.Exists(line))
                {
                    // ...add the entry to the filenames list.
                    filenames.Add(line);
                }
                else
                {
                    // For each search pattern...
                    foreach (string pattern in searchPatterns)
                    {
                        // ...run off a theoretical directory...
                        string theoreticalDirPath = line.Replace(pattern, String.Empty);

                        // ...and, if the theoreticalDirPath exists as a directory...
                        if (Directory.Exists(theoreticalDirPath))
                        {
                            // ...(interlude) establish DirectoryInfo for future use...
                            DirectoryInfo dirInfo = new DirectoryInfo(theoreticalDirPath);

                            // ...create a list of all of the directory's files...
                            string[] files = Directory.GetFiles(theoreticalDirPath, pattern, SearchOption.AllDirectories);

                            // ...if there are files in the directory...
                            if (files.Length > 0)
                            {
                                // ...add each of the file paths to the filenames list.
                                foreach (string file in files)
                                {
                                    // Paths are not deduplicated, so a library reached by two
                                    // entries is processed twice and its CSV written twice.
                                    filenames.Add(file);
                                }
                            }
                        }
                    }
                }
            }
            // Return the filenames list.
            return filenames;
        }
    }
}
