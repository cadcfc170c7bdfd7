/*
 * Writes project and per-sheet values into AutoCAD sheet set (.dst) files through the Sheet Set
 * Manager COM interop. Each update and save method follows the same order. It opens a sheet set
 * database with an AcSmSheetSetMgr, locks it with LockDatabase and edits it. It then unlocks it
 * with UnlockDatabase, whose true argument commits the edits, and closes it. The two instance
 * methods copy project-level values (financial ID, counties, manager, description, road numbers)
 * into sheet set custom properties and point new sheets at a Data folder. The static save methods
 * take an ECSO_ProjectData and either move sheets between subsets or rewrite the number, name,
 * title, description and custom properties of sheets marked NeedsSaving.
 */
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using PELTELIN.CADD.Common.Xml;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Reports.Core;
using PELTELIN.CADD.Civil3D.Core;
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Holds no fields; every method works only on the database it opens or is given, so instances
    /// carry nothing between calls.
    /// </summary>
    public class SheetSetDataUpdater
    {
        /// <summary>
        /// Returns true only when the file exists and every step succeeds. A missing file returns
        /// false without opening anything. Any exception inside the edit path, including a null
        /// Locations.Location or StateRoads.StateRoad collection, is caught: the database is
        /// unlocked and closed and the method returns false.
        /// </summary>
        public bool UpdateSheetSetMasterTemplate(string sheetSetFileName, ProjectPropertiesXmlData projectPropertiesXmlData)
        {
            // Determine if sheet set file exist
            string sheetSetFilePath = Path.GetDirectoryName(sheetSetFileName);
            string sheetSetFileNameOnly = Path.GetFileName(sheetSetFileName);
            string sheetSetNameOnly = Path.GetFileNameWithoutExtension(sheetSetFileName);
            if (File.Exists(sheetSetFileName))
            {
                // These instances are replaced by the results of OpenDatabase and GetSheetSet.
                // sheetDb is declared outside the try so the catch can still unlock and close it.
                AcSmSheetSetMgr sheetSetMgr = new AcSmSheetSetMgr();
                AcSmDatabase sheetDb = new AcSmDatabase();
                AcSmSheetSet oSheetSet = new AcSmSheetSet();
                try
                {
                    // Open the AutoCAD SheetSet Database
                    string sheetSetFolderPath = sheetSetFilePath.Substring(0, sheetSetFilePath.LastIndexOf("\\"));
                    // The folder path computed just above is the parent of the folder holding the
                    // .dst. For C:\Proj\Sheets\Plan.dst the directory is C:\Proj\Sheets, and
                    // cutting at its last backslash gives C:\Proj, so new sheets go to
                    // C:\Proj\Data. A directory with no backslash makes Substring throw, and the
                    // catch turns that into false.
                    sheetDb = sheetSetMgr.OpenDatabase(sheetSetFileName, false);
                    oSheetSet = (AcSmSheetSet)sheetDb.GetSheetSet();
                    // Locking comes after the sheet set is fetched and before any Set call, since
                    // every edit below is made under this lock.
                    LockDatabase(sheetDb);

                    //Set the new sheet data location to be the data folder
                    string newSheetDataLocation = sheetSetFolderPath + "\\Data";
                    IAcSmFileReference acsmFileReference = ((AcSmSheetSet)(sheetDb).GetSheetSet()).GetNewSheetLocation();
                    // Only the file name of the existing reference changes. The reference is then
                    // handed back through SetNewSheetLocation so the sheet set stores it.
                    acsmFileReference.SetFileName(newSheetDataLocation);
                    ((AcSmSheetSet)(sheetDb).GetSheetSet()).SetNewSheetLocation(acsmFileReference);

                    // Assign Sheet Set Properties
                    IAcSmEnumProperty pEntrySSProp = oSheetSet.GetCustomPropertyBag().GetPropertyEnumerator();
                    string fieldName = "";
                    AcSmCustomPropertyValue acSmSSPropValue = null;
                    // Next fills both out parameters. A null value marks the end, so an empty
                    // property bag skips the loop entirely.
                    pEntrySSProp.Next(out fieldName, out acSmSSPropValue);
                    // Read once so the CountyN cases can check that location N exists; with two
                    // locations, County3 and CountyNumber3 keep whatever value they already had.
                    int locationCount = projectPropertiesXmlData.Locations.Location.Count;

                    while (acSmSSPropValue != null)
                    {
                        // Only properties flagged CUSTOM_SHEET_PROP are written; a property with
                        // any other flag keeps its value even if its name matches a case below.
                        if (acSmSSPropValue.GetFlags() == PropertyFlags.CUSTOM_SHEET_PROP)
                        {
                            // Names match exactly and case-sensitively; any property name not
                            // listed here, such as FPID2, is left as it is.
                            switch (fieldName)
                            {
                                case "FPID1":
                                    acSmSSPropValue.SetValue(projectPropertiesXmlData.GetFinancialIdentificationNumber());
                                    break;

                                case "CountyNumber1":
                                    // Index 0 is read only when at least one location exists, so
                                    // an empty location list leaves every county property
                                    // untouched.
                                    if (locationCount >= 1)
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[0].CountyCode);
                                    break;

                                case "CountyNumber2":
                                    if (locationCount >= 2)
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[1].CountyCode);
                                    break;

                                case "CountyNumber3":
                                    if (locationCount >= 3)
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[2].CountyCode);
                                    break;

                                case "County1":
                                    if (locationCount >= 1)
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[0].CountyName);
                                    break;

                                case "County2":
                                    if (locationCount >= 2)
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[1].CountyName);
                                    break;

                                case "County3":
                                    if (locationCount >= 3)
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[2].CountyName);
                                    break;

                                case "PELTELINProjectManager":
                                    acSmSSPropValue.SetValue(projectPropertiesXmlData.ProjectManager);
                                    break;

                                case "ProjectDescription":
                                    acSmSSPropValue.SetValue(projectPropertiesXmlData.ProjectDescription);
                                    break;

                                case "RoadNumber":
                                    // Built from every state road in list order, with ", "
                                    // appended after each number.
                                    string roadNumbers = "";
                                    foreach (ProjectPropertiesXmlData.StateRoadXmlData roadData in projectPropertiesXmlData.StateRoads.StateRoad)
                                        roadNumbers += roadData.StateRoadNumber + ", ";
                                    // Roads 9 and 95 build "9, 95, " and trimming gives "9, 95".
                                    // With no roads the value written is an empty string. TrimEnd
                                    // strips every trailing comma and space, including any at the
                                    // end of the last road number itself.
                                    roadNumbers = roadNumbers.TrimEnd(',', ' ');
                                    acSmSSPropValue.SetValue(roadNumbers);
                                    break;
                            }
                        }
                        // The enumerator advances at the end of every pass, matched or not;
                        // without this call the same property would be seen forever.
                        pEntrySSProp.Next(out fieldName, out acSmSSPropValue);
                    }

                    //Keep the new sheet location at the data folder
                    IAcSmFileReference acsmTmpFileReference = oSheetSet.GetNewSheetLocation();
                    // The Data location is written again after the property edits, using the same
                    // path as before.
                    acsmTmpFileReference.SetFileName(newSheetDataLocation);
                    oSheetSet.SetNewSheetLocation(acsmTmpFileReference);
                    // Sheets created later in this sheet set will not ask the user to pick a
                    // drawing template.
                    oSheetSet.SetPromptForDwt(false);

                    // Unlocking happens before Close so UnlockDatabase can commit the edits while
                    // the database is still open.
                    UnlockDatabase(sheetDb);
                    sheetSetMgr.Close(sheetDb);
                }
                catch (Exception ex)
                {
                    // Every failure in the edit path ends here and the caller only sees false.
                    // Because UnlockDatabase commits, properties set before the failure keep their
                    // new values.
                    string test = ex.Message;
                    UnlockDatabase(sheetDb);
                    sheetSetMgr.Close(sheetDb);
                    return false;
                }
            }
            else
            {
                // A missing file returns false before any database is opened or locked.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Applies the same edits as UpdateSheetSetMasterTemplate to each file in array order. The
        /// first missing file or first failure returns false at once, so later files are not
        /// processed and earlier ones keep their changes. True means every file was updated; an
        /// empty array returns true.
        /// </summary>
        public bool UpdateDefaultSheetSets(string[] sheetSetFileNames, ProjectPropertiesXmlData projectPropertiesXmlData)
        {
            foreach (string sheetSetFileName in sheetSetFileNames)
            {
                // Determine if sheet set file exist
                string sheetSetFilePath = Path.GetDirectoryName(sheetSetFileName);
                string sheetSetFileNameOnly = Path.GetFileName(sheetSetFileName);
                string sheetSetNameOnly = Path.GetFileNameWithoutExtension(sheetSetFileName);
                if (File.Exists(sheetSetFileName))
                {
                    AcSmSheetSetMgr sheetSetMgr = new AcSmSheetSetMgr();
                    AcSmDatabase sheetDb = new AcSmDatabase();
                    AcSmSheetSet oSheetSet = new AcSmSheetSet();
                    try
                    {
                        // Open the AutoCAD SheetSet Database
                        string sheetSetFolderPath = sheetSetFilePath.Substring(0, sheetSetFilePath.LastIndexOf("\\"));
                        // Same open, lock, edit, unlock, close order as the single-file method,
                        // repeated with a fresh manager for each file.
                        sheetDb = sheetSetMgr.OpenDatabase(sheetSetFileName, false);
                        oSheetSet = (AcSmSheetSet)sheetDb.GetSheetSet();
                        LockDatabase(sheetDb);

                        //Set the new sheet data location  to be the data folder
                        string newSheetDataLocation = sheetSetFolderPath + "\\Data";
                        IAcSmFileReference acsmFileReference = ((AcSmSheetSet)(sheetDb).GetSheetSet()).GetNewSheetLocation();
                        acsmFileReference.SetFileName(newSheetDataLocation);
                        ((AcSmSheetSet)(sheetDb).GetSheetSet()).SetNewSheetLocation(acsmFileReference);

                        // Assign Sheet Set Properties
                        IAcSmEnumProperty pEntrySSProp = oSheetSet.GetCustomPropertyBag().GetPropertyEnumerator();
                        string fieldName = "";
                        AcSmCustomPropertyValue acSmSSPropValue = null;
                        pEntrySSProp.Next(out fieldName, out acSmSSPropValue);
                        // As in the single-file method, this count guards the CountyN cases. Every
                        // file in the batch receives the same project values.
                        int locationCount = projectPropertiesXmlData.Locations.Location.Count;

                        while (acSmSSPropValue != null)
                        {
                            if (acSmSSPropValue.GetFlags() == PropertyFlags.CUSTOM_SHEET_PROP)
                            {
                                switch (fieldName)
                                {
                                    case "FPID1":
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.GetFinancialIdentificationNumber());
                                        break;

                                    case "CountyNumber1":
                                        if (locationCount >= 1)
                                            acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[0].CountyCode);
                                        break;

                                    case "CountyNumber2":
                                        if (locationCount >= 2)
                                            acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[1].CountyCode);
                                        break;

                                    case "CountyNumber3":
                                        if (locationCount >= 3)
                                            acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[2].CountyCode);
                                        break;

                                    case "County1":
                                        if (locationCount >= 1)
                                            acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[0].CountyName);
                                        break;

                                    case "County2":
                                        if (locationCount >= 2)
                                            acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[1].CountyName);
                                        break;

                                    case "County3":
                                        if (locationCount >= 3)
                                            acSmSSPropValue.SetValue(projectPropertiesXmlData.Locations.Location[2].CountyName);
                                        break;

                                    case "PELTELINProjectManager":
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.ProjectManager);
                                        break;

                                    case "ProjectDescription":
                                        acSmSSPropValue.SetValue(projectPropertiesXmlData.ProjectDescription);
                                        break;

                                    case "RoadNumber":
                                        string roadNumbers = "";
                                        foreach (ProjectPropertiesXmlData.StateRoadXmlData roadData in projectPropertiesXmlData.StateRoads.StateRoad)
                                            roadNumbers += roadData.StateRoadNumber + ", ";
                                        roadNumbers = roadNumbers.TrimEnd(',', ' ');
                                        acSmSSPropValue.SetValue(roadNumbers);
                                        break;
                                }
                            }
                            pEntrySSProp.Next(out fieldName, out acSmSSPropValue);
                        }

                        //Keep the new sheet location at the data folder
                        IAcSmFileReference acsmTmpFileReference = oSheetSet.GetNewSheetLocation();
                        acsmTmpFileReference.SetFileName(newSheetDataLocation);
                        oSheetSet.SetNewSheetLocation(acsmTmpFileReference);
                        oSheetSet.SetPromptForDwt(false);

                        UnlockDatabase(sheetDb);
                        sheetSetMgr.Close(sheetDb);
                    }
                    catch (Exception ex)
                    {
                        string test = ex.Message;
                        UnlockDatabase(sheetDb);
                        sheetSetMgr.Close(sheetDb);
                        // Returning from inside the loop ends the whole batch; the remaining file
                        // names are never opened.
                        return false;
                    }
                }
                else
                {
                    // A missing file also stops the batch, even when later files exist.
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Opens each sheet set in the project and moves sheets whose subset changed. Nothing
        /// catches exceptions here; a failure still unlocks and closes that database, but later
        /// sheet sets are not processed.
        /// </summary>
        public static void SaveSheetSubsetChanges(ECSO_ProjectData projectData)
        {
            // One manager serves every sheet set in the loop, and sheetDb is reassigned on each
            // pass.
            AcSmSheetSetMgr sheetSetMgr = new AcSmSheetSetMgr();
            AcSmDatabase sheetDb = new AcSmDatabase();
            AcSmSheetSet oSheetSet = new AcSmSheetSet();

            foreach (ECSO_SheetSetData sheetSetData in projectData.SheetSetDataList)
            {
                // DirectoryPath is handed to OpenDatabase as the sheet set file, so it must hold
                // the full .dst path. OpenDatabase sits outside the try, so if it throws, the
                // finally block does not run for that entry.
                sheetDb = sheetSetMgr.OpenDatabase(sheetSetData.DirectoryPath, false);
                try
                {
                    oSheetSet = (AcSmSheetSet)sheetDb.GetSheetSet();
                    LockDatabase(sheetDb);
                    // Runs with the lock held; the sheets moved here are committed by the unlock
                    // in the finally block.
                    ProcessSubsetSheetChanges(oSheetSet, sheetSetData);
                }
                finally
                {
                    // Runs whether or not the edit throws, unlocking before closing just as the
                    // success path does.
                    UnlockDatabase(sheetDb);
                    sheetSetMgr.Close(sheetDb);
                }
            }
        }

        /// <summary>
        /// Writes edited sheet values back into each sheet set. As with subset changes, an
        /// exception stops the loop after that database is unlocked and closed.
        /// </summary>
        public static void SaveSheetDataChanges(ECSO_ProjectData projectData)
        {
            AcSmSheetSetMgr sheetSetMgr = new AcSmSheetSetMgr();
            AcSmDatabase sheetDb = new AcSmDatabase();
            AcSmSheetSet oSheetSet = new AcSmSheetSet();

            foreach (ECSO_SheetSetData sheetSetData in projectData.SheetSetDataList)
            {
                // Same open, lock, edit, unlock order as SaveSheetSubsetChanges; the actual edits
                // happen in ProcessSheetSetComponents.
                sheetDb = sheetSetMgr.OpenDatabase(sheetSetData.DirectoryPath, false);
                try
                {
                    oSheetSet = (AcSmSheetSet)sheetDb.GetSheetSet();
                    LockDatabase(sheetDb);
                    ProcessSheetSetComponents(sheetSetData, oSheetSet);
                }
                finally
                {
                    UnlockDatabase(sheetDb);
                    sheetSetMgr.Close(sheetDb);
                }
            }
        }

        /// <summary>
        /// A sheet is moved when its ComponentName differs from OriginalComponentName, compared
        /// exactly and case-sensitively. Top-level sheet entries are checked first, then the sheets
        /// under each subset entry. Because MoveSheet sets OriginalComponentName to ComponentName,
        /// running this again on the same data moves nothing.
        /// </summary>
        private static void ProcessSubsetSheetChanges(AcSmSheetSet sheetSet, ECSO_SheetSetData sheetSetData)
        {
            foreach (ECSO_SheetData sheetData in sheetSetData.SheetDataList)
            {
                if (sheetData.ComponentName != sheetData.OriginalComponentName)
                {
                    MoveSheet(sheetSet, sheetData);
                }
            }

            foreach (ECSO_SubSetData subSetData in sheetSetData.SubSetDataList)
            {
                foreach (ECSO_SheetData sheetData in subSetData.SheetDataList)
                {
                    if (sheetData.ComponentName != sheetData.OriginalComponentName)
                    {
                        MoveSheet(sheetSet, sheetData);
                    }
                }
            }
        }

        //moves/inserts sheet to new subset, then removes it from the old subset
        private static void MoveSheet(AcSmSheetSet sheetSet, ECSO_SheetData sheetData)
        {
            // The sheet is located by its original subset and original name, so a new SheetName
            // waiting to be saved does not affect the lookup. If the original subset is not found,
            // FindAutoCADSheet receives null and throws.
            AcSmSubset originalSubset = FindAutoCADSubset(sheetSet, sheetData.OriginalComponentName);
            AcSmSheet sheet = FindAutoCADSheet(originalSubset, sheetData.OriginalSheetName);
            // The new subset and its first sheet are found before anything is changed, so a
            // missing subset throws while the sheet is still in its old one.
            AcSmSubset newSubset = FindAutoCADSubset(sheetSet, sheetData.ComponentName);
            IAcSmComponent firstSheet = newSubset.GetSheetEnumerator().Next();
            originalSubset.RemoveSheet(sheet);
            // Inserts the sheet relative to the first sheet of the target subset.
            newSubset.InsertComponent(sheet, firstSheet);
            // Recording the new subset as the original keeps the data in step with the file.
            // ProcessSheetComponents then matches the sheet under its new subset, and a repeat
            // call does not move it again.
            sheetData.OriginalComponentName = sheetData.ComponentName;
        }

        /// <summary>
        /// Searches only the top-level components of the sheet set, so a subset nested inside
        /// another subset is not found. The name match is exact and case-sensitive, the first match
        /// wins, and null is returned when nothing matches.
        /// </summary>
        private static AcSmSubset FindAutoCADSubset(AcSmSheetSet sheetSet, string subSetName)
        {
            IAcSmEnumComponent enumComponent = sheetSet.GetSheetEnumerator();
            IAcSmComponent objComponent = enumComponent.Next();
            while (objComponent != null)
            {
                // Sheets and subsets come from the same enumerator, so the type name is checked
                // before casting to AcSmSubset.
                if (objComponent.GetTypeName() == "AcSmSubset")
                {
                    AcSmSubset objSubset = (AcSmSubset)objComponent;
                    if (objSubset.GetName() == subSetName)
                    {
                        return objSubset;
                    }
                }
                objComponent = enumComponent.Next();
            }
            return null;
        }

        /// <summary>
        /// Every component in the subset is cast to AcSmSheet, so the subset must hold only sheets,
        /// and a nested subset makes the cast fail. The name match is case-sensitive, and null is
        /// returned when no sheet matches.
        /// </summary>
        private static AcSmSheet FindAutoCADSheet(AcSmSubset subset, string sheetName)
        {
            IAcSmEnumComponent enumComponent = subset.GetSheetEnumerator();
            AcSmSheet sheet = (AcSmSheet)enumComponent.Next();
            while (sheet != null)
            {
                if (sheet.GetName() == sheetName)
                {
                    return sheet;
                }
                sheet = (AcSmSheet)enumComponent.Next();
            }
            return null;
        }

        /// <summary>
        /// Walks the top level of the sheet set. A subset hands its sheets to
        /// ProcessSubSetComponents, a sheet directly under the sheet set goes straight to
        /// ProcessSheetComponents, and any other component type is skipped.
        /// </summary>
        private static void ProcessSheetSetComponents(ECSO_SheetSetData sheetSetData, AcSmSheetSet sheetSet)
        {
            IAcSmComponent sheetSetComponent;
            IAcSmEnumComponent sheetSetEnumComponent = sheetSet.GetSheetEnumerator();
            sheetSetComponent = sheetSetEnumComponent.Next();
            while (sheetSetComponent != null)
            {
                if (sheetSetComponent.GetTypeName() == "AcSmSubset")
                {
                    AcSmSubset subset = (AcSmSubset)sheetSetComponent;
                    ProcessSubSetComponents(sheetSetData, subset);
                }
                else if (sheetSetComponent.GetTypeName() == "AcSmSheet")
                {
                    AcSmSheet sheet = (AcSmSheet)sheetSetComponent;
                    // For a top-level sheet, its own upper-cased name is passed as subsetName, so
                    // it matches only a data entry whose OriginalComponentName equals that sheet's
                    // name.
                    ProcessSheetComponents(sheetSetData, sheet, sheetSetComponent.GetName().ToUpper());
                }
                sheetSetComponent = sheetSetEnumComponent.Next();
            }
        }

        /// <summary>
        /// Only the sheets directly in this subset are visited, each passed with the subset's name;
        /// the cast requires every component here to be a sheet.
        /// </summary>
        private static void ProcessSubSetComponents(ECSO_SheetSetData sheetSetData, AcSmSubset subset)
        {
            IAcSmEnumComponent objSheetEnumerator = subset.GetSheetEnumerator();
            AcSmSheet sheet = (AcSmSheet)objSheetEnumerator.Next();
            while (sheet != null)
            {
                ProcessSheetComponents(sheetSetData, sheet, subset.GetName());
                sheet = (AcSmSheet)objSheetEnumerator.Next();
            }
        }

        /// <summary>
        /// Finds the data entries that describe this sheet and updates the sheet from each one
        /// marked NeedsSaving. A match needs the same file path, original subset name and original
        /// sheet name, all compared case-insensitively, plus the same original sheet number. Only
        /// entries under SubSetDataList are searched. Matching on the Original values finds the
        /// sheet as it stands in the file, before the new number and name are written.
        /// </summary>
        private static void ProcessSheetComponents(ECSO_SheetSetData sheetSetData, AcSmSheet sheet, string subsetName)
        {
            foreach (ECSO_SubSetData subSetData in sheetSetData.SubSetDataList)
            {
                foreach (ECSO_SheetData sheetData in subSetData.SheetDataList)
                {
                    // Both sides are upper-cased, so C:\A\x.dst and c:\a\X.DST count as the same
                    // path.
                    if (sheetData.DstFilePath.ToUpper() == sheet.GetDatabase().GetFileName().ToUpper())
                    {
                        if (sheetData.OriginalComponentName.ToUpper() == subsetName.ToUpper())
                        {
                            if (sheetData.OriginalSheetName.ToUpper() == sheet.GetName().ToUpper())
                            {
                                // The sheet number is the only field compared without
                                // upper-casing.
                                if (sheetData.OriginalSheetNumber == sheet.GetNumber())
                                {
                                    if (sheetData.NeedsSaving == true)
                                    {
                                        // If several entries match, each is applied in list order,
                                        // so the last one's values remain on the sheet.
                                        UpdateAcSmSheet(sheetData, sheet);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes the standard sheet fields first, then every custom property flagged
        /// CUSTOM_SHEET_PROP whose name appears below; other properties keep their values. The
        /// entry's Original values are not changed here.
        /// </summary>
        private static void UpdateAcSmSheet(ECSO_SheetData sheetData, AcSmSheet sheet)
        {
            sheet.SetNumber(sheetData.SheetNumber);
            sheet.SetName(sheetData.SheetName);
            sheet.SetTitle(sheetData.SheetTitle);
            sheet.SetDesc(sheetData.SheetDescription);

            IAcSmEnumProperty objPEntryProp = sheet.GetCustomPropertyBag().GetPropertyEnumerator();
            string fieldName = "";
            AcSmCustomPropertyValue acSmPropValue = null;

            objPEntryProp.Next(out fieldName, out acSmPropValue);
            while (acSmPropValue != null)
            {
                if (acSmPropValue.GetFlags() == PropertyFlags.CUSTOM_SHEET_PROP)

                {
                    // Names match exactly and case-sensitively, including the space and period in
                    // "Struct. Project Name".
                    switch (fieldName)
                    {
                        case "County1":
                            acSmPropValue.SetValue(sheetData.County1);
                            break;

                        case "County2":
                            acSmPropValue.SetValue(sheetData.County2);
                            break;

                        case "County3":
                            acSmPropValue.SetValue(sheetData.County3);
                            break;

                        case "DesignCheckedBy":
                            acSmPropValue.SetValue(sheetData.DesignCheckedBy);
                            break;

                        case "DesignedBy":
                            acSmPropValue.SetValue(sheetData.DesignedBy);
                            break;

                        case "DrawingCheckedBy":
                            acSmPropValue.SetValue(sheetData.DrawingCheckedBy);
                            break;

                        case "DrawnBy":
                            acSmPropValue.SetValue(sheetData.DrawnBy);
                            break;

                        case "FPID1":
                            acSmPropValue.SetValue(sheetData.FPID1);
                            break;

                        case "FPID2":
                            acSmPropValue.SetValue(sheetData.FPID2);
                            break;

                        case "FPID3":
                            acSmPropValue.SetValue(sheetData.FPID3);
                            break;

                        case "ProjectDescription":
                            acSmPropValue.SetValue(sheetData.ProjectDescription);
                            break;

                        case "Revision1":
                            // Revision properties read RevisionDataList by position: RevisionN
                            // uses index N-1. A sheet with a RevisionDesc5 property therefore
                            // needs at least five entries. Otherwise the index throws, and with no
                            // catch in SaveSheetDataChanges the save stops once the finally block
                            // has unlocked and closed that database.
                            acSmPropValue.SetValue(sheetData.RevisionDataList[0].RevisionNumber);
                            break;

                        case "RevisionBy1":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[0].RevisionBy);
                            break;

                        case "RevisionDate1":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[0].RevisionDate);
                            break;

                        case "RevisionDesc1":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[0].RevisionDesc);
                            break;

                        case "Revision2":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[1].RevisionNumber);
                            break;

                        case "RevisionBy2":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[1].RevisionBy);
                            break;

                        case "RevisionDate2":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[1].RevisionDate);
                            break;

                        case "RevisionDesc2":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[1].RevisionDesc);
                            break;

                        case "Revision3":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[2].RevisionNumber);
                            break;

                        case "RevisionBy3":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[2].RevisionBy);
                            break;

                        case "RevisionDate3":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[2].RevisionDate);
                            break;

                        case "RevisionDesc3":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[2].RevisionDesc);
                            break;

                        case "Revision4":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[3].RevisionNumber);
                            break;

                        case "RevisionBy4":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[3].RevisionBy);
                            break;

                        case "RevisionDate4":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[3].RevisionDate);
                            break;

                        case "RevisionDesc4":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[3].RevisionDesc);
                            break;

                        case "Revision5":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[4].RevisionNumber);
                            break;

                        case "RevisionBy5":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[4].RevisionBy);
                            break;

                        case "RevisionDate5":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[4].RevisionDate);
                            break;

                        case "RevisionDesc5":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[4].RevisionDesc);
                            break;

                        case "Revision6":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[5].RevisionNumber);
                            break;

                        case "RevisionBy6":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[5].RevisionBy);
                            break;

                        case "RevisionDate6":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[5].RevisionDate);
                            break;

                        case "RevisionDesc6":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[5].RevisionDesc);
                            break;

                        case "Revision7":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[6].RevisionNumber);
                            break;

                        case "RevisionBy7":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[6].RevisionBy);
                            break;

                        case "RevisionDate7":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[6].RevisionDate);
                            break;

                        case "RevisionDesc7":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[6].RevisionDesc);
                            break;

                        case "Revision8":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[7].RevisionNumber);
                            break;

                        case "RevisionBy8":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[7].RevisionBy);
                            break;

                        case "RevisionDate8":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[7].RevisionDate);
                            break;

                        case "RevisionDesc8":
                            acSmPropValue.SetValue(sheetData.RevisionDataList[7].RevisionDesc);
                            break;

                        case "RoadNumber":
                            acSmPropValue.SetValue(sheetData.RoadNumber);
                            break;

                        case "Struct. Project Name":
                            acSmPropValue.SetValue(sheetData.StructProjectName);
                            break;
                    }
                }
                // Advances for every property, matched or not; a null value ends the loop.
                objPEntryProp.Next(out fieldName, out acSmPropValue);
            }
        }

        /// <summary>
        /// Locks only when the status is exactly unlocked and reports whether it did so. Any other
        /// status, including a lock already held, returns false without locking. The database
        /// itself is passed to LockDb as the object to lock.
        /// </summary>
        public static bool LockDatabase(AcSmDatabase oSheetDb)
        {
            if (oSheetDb.GetLockStatus() == AcSmLockStatus.AcSmLockStatus_UnLocked)
            {
                oSheetDb.LockDb(oSheetDb);
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Unlocks only a lock held locally and returns false for any other status, so calling it
        /// on a database that was never locked here does nothing. The true argument commits the
        /// changes made while the lock was held.
        /// </summary>
        public static bool UnlockDatabase(AcSmDatabase oSheetDb)
        {
            if (oSheetDb.GetLockStatus() == AcSmLockStatus.AcSmLockStatus_Locked_Local)
            {
                oSheetDb.UnlockDb(oSheetDb, true);
                return true;
            }
            else
                return false;
        }
    }
}
