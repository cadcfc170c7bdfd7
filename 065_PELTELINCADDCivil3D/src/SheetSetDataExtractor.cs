/*
 * Reads every sheet set file found under a project root through the AutoCAD Sheet Set COM API and
 * builds one ECSO_ProjectData describing the sets, their nested subsets and their sheets.
 * ExtractProjectDataFromAutoCAD opens, locks, reads and closes each file in turn.
 * ProcessSheetSetComponents and ProcessSubsetComponents walk the component tree recursively, and
 * AddSheetComponent builds one record per sheet, including a derived plot file path and eight
 * revision slots. The projectData and highestRevisionNumber fields are shared state: they are
 * reset at the start of each extraction and filled as sheets are added.
 */
using PELTELIN.CADD.Civil3D.Core;
#region Imports

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using System;
using System.Collections.Generic;
using System.EnterpriseServices;
using System.IO;
using System.Runtime.InteropServices;

using AcSm = ACSMCOMPONENTS24Lib;

#endregion

namespace PELTELIN.CADD.Civil3D
{
    /// <summary>
    /// The fixed Guid and ProgId give COM clients a stable identity for this serviced component.
    /// ClassInterfaceType.None exposes no generated class interface, so COM callers reach it only
    /// through ISheetSetDataExtractor.
    /// </summary>
    [
    Guid("96CFB92F-A428-4CF7-B0BA-605A1293C813"),
    ProgId("PELTELIN.CADD.Civil3D.SheetSetDataExtractor"),
    ClassInterface(ClassInterfaceType.None),
    ]

    public class SheetSetDataExtractor : ServicedComponent, ISheetSetDataExtractor
    {
        /// <summary>
        /// This instance is reused across calls. The list and highestRevisionNumber are reset on
        /// each call, so results from an earlier call do not carry into later results.
        /// </summary>
        private ECSO_ProjectData projectData = new ECSO_ProjectData();
        /// <summary>
        /// Running maximum of numeric revision values across every sheet of every file in one
        /// extraction; AddSheetComponent raises it and ExtractProjectDataFromAutoCAD copies it into
        /// the result at the end.
        /// </summary>
        private int highestRevisionNumber;

        #region Sheet Set Data Extristor

        /// <summary>
        /// Returns the same projectData instance on every call, so a caller still holding an
        /// earlier result will see it cleared and refilled by the next call.
        /// </summary>
        public ECSO_ProjectData ExtractProjectDataFromAutoCAD(string projectRoot)
        {
            projectData.SheetSetDataList.Clear();
            highestRevisionNumber = 0;

            List<string> sheetSetFiles = AutoCAD_File_Utilities.GetSheetSetFilesList(projectRoot);

            // One manager opens every file in the loop. db starts as a fresh object so the finally
            // block always has an object to pass to UnlockDb and Close.
            AcSm.AcSmSheetSetMgr sheetSetManager = new AcSm.AcSmSheetSetMgr();

            AcSm.AcSmDatabase db = new AcSm.AcSmDatabase();

            //
            // Iterate sheet set data files to find the project sheet set
            //

            foreach (string file in sheetSetFiles)
            {
                // Each file is handled inside try/finally so its lock is released and the database
                // closed before the next file is opened, even when reading fails.
                try
                {
                    //
                    // Get file handle for document
                    //
                    db = sheetSetManager.OpenDatabase(file, false);
                    // The database is locked before any reads, and the finally block unlocks it,
                    // passing true, and closes it through the manager.
                    db.LockDb(db);

                    //
                    // Get sheet set from database
                    //
                    AcSm.AcSmSheetSet sheetSet = db.GetSheetSet();

                    // Creation and modification times come from the file system, not from data
                    // stored inside the sheet set.
                    ECSO_SheetSetData tempSheetSetData = new ECSO_SheetSetData();
                    tempSheetSetData.DirectoryPath = file;
                    tempSheetSetData.FileName = sheetSet.GetName();
                    tempSheetSetData.Description = sheetSet.GetDesc();
                    tempSheetSetData.Type = sheetSet.GetTypeName();
                    tempSheetSetData.CreateDate = File.GetCreationTime(file);
                    tempSheetSetData.ModifiedDate = File.GetLastWriteTime(file);


                    //
                    // Get sheet set custom properties
                    //
                    AcSm.IAcSmEnumProperty customProperties = sheetSet.GetCustomPropertyBag().GetPropertyEnumerator();
                    string name = null;
                    AcSm.AcSmCustomPropertyValue customPropertyVal = null;

                    // The enumerator signals its end by yielding a null value, so the first Next
                    // primes the loop and the last statement in the body advances it.
                    customProperties.Next(out name, out customPropertyVal);

                    while (customPropertyVal != null)
                    {
                        // Only properties flagged as sheet-set level are kept here. Sheet-level
                        // properties are skipped and are read per sheet in AddSheetComponent
                        // instead.
                        if (customPropertyVal.GetFlags() == AcSm.PropertyFlags.CUSTOM_SHEETSET_PROP)
                        {
                            ECSO_CustomPropertyBagData tmpcustomData = new ECSO_CustomPropertyBagData();
                            tmpcustomData.Name = name;

                            // A property with no value is stored as an empty string, so consumers
                            // never see a null Value at this level.
                            if (customPropertyVal.GetValue() != null)
                            {
                                tmpcustomData.Value = customPropertyVal.GetValue().ToString();
                            }
                            else
                            {
                                tmpcustomData.Value = "";
                            }

                            tempSheetSetData.CustomPropertyBagDataList.Add(tmpcustomData);
                        }
                        customProperties.Next(out name, out customPropertyVal);
                    }


                    //
                    // Get all the components of type subset from the sheet set
                    //
                    AcSm.IAcSmEnumComponent sheetSetComponentEnumerator = sheetSet.GetSheetEnumerator();

                    // Fills tempSheetSetData.SheetDataList with top-level sheets and
                    // SubSetDataList with the subset tree. Every sheet record carries this file's
                    // path.
                    ProcessSheetSetComponents(tempSheetSetData, sheetSetComponentEnumerator, file);

                    // A file is kept only if it holds at least one sheet at any depth. Files with
                    // only empty subsets are dropped.
                    if (DSTContainsSheets(tempSheetSetData))
                    {
                        projectData.SheetSetDataList.Add(tempSheetSetData);
                    }
                }
                catch (Exception)
                {

                    // The exception is rethrown after the finally block runs. Any remaining files
                    // are then not read, and projectData keeps the sets added before the failure.
                    throw;
                }
                finally
                {
                    db.UnlockDb(db, true);
                    sheetSetManager.Close(db);
                }
            }

            // Set once after all files, so it reflects the highest numeric revision over every
            // sheet that was read.
            projectData.HighestRevisionNumber = highestRevisionNumber;
            return projectData;
        }

        /// <summary>
        /// Starts from the count of sheets placed directly in the set and adds every sheet in the
        /// subset tree. For example, 2 direct sheets plus subset A with 3 sheets and child subset B
        /// with 1 sheet gives 6, so the method returns true.
        /// </summary>
        private bool DSTContainsSheets(ECSO_SheetSetData sheetSetData)
        {
            int numSheets = sheetSetData.SheetDataList.Count;

            GetNumberOfSheets(sheetSetData.SubSetDataList, ref numSheets);

            if (numSheets > 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Walks depth-first and adds into the caller's counter through ref. Each subset adds its
        /// descendants' sheets first and then its own, so every sheet is counted exactly once.
        /// </summary>
        private void GetNumberOfSheets(List<ECSO_SubSetData> subSetDataList, ref int numSheets)
        {
            foreach (ECSO_SubSetData subSetData in subSetDataList)
            {
                if (subSetData.SubSetDataList.Count > 0)
                {
                    GetNumberOfSheets(subSetData.SubSetDataList, ref numSheets);
                }
                numSheets = numSheets + subSetData.SheetDataList.Count;
            }
        }

        /// <summary>
        /// Visits only the set's direct children. Subsets recurse through ProcessSubsetComponents,
        /// and components of any other type are ignored.
        /// </summary>
        private void ProcessSheetSetComponents(ECSO_SheetSetData sheetSetData, AcSm.IAcSmEnumComponent sheetSetComponentEnumerator, string filePath)
        {
            AcSm.IAcSmComponent sheetSetItem = sheetSetComponentEnumerator.Next();
            while (sheetSetItem != null)
            {
                // The component type is checked by its type name string before the cast, so the
                // casts below match the actual object.
                if (sheetSetItem.GetTypeName() == "AcSmSubset")
                {
                    AcSm.AcSmSubset subSet = (AcSm.AcSmSubset)sheetSetItem;

                    ProcessSubsetComponents(sheetSetData.SubSetDataList, subSet, filePath);
                }
                else if (sheetSetItem.GetTypeName() == "AcSmSheet")
                {
                    AcSm.AcSmSheet sheet = (AcSm.AcSmSheet)sheetSetItem;
                    // Top-level sheets get an empty component name. AddSheetComponent maps that to
                    // the component name "Unknown" and the reference id "99".
                    AddSheetComponent(sheetSetData.SheetDataList, sheet, filePath, "");
                }

                sheetSetItem = sheetSetComponentEnumerator.Next();
            }
        }

        /// <summary>
        /// Builds or reuses the record for one subset, then recurses into its children. Nested
        /// subsets go into that record's SubSetDataList and sheets into its SheetDataList.
        /// </summary>
        private void ProcessSubsetComponents(List<ECSO_SubSetData> subSetDataList, AcSm.AcSmSubset subSet, string filePath)
        {
            ECSO_SubSetData subSetData = new ECSO_SubSetData();

            subSetData.SubSetName = subSet.GetName();
            subSetData.SubSetDescription = subSet.GetDesc();

            // Contains uses whatever equality ECSO_SubSetData defines. When it reports a match,
            // the existing entry with the same name is used, so sheets from a repeated subset are
            // appended to the entry already in the list.
            if (subSetDataList.Contains(subSetData))
            {
                foreach (ECSO_SubSetData tmpSubSetData in subSetDataList)
                {
                    if (tmpSubSetData.SubSetName == subSetData.SubSetName)
                    {
                        subSetData = tmpSubSetData;
                        break;
                    }
                }
            }
            else
            {
                //
                // Get Subset custom properties
                //
                AcSm.IAcSmEnumProperty customProperties = subSet.GetCustomPropertyBag().GetPropertyEnumerator();
                string name = null;
                AcSm.AcSmCustomPropertyValue customPropertyVal = null;

                customProperties.Next(out name, out customPropertyVal);

                while (customPropertyVal != null)
                {
                    // Subset properties flagged as sheet-level are stored in
                    // CustomSheetSetProperties. Other flags are ignored.
                    if (customPropertyVal.GetFlags() == AcSm.PropertyFlags.CUSTOM_SHEET_PROP)
                    {
                        ECSO_CustomPropertyBagData tmpcustomData = new ECSO_CustomPropertyBagData();
                        tmpcustomData.Name = name;
                        if (customPropertyVal.GetValue() != null)
                        {
                            tmpcustomData.Value = customPropertyVal.GetValue().ToString();
                        }
                        else
                        {
                            tmpcustomData.Value = "";
                        }
                        subSetData.CustomSheetSetProperties.Add(tmpcustomData);
                    }
                    customProperties.Next(out name, out customPropertyVal);
                }

                subSetDataList.Add(subSetData);
            }

            // The subset's children are enumerated with the same null-terminated pattern as the
            // top level.
            AcSm.IAcSmEnumComponent subSetEnumerator = subSet.GetSheetEnumerator();
            AcSm.IAcSmComponent item = subSetEnumerator.Next();
            while (item != null)
            {
                if (item.GetTypeName() == "AcSmSubset")
                {
                    AcSm.AcSmSubset tmpSubSet = (AcSm.AcSmSubset)item;
                    // Recursing with this record's own SubSetDataList keeps the extracted tree
                    // shaped like the subset nesting.
                    ProcessSubsetComponents(subSetData.SubSetDataList, tmpSubSet, filePath);
                }
                if (item.GetTypeName() == "AcSmSheet")
                {
                    AcSm.AcSmSheet tmpsheet = (AcSm.AcSmSheet)item;
                    // Sheets are labelled with the name of their immediate parent subset, so a
                    // sheet's component id below depends only on that nearest subset name.
                    AddSheetComponent(subSetData.SheetDataList, tmpsheet, filePath, subSet.GetName());
                }


                item = subSetEnumerator.Next();
            }
        }

        /// <summary>
        /// Builds one ECSO_SheetData from a sheet: identity, file paths and times, a component id,
        /// a plot file path, mapped custom properties and eight revision slots. It also raises
        /// highestRevisionNumber, and appends the record only after all fields are filled.
        /// </summary>
        private void AddSheetComponent(List<ECSO_SheetData> sheetDataList, AcSm.AcSmSheet sheet, string filePath, string componentName)
        {
            ECSO_SheetData sheetData = new ECSO_SheetData();
            sheetData.SheetNumber = sheet.GetNumber();
            sheetData.SheetTitle = sheet.GetTitle();
            sheetData.SheetName = sheet.GetName();
            sheetData.SheetLayoutName = sheet.GetLayout().GetName();
            sheetData.SheetDescription = sheet.GetDesc();
            sheetData.ComponentName = componentName;
            sheetData.SheetTypeName = sheet.GetTypeName();
            sheetData.DstFilePath = filePath;
            // The sheet set file times are repeated on every sheet so each record stands on its
            // own.
            sheetData.DstCreateDate = File.GetCreationTime(filePath);
            sheetData.DstModifiedDate = File.GetLastWriteTime(filePath);
            // The drawing path comes from the sheet's layout reference. File.GetCreationTime and
            // GetLastWriteTime do not throw for a missing file but return a fixed default time.
            sheetData.DwgFilePath = sheet.GetLayout().GetFileName();
            sheetData.DwgCreateDate = File.GetCreationTime(sheetData.DwgFilePath);
            sheetData.DwgModifiedDate = File.GetLastWriteTime(sheetData.DwgFilePath);
            sheetData.AllowPlotting = (!sheet.GetDoNotPlot());
            // The Original fields capture values as they were read. ComponentName can be replaced
            // with "Unknown" below, while OriginalComponentName keeps the subset name.
            sheetData.OriginalComponentName = componentName;
            sheetData.OriginalSheetNumber = sheet.GetNumber();
            sheetData.OriginalSheetTitle = sheet.GetTitle();
            sheetData.OriginalSheetName = sheet.GetName();

            //
            // Derive plot file information from dwg file path
            //
            string dwgFilePath = sheetData.DwgFilePath;
            // Assumes a backslash in the path and a dot in the file name; without them Substring
            // or Remove gets index -1 and throws ArgumentOutOfRangeException. For example,
            // C:\Proj\Road\PLANRD01.dwg gives the base path C:\Proj\Road, the file name PLANRD01
            // and the plot directory C:\Proj\Road\ENG_DATA\.
            string basePath = dwgFilePath.Substring(0, dwgFilePath.LastIndexOf(@"\"));
            string fileName = dwgFilePath.Substring(dwgFilePath.LastIndexOf(@"\") + 1);
            fileName = fileName.Remove(fileName.LastIndexOf("."));
            string plotFileDir = basePath + @"\ENG_DATA\";


            // Maps the parent subset name to a numeric component id by exact, case-sensitive
            // match. Any other name, including the empty name of a top-level sheet, becomes
            // "Unknown" with id "99".
            switch (componentName)
            {
                case "Primary Component":
                    sheetData.ComponentRefId = "0";
                    break;
                case "Roadway Plans":
                    sheetData.ComponentRefId = "1";
                    break;
                case "Signing and Pavement Marking Plans":
                    sheetData.ComponentRefId = "2";
                    break;
                case "Signalization Plans":
                    sheetData.ComponentRefId = "3";
                    break;
                case "Intelligent Transportation System (ITS) Plans":
                    sheetData.ComponentRefId = "4";
                    break;
                case "Lighting Plans":
                    sheetData.ComponentRefId = "5";
                    break;
                case "Landscape Plans":
                    sheetData.ComponentRefId = "6";
                    break;
                case "Architectural Plans":
                    sheetData.ComponentRefId = "7";
                    break;
                case "Structures Plans":
                    sheetData.ComponentRefId = "8";
                    break;
                case "Utility Joint Participation Agreement Plans":
                    sheetData.ComponentRefId = "9";
                    break;
                case "Right of Way Maps":
                    sheetData.ComponentRefId = "10";
                    break;
                case "Unknown":
                    sheetData.ComponentRefId = "99";
                    break;
                default:
                    sheetData.ComponentName = "Unknown";
                    sheetData.ComponentRefId = "99";
                    break;
            }

            // PadLeft gives single-digit ids a leading zero and leaves "10" and "99" unchanged.
            // For example, id "1", sheet number "5" and PLANRD01 give 01_5_PLANRD01, which carries
            // no extension.
            string fileOutputName = sheetData.ComponentRefId.PadLeft(2, '0') + "_" + sheetData.SheetNumber + "_" + fileName;
            sheetData.PlotFilePath = plotFileDir + fileOutputName;
            sheetData.PlotFileCreateDate = File.GetCreationTime(sheetData.PlotFilePath);
            sheetData.PlotFileModifiedDate = File.GetLastWriteTime(sheetData.PlotFilePath);
            // The sheet order is taken from the sheet number string as read.
            sheetData.SheetOrder = sheet.GetNumber();

            // There are always eight revision slots. Each one is filled only from properties named
            // with its suffix 1 to 8, and all eight are added to the list even if no property sets
            // them.
            ECSO_RevisionData rev1 = new ECSO_RevisionData();
            ECSO_RevisionData rev2 = new ECSO_RevisionData();
            ECSO_RevisionData rev3 = new ECSO_RevisionData();
            ECSO_RevisionData rev4 = new ECSO_RevisionData();
            ECSO_RevisionData rev5 = new ECSO_RevisionData();
            ECSO_RevisionData rev6 = new ECSO_RevisionData();
            ECSO_RevisionData rev7 = new ECSO_RevisionData();
            ECSO_RevisionData rev8 = new ECSO_RevisionData();

            AcSm.IAcSmEnumProperty sheetCustomProperties = sheet.GetCustomPropertyBag().GetPropertyEnumerator();
            // These starting values are placeholders that Next overwrites before they are read.
            string sheetPropName = " ";
            string sheetPropVal = " ";
            AcSm.AcSmCustomPropertyValue sheetCustomPropertyVal = null;

            sheetCustomProperties.Next(out sheetPropName, out sheetCustomPropertyVal);

            while (sheetCustomPropertyVal != null)
            {
                // Only sheet-level properties are mapped. Here a missing value becomes a single
                // space rather than the empty string used for sets and subsets.
                if (sheetCustomPropertyVal.GetFlags() == AcSm.PropertyFlags.CUSTOM_SHEET_PROP)
                {
                    if (sheetCustomPropertyVal.GetValue() != null)
                    {
                        sheetPropVal = sheetCustomPropertyVal.GetValue().ToString();
                    }
                    else
                    {
                        sheetPropVal = " ";
                    }
                    // Known property names go to fixed fields or to the revision slot named by
                    // their numeric suffix. Any other name is kept in CustomPropertyBagDataList,
                    // so no sheet-level property is lost.
                    switch (sheetPropName)
                    {
                        case "County1":
                            sheetData.County1 = sheetPropVal;
                            break;
                        case "County2":
                            sheetData.County2 = sheetPropVal;
                            break;
                        case "County3":
                            sheetData.County3 = sheetPropVal;
                            break;
                        case "DesignCheckedBy":
                            sheetData.DesignCheckedBy = sheetPropVal;
                            break;
                        case "DesignedBy":
                            sheetData.DesignedBy = sheetPropVal;
                            break;
                        case "DrawingCheckedBy":
                            sheetData.DrawingCheckedBy = sheetPropVal;
                            break;
                        case "DrawnBy":
                            sheetData.DrawnBy = sheetPropVal;
                            break;
                        case "eSignature":
                            sheetData.ESignature = sheetPropVal;
                            break;
                        case "FPID1":
                            sheetData.FPID1 = sheetPropVal;
                            break;
                        case "FPID2":
                            sheetData.FPID2 = sheetPropVal;
                            break;
                        case "FPID3":
                            sheetData.FPID3 = sheetPropVal;
                            break;
                        case "ProjectDescription":
                            sheetData.ProjectDescription = sheetPropVal;
                            break;
                        case "Revision1":
                            rev1.RevisionNumber = sheetPropVal;
                            break;
                        case "RevisionBy1":
                            rev1.RevisionBy = sheetPropVal;
                            break;
                        case "RevisionDate1":
                            rev1.RevisionDate = sheetPropVal;
                            break;
                        case "RevisionDesc1":
                            rev1.RevisionDesc = sheetPropVal;
                            break;
                        case "Revision2":
                            rev2.RevisionNumber = sheetPropVal;
                            break;
                        case "RevisionBy2":
                            rev2.RevisionBy = sheetPropVal;
                            break;
                        case "RevisionDate2":
                            rev2.RevisionDate = sheetPropVal;
                            break;
                        case "RevisionDesc2":
                            rev2.RevisionDesc = sheetPropVal;
                            break;
                        case "Revision3":
                            rev3.RevisionNumber = sheetPropVal;
                            break;
                        case "RevisionBy3":
                            rev3.RevisionBy = sheetPropVal;
                            break;
                        case "RevisionDate3":
                            rev3.RevisionDate = sheetPropVal;
                            break;
                        case "RevisionDesc3":
                            rev3.RevisionDesc = sheetPropVal;
                            break;
                        case "Revision4":
                            rev4.RevisionNumber = sheetPropVal;
                            break;
                        case "RevisionBy4":
                            rev4.RevisionBy = sheetPropVal;
                            break;
                        case "RevisionDate4":
                            rev4.RevisionDate = sheetPropVal;
                            break;
                        case "RevisionDesc4":
                            rev4.RevisionDesc = sheetPropVal;
                            break;
                        case "Revision5":
                            rev5.RevisionNumber = sheetPropVal;
                            break;
                        case "RevisionBy5":
                            rev5.RevisionBy = sheetPropVal;
                            break;
                        case "RevisionDate5":
                            rev5.RevisionDate = sheetPropVal;
                            break;
                        case "RevisionDesc5":
                            rev5.RevisionDesc = sheetPropVal;
                            break;
                        case "Revision6":
                            rev6.RevisionNumber = sheetPropVal;
                            break;
                        case "RevisionBy6":
                            rev6.RevisionBy = sheetPropVal;
                            break;
                        case "RevisionDate6":
                            rev6.RevisionDate = sheetPropVal;
                            break;
                        case "RevisionDesc6":
                            rev6.RevisionDesc = sheetPropVal;
                            break;
                        case "Revision7":
                            rev7.RevisionNumber = sheetPropVal;
                            break;
                        case "RevisionBy7":
                            rev7.RevisionBy = sheetPropVal;
                            break;
                        case "RevisionDate7":
                            rev7.RevisionDate = sheetPropVal;
                            break;
                        case "RevisionDesc7":
                            rev7.RevisionDesc = sheetPropVal;
                            break;
                        case "Revision8":
                            rev8.RevisionNumber = sheetPropVal;
                            break;
                        case "RevisionBy8":
                            rev8.RevisionBy = sheetPropVal;
                            break;
                        case "RevisionDate8":
                            rev8.RevisionDate = sheetPropVal;
                            break;
                        case "RevisionDesc8":
                            rev8.RevisionDesc = sheetPropVal;
                            break;
                        case "RoadNumber":
                            sheetData.RoadNumber = sheetPropVal;
                            break;
                        case "Struct. Project Name":
                            sheetData.StructProjectName = sheetPropVal;
                            break;
                        case "Obsolete":
                            // The match is exact and case-sensitive, so "yes" or "Yes" leaves the
                            // sheet not obsolete.
                            if (sheetPropVal == "YES")
                            {
                                sheetData.MarkedAsObsolete = true;
                            }
                            else
                            {
                                sheetData.MarkedAsObsolete = false;
                            }
                            break;

                        default:
                            {
                                ECSO_CustomPropertyBagData tmpcustomData = new ECSO_CustomPropertyBagData();
                                tmpcustomData.Name = sheetPropName;
                                tmpcustomData.Value = sheetPropVal;
                                sheetData.CustomPropertyBagDataList.Add(tmpcustomData);
                            }
                            break;
                    }
                }
                sheetCustomProperties.Next(out sheetPropName, out sheetCustomPropertyVal);
            }

            //
            // Collect revisions
            //
            sheetData.RevisionDataList.Add(rev1);
            sheetData.RevisionDataList.Add(rev2);
            sheetData.RevisionDataList.Add(rev3);
            sheetData.RevisionDataList.Add(rev4);
            sheetData.RevisionDataList.Add(rev5);
            sheetData.RevisionDataList.Add(rev6);
            sheetData.RevisionDataList.Add(rev7);
            sheetData.RevisionDataList.Add(rev8);

            // Slots are visited in order 1 to 8, and that order decides which revision counts as
            // the latest.
            foreach (ECSO_RevisionData revision in sheetData.RevisionDataList)
            {
                //
                // Find the highest revision number for the project 
                //
                double currentRevNumber;
                // Parsing uses the current culture and accepts decimals, but the stored maximum is
                // truncated. For example, values "1", "2.5" and "A" give 2, because 2.5 beats 1
                // and is truncated, while "A" fails to parse.
                bool isNumber = double.TryParse(revision.RevisionNumber, out currentRevNumber);
                // The comparison uses the untruncated value, so after storing 2 from "2.5", a
                // later "2.7" also passes and stores 2 again.
                if (isNumber && currentRevNumber > highestRevisionNumber)
                {
                    highestRevisionNumber = (int)currentRevNumber;
                }

                //
                // Find the latest revised info of the sheet
                //
                if (revision.RevisionNumber.Trim().Length > 0)
                {
                    sheetData.LatestRevisionNumber = revision.RevisionNumber;
                    sheetData.LatestRevisionBy = revision.RevisionBy;
                    sheetData.LatestRevisionDate = revision.RevisionDate;
                    sheetData.LatestRevisionDesc = revision.RevisionDesc;
                }
            }

            // The finished record goes into the list the caller passed: either the set's direct
            // sheets or the list of the subset being walked.
            sheetDataList.Add(sheetData);
        }

        #endregion
    }
}
