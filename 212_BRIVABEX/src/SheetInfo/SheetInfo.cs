/*
 * Reads title-block values from the sheet models of DGN files into SheetInfo records, writes
 * edited records back, refreshes text fields, and turns the records into a sheet index workbook,
 * merged PDF plots or a print set. Records come from LoadFolderSheetInformation (a folder scan) or
 * LoadSheetList (an Excel list). CommitSheetChanges, UpdateTextInSheets, PlotSheets,
 * CreatePrintSet and CreateSheetIndex then walk that list in its given order. The readers and
 * UpdateSheet match the same set of item-type access strings, so a new title-block property needs
 * matching entries in each of them. Opening a design file through the COM application makes it the
 * active file, so the per-sheet loops remember the last file they opened to avoid reopening it.
 * PlotSheets must let PrintSinglePDF fill plotFilename for every sheet before MergePDFFiles reads
 * and then deletes those files.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Drawing;
using System.Text.RegularExpressions;

//Bentley Using statements
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.GeometryNET;
using Bentley.MicroStation.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.ClassInfo;
using Bentley.ECObjects.Instance.DgnInterop;
using Bentley.ECObjects.Instance.Persistence;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;
using BE = Bentley.Interop.MicroStationDGN;
using BD = Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET.Print;

//PELTELIN Using statements
using PELTELIN.CADD.Reports;
using PELTELIN.CADD.Common;
using CountyData = PELTELIN.CADD.Common.Core.CountyData;
using Counties = PELTELIN.CADD.Common.Core.Counties;
using Utilities = Bentley.MstnPlatformNET.InteropServices.Utilities;
using PELTELIN.CADD.Bentley.Connect;

//Other Using statements
using ClosedXML.Excel;
using System.Diagnostics;

namespace SheetInfo
{
    /// <summary>
    /// One sheet model's identity, sheet-definition values and title-block strings, kept as a flat
    /// set of public properties. The same objects are handed to ExcelUtilities for export and
    /// import under the worksheet name "Sheets", to the dialog built in EditSheet, and to every
    /// plotting and writing method below, so renaming a property affects all of those paths at
    /// once.
    /// </summary>
    public class SheetInfo
    {
        /// <summary>
        /// Full path of the design file, used as the lookup key when a method reopens the file.
        /// RenumberSheet, ComRenumberSheet and the text-update methods compare it with the active
        /// file ignoring case. GetPrintDefinitionForSheetInfo compares it exactly, with case.
        /// </summary>
        public string fileName { get; set; }
        /// <summary>
        /// The path left after the scanned folder is removed from fileName. LoadSheetList joins it
        /// back onto the folder of the Excel list to find the file again, so it must keep its
        /// leading separator.
        /// </summary>
        public string shortFilename { get; set; }
        /// <summary>
        /// Set by PrintSinglePDF to the PDF it asked the plot engine to write. MergePDFFiles reads
        /// every sheet's value and deletes each file afterwards, so it is only meaningful right
        /// after a plot run.
        /// </summary>
        public string plotFilename { get; set; }
        public string modelName { get; set; }
        /// <summary>
        /// Holds the sheet definition's SheetName text label, which is both read from and written
        /// back to the sheet definition. The numeric position is kept in sheetSequence instead.
        /// </summary>
        public string sheetNumber { get; set; }
        public string sheetFormName { get; set; }
        public string modelDescription { get; set; } //Model Description
        public string fileDescription { get; set; } //File Description; aka Models description
        /// <summary>
        /// Derived from the sheet definition as Width divided by UORs per master unit, times 12.
        /// GetSheetSize rounds it up and compares it with fixed sizes such as 36 by 24.
        /// </summary>
        public double sheetWidth { get; set; }
        public double sheetHeight { get; set; }
        /// <summary>
        /// Numeric SheetNumber of the sheet definition. It is cast to int on read, and cast back to
        /// uint in RenumberSheet, so a negative value would wrap there.
        /// </summary>
        public int sheetSequence { get; set; }
        public int modelId { get; set; }
        /// <summary>
        /// Snapshot of FileInfo.IsReadOnly taken at load time. CommitSheetChanges checks the file
        /// again itself rather than trusting this value.
        /// </summary>
        public bool isReadOnly { get; set; }
        public string fpidNumber { get; set; }
        public string topCounty { get; set; }
        public string middleCounty { get; set; }
        public string bottomCounty { get; set; }
        public string roadNumber { get; set; }
        public string roadwayID { get; set; }
        public string peName { get; set; }
        public string peLicenseNumber { get; set; }
        public string peType { get; set; }
        public string companyName { get; set; }
        public string companyStreet { get; set; }
        public string companyCity { get; set; }
        public string companyState { get; set; }
        public string companyZip { get; set; }
        public string companyPhone { get; set; }
        public string companyFax { get; set; }
        public string facNote { get; set; }
        public string bridgeNumber { get; set; }
        public string projectDescription { get; set; } //ProjectDescription
        public string projectDescriptionTop { get; set; } //ProjectDescription in 2 line sheet files
        public string projectDescriptionBottom { get; set; } //ProjectDescription in 2 line sheet files
        public string drawnBy { get; set; }
        public string drawnByDate { get; set; }
        public string drawnCheckedBy { get; set; }
        public string drawnCheckedByDate { get; set; }
        public string designedBy { get; set; }
        public string designedByDate { get; set; }
        public string designCheckedBy { get; set; }
        public string designCheckedByDate { get; set; }
        public string SheetTitle_Top { get; set; }
        public string SheetTitle_Bottom { get; set; }

        /// <summary>
        /// Every string starts as "" rather than null, so a reader that finds no matching property
        /// leaves "" and the writers, the Excel export and the sheet-index code never meet null
        /// from a fresh object. The default 17 by 11 size falls through to GetSheetSize's "11X17"
        /// default.
        /// </summary>
        public SheetInfo()
        {
            fileName = "";
            shortFilename = "";
            plotFilename = "";
            modelName = "";
            sheetNumber = "";
            sheetFormName = "";
            modelDescription = ""; //Model Description
            fileDescription = ""; //File Description; aka Models description
            sheetWidth = 17;
            sheetHeight = 11;
            sheetSequence = 0;
            modelId = 0;
            isReadOnly = false;
            fpidNumber = "";
            topCounty = "";
            middleCounty = "";
            bottomCounty = "";
            roadNumber = "";
            roadwayID = "";
            peName = "";
            peLicenseNumber = "";
            peType = "";
            companyName = "";
            companyStreet = "";
            companyCity = "";
            companyState = "";
            companyZip = "";
            companyPhone = "";
            companyFax = "";
            facNote = "";
            bridgeNumber = "";
            projectDescription = "";
            projectDescriptionTop = "";
            projectDescriptionBottom = "";
            drawnBy = "";
            drawnByDate = "";
            drawnCheckedBy = "";
            drawnCheckedByDate = "";
            designedBy = "";
            designedByDate = "";
            designCheckedBy = "";
            designCheckedByDate = "";
            SheetTitle_Top = "";
            SheetTitle_Bottom = "";
        }

        /// <summary>
        /// Collects a SheetInfo for every sheet model in every .dgn file under folderPath and its
        /// subfolders. Each file is read through LoadSingleSheetInfo with folderPath passed on, so
        /// each record's shortFilename becomes relative to this folder. A folder that does not
        /// exist gives an empty list. Errors in one file skip the rest of that file but not the
        /// other files.
        /// </summary>
        public static List<SheetInfo> LoadFolderSheetInformation(string folderPath)
        {
            List<SheetInfo> sheetInfos = new List<SheetInfo>();

            // If the folder is missing, the whole scan is skipped and the empty list is returned,
            // with no message to the user.
            if (Directory.Exists(folderPath))
            {
                Bentley.Interop.MicroStationDGN.Application app = Utilities.ComApp;
                DirectoryInfo dir = new DirectoryInfo(folderPath);
                // A three-letter pattern such as "*.dgn" can also match longer extensions that
                // start with those letters, so the Where keeps only an exact ".dgn". That
                // comparison is case-sensitive, so a file ending in ".DGN" is left out.
                var dgnFiles = dir.GetFiles("*.dgn", SearchOption.AllDirectories).Where(f => f.Extension == ".dgn").ToArray();

                // Used only for the 1-based "Processing file n of m" progress text. It is
                // incremented for every file, including ones that fail.
                int index = 1;
                bool closeFile = true;
                try
                {
                    foreach (FileInfo f in dgnFiles)
                    {
                        string dgnFilename = f.FullName;

                        string progressInfo = "Processing file " + index.ToString() + " of " + dgnFiles.Length.ToString() + " files";
                        Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(MessageType.ProgressInformation, progressInfo, progressInfo, MessageAlert.None);

                        if (File.Exists(dgnFilename))
                        {
                            try
                            {
                                // The active file is read through the already open
                                // ActiveDesignFile. Any other file is opened for program use with
                                // the read-only flag set, so this scan never changes the files it
                                // reads.
                                Bentley.Interop.MicroStationDGN.DesignFile dgnFile = app.ActiveDesignFile;
                                if (dgnFilename.ToLower() != Session.Instance.GetActiveDgnFile().GetFileName().ToLower())
                                {
                                    dgnFile = app.OpenDesignFileForProgram(dgnFilename, true);
                                    // Despite its name, false here means this method opened the
                                    // file itself and must close it below. The active file is left
                                    // open.
                                    closeFile = false;
                                }
                                else
                                {
                                    closeFile = true;
                                }

                                foreach (Bentley.Interop.MicroStationDGN.ModelReference dgnModel in dgnFile.Models)
                                {
                                    // Design and drawing models are skipped. Only sheet models
                                    // produce records.
                                    if (dgnModel.Type == Bentley.Interop.MicroStationDGN.MsdModelType.MsdModelTypeSheet)
                                    {
                                        SheetInfo info = LoadSingleSheetInfo(dgnFile, dgnModel, folderPath);
                                        sheetInfos.Add(info);
                                    }
                                }

                                // Closing only files opened here keeps the user's active file
                                // open. If LoadSingleSheetInfo throws, this line is skipped and
                                // the catch below runs.
                                if (!closeFile)
                                {
                                    dgnFile.Close();
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                        index++;
                    }
                }
                catch (Exception)
                {
                }
            }

            return sheetInfos;
        }

        /// <summary>
        /// Builds a SheetInfo from one sheet model. Header values come from the sheet definition
        /// and the file. Title-block values come from the item properties attached to cell elements
        /// in the model. The sheet size is scaled with the UOR ratio of the session's active model,
        /// not of dgnModel, so reading a file whose units differ from the active model gives sizes
        /// in that other scale.
        /// </summary>
        public static SheetInfo LoadSingleSheetInfo(BE.DesignFile dgnFile, BE.ModelReference dgnModel, string folderPath)
        {
            BE.Application app = Utilities.ComApp;
            // Example: with a sheet definition Width of 3 times this ratio, sheetWidth becomes 3 ×
            // 12 = 36.
            double masterUnits = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            SheetInfo info = new SheetInfo();

            BE.SheetDefinition sheetDef = dgnModel.GetSheetDefinition();

            FileInfo fInfo = new FileInfo(dgnFile.FullName);

            // Taken from the model's own design file. This is normally the same path as
            // dgnFile.FullName used for the read-only check.
            info.fileName = dgnModel.DesignFile.FullName;
            info.modelDescription = dgnModel.Description;
            // Reading the file title can throw on some files, so a failure here leaves an empty
            // description instead of aborting the whole sheet.
            try
            {
                info.fileDescription = dgnFile.Title;
            }
            catch
            {
                info.fileDescription = "";
            }
            // Example: folderPath C:\proj and file C:\proj\dgn\a.dgn give "\dgn\a.dgn". Replace
            // removes every occurrence of folderPath and is case-sensitive. EditSheet passes "" so
            // shortFilename stays "".
            if (!string.IsNullOrEmpty(folderPath))
                info.shortFilename = dgnFile.FullName.Replace(folderPath, "");
            info.modelName = dgnModel.Name;
            info.sheetFormName = sheetDef.FormName;

            info.sheetWidth = sheetDef.Width / masterUnits * 12;
            info.sheetHeight = sheetDef.Height / masterUnits * 12;

            // The definition's numeric SheetNumber goes to sheetSequence, and its text SheetName
            // goes to sheetNumber. The writers reverse the same mapping.
            info.sheetSequence = (int)sheetDef.SheetNumber;
            info.sheetNumber = sheetDef.SheetName;

            Boolean isReadOnly = fInfo.IsReadOnly;
            info.isReadOnly = isReadOnly;

            List<string> schemaNames = ItemTypes.GetCustomSchemasNamesForModel();

            // Reset, then ExcludeAllTypes, then IncludeType leaves cell headers as the only
            // element type the enumerator returns. Title-block item properties are looked for only
            // on cells.
            Bentley.Interop.MicroStationDGN.ElementScanCriteria scanCrit = new Bentley.Interop.MicroStationDGN.ElementScanCriteria();
            scanCrit.Reset();
            scanCrit.ExcludeAllTypes();
            scanCrit.IncludeType(Bentley.Interop.MicroStationDGN.MsdElementType.MsdElementTypeCellHeader);
            Bentley.Interop.MicroStationDGN.ElementEnumerator ee = dgnModel.Scan(scanCrit);

            while (ee.MoveNext())
            {
                // A new property handler is made for each cell. Every SelectByAccessString below
                // returns true only when that cell carries the named property. When several cells
                // carry the same property, the last one scanned wins.
                if (ee.Current.IsCellElement())
                {
                    Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)ee.Current;
                    Bentley.Interop.MicroStationDGN.PropertyHandler handler = (Bentley.Interop.MicroStationDGN.PropertyHandler)Utilities.ComApp.CreatePropertyHandler(element);
                    if (handler.SelectByAccessString("Financial_Project_Id"))
                    {
                        // The value is cast straight to string. A non-string or boxed value throws
                        // InvalidCastException, which leaves this method.
                        // LoadFolderSheetInformation then drops the rest of that file.
                        info.fpidNumber = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("County_Top"))
                    {
                        info.topCounty = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("County_Middle"))
                    {
                        info.middleCounty = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("County_Bottom"))
                    {
                        info.bottomCounty = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Road_Number"))
                    {
                        info.roadNumber = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("RoadwayID"))
                    {
                        info.roadwayID = (string)handler.GetValue();
                    }

                    if (handler.SelectByAccessString("Professional_Name"))
                    {
                        info.peName = (string)handler.GetValue();
                    }

                    if (handler.SelectByAccessString("License_Number"))
                    {
                        info.peLicenseNumber = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Professional_Type"))
                    {
                        info.peType = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Company_Name"))
                    {
                        info.companyName = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Company_Street"))
                    {
                        info.companyStreet = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Company_City"))
                    {
                        info.companyCity = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Company_State"))
                    {
                        info.companyState = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Company_Zip"))
                    {
                        info.companyZip = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Company_Phone"))
                    {
                        info.companyPhone = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Company_Fax"))
                    {
                        info.companyFax = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("FAC_Note"))
                    {
                        info.facNote = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Bridge_Number"))
                    {
                        info.bridgeNumber = (string)handler.GetValue();
                    }
                    // Single-line project description. The Top and Bottom variants below are read
                    // separately from their own access strings.
                    if (handler.SelectByAccessString("Bridge_Project_Description"))
                    {
                        info.projectDescription = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Bridge_Project_Description_Top"))
                    {
                        info.projectDescriptionTop = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Bridge_Project_Description_Bottom"))
                    {
                        info.projectDescriptionBottom = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Drawn_By"))
                    {
                        info.drawnBy = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Drawn_By_Date"))
                    {
                        info.drawnByDate = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Drawing_Checked_By"))
                    {
                        info.drawnCheckedBy = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Drawing_Checked_By_Date"))
                    {
                        info.drawnCheckedByDate = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Designed_By"))
                    {
                        info.designedBy = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Designed_By_Date"))
                    {
                        info.designedByDate = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Design_Checked_By"))
                    {
                        info.designCheckedBy = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("Design_Checked_By_Date"))
                    {
                        info.designCheckedByDate = (string)handler.GetValue();
                    }

                    // Both title parts feed SingleSheetIndex, which builds the index title as Top,
                    // model description, Bottom.
                    if (handler.SelectByAccessString("SheetTitle_Top"))
                    {
                        info.SheetTitle_Top = (string)handler.GetValue();
                    }
                    if (handler.SelectByAccessString("SheetTitle_Bottom"))
                    {
                        info.SheetTitle_Bottom = (string)handler.GetValue();
                    }
                }
            }

            return info;
        }

        /// <summary>
        /// Fills the same fields as LoadSingleSheetInfo, but from item-type instances returned by
        /// ItemTypes rather than by scanning cells. Schemas are kept only when their lowercased
        /// name contains a fixed token. Properties are then routed by whether the instance's class
        /// name contains "projectinfo", "professionalinfo", "bridgeinfo" or "multilinetitle".
        /// dgnModel is used only for the header values, because the instance lookup is not given
        /// the model.
        /// </summary>
        public static SheetInfo LoadSingleSheetInfoWorking(BE.DesignFile dgnFile, BE.ModelReference dgnModel, string folderPath)
        {
            BE.Application app = Utilities.ComApp;
            double masterUnits = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            SheetInfo info = new SheetInfo();

            BE.SheetDefinition sheetDef = dgnModel.GetSheetDefinition();

            FileInfo fInfo = new FileInfo(dgnFile.FullName);

            info.fileName = dgnModel.DesignFile.FullName;
            info.modelDescription = dgnModel.Description;
            try
            {
                info.fileDescription = dgnFile.Title;
            }
            catch
            {
                info.fileDescription = "";
            }
            if (!string.IsNullOrEmpty(folderPath))
                info.shortFilename = dgnFile.FullName.Replace(folderPath, "");
            info.modelName = dgnModel.Name;
            info.sheetFormName = sheetDef.FormName;

            info.sheetWidth = sheetDef.Width / masterUnits * 12;
            info.sheetHeight = sheetDef.Height / masterUnits * 12;

            info.sheetSequence = (int)sheetDef.SheetNumber;
            info.sheetNumber = sheetDef.SheetName;

            Boolean isReadOnly = fInfo.IsReadOnly;
            info.isReadOnly = isReadOnly;

            List<string> schemaNames = ItemTypes.GetCustomSchemasNamesForModel();

            // Schema names are compared lowercased with Contains, so any schema whose name
            // includes the token is searched.
            foreach (string schemaName in schemaNames)
            {
                if (schemaName.ToLower().Contains("fdotsheetinfo"))
                {
                    List<Bentley.DgnPlatformNET.DgnEC.IDgnECInstance> dgnInstances = ItemTypes.GetItemTypeInstances(schemaName, true);
                    foreach (Bentley.DgnPlatformNET.DgnEC.IDgnECInstance instance in dgnInstances)
                    {
                        // Each property of each instance is tested against the class and property
                        // names below. Names are lowercased before the exact comparison, so a
                        // differently cased schema still matches. A later instance with the same
                        // property overwrites an earlier one.
                        foreach (IECPropertyValue prop in instance)
                        {
                            // Class names are matched with Contains, so a class whose name merely
                            // includes "projectinfo" is treated the same as the exact class.
                            if(instance.ClassDefinition.Name.ToLower().Contains("projectinfo"))
                            {                                
                                if (prop.Property.Name.ToLower() == "financial_project_id")
                                    info.fpidNumber = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "county_top")
                                    info.topCounty = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "county_middle")
                                    info.middleCounty = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "county_bottom")
                                    info.bottomCounty = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "road_number")
                                    info.roadNumber = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "roadwayid")
                                    info.roadwayID = prop.StringValue;
                            }

                            if (instance.ClassDefinition.Name.ToLower().Contains("professionalinfo"))
                            {
                                if (prop.Property.Name.ToLower() == "professional_name")
                                    info.peName = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "professional_type")
                                    info.peType = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "license_number")
                                    info.peLicenseNumber = prop.StringValue;

                                if (prop.Property.Name.ToLower() == "company_name")
                                    info.companyName = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "company_street")
                                    info.companyStreet = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "company_city")
                                    info.companyCity = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "company_state")
                                    info.companyState = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "company_zip")
                                    info.companyZip = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "company_phone")
                                    info.companyPhone = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "company_fax")
                                    info.companyFax = prop.StringValue;

                                if (prop.Property.Name.ToLower() == "fac_note")
                                    info.facNote = prop.StringValue;
                            }

                            // This group also carries the drawn, checked and designed names and
                            // dates and the three project description fields, not only the bridge
                            // number.
                            if (instance.ClassDefinition.Name.ToLower().Contains("bridgeinfo"))
                            {
                                if (prop.Property.Name.ToLower() == "bridge_number")
                                    info.bridgeNumber = prop.StringValue;

                                if (prop.Property.Name.ToLower() == "drawn_by")
                                    info.drawnBy = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "drawn_by_date")
                                    info.drawnByDate = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "drawing_checked_by")
                                    info.drawnCheckedBy = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "drawing_checked_by_date")
                                    info.drawnCheckedByDate = prop.StringValue;

                                if (prop.Property.Name.ToLower() == "designed_by")
                                    info.designedBy = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "designed_by_date")
                                    info.designedByDate = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "design_checked_by")
                                    info.designCheckedBy = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "design_checked_by_date")
                                    info.designCheckedByDate = prop.StringValue;

                                if (prop.Property.Name.ToLower() == "bridge_project_description")
                                    info.projectDescription = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "bridge_project_description_top")
                                    info.projectDescriptionTop = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "bridge_project_description_bottom")
                                    info.projectDescriptionBottom = prop.StringValue;
                            }

                            // Only the two sheet title parts are read from this class.
                            if (instance.ClassDefinition.Name.ToLower().Contains("multilinetitle"))
                            {
                                if (prop.Property.Name.ToLower() == "sheettitle_top")
                                    info.SheetTitle_Top = prop.StringValue;
                                if (prop.Property.Name.ToLower() == "sheettitle_bottom")
                                    info.SheetTitle_Bottom = prop.StringValue;
                            }
                        }
                    }
                }
            }

            return info;
        }

        /// <summary>
        /// Variant reader that asks for every title-block value on the sheet model itself through
        /// one model-level property handler, instead of on cells. Unlike LoadSingleSheetInfo, the
        /// file title is not guarded, so a failure there leaves the method. Values go through
        /// ToString rather than a cast, so non-string values are accepted.
        /// </summary>
        public static SheetInfo LoadSingleSheetInfo1(BE.DesignFile dgnFile, BE.ModelReference dgnModel, string folderPath)
        {
            BE.Application app = Utilities.ComApp;
            double masterUnits = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            SheetInfo info = new SheetInfo();

            BE.SheetDefinition sheetDef = dgnModel.GetSheetDefinition();

            FileInfo fInfo = new FileInfo(dgnFile.FullName);

            info.fileName = dgnModel.DesignFile.FullName;
            info.modelDescription = dgnModel.Description;
            info.fileDescription = dgnFile.Title;
            if (!string.IsNullOrEmpty(folderPath))
                info.shortFilename = dgnFile.FullName.Replace(folderPath, "");
            info.modelName = dgnModel.Name;
            info.sheetFormName = sheetDef.FormName;

            info.sheetWidth = sheetDef.Width / masterUnits * 12;
            info.sheetHeight = sheetDef.Height / masterUnits * 12;

            info.sheetSequence = (int)sheetDef.SheetNumber;
            info.sheetNumber = sheetDef.SheetName;

            Boolean isReadOnly = fInfo.IsReadOnly;
            info.isReadOnly = isReadOnly;

            // One handler serves all properties. Each SelectByAccessString moves the handler to
            // that property before GetValue reads it.
            Bentley.Interop.MicroStationDGN.PropertyHandler handler = (Bentley.Interop.MicroStationDGN.PropertyHandler)app.CreatePropertyHandler(dgnModel);
            if(handler.SelectByAccessString("Professional_Name"))
            {
                info.peName = handler.GetValue().ToString();
            }
            
            if(handler.SelectByAccessString("Professional_Type"))
            {
                info.peType = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("License_Number"))
            {
                info.peLicenseNumber = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Company_Name"))
            {
                info.companyName = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Company_Street"))
            {
                info.companyStreet = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Company_City"))
            {
                info.companyCity = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Company_State"))
            {
                info.companyState = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Company_Zip"))
            {
                info.companyZip = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Company_Phone"))
            {
                info.companyPhone = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Company_Fax"))
            {
                info.companyFax = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("FAC_Note"))
            {
                info.facNote = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Bridge_Number"))
            {
                info.bridgeNumber = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Bridge_Project_Description"))
            {
                info.projectDescription = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Bridge_Project_Description_Top"))
            {
                info.projectDescriptionTop = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Bridge_Project_Description_Bottom"))
            {
                info.projectDescriptionBottom = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Drawn_By"))
            {
                info.drawnBy = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Drawn_By_Date"))
            {
                info.drawnByDate = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Drawing_Checked_By"))
            {
                info.drawnCheckedBy = handler.GetValue().ToString();
            }
            if(handler.SelectByAccessString("Drawing_Checked_By_Date"))
            {
                info.drawnCheckedByDate = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Designed_By"))
            {
                info.designedBy = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Designed_By_Date"))
            {
                info.designedByDate = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Design_Checked_By"))
            {
                info.designCheckedBy = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Design_Checked_By_Date"))
            {
                info.designCheckedByDate = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Financial_Project_Id"))
            {
                info.fpidNumber = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("County_Top"))
            {
                info.topCounty = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("County_Middle"))
            {
                info.middleCounty = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("County_Bottom"))
            {
                info.bottomCounty = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("Road_Number"))
            {
                info.roadNumber = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("RoadwayID"))
            {
                info.roadwayID = handler.GetValue().ToString();
            }

            
            if (handler.SelectByAccessString("SheetTitle_Top"))
            {
                info.SheetTitle_Top = handler.GetValue().ToString();
            }
            if (handler.SelectByAccessString("SheetTitle_Bottom"))
            {
                info.SheetTitle_Bottom = handler.GetValue().ToString();
            }

            return info;
        }

        /// <summary>
        /// Writes every record back to its file through ComRenumberSheet and returns one
        /// ProcessError for each sheet that could not be written. Missing files and read-only files
        /// are recorded without trying the write, and an exception from the write is recorded with
        /// its message. A single "complete" message box appears at the end, whatever the error
        /// count.
        /// </summary>
        public static List<ProcessError> CommitSheetChanges(List<SheetInfo> sheetInfos)
        {
            BE.Application app = Utilities.ComApp;
            List<ProcessError> processErrors = new List<ProcessError>();

            try
            {
                // Reset to the default cursor after the loop. If the outer catch runs, it is not
                // reset there.
                Cursor.Current = Cursors.WaitCursor;

                int index = 1;
                foreach (SheetInfo info in sheetInfos)
                {
                    string progressInfo = "Processing sheet " + index.ToString() + " of " + sheetInfos.Count.ToString() + " sheets";
                    Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(MessageType.ProgressInformation, progressInfo, progressInfo, MessageAlert.None);

                    // Incremented before the checks, so the count advances for skipped sheets too.
                    index++;
                    if (File.Exists(info.fileName))
                    {
                        System.IO.FileInfo fInfo = new FileInfo(info.fileName);
                        // Checked live on disk, not taken from the record's isReadOnly, so a file
                        // made writable after loading is still updated.
                        if (!fInfo.IsReadOnly)
                        {
                            try
                            {
                                // Exceptions raised inside UpdateSheet's element scan are shown in
                                // a message box there and not rethrown. Those failures do not
                                // reach this catch and are not added to processErrors.
                                ComRenumberSheet(info);
                            }
                            catch (Exception ex)
                            {
                                ProcessError error = new ProcessError();
                                error.fileName = info.fileName;
                                error.modelName = info.modelName;
                                error.errorMessage = ex.Message;
                                processErrors.Add(error);
                            }
                        }
                        else
                        {
                            ProcessError error = new ProcessError();
                            error.fileName = info.fileName;
                            error.modelName = info.modelName;
                            error.errorMessage = "File is read only";
                            processErrors.Add(error);
                        }
                    }
                    else
                    {
                        ProcessError error = new ProcessError();
                        error.fileName = info.fileName;
                        error.modelName = info.modelName;
                        error.errorMessage = "File does not exist";
                        processErrors.Add(error);
                    }
                }
                Cursor.Current = Cursors.Default;
                Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(MessageType.ProgressInformation, "Sheet Processing Complete", "Sheet Processing Complete", MessageAlert.None);
                MessageBox.Show("Sheet Processing Complete", "Sheet Processing Complete");
            }
            catch (Exception ex)
            {
                MessageBox.Show("Exception Thrown in CommitSheetChanges: \r\n" + ex.Message);
            }

            return processErrors;
        }

        /// <summary>
        /// Rewrites a sheet's SheetName, SheetNumber and model description through the DgnPlatform
        /// API, without COM. The active file is used in place. Any other file is loaded read-write,
        /// saved through ProcessChanges and released. Only models whose name matches exactly, with
        /// case, and whose type is Sheet are changed.
        /// </summary>
        public static void RenumberSheet(SheetInfo sheetInfo)
        {
            DgnFile dgnFile;
            bool thisIsTheActiveFile = false;

            // Paths are compared ignoring case, so the active file is never loaded a second time.
            if (sheetInfo.fileName.ToLower() == Session.Instance.GetActiveDgnFile().GetFileName().ToLower())
            {
                dgnFile = Session.Instance.GetActiveDgnFile();
                thisIsTheActiveFile = true;
            }
            else
            {
                // A non-active file is opened in read-write mode so that ProcessChanges below can
                // write it.
                DgnDocument ddoc = DgnDocument.CreateForLocalFile(sheetInfo.fileName);
                DgnFileOwner fo = DgnFile.Create(ddoc, DgnFileOpenMode.ReadWrite);
                StatusInt retcode = (StatusInt)(-1);
                fo.DgnFile.LoadDgnFile(out retcode);
                dgnFile = fo.DgnFile;
            }

            ModelIndexCollection models = dgnFile.GetModelIndexCollection();
            StatusInt status = (StatusInt)(-1);

            foreach (ModelIndex modelIndex in models)
            {
                // Each model in the file's index is loaded as a root model in turn, just to read
                // its name and type.
                DgnModel dgnModel = dgnFile.LoadRootModelById(out status, (ModelId)modelIndex.Id);
                if (dgnModel.ModelName == sheetInfo.modelName && dgnModel.ModelType == DgnModelType.Sheet)
                {
                    Bentley.DgnPlatformNET.ModelInfo modelInfo = dgnModel.GetModelInfo();
                    SheetDefinition sheetDef = modelInfo.GetSheetDefinition();
                    // Same mapping as the readers: sheetNumber holds the text label and
                    // sheetSequence holds the numeric position.
                    sheetDef.SheetName = sheetInfo.sheetNumber;
                    sheetDef.SheetNumber = (uint)sheetInfo.sheetSequence;
                    modelInfo.Description = sheetInfo.modelDescription;
                    // The changed ModelInfo must be set back on the model and the model settings
                    // saved. Editing the copy alone does not change the file.
                    dgnModel.SetModelInfo(modelInfo);
                    dgnModel.SaveModelSettings();
                }
            }
            // Flushes the changes to disk for both the active file and a loaded file.
            dgnFile.ProcessChanges(DgnSaveReason.FileProcess, DateTime.Now);

            // Only files loaded here are released. Releasing the active file would pull it from
            // the session.
            if (!thisIsTheActiveFile)
            {
                dgnFile.Release();
            }
        }

        /// <summary>
        /// Writes one record back through the COM API. It opens the record's file read-write unless
        /// it is already active, passes each matching sheet model to UpdateSheet, then saves.
        /// Models are matched by exact name and by sheet type. The file is saved even when no model
        /// matched.
        /// </summary>
        public static void ComRenumberSheet(SheetInfo sheetInfo)
        {
            bool thisIsTheActiveFile = false;
            Bentley.Interop.MicroStationDGN.DesignFile dgnFile;
            if (sheetInfo.fileName.ToLower() == Session.Instance.GetActiveDgnFile().GetFileName().ToLower())
            {
                dgnFile = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile;
                thisIsTheActiveFile = true;
            }
            else
            {
                // The false argument opens the file writable, which Save below needs.
                dgnFile = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.OpenDesignFileForProgram(sheetInfo.fileName, false);
            }
            foreach (Bentley.Interop.MicroStationDGN.ModelReference dgnModel in dgnFile.Models)
            {
                if (dgnModel.Name == sheetInfo.modelName && dgnModel.Type == Bentley.Interop.MicroStationDGN.MsdModelType.MsdModelTypeSheet)
                {
                    // These three checks look at the item types visible through ItemTypes. Their
                    // results are not passed to UpdateSheet.
                    bool projectInfoExists = DoesPELTELINSheetInfoItemTypeExist("ProjectInfo");
                    bool professionalInfoExists = DoesPELTELINSheetInfoItemTypeExist("ProfessionalInfo");
                    bool bridgInfoExists = DoesPELTELINSheetInfoItemTypeExist("BridgeInfo");

                    // UpdateSheet reads and writes the model through the dgnModel reference, which
                    // stays valid only while dgnFile is open.
                    UpdateSheet(sheetInfo, dgnModel);
                }
            }

            // Saves the active file as well as opened files. Close is applied only to files this
            // method opened.
            dgnFile.Save();
            if (!thisIsTheActiveFile)
                dgnFile.Close(); //Close won't let you close the active design file
        }

        /// <summary>
        /// Applies a record to one sheet model. File title, model description and the sheet
        /// definition's name and number are written first. Then every cell header in the model is
        /// scanned and each title-block property it carries is overwritten. Every cell that has a
        /// given property gets the same value. Any failure during the scan shows a message box and
        /// returns normally, so the callers see success.
        /// </summary>
        public static void UpdateSheet(SheetInfo sheetInfo, Bentley.Interop.MicroStationDGN.ModelReference dgnModel)
        {
            Bentley.Interop.MicroStationDGN.DesignFile dgnFile = dgnModel.DesignFile as Bentley.Interop.MicroStationDGN.DesignFile;
            Bentley.Interop.MicroStationDGN.SheetDefinition sheetDef = dgnModel.GetSheetDefinition();
            double masterUnits = dgnModel.UORsPerMasterUnit;

            // Written before the scan starts, so these header values stick even if the element
            // scan later fails.
            dgnFile.Title = sheetInfo.fileDescription;
            dgnModel.Description = sheetInfo.modelDescription;
            sheetDef.SheetName = sheetInfo.sheetNumber;
            sheetDef.SheetNumber = sheetInfo.sheetSequence;
            // GetSheetDefinition returns a definition that must be set back on the model for the
            // name and number changes to take effect.
            dgnModel.SetSheetDefinition(sheetDef);

            try
            {
                // Same cell-header-only criteria as LoadSingleSheetInfo, so values are written to
                // exactly the elements they were read from.
                Bentley.Interop.MicroStationDGN.ElementScanCriteria scanCrit = new Bentley.Interop.MicroStationDGN.ElementScanCriteria();
                scanCrit.Reset();
                scanCrit.ExcludeAllTypes();
                scanCrit.IncludeType(Bentley.Interop.MicroStationDGN.MsdElementType.MsdElementTypeCellHeader);
                Bentley.Interop.MicroStationDGN.ElementEnumerator ee = dgnModel.Scan(scanCrit);

                while (ee.MoveNext())
                {
                    if (ee.Current.IsCellElement())
                    {
                        Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)ee.Current;
                        Bentley.Interop.MicroStationDGN.PropertyHandler handler = (Bentley.Interop.MicroStationDGN.PropertyHandler)Utilities.ComApp.CreatePropertyHandler(element);

                        // For each property that SelectByAccessString finds on the cell, SetValue
                        // writes the record's value. The value is boxed into an object because
                        // SetValue takes it by ref.
                        if (handler.SelectByAccessString("Financial_Project_Id"))
                        {
                            object value = sheetInfo.fpidNumber;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("County_Top"))
                        {
                            // County values of "n/a" in any case, or "", are written as a single
                            // space. For example "N/A" becomes " ". A null county skips this test
                            // and is written as null by the else branch.
                            if (sheetInfo.topCounty != null && (sheetInfo.topCounty.ToLower() == "n/a" || sheetInfo.topCounty.ToLower() == ""))
                            {
                                object value = " ";
                                handler.SetValue(ref value);
                            }
                            else
                            {
                                object value = sheetInfo.topCounty;
                                handler.SetValue(ref value);
                            }
                        }
                        if (handler.SelectByAccessString("County_Middle"))
                        {
                            if(sheetInfo.middleCounty != null && (sheetInfo.middleCounty.ToLower() == "n/a" || sheetInfo.middleCounty.ToLower() == ""))
                            {
                                object value = " ";
                                handler.SetValue(ref value);
                            }
                            else
                            {
                                object value = sheetInfo.middleCounty;
                                handler.SetValue(ref value);
                            }
                        }
                        if (handler.SelectByAccessString("County_Bottom"))
                        {
                            if (sheetInfo.bottomCounty != null && (sheetInfo.bottomCounty.ToLower() == "n/a" || sheetInfo.bottomCounty.ToLower() == ""))
                            {
                                object value = " ";
                                handler.SetValue(ref value);
                            }
                            else
                            {
                                object value = sheetInfo.bottomCounty;
                                handler.SetValue(ref value);
                            }
                        }
                        if (handler.SelectByAccessString("Road_Number"))
                        {
                            object value = sheetInfo.roadNumber;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("RoadwayID"))
                        {
                            object value = sheetInfo.roadwayID;
                            handler.SetValue(ref value);
                        }

                        if (handler.SelectByAccessString("Professional_Name"))
                        {
                            object value = sheetInfo.peName;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("License_Number"))
                        {
                            object value = sheetInfo.peLicenseNumber;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Professional_Type"))
                        {
                            object value = sheetInfo.peType;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Company_Name"))
                        {
                            object value = sheetInfo.companyName;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Company_Street"))
                        {
                            object value = sheetInfo.companyStreet;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Company_City"))
                        {
                            object value = sheetInfo.companyCity;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Company_State"))
                        {
                            object value = sheetInfo.companyState;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Company_Zip"))
                        {
                            object value = sheetInfo.companyZip;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Company_Phone"))
                        {
                            object value = sheetInfo.companyPhone;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Company_Fax"))
                        {
                            object value = sheetInfo.companyFax;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("FAC_Note"))
                        {
                            object value = sheetInfo.facNote;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Bridge_Number"))
                        {
                            object value = sheetInfo.bridgeNumber;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Bridge_Project_Description"))
                        {
                            object value = sheetInfo.projectDescription;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Bridge_Project_Description_Top"))
                        {
                            object value = sheetInfo.projectDescriptionTop;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Bridge_Project_Description_Bottom"))
                        {
                            object value = sheetInfo.projectDescriptionBottom;
                            handler.SetValue(ref value);
                        }

                        if (handler.SelectByAccessString("Drawn_By"))
                        {
                            object value = sheetInfo.drawnBy;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Drawn_By_Date"))
                        {
                            object value = sheetInfo.drawnByDate;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Drawing_Checked_By"))
                        {
                            object value = sheetInfo.drawnCheckedBy;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Drawing_Checked_By_Date"))
                        {
                            object value = sheetInfo.drawnCheckedByDate;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Designed_By"))
                        {
                            object value = sheetInfo.designedBy;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Designed_By_Date"))
                        {
                            object value = sheetInfo.designedByDate;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Design_Checked_By"))
                        {
                            object value = sheetInfo.designCheckedBy;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("Design_Checked_By_Date"))
                        {
                            object value = sheetInfo.designCheckedByDate;
                            handler.SetValue(ref value);
                        }

                        if (handler.SelectByAccessString("SheetTitle_Top"))
                        {
                            object value = sheetInfo.SheetTitle_Top;
                            handler.SetValue(ref value);
                        }
                        if (handler.SelectByAccessString("SheetTitle_Bottom"))
                        {
                            object value = sheetInfo.SheetTitle_Bottom;
                            handler.SetValue(ref value);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error when committing sheet information \r\n" + ex.Message);
            }
        }

        /// <summary>
        /// Model-level counterpart of UpdateSheet. It writes through one property handler created
        /// on the model, not on cells. It sets the file title, model description and SheetName, but
        /// not SheetNumber, the two-line project descriptions or the sheet titles. Counties are
        /// written as given, with no "n/a" handling.
        /// </summary>
        public static void UpdateSheet1(SheetInfo sheetInfo, Bentley.Interop.MicroStationDGN.ModelReference dgnModel)
        {
            Bentley.Interop.MicroStationDGN.DesignFile dgnFile = dgnModel.DesignFile as Bentley.Interop.MicroStationDGN.DesignFile;
            Bentley.Interop.MicroStationDGN.PropertyHandler handler = (Bentley.Interop.MicroStationDGN.PropertyHandler)Utilities.ComApp.CreatePropertyHandler(dgnModel);
            Bentley.Interop.MicroStationDGN.SheetDefinition sheetDef = dgnModel.GetSheetDefinition();
            double masterUnits = dgnModel.UORsPerMasterUnit;

            dgnFile.Title = sheetInfo.fileDescription;
            dgnModel.Description = sheetInfo.modelDescription;
            sheetDef.SheetName = sheetInfo.sheetNumber;
            dgnModel.SetSheetDefinition(sheetDef);

            if (handler.SelectByAccessString("Financial_Project_Id"))
            {
                object value = sheetInfo.fpidNumber;
                handler.SetValue(ref value);
            }

            if (handler.SelectByAccessString("County_Top"))
            {
                object value = sheetInfo.topCounty;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("County_Middle"))
            {
                object value = sheetInfo.middleCounty;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("County_Bottom"))
            {
                object value = sheetInfo.bottomCounty;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Road_Number"))
            {
                object value = sheetInfo.roadNumber;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("RoadwayID"))
            {
                object value = sheetInfo.roadwayID;
                handler.SetValue(ref value);
            }
            
            if (handler.SelectByAccessString("Professional_Name"))
            {
                object value = sheetInfo.peName;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("License_Number"))
            {
                object value = sheetInfo.peLicenseNumber;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Professional_Type"))
            {
                object value = sheetInfo.peType;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Company_Name"))
            {
                object value = sheetInfo.companyName;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Company_Street"))
            {
                object value = sheetInfo.companyStreet;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Company_City"))
            {
                object value = sheetInfo.companyCity;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Company_State"))
            {
                object value = sheetInfo.companyState;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Company_Zip"))
            {
                object value = sheetInfo.companyZip;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Company_Phone"))
            {
                object value = sheetInfo.companyPhone;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Company_Fax"))
            {
                object value = sheetInfo.companyFax;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("FAC_Note"))
            {
                object value = sheetInfo.facNote;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Bridge_Number"))
            {
                object value = sheetInfo.bridgeNumber;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Bridge_Project_Description"))
            {
                object value = sheetInfo.projectDescription;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Drawn_By"))
            {
                object value = sheetInfo.drawnBy;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Drawn_By_Date"))
            {
                object value = sheetInfo.drawnByDate;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Drawing_Checked_By"))
            {
                object value = sheetInfo.drawnCheckedBy;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Drawing_Checked_By_Date"))
            {
                object value = sheetInfo.drawnCheckedByDate;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Designed_By"))
            {
                object value = sheetInfo.designedBy;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Designed_By_Date"))
            {
                object value = sheetInfo.designedByDate;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Design_Checked_By"))
            {
                object value = sheetInfo.designCheckedBy;
                handler.SetValue(ref value);
            }
            if (handler.SelectByAccessString("Design_Checked_By_Date"))
            {
                object value = sheetInfo.designCheckedByDate;
                handler.SetValue(ref value);
            }
        }

        /// <summary>
        /// Runs a field refresh for each record in list order. The name of the last opened file is
        /// passed from one call to the next, so consecutive sheets in the same file open that file
        /// only once.
        /// </summary>
        public static void UpdateTextFieldsFromItemTypes(List<SheetInfo> sheetInfos)
        {
            int index = 1;
            // Starts as "", which matches no record path, so the first record always opens its
            // file.
            string previousFileOpened = "";
            foreach (SheetInfo info in sheetInfos)
            {
                Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(MessageType.ProgressInformation, "Updating text in sheet: " + index.ToString() + " of " + sheetInfos.Count.ToString(), "Plotting Sheet Text", MessageAlert.None);
                previousFileOpened = UpdateTextInSingleSheet(info, previousFileOpened);
                index++;
            }
        }

        /// <summary>
        /// Makes the record's file and model active and sends keyins that refresh all fields, first
        /// in the file, then in the model. Returns the path now open so the caller can skip
        /// reopening it. This leaves the record's model active, so it changes what the user sees.
        /// </summary>
        public static string UpdateTextInSingleSheet(SheetInfo sheetInfo, string previousFileOpened)
        {
            BE.Application app = Utilities.ComApp;
            // When the file is not reopened, the active file is the one opened by the previous
            // call, so reusing ActiveDesignFile gives that file.
            BE.DesignFile dgnFile = app.ActiveDesignFile;
            if (previousFileOpened.ToLower() != sheetInfo.fileName.ToLower())
            {
                // OpenDesignFile replaces the active file. The Ask action leaves the choice to the
                // user if the file is in an older V7 format.
                dgnFile = app.OpenDesignFile(sheetInfo.fileName, false, BE.MsdV7Action.MsdV7ActionAsk);

                // The file-wide refresh runs once per newly opened file. The model-wide refresh
                // below runs for every sheet.
                app.CadInputQueue.SendKeyin("FIELD UPDATE ALL FILE");
                previousFileOpened = sheetInfo.fileName;
            }

            foreach (BE.ModelReference dgnModel in dgnFile.Models)
            {
                // Exact, case-sensitive name match. The first matching model is activated and
                // refreshed, and the method returns without looking at later models.
                if (dgnModel.Name == sheetInfo.modelName)
                {
                    dgnModel.Activate();
                    app.CadInputQueue.SendKeyin("FIELD UPDATE ALL MODEL");
                    return previousFileOpened;
                }
            }

            return previousFileOpened;
        }

        public static void CreateSheetIndex(List<SheetInfo> sheetInfos)
        {
            //Deliminator character to separate common title text from suffix.
            string suffixDeliminatorCharacter = "[";

            // The returned group list is not used here. The method is called for its Excel output.
            SingleSheetIndex(sheetInfos, suffixDeliminatorCharacter);
        }

        /// <summary>
        /// Groups sheets into index rows and, after a save dialog, writes them to a two-column
        /// Excel sheet. Sheets are grouped by title in list order with no sorting, so only
        /// neighbouring sheets with the same title merge into one "first - last" range. A title
        /// that comes back later starts a new row. The returned list is built even when the dialog
        /// is cancelled, and it starts with an empty placeholder item.
        /// </summary>
        public static List<SheetIndexData> SingleSheetIndex(List<SheetInfo> sheetInfos, string suffixDeliminatorCharacter)
        {
            List<SheetIndexData> sheetIndexDataList = new List<SheetIndexData>(); //List of data items for each table row

            // An empty input skips both grouping and the dialog, and gives an empty list.
            if (sheetInfos.Count > 0)
            {
                List<SheetInfo> sheetInfosOrderedBySheetNumber = sheetInfos;

                string sheetTitle = sheetInfos[0].SheetTitle_Top + " " + sheetInfos[0].modelDescription + " " + sheetInfos[0].SheetTitle_Bottom;
                int firstOccuranceIndex = sheetTitle.IndexOf(suffixDeliminatorCharacter);
                if (firstOccuranceIndex > 0)
                {
                    sheetTitle = sheetTitle.Substring(0, firstOccuranceIndex - 1);
                    sheetTitle = sheetTitle.Trim(); //remove whiteSpace at end of Title after CUT Removed
                }
                string previousTitle = string.Empty;
                string firstSheetNumber = string.Empty;

                SheetIndexData thisItem = new SheetIndexData();
                //Loop through sheets, find instances where multiple sheets have the same title.
                foreach (SheetInfo info in sheetInfosOrderedBySheetNumber)
                {
                    // Title is Top, model description and Bottom joined by single spaces. Empty
                    // parts leave extra spaces, which the trim and replaces below remove.
                    sheetTitle = info.SheetTitle_Top + " " + info.modelDescription + " " + info.SheetTitle_Bottom;
                    firstOccuranceIndex = sheetTitle.IndexOf(suffixDeliminatorCharacter);
                    // An index of 0, a delimiter in the first position, is left uncut, as is a
                    // title with no delimiter (-1).
                    if (firstOccuranceIndex > 0)
                    {
                        // The cut drops the delimiter and the character before it. Example:
                        // "BRIDGE PLAN [1]" has "[" at index 12, so Substring(0, 11) gives "BRIDGE
                        // PLAN".
                        sheetTitle = sheetTitle.Substring(0, firstOccuranceIndex - 1);
                        sheetTitle = sheetTitle.Trim(); //remove whiteSpace at end of Title after CUT Removed
                    }
                    sheetTitle = sheetTitle.Trim(' '); //Remove leading and trailing spaces
                                                       //Replace multiple sequential spaces
                    sheetTitle = sheetTitle.Replace("  ", " ");
                    sheetTitle = sheetTitle.Replace("  ", " ");

                    //If the sheettitle is different that the last sheettitle create a new item in the data list
                    if (sheetTitle.ToLower() != previousTitle.ToLower())
                    {
                        // The item being built is stored before a new one starts. On the first
                        // sheet this stores the empty initial item, which the export skips because
                        // its fields are empty.
                        sheetIndexDataList.Add(thisItem);
                        thisItem = new SheetIndexData();
                        thisItem.sheetTitle = sheetTitle;
                        thisItem.firstSheetNumber = info.sheetNumber;
                        thisItem.endSheetNumber = info.sheetNumber;
                        previousTitle = sheetTitle;
                    }
                    else
                    {
                        //Add to the end sheet number
                        thisItem.endSheetNumber = info.sheetNumber;
                    }
                }
                // The last group never meets a title change inside the loop, so it is added here.
                sheetIndexDataList.Add(thisItem);

                //Get Workset Root Path
                String worksetPath = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("_USTN_WORKSETROOT");
                SaveFileDialog saveReport = new SaveFileDialog();
                saveReport.Filter = "Excel (*.xlsx)|*.xlsx";
                saveReport.FileName = "SheetIndex.xlsx";
                if (Directory.Exists(worksetPath))
                {
                    saveReport.InitialDirectory = worksetPath;
                }
                if (saveReport.ShowDialog() == DialogResult.OK)
                {
                    XLWorkbook wb = new XLWorkbook();//=> Excel WorkBook object
                    var ws = wb.Worksheets.Add("Index of Sheets");
                    // Font, size and left alignment are set on the whole worksheet style, so every
                    // cell written afterwards inherits them.
                    ws.Style.Font.FontName = "PELTELIN";
                    ws.Style.Font.FontSize = 9;
                    ws.Style.Alignment.SetHorizontal(XLAlignmentHorizontalValues.Left); //Sets all column and header textValues to left alignment.   
                    ws.Cell("A1").Value = "SHEET NO.";
                    ws.Cell("B1").Value = "SHEET DESCRIPTION";
                    //Header Borders - Weight, Lines(closed, Open,...)
                    ws.Range("A1").Style.Border.SetBottomBorder(XLBorderStyleValues.Medium);
                    ws.Range("B1").Style.Border.SetBottomBorder(XLBorderStyleValues.Medium);

                    // Row 1 holds the headers, so data rows start at row 2. index only advances
                    // for rows that are actually written.
                    int index = 2;
                    foreach(SheetIndexData dataItem in sheetIndexDataList)
                    {
                        // Rows with an empty first number, end number or title are skipped. This
                        // drops the placeholder item and any sheet with an empty sheet number.
                        if(!string.IsNullOrEmpty(dataItem.firstSheetNumber) && !string.IsNullOrEmpty(dataItem.endSheetNumber) && !string.IsNullOrEmpty(dataItem.sheetTitle))
                        {
                            string sheetNumberRange = string.Empty;
                            // Example: first "B-1" and end "B-4" give "B-1 - B-4". A single-sheet
                            // group shows only its number.
                            if(dataItem.firstSheetNumber == dataItem.endSheetNumber)
                            {
                                sheetNumberRange = dataItem.firstSheetNumber;
                            }
                            else
                            {
                                sheetNumberRange = dataItem.firstSheetNumber + " - " + dataItem.endSheetNumber;
                            }
                            // The cells are typed as text before their values are set, so a label
                            // such as "01" is not turned into a number and lose its leading zero.
                            ws.Cell("A" + (index).ToString()).SetDataType(XLDataType.Text);
                            ws.Cell("B" + (index).ToString()).SetDataType(XLDataType.Text);
                            ws.Cell("A" + (index).ToString()).SetValue(Convert.ToString(sheetNumberRange));
                            ws.Cell("B" + (index).ToString()).Value = dataItem.sheetTitle;

                            
                            index++;
                        }
                    }
                    // SaveAs overwrites a file of the same name. The dialog's own overwrite prompt
                    // is the only guard.
                    wb.SaveAs(saveReport.FileName);
                    if (File.Exists(saveReport.FileName))
                    {
                        DialogResult result = MessageBox.Show("Index Created, would you like to open the report?", "Report Created", MessageBoxButtons.YesNo);
                        if (result == DialogResult.Yes)
                        {
                            // Starting a process on the .xlsx path opens it with whatever program
                            // the system associates with that type.
                            var process = new Process();
                            process.StartInfo.FileName = saveReport.FileName;
                            process.Start();
                        }
                    }                    
                }

            }

            return sheetIndexDataList;
        }

        /// <summary>
        /// Asks for one output PDF, plots each sheet to its own temporary PDF in list order through
        /// keyins, then merges them into the chosen file. Nothing is plotted if the dialog is
        /// cancelled. The active file and model are left as the last plotted sheet.
        /// </summary>
        public static void PlotSheets(List<SheetInfo> sheetInfos, string plotFolder, bool plotColor)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.InitialDirectory = plotFolder;
            dlg.Filter = "PDF|*.pdf";
            dlg.Title = "Save Plot";
            // An empty or whitespace workset name falls back to the literal "Workset" for the
            // suggested PDF name.
            string worksetName = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("_USTN_WORKSETNAME");
            if (string.IsNullOrWhiteSpace(worksetName))
                worksetName = "Workset";
            dlg.FileName = worksetName + ".pdf";

            if (DialogResult.OK == dlg.ShowDialog())
            {
                Cursor.Current = Cursors.WaitCursor;

                string currentFile = Utilities.ComApp.ActiveDesignFile.FullName;
                string previousFileOpened = "";

                int index = 1;
                foreach (SheetInfo info in sheetInfos)
                {
                    Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(MessageType.ProgressInformation, "Plotting sheet " + index.ToString() + " of " + sheetInfos.Count.ToString(), "Plotting Sheets", MessageAlert.None);

                    // Each call returns the file now open so the next sheet in the same file does
                    // not reopen it.
                    previousFileOpened = PrintSinglePDF(info, plotFolder, plotColor, previousFileOpened);
                    index++;
                }

                // Merge order equals list order, so the merged PDF follows the order of
                // sheetInfos.
                MergePDFFiles(sheetInfos, dlg.FileName);

                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Activates the record's model, configures printing through keyins and starts a PDF plot
        /// named after the file and model. The plot-file variable is pointed at plotFolder for the
        /// duration and restored on the way out. If no model matches, nothing is plotted and
        /// plotFilename is left unchanged.
        /// </summary>
        private static string PrintSinglePDF(SheetInfo sheetInfo, string plotFolder, bool plotColor, string previousFileOpened)
        {
            //PELTELIN PDF Plotting
            string saveWorksetPlotFolder = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("MS_PLTFILES");
            Bentley.DgnPlatformNET.ConfigurationManager.DefineVariable("MS_PLTFILES", plotFolder);

            BE.Application app = Utilities.ComApp;
            BE.DesignFile designFile = app.ActiveDesignFile;

            //This section keeps connecting from having to open and close the dgn over and over if there are many sheets in the same file.
            if (previousFileOpened.ToLower() != sheetInfo.fileName.ToLower())
            {
                designFile = app.OpenDesignFile(sheetInfo.fileName, false, BE.MsdV7Action.MsdV7ActionAsk);

                app.CadInputQueue.SendKeyin("FIELD UPDATE ALL FILE");
                previousFileOpened = sheetInfo.fileName;
            }

            foreach (BE.ModelReference dgnModel in designFile.Models)
            {
                if (dgnModel.Name == sheetInfo.modelName)
                {
                    dgnModel.Activate();
                    app.CadInputQueue.SendKeyin("FIELD UPDATE ALL MODEL");

                    // The black-and-white driver configuration is the default. plotColor switches
                    // to the color one.
                    string cmd = "print driver STD_PLTDRV:FDOTPDF.pltcfg";
                    if (plotColor)
                    {
                        cmd = "print driver STD_PLTDRV:Color_FDOTPDF.pltcfg";
                    }
                    app.CadInputQueue.SendKeyin(cmd);

                    cmd = "print autocenter on";
                    app.CadInputQueue.SendKeyin(cmd);

                    // Plots the sheet boundary and centres it automatically, with the paper name
                    // chosen from the sheet size.
                    cmd = "print boundary sheet";
                    app.CadInputQueue.SendKeyin(cmd);

                    string sheetSize = GetSheetSize(sheetInfo);
                    cmd = "print papername " + sheetSize;
                    app.CadInputQueue.SendKeyin(cmd);

                    cmd = "print pentable attach peltelin.tbl";
                    app.CadInputQueue.SendKeyin(cmd);

                    // Example: fileName C:\p\a.dgn and model "S1" give C:\p\a-S1.pdf beside the
                    // DGN, as a full path. Replace acts on every ".dgn" in the path and is
                    // case-sensitive, so "A.DGN" would gain no dash and the name would become
                    // "A.DGNS1.pdf".
                    sheetInfo.plotFilename = sheetInfo.fileName.Replace(".dgn", "-") + sheetInfo.modelName + ".pdf";
                    cmd = "print execute " + sheetInfo.plotFilename;
                    app.CadInputQueue.SendKeyin(cmd);

                    // Only the first model with the matching name is plotted.
                    break;
                }
            }

            // Restored only on normal return. An exception above leaves the plot folder pointing
            // at plotFolder.
            Bentley.DgnPlatformNET.ConfigurationManager.DefineVariable("MS_PLTFILES", saveWorksetPlotFolder);
            return previousFileOpened;
        }

        /// <summary>
        /// Refreshes fields in every record's model, like UpdateTextFieldsFromItemTypes, but
        /// remembers the file and model that were active at the start and reopens them afterwards.
        /// Model names are matched ignoring case here, and every model that matches is activated
        /// and refreshed, not just the first.
        /// </summary>
        public static void UpdateTextInSheets(List<SheetInfo> sheetInfos)
        {
            BE.Application app = Utilities.ComApp;
            BE.DesignFile dgnFile = app.ActiveDesignFile;
            // Name and path are copied to strings now, because opening other files below
            // invalidates these COM references.
            BE.DesignFile currentDesignFile = app.ActiveDesignFile;
            BE.ModelReference currentModelReference = app.ActiveModelReference;
            string currentFileFullName = currentDesignFile.FullName;
            string currentModelName = currentModelReference.Name;
            string previousFileOpened = string.Empty;

            int index = 1;
            foreach (SheetInfo info in sheetInfos)
            {
                Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(MessageType.ProgressInformation, "Updating text in sheet " + index.ToString() + " of " + sheetInfos.Count.ToString(), "Plotting Sheets", MessageAlert.None);

                // Records from the same file in a row reuse the open file. A record from a
                // different file opens that file and runs the file-wide refresh.
                if (previousFileOpened.ToLower() != info.fileName.ToLower())
                {
                    dgnFile = app.OpenDesignFile(info.fileName, false, BE.MsdV7Action.MsdV7ActionAsk);

                    app.CadInputQueue.SendKeyin("FIELD UPDATE ALL FILE");
                    previousFileOpened = info.fileName;
                }

                foreach (BE.ModelReference dgnModel in dgnFile.Models)
                {
                    if (dgnModel.Name.ToLower() == info.modelName.ToLower())
                    {
                        dgnModel.Activate();
                        app.CadInputQueue.SendKeyin("FIELD UPDATE ALL MODEL");
                    }
                }
                index++;
            }
            // Compares full paths, ignoring case, with the file that was active at the start.
            if (!string.Equals(dgnFile.FullName, currentFileFullName, StringComparison.OrdinalIgnoreCase))
            {
                // Reopening the starting file makes it active again. Its model is then activated
                // by exact name, and the loop stops at the first match.
                dgnFile = app.OpenDesignFile(currentFileFullName, false, BE.MsdV7Action.MsdV7ActionAsk);
                foreach (BE.ModelReference dgnModel in dgnFile.Models)
                {
                    if (dgnModel.Name == currentModelName)
                    {
                        dgnModel.Activate();
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Builds a print set file (.pset) for the records and, when the printer supports set
        /// printing, publishes it to the same chosen path. First it checks that the needed driver
        /// configuration exists on the configured driver search path. Each record's file is loaded
        /// read-only to create print definitions. Then one definition per record is chosen in list
        /// order. Any exception is shown, and the wait cursor is reset in finally.
        /// </summary>
        public static void CreatePrintSet(List<SheetInfo> sheetInfos, string plotfolder, bool plotColor)
        {
            try
            {
                string configPath = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("MS_PLTCFG_PATH");
                // Each path is joined directly with the driver file name below, so an entry must
                // end with a separator. For example, "C:\cfg\" gives "C:\cfg\FDOTPDF.pltcfg".
                string[] configPaths = configPath.Split(';');

                bool colorPlotterFound = false;
                string colorPlotConfigFilename = @"C:\PELTELINConnect10.10\Organization-Civil\PELTELIN\Plotting\Color_FDOTPDF.pltcfg";
                bool blackAndWhitePlotterFound = false;
                string blackAndWhitePlotConfigFilename = @"C:\PELTELINConnect10.10\Organization-Civil\PELTELIN\Plotting\FDOTPDF.pltcfg";
                bool doIt = false;

                // All entries are checked. When several hold the file, the last one found is kept.
                foreach (string path in configPaths)
                {
                    if (System.IO.File.Exists(path + "Color_FDOTPDF.pltcfg"))
                    {
                        colorPlotterFound = true;
                        colorPlotConfigFilename = path + "Color_FDOTPDF.pltcfg";
                    }
                    if (System.IO.File.Exists(path + "FDOTPDF.pltcfg"))
                    {
                        blackAndWhitePlotterFound = true;
                        blackAndWhitePlotConfigFilename = path + "FDOTPDF.pltcfg";
                    }
                }

                // Only the driver needed for the chosen mode must exist. When it is missing, the
                // message quotes the fixed fallback path and the method stops.
                if (plotColor && !colorPlotterFound)
                {
                    MessageBox.Show("Color plot driver: " + colorPlotConfigFilename + "not found");
                }
                else if (!plotColor && !blackAndWhitePlotterFound)
                {
                    MessageBox.Show("Black & White plot driver: " + blackAndWhitePlotConfigFilename + "not found");
                }
                else
                {
                    doIt = true;
                }

                if (doIt)
                {
                    Cursor.Current = Cursors.WaitCursor;

                    SaveFileDialog dlg = new SaveFileDialog();
                    dlg.InitialDirectory = plotfolder;
                    dlg.Filter = "Plot Set|*.pset";
                    dlg.Title = "Save Plot Set";

                    if (DialogResult.OK == dlg.ShowDialog())
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        List<string> previousDgns = new List<string>();

                        // All print objects come from the local print manager. The style, printer
                        // and print set below must agree on color mode for consistent output.
                        PrintManager printMgr = (PrintManager)PrintManagerProxy.GetLocalPrintManager();

                        List<IPrintDefinition> definitions = new List<IPrintDefinition>();

                        IPrintStyleManager printStyleManager = printMgr.CreatePrintStyleManager();

                        IPrintStyle printStyle = printStyleManager.GetPrintStyleByName("PELTELIN PDF");

                        IPrinter printer = printMgr.CreatePrinter();

                        // Color mode swaps both the print style and the driver configuration, so
                        // the two stay paired.
                        if (plotColor)
                        {
                            printStyle = printStyleManager.GetPrintStyleByName("PELTELIN PDF (Color)");
                            printer.InitializeFromPltcfgFile(new FileSpec(colorPlotConfigFilename));
                        }
                        else
                        {
                            printer.InitializeFromPltcfgFile(new FileSpec(blackAndWhitePlotConfigFilename));
                        }

                        // Definitions are named by file name, and their output files by model
                        // name, through the standard expressions set here.
                        IPrintSet printSet = printMgr.CreatePrintSet();
                        printSet.InitializeFromPrinter(printer);
                        printSet.Name = "WorksetPrint";
                        printSet.OutputFileNameExpression = new OutputFileNameExpression(StandardOutputFileNameExpression.ModelName);
                        printSet.PrintDefNameExpression = new PrintDefNameExpression(StandardPrintDefNameExpression.FileName);
                        printSet.ApplyPrintStyle(printStyle);

                        int index = 1;
                        // For each record, print definitions are created for every printable model
                        // of its file. Several records from the same file therefore add that
                        // file's definitions more than once. The selection step below picks from
                        // this list.
                        foreach (SheetInfo info in sheetInfos)
                        {
                            string progressInfo = "Creating sheet definition " + index.ToString() + " of " + sheetInfos.Count.ToString() + " Current file: " + info.shortFilename;
                            MessageCenter.Instance.ShowMessage(MessageType.ProgressInformation, progressInfo, progressInfo, MessageAlert.None);

                            index++;

                            // Opened read-only only to build a FileSpec for
                            // CreatePrintDefinitions, then released at the end of each pass.
                            DgnDocument ddoc = DgnDocument.CreateForLocalFile(info.fileName);
                            DgnFileOwner thisFileOwner = DgnFile.Create(ddoc, DgnFileOpenMode.ReadOnly);
                            StatusInt thisRetCode = (StatusInt)(-1);
                            thisFileOwner.DgnFile.LoadDgnFile(out thisRetCode);
                            DgnFile thisDgnFile = thisFileOwner.DgnFile;

                            FileSpec fileSpec = new FileSpec(ddoc);
                            IPrintDefinition[] printDefs = null;
                            if (!previousDgns.Contains(info.fileName))
                            {
                                printDefs = printSet.CreatePrintDefinitions(fileSpec, printStyle);
                            }

                            if (printDefs != null)
                            {
                                foreach (IPrintDefinition pd in printDefs)
                                {
                                    definitions.Add(pd);
                                }
                            }

                            thisDgnFile.Release();
                        }

                        List<IPrintDefinition> definitionsFound = new List<IPrintDefinition>();

                        // One definition is chosen per record, in record order, which sets the
                        // page order of the set. Records with no match are left out without a
                        // message.
                        foreach (SheetInfo info in sheetInfos)
                        {
                            IPrintDefinition thisDef = GetPrintDefinitionForSheetInfo(info, definitions, printer);
                            if (thisDef != null)
                            {
                                definitionsFound.Add(thisDef);
                            }
                        }

                        if (definitionsFound != null && definitionsFound.Count > 0)
                        {
                            printSet.Items.AddRange(definitionsFound.ToArray());

                            PublishingParams publishingParams = new PublishingParams();
                            // Publishing needs a printer that can print a whole set. Otherwise
                            // only the .pset file below is written.
                            if (printer.SupportsPrintAsSet)
                            {
                                publishingParams.OutputFspec = new FileSpec(dlg.FileName);

                                printSet.Publish(publishingParams);
                            }
                        }

                        // The .pset is written even when no definitions were found, so an empty
                        // set file can result.
                        FileSpec psetSpec = new FileSpec(dlg.FileName);
                        printSet.WritePrintSetFile(psetSpec, false);
                        printSet.Close();

                        // The printer is released only on this success path. An exception before
                        // here skips the release.
                        printer.Release();

                        MessageBox.Show("PSet Created");
                        MessageCenter.Instance.ShowMessage(MessageType.ProgressInformation, "PSet file created", "PSet file created", MessageAlert.None);
                        Cursor.Current = Cursors.Default;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Exception encountered creating plot set\r\r" + ex.Message);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Returns the first definition whose source file and master model equal the record's,
        /// after setting its paper form from GetSheetSize, maximizing it and turning rasterizing
        /// off. Both comparisons are exact and case-sensitive, unlike the ignore-case path checks
        /// elsewhere. Returns null when nothing matches. Each definition is cast to
        /// CadPrintDefinition, which throws for any other kind.
        /// </summary>
        public static IPrintDefinition GetPrintDefinitionForSheetInfo(SheetInfo sheetInfo, List<IPrintDefinition> printDefinitions, IPrinter printer)
        {
            IPrintDefinition returnPD = null;

            foreach (IPrintDefinition printDef in printDefinitions)
            {
                CadPrintDefinition cadPD = (CadPrintDefinition)printDef;

                if (printDef.SourceFspec.DisplayFullName == sheetInfo.fileName && cadPD.MasterModelName == sheetInfo.modelName)
                {
                    string sheetSize = GetSheetSize(sheetInfo);
                    IPrinterForm sheetForm = printer.FindFormByName(sheetSize);
                    // The form must be set before Maximize, so the plot fills the chosen paper
                    // size.
                    cadPD.PrinterForm = sheetForm;

                    cadPD.Maximize();
                    cadPD.IsRasterized = false;

                    return printDef;
                }
            }

            return returnPD;
        }

        /// <summary>
        /// Publishes one file's models to a single PDF through a print set. It uses a fixed driver
        /// configuration path regardless of plotColor; only the print style follows the color flag.
        /// Every definition in the set gets the size and form of this one record, so other models
        /// in the same file are printed at that size too.
        /// </summary>
        public static void PrintSingleSheet(SheetInfo sheetInfo, bool plotColor)
        {
            PrintManager printMgr = (PrintManager)PrintManagerProxy.GetLocalPrintManager();

            DgnDocument ddoc = DgnDocument.CreateForLocalFile(sheetInfo.fileName);
            DgnFileOwner thisFileOwner = DgnFile.Create(ddoc, DgnFileOpenMode.ReadOnly);
            StatusInt thisRetCode = (StatusInt)(-1);
            thisFileOwner.DgnFile.LoadDgnFile(out thisRetCode);
            DgnFile thisDgnFile = thisFileOwner.DgnFile;

            FileSpec fileSpec = new FileSpec(ddoc);

            IPrintStyleManager printStyleManager = printMgr.CreatePrintStyleManager();

            IPrintStyle printStyle = printStyleManager.GetPrintStyleByName("PELTELIN PDF");
            if (plotColor)
            {
                printStyle = printStyleManager.GetPrintStyleByName("PELTELIN PDF (Color)");
            }

            IPrinter printer = printMgr.CreatePrinter();
            printer.InitializeFromPltcfgFile(new FileSpec(@"C:\PELTELINConnect10.12\Organization-Civil\PELTELIN\Plotting\FDOTPDF.pltcfg"));


            IPrintSet printSet = printMgr.CreatePrintSet();
            printSet.InitializeFromPrinter(printer);
            printSet.Name = "WorksetPrint";
            printSet.OutputFileNameExpression = new OutputFileNameExpression(StandardOutputFileNameExpression.ModelName);
            printSet.PrintDefNameExpression = new PrintDefNameExpression(StandardPrintDefNameExpression.FileName);
            printSet.ApplyPrintStyle(printStyle);


            // Definitions are created for every printable model in the file, not only sheetInfo's
            // model.
            IPrintDefinition[] printDefs = printSet.CreatePrintDefinitions(fileSpec, printStyle);
            printSet.Items.AddRange(printDefs);

            IList<IPrintDefinition> printDefLists = printSet.GetPrintDefinitionList(null, true);
            foreach (IPrintDefinition printDef in printSet.GetPrintDefinitionList(null, true))
            {
                CadPrintDefinition cadPD = (CadPrintDefinition)printDef;

                string sheetSize = GetSheetSize(sheetInfo);
                IPrinterForm sheetForm = printer.FindFormByName(sheetSize);
                cadPD.PrinterForm = sheetForm;

                // The size is set to 36 by 24, then Maximize fits the plot to the chosen form.
                cadPD.SizeX = 36;
                cadPD.SizeY = 24;
                cadPD.Maximize();
                cadPD.IsRasterized = false;
            }

            IPrinter thisPrinter = printSet.Printer;
            PublishingParams publishingParams = new PublishingParams();
            if (thisPrinter.SupportsPrintAsSet)
            {
                // The PDF name appends to the full DGN name. Example: C:\p\a.dgn gives
                // C:\p\a.dgn.pdf.
                publishingParams.OutputFspec = new FileSpec(sheetInfo.fileName + ".pdf");

                printSet.Publish(publishingParams);
            }

            thisDgnFile.Release();
        }

        /// <summary>
        /// Maps the record's sheet size to a paper form name. Width and height are each rounded up
        /// first, so 35.2 by 23.9 counts as 36 by 24 and gives "24X36". Only landscape sizes are
        /// recognised: 24 wide by 36 high, or any size not listed, falls back to "11X17".
        /// </summary>
        public static string GetSheetSize(SheetInfo sheetInfo)
        {
            string sheetSize = "11X17";
            int width = (int)Math.Ceiling(sheetInfo.sheetWidth);
            int height = (int)Math.Ceiling(sheetInfo.sheetHeight);
            if (width == 36 && height == 24)
            {
                sheetSize = "24X36";
            }
            else if (width == 48 && height == 36)
            {
                sheetSize = "36X48";
            }
            else if (width == 72 && height == 36)
            {
                sheetSize = "36X72";
            }
            return sheetSize;
        }

        /// <summary>
        /// Appends every page of each record's plotFilename to a new PDF at pdfFilename in list
        /// order, closes it, deletes all the source PDFs and opens the result. Every record must
        /// have a readable plotFilename. A missing one throws from PdfReader before any file is
        /// deleted, and the output document is left unclosed.
        /// </summary>
        public static void MergePDFFiles(List<SheetInfo> sheetInfos, string pdfFilename)
        {
            //MERGING
            iText.Kernel.Pdf.PdfWriter writer = new iText.Kernel.Pdf.PdfWriter(pdfFilename);
            iText.Kernel.Pdf.PdfDocument pdfDocument = new iText.Kernel.Pdf.PdfDocument(writer);
            iText.Kernel.Utils.PdfMerger merger = new iText.Kernel.Utils.PdfMerger(pdfDocument);

            foreach (SheetInfo info in sheetInfos)
            {
                // The using block closes each source document after its pages are copied, before
                // the next one is opened.
                using (iText.Kernel.Pdf.PdfDocument doc = new iText.Kernel.Pdf.PdfDocument(new iText.Kernel.Pdf.PdfReader(info.plotFilename)))
                {
                    merger.Merge(doc, 1, doc.GetNumberOfPages());
                }
            }
            // Closing the target document also finishes the writer and completes the output file,
            // so it must come before the source files are deleted.
            pdfDocument.Close();

            //DELETE TEMP FILES
            foreach (SheetInfo info in sheetInfos)
            {
                // Deletion runs only after a successful merge, so the temporary PDFs are kept if
                // merging fails.
                File.Delete(info.plotFilename);
            }
            MessageBox.Show("Plotting Complete");

            if (File.Exists(pdfFilename))
                Process.Start(pdfFilename);
        }

        /// <summary>
        /// Exports the records to an .xlsx chosen by the user, under the worksheet name "Sheets"
        /// that LoadSheetList reads back. The dialog starts in a _meta_info subfolder if one
        /// exists, else in eng_data, else in folderName. Export errors are shown in a message box,
        /// and nothing is returned.
        /// </summary>
        public static void SaveSheetList(List<SheetInfo> sheetInfos, string folderName)
        {
            try
            {
                string initialDirectory = folderName;
                if (Directory.Exists(folderName + "\\_meta_info"))
                {
                    initialDirectory = folderName + "\\_meta_info";
                }
                else if (Directory.Exists(folderName + "\\eng_data"))
                {
                    initialDirectory = folderName + "\\eng_data";
                }

                var fileDialog = new SaveFileDialog();
                fileDialog.InitialDirectory = initialDirectory;
                fileDialog.RestoreDirectory = true;
                fileDialog.FileName = "SheetInfo.xlsx";
                fileDialog.OverwritePrompt = true;
                fileDialog.Filter = "Excel files (*.xlsx)|*.xlsx";
                if (fileDialog.ShowDialog() == DialogResult.OK)
                {
                    // The success flag is not checked, so the "Saved" message appears whatever
                    // ExportExcel reports.
                    bool success = ExcelUtilities.ExportExcel(sheetInfos, fileDialog.FileName, "Sheets");

                    MessageBox.Show(fileDialog.FileName + " Saved");
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Exception Saving File list\r\n" + ex.Message);
            }
        }

        /// <summary>
        /// Imports records from an Excel list and rebuilds each full path as the list's folder
        /// joined with shortFilename. Records whose file or model cannot be found are left out and
        /// reported in processErrors. Only records that pass both checks are returned, each with
        /// fileName reset to the rebuilt absolute path.
        /// </summary>
        public static List<SheetInfo> LoadSheetList(string infoFilename, out List<ProcessError> processErrors)
        {
            List<SheetInfo> allSheetInfos = new List<SheetInfo>();
            List<SheetInfo> returnInfos = new List<SheetInfo>();
            processErrors = new List<ProcessError>();

            if (File.Exists(infoFilename))
            {
                FileInfo fInfo = new FileInfo(infoFilename);

                string folderPath = fInfo.DirectoryName; //This is the folder that the xlsx is in, if it is in _meta_info or eng_data we need to remove the obsolete to recompose the dgn names for each sheet
                // Every "_meta_info" and "eng_data" in the folder path is removed, ignoring case.
                // Example: C:\proj\_meta_info becomes C:\proj\, so the list is read relative to
                // the project folder rather than the subfolder that holds it.
                folderPath = Regex.Replace(folderPath, "_meta_info", "", RegexOptions.IgnoreCase);
                folderPath = Regex.Replace(folderPath, "eng_data", "", RegexOptions.IgnoreCase);

                allSheetInfos = ExcelUtilities.ImportExcel<SheetInfo>(infoFilename, "Sheets");

                foreach (SheetInfo info in allSheetInfos)
                {
                    // Plain concatenation. Example: "C:\proj\" plus "\dgn\a.dgn" gives
                    // "C:\proj\\dgn\a.dgn".
                    if (File.Exists(folderPath + info.shortFilename))
                    {
                        // ModelExistsInFile opens the file read-only for program use, so
                        // validating a long list opens and closes each file once per record.
                        if (ModelExistsInFile(folderPath + info.shortFilename, info.modelName) == true)
                        {
                            info.fileName = Path.GetFullPath(folderPath + info.shortFilename);
                            returnInfos.Add(info);
                        }
                        else
                        {
                            ProcessError processError = new ProcessError();
                            processError.fileName = folderPath + info.shortFilename;
                            processError.errorMessage = "Model does not exist";
                            processError.modelName = info.modelName;
                            processErrors.Add(processError);
                        }
                    }
                    else
                    {
                        ProcessError processError = new ProcessError();
                        processError.fileName = folderPath + info.shortFilename;
                        processError.errorMessage = "File does not exist";
                        processError.modelName = info.modelName;
                        processErrors.Add(processError);
                    }
                }
            }

            return returnInfos;
        }

        /// <summary>
        /// Returns true when the file exists and has a model whose name matches modelName, ignoring
        /// case. It opens non-active files read-only for program use and closes them again. A
        /// missing file or any exception gives false.
        /// </summary>
        public static bool ModelExistsInFile(string dgnFilename, string modelName)
        {
            bool returnValue = false;

            if (File.Exists(dgnFilename))
            {
                Bentley.Interop.MicroStationDGN.Application app = Utilities.ComApp;
                // As in LoadFolderSheetInformation, false means the file was opened here and is
                // closed below.
                bool closeFile = true;
                try
                {
                    Bentley.Interop.MicroStationDGN.DesignFile dgnFile = app.ActiveDesignFile;
                    if (dgnFilename.ToLower() != Session.Instance.GetActiveDgnFile().GetFileName().ToLower())
                    {
                        dgnFile = app.OpenDesignFileForProgram(dgnFilename, true);
                        closeFile = false;
                    }
                    else
                    {
                        closeFile = true;
                    }

                    foreach (Bentley.Interop.MicroStationDGN.ModelReference dgnModel in dgnFile.Models)
                    {
                        // Models of every type count, not only sheet models.
                        if (dgnModel.Name.ToLower() == modelName.ToLower())
                        {
                            returnValue = true;
                            break;
                        }
                    }

                    if (!closeFile)
                    {
                        dgnFile.Close();
                    }
                }
                catch (Exception)
                {
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Returns true when an item-type instance with the given display label, compared ignoring
        /// case, exists in any schema whose lowercased name contains a fixed token. It stops at the
        /// first match. Matching is on DisplayLabel, not on the class Name that
        /// LoadSingleSheetInfoWorking uses.
        /// </summary>
        private static bool DoesPELTELINSheetInfoItemTypeExist(string itemTypeName)
        {
            List<string> schemaNames = ItemTypes.GetCustomSchemasNamesForModel();

            foreach (string schemaName in schemaNames)
            {
                if (schemaName.ToLower().Contains("fdotsheetinfo")) //PELTELIN.ProjectInfo, PELTELIN.BridgeInfo, PELTELIN.ProfessionalInfo...
                {
                    List<Bentley.DgnPlatformNET.DgnEC.IDgnECInstance> schemaInstances = ItemTypes.GetItemTypeInstances(schemaName, true);
                    foreach (Bentley.DgnPlatformNET.DgnEC.IDgnECInstance instance in schemaInstances)
                    {
                        if (instance.ClassDefinition.DisplayLabel.ToLower() == itemTypeName.ToLower())
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Builds a SheetInfo from the active model. Header values come from its sheet definition.
        /// Title-block values come from the model's EC properties, matched by lowercased access
        /// string and read as their XML string form. Only the project, professional, company, note,
        /// bridge number and four name fields are read. Dates, project descriptions and sheet
        /// titles keep their "" defaults.
        /// </summary>
        public static SheetInfo GetModelItemTypes()
        {
            SheetInfo sheetInfo = new SheetInfo();

            BE.Application app = Utilities.ComApp;
            BE.DesignFile dgnFile = app.ActiveDesignFile;
            BE.ModelReference dgnModel = app.ActiveModelReference;
            BE.SheetDefinition sheetDef = dgnModel.GetSheetDefinition();
            double masterUnits = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            sheetInfo.fileName = dgnModel.DesignFile.FullName;
            sheetInfo.modelDescription = dgnModel.Description;
            sheetInfo.modelName = dgnModel.Name;
            sheetInfo.sheetFormName = sheetDef.FormName;

            sheetInfo.sheetWidth = sheetDef.Width / masterUnits * 12;
            sheetInfo.sheetHeight = sheetDef.Height / masterUnits * 12;

            sheetInfo.sheetSequence = (int)sheetDef.SheetNumber;
            sheetInfo.sheetNumber = sheetDef.SheetName;

            // The IncludeUnsupported flag asks the manager to include instances it would otherwise
            // skip, so custom item types are returned.
            Bentley.DgnPlatformNET.DgnEC.DgnECInstanceCollection dgnECInstanceCollection = Bentley.DgnPlatformNET.DgnEC.DgnECManager.Manager.GetModelProperties(Session.Instance.GetActiveDgnModel(), Bentley.DgnPlatformNET.DgnEC.ECQueryProcessFlags.IncludeUnsupported);
            foreach (Bentley.DgnPlatformNET.DgnEC.IDgnECInstance dgnECInstance in dgnECInstanceCollection)
            {
                foreach (IECPropertyValue dgnECPropValue in dgnECInstance)
                {
                    // A failure on one property value is ignored, and the loop moves to the next
                    // value.
                    try
                    {
                        // Values with a null access string or null XML value are skipped, so the
                        // field keeps its previous or default value.
                        if (dgnECPropValue.AccessString != null && dgnECPropValue.XmlStringValue != null)
                        {
                            if (dgnECPropValue.AccessString.ToLower() == "financial_project_id") sheetInfo.fpidNumber = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "county_top") sheetInfo.topCounty = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "county_middle") sheetInfo.middleCounty = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "county_bottom") sheetInfo.bottomCounty = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "road_number") sheetInfo.roadNumber = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "roadwayid") sheetInfo.roadwayID = dgnECPropValue.XmlStringValue;

                            if (dgnECPropValue.AccessString.ToLower() == "professional_name") sheetInfo.peName = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "professional_type") sheetInfo.peType = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "license_number") sheetInfo.peLicenseNumber = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "company_name") sheetInfo.companyName = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "company_street") sheetInfo.companyStreet = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "company_city") sheetInfo.companyCity = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "company_state") sheetInfo.companyState = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "company_zip") sheetInfo.companyZip = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "company_phone") sheetInfo.companyPhone = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "company_fax") sheetInfo.companyFax = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "fac_note") sheetInfo.facNote = dgnECPropValue.XmlStringValue;

                            if (dgnECPropValue.AccessString.ToLower() == "bridge_number") sheetInfo.bridgeNumber = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "drawn_by") sheetInfo.drawnBy = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "drawing_checked_by") sheetInfo.drawnCheckedBy = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "designed_by") sheetInfo.designedBy = dgnECPropValue.XmlStringValue;
                            if (dgnECPropValue.AccessString.ToLower() == "design_checked_by") sheetInfo.designCheckedBy = dgnECPropValue.XmlStringValue;

                        }
                    }
                    catch { }
                }
            }

            return sheetInfo;
        }

        /// <summary>
        /// Edit command for the active model. It refuses non-sheet models, loads the sheet with
        /// LoadSingleSheetInfo and shows FormSingleSheet. On OK, the form's record is written with
        /// UpdateSheet and fields are refreshed. The write happens only when at least one of the
        /// three item types exists, so OK on a sheet without them changes nothing and gives no
        /// message.
        /// </summary>
        public static void EditSheet()
        {
            if (Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.Type == Bentley.Interop.MicroStationDGN.MsdModelType.MsdModelTypeSheet)
            {
                bool projectInfoExists = DoesPELTELINSheetInfoItemTypeExist("ProjectInfo");
                bool professionalInfoExists = DoesPELTELINSheetInfoItemTypeExist("ProfessionalInfo");
                bool bridgInfoExists = DoesPELTELINSheetInfoItemTypeExist("BridgeInfo");

                // An empty folderPath leaves shortFilename as "", which the form does not need.
                SheetInfo info = LoadSingleSheetInfo(Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile, Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference, "");
                FormSingleSheet frmSingleSheet = new FormSingleSheet(info, projectInfoExists, professionalInfoExists, bridgInfoExists);
                if (DialogResult.OK == frmSingleSheet.ShowDialog())
                {
                    if (projectInfoExists || professionalInfoExists || bridgInfoExists)
                    {
                        UpdateSheet(frmSingleSheet.SheetInfoOut, Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference);
                        // Refreshes fields so text bound to the item properties shows the new
                        // values. The file is not saved here.
                        Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendKeyin("field update all");
                    }
                }
            }
            else
            {
                MessageBox.Show("Current model is not a sheet model", "Incorrect Model Type");
            }
        }

        /// <summary>
        /// Returns the counties ordered by Name using SortedList's default string comparison. Add
        /// throws ArgumentException on a duplicate name, so two counties with the same name stop
        /// the whole call.
        /// </summary>
        public static List<CountyData> GetCountiesSortedByName()
        {
            List<CountyData> sortedData = new List<CountyData>();

            List<CountyData> counties = Counties.GetCounties();
            SortedList<string, CountyData> sortedlist = new SortedList<string, CountyData>();

            foreach (CountyData dat in counties)
            {
                sortedlist.Add(dat.Name, dat);
            }

            foreach (KeyValuePair<string, CountyData> dat in sortedlist)
            {
                sortedData.Add(dat.Value);
            }

            return sortedData;
        }

        /// <summary>
        /// The order here is the order callers receive. Each entry after "N/A" has a matching case
        /// in GetFACNoteForProfessional; "N/A" falls to its default and gets "".
        /// </summary>
        public static List<string> GetProfessionalTypes()
        {
            List<string> professionalTypes = new List<string> { "N/A", 
                                                                "Registered Architect",
                                                                "Geologist of Record",
                                                                "Landscape Architect",
                                                                "Engineer of Record",
                                                                "Professional Surveyor and Mapper",
                                                                "Registered Surveyor and Mapper",
                                                                "Registered Land Surveyor"};
            return professionalTypes;
        }

        /// <summary>
        /// The Professionals.xlsx location is taken from the first source present: the saved user
        /// setting, then the PELTELIN_PlanSetManager folder, then a fixed path under the workspaces
        /// root. A missing file gives an empty list. Read errors are shown and also give an empty
        /// list.
        /// </summary>
        public static List<ProfessionalInfo> LoadProfessionals()
        {
            List<ProfessionalInfo> professionals = new List<ProfessionalInfo>();

            string filename = "";
            string rootDiskPath = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("_USTN_WORKSPACESROOT");

            // The saved user setting wins whenever it is non-empty, even if that file no longer
            // exists. In that case the file check below fails and the list is empty.
            if (!string.IsNullOrEmpty(global::SheetInfo.Properties.Settings.Default.ProfessionalFilePath))
            {
                filename = global::SheetInfo.Properties.Settings.Default.ProfessionalFilePath;
            }
            else if (Bentley.DgnPlatformNET.ConfigurationManager.IsVariableDefined("PELTELIN_PlanSetManager"))
            {
                string planSetManagerLocation = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("PELTELIN_PlanSetManager");
                filename = planSetManagerLocation + @"\Professionals.xlsx";
            }
            else if (!string.IsNullOrEmpty(rootDiskPath))
            {
                filename = rootDiskPath + @"\PELTELIN\Standards\Data\Professionals.xlsx";
            }

            try
            {
                if (File.Exists(filename))
                {
                    // Rows are read from the worksheet named "Professionals". The import fills
                    // ProfessionalInfo objects from that sheet.
                    professionals = ExcelUtilities.ImportExcel<ProfessionalInfo>(filename, "Professionals");
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Exception Encountered: \r\n" + ex.Message);
            }

            return professionals;
        }

        /// <summary>
        /// Returns the fixed note text for a professional type, matched ignoring case through
        /// ToLower. The three surveyor and mapper types share one note. Unknown types give "". A
        /// null argument throws NullReferenceException at ToLower.
        /// </summary>
        public static string GetFACNoteForProfessional(string professionalType)
        {
            switch (professionalType.ToLower())
            {
                case "registered architect":
                    return "THE OFFICIAL RECORD OF THIS SHEET IS THE ELECTRONIC FILE DIGITALLY SIGNED AND SEALED UNDER RULE 61G1-16.005, F.A.C.";
                case "geologist of record":
                    return "THE OFFICIAL RECORD OF THIS SHEET IS THE ELECTRONIC FILE DIGITALLY SIGNED AND SEALED UNDER RULE 61G16-2.005, F.A.C.";
                case "landscape architect":
                    return "THE OFFICIAL RECORD OF THIS SHEET IS THE ELECTRONIC FILE DIGITALLY SIGNED AND SEALED UNDER RULE 61G10-11.011, F.A.C.";
                case "engineer of record":
                    return "THE OFFICIAL RECORD OF THIS SHEET IS THE ELECTRONIC FILE DIGITALLY SIGNED AND SEALED UNDER RULE 61G15-23.004, F.A.C.";
                case "professional surveyor and mapper":
                case "registered surveyor and mapper":
                case "registered land surveyor":
                    return "THE OFFICIAL RECORD OF THIS SHEET IS THE ELECTRONIC FILE DIGITALLY SIGNED AND SEALED UNDER RULE 5J-17.062, F.A.C.";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Lets the user pick a Professionals workbook and saves the path in the user settings,
        /// where LoadProfessionals gives it first priority. Cancelling leaves the stored path
        /// unchanged.
        /// </summary>
        public static void SetProfessionalFilePath()
        {
            OpenFileDialog txtFile = new OpenFileDialog();
            txtFile.FileName = "Professionals.xlsx";
            txtFile.Filter = "xlsx|*.xlsx";
            txtFile.Title = "Set Professionals file";
            if (DialogResult.OK == txtFile.ShowDialog())
            {
                global::SheetInfo.Properties.Settings.Default.ProfessionalFilePath = txtFile.FileName;
                // Save persists the setting for later sessions. Without it the new path would last
                // only for this run.
                global::SheetInfo.Properties.Settings.Default.Save();
            }
        }

        /// <summary>
        /// Returns the stored path as is. It is empty when none was set or after
        /// ClearProfessionalFilePath.
        /// </summary>
        public static string GetProfessionalFilePath()
        {
            return global::SheetInfo.Properties.Settings.Default.ProfessionalFilePath;
        }

        public static void ClearProfessionalFilePath()
        {
            // An empty setting makes LoadProfessionals fall back to the configuration-variable and
            // workspace-root locations.
            global::SheetInfo.Properties.Settings.Default.ProfessionalFilePath = string.Empty;
            global::SheetInfo.Properties.Settings.Default.Save();
        }
    }
}
