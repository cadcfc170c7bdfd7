/*
 * Walks a project folder tree for sheet set (.dst) files and copies each one's sheet set, subsets,
 * sheets and custom properties into an ECSO_ProjectData tree through the AutoCAD sheet set COM
 * interop. ExtractProjectDataFromAutoCAD drives the run: it lists the files, opens and locks each
 * database, and hands its component enumerator to ProcessSheetSetComponents. That recurses through
 * ProcessSubsetComponents and ends in AddSheetComponent for every sheet. The static projectData
 * and highestRevisionNumber are shared by all these methods and reset at the start of each
 * extraction, so extractions must not overlap.
 */
using Autodesk.AutoCAD.ApplicationServices;
using AutoCAD = Autodesk.AutoCAD.Interop;
using PELTELIN.CADD.Civil3D.Core;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Xml.Serialization;
using Microsoft.Win32;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Application = System.Windows.Forms.Application;
using PELTELIN.CADD.Reports.Core;


namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Stateful only through its two static fields, which accumulate results across the recursive
    /// calls of a single extraction.
    /// </summary>
    public class SheetSetDataExtractor
    {
        /// <summary>
        /// The same instance is returned by every extraction, so a caller still holding an earlier
        /// result sees it cleared and refilled by the next call.
        /// </summary>
        private static ECSO_ProjectData projectData = new ECSO_ProjectData();
        /// <summary>
        /// Running maximum of the numeric revision values seen on any sheet, kept as a whole
        /// number; AddSheetComponent raises it and the extraction copies it into projectData.
        /// </summary>
        private static int highestRevisionNumber = 0;

        /// <summary>
        /// Take the AutoCAD SDK data and extracts the project data to be placed into the application data structures.
        /// </summary>
        /// <param name="projectRoot">The root folder of the project.</param>
        /// <returns>ECSO_ProjectData structure.</returns>
        public static ECSO_ProjectData ExtractProjectDataFromAutoCAD( string projectRoot )
        {
            // Reset before scanning so the shared result holds only this project's sheet sets and
            // its highest revision.
            projectData.SheetSetDataList.Clear();
            highestRevisionNumber = 0;

            // Paths come back uppercased and exclude the project's master template, so the
            // template never shows up as a sheet set.
            List<string> sheetSetFiles = GetSheetSetFilesList( projectRoot );

            // One manager is used for every file; each database it opens is unlocked and closed in
            // the finally block before the next file is opened.
            AutoCAD.AcSmSheetSetMgr sheetSetManager = new AutoCAD.AcSmSheetSetMgrClass();
            AutoCAD.AcSmDatabase sheetSetComponentDataBase = new AutoCAD.AcSmDatabaseClass();

            foreach( string sheetSetFile in sheetSetFiles )
            {
                try
                {
                    // Opens the file as read from disk; the false argument is passed straight to
                    // OpenDatabase.
                    sheetSetComponentDataBase = sheetSetManager.OpenDatabase( sheetSetFile, false );
                    // The database is locked before any reads, and the finally block unlocks it
                    // again.
                    sheetSetComponentDataBase.LockDb( sheetSetComponentDataBase );

                    AutoCAD.IAcSmSheetSet sheetSet = sheetSetComponentDataBase.GetSheetSet();

                    ECSO_SheetSetData sheetSetData = new ECSO_SheetSetData();
                    // DirectoryPath receives the full uppercased .dst file path, not just its
                    // folder, while FileName receives the sheet set's own name.
                    sheetSetData.DirectoryPath = sheetSetFile;
                    sheetSetData.FileName = sheetSet.GetName();
                    sheetSetData.Description = sheetSet.GetDesc();
                    sheetSetData.Type = sheetSet.GetTypeName();
                    sheetSetData.CreateDate = System.IO.File.GetCreationTime( sheetSetFile );
                    sheetSetData.ModifiedDate = System.IO.File.GetLastWriteTime( sheetSetFile );

                    // Only sheet-set-level properties are kept here; sheet properties are read
                    // separately, per sheet, in AddSheetComponent.
                    AutoCAD.IAcSmEnumProperty sheetSetCustomPropertyEnumerator = sheetSet.GetCustomPropertyBag().GetPropertyEnumerator();
                    string sheetSetCustomPropertyName;
                    AutoCAD.AcSmCustomPropertyValue sheetSetCustomPropertyValue;

                    // The enumerator signals the end by returning a null value, so the first Next
                    // call comes before the loop and a second one closes each pass.
                    sheetSetCustomPropertyEnumerator.Next( out sheetSetCustomPropertyName, out sheetSetCustomPropertyValue );

                    while( sheetSetCustomPropertyValue != null )
                    {
                        // Properties carrying any other flag are skipped, but they are still
                        // stepped past by the Next call at the bottom of the loop.
                        if( sheetSetCustomPropertyValue.GetFlags() == AutoCAD.PropertyFlags.CUSTOM_SHEETSET_PROP )
                        {
                            ECSO_CustomPropertyBagData customPropertyData = new ECSO_CustomPropertyBagData();
                            customPropertyData.Name  = sheetSetCustomPropertyName;
                            if( sheetSetCustomPropertyValue.GetValue() != null )
                            {
                                customPropertyData.Value = sheetSetCustomPropertyValue.GetValue().ToString();
                            }
                            else
                            {
                                // At this level a null value is stored as an empty string;
                                // sheet-level nulls become a single space instead.
                                customPropertyData.Value = "";
                            }
                            sheetSetData.CustomPropertyBagDataList.Add( customPropertyData );
                        }
                        sheetSetCustomPropertyEnumerator.Next( out sheetSetCustomPropertyName, out sheetSetCustomPropertyValue );
                    }

                    AutoCAD.IAcSmEnumComponent sheetSetComponentEnumerator = sheetSet.GetSheetEnumerator();
                    // Fills the top-level sheet list and subset tree, and raises
                    // highestRevisionNumber as a side effect.
                    ProcessSheetSetComponents( sheetSetData, sheetSetComponentEnumerator, sheetSetFile );

                    // A sheet set with no sheets at any depth is dropped, though any revision
                    // numbers its sheets could have raised have already been counted.
                    if( DSTContainsSheets( sheetSetData )) //ignore Dst file if none
                    {
                        projectData.SheetSetDataList.Add( sheetSetData );
                    }
                }
                catch( System.Exception )
                {
                    // Rethrowing stops the whole extraction: later files are not read, and sheet
                    // sets already added stay in the shared projectData.
                    throw;
                }
                finally
                {
                    // Runs for success and failure alike, so each opened database is released
                    // before the loop moves on or the exception leaves the method.
                    sheetSetComponentDataBase.UnlockDb( sheetSetComponentDataBase, true );
                    sheetSetManager.Close( sheetSetComponentDataBase );                    
                }                
            }
            // Copied only once every file has been processed, so the value covers all sheet sets
            // in the project.
            projectData.HighestRevisionNumber = highestRevisionNumber;
            return projectData;
        }

        /// <summary>
        /// Gets the sheet set files list.
        /// </summary>
        /// <param name="projectDirectory">The project directory.</param>
        /// <returns></returns>
        public static List<string> GetSheetSetFilesList( string projectDirectory )
        {
            List<string> filesList = new List<string>();
            // Uppercased so it compares equal to the uppercased paths collected below; for example
            // the root C:\Proj yields C:\PROJ\DATA\ plus the template name, and a root passed with
            // a trailing backslash would produce a doubled separator that no collected path
            // matches.
            string templateFilePath = projectDirectory.ToUpper() + "\\DATA\\PELTELIN MASTER SHEET SET TEMPLATE.DST";

            // Searches the root and every folder below it, recursively.
            GetProjectFilesByExtension( projectDirectory, "*.dst", ref filesList );

            List<string> filteredFilesList = new List<string>();

            foreach( string filePath in filesList )
            {
                // Only an exact full-path match is excluded, so copies of the template stored in
                // other folders are still returned.
                if( filePath.ToUpper() != templateFilePath )
                {
                    filteredFilesList.Add( filePath );
                }
            }
            
            return filteredFilesList;            
        }

        /// <summary>
        /// Gets the project files by extension.
        /// </summary>
        /// <param name="projectDirectory">The project directory.</param>
        /// <param name="fileFormat">The file format.</param>
        /// <param name="fileList">The file list.</param>
        private static void GetProjectFilesByExtension( string projectDirectory, string fileFormat, ref List<string> fileList )
        {
            // Throws if the directory does not exist or cannot be read, and that exception is not
            // caught here.
            DirectoryInfo directoryInfo = new DirectoryInfo( projectDirectory );
            FileInfo[] fileInfo = directoryInfo.GetFiles( fileFormat );

            foreach( FileInfo tmpFile in fileInfo )
            {
                // Stored uppercased, so the paths used later as keys and in sheet data are
                // uppercase as well.
                fileList.Add( tmpFile.FullName.ToUpper() );
            }

            // Depth-first: a folder's own files come before those of its subfolders, which fixes
            // the order in which sheet sets are processed.
            foreach( DirectoryInfo diTmp in directoryInfo.GetDirectories() )
            {
                GetProjectFilesByExtension( diTmp.FullName, fileFormat, ref fileList );
            }
        }

        /// <summary>
        /// Processes the sheet set components.
        /// </summary>
        /// <param name="sheetSetData">The sheet set data.</param>
        /// <param name="sheetSetComponentEnumerator">The sheet set component enumerator.</param>
        /// <param name="filePath">The file path.</param>
        private static void ProcessSheetSetComponents( ECSO_SheetSetData sheetSetData, AutoCAD.IAcSmEnumComponent sheetSetComponentEnumerator, string filePath )
        {
            // Reads only the direct children of the sheet set; nested content is reached through
            // ProcessSubsetComponents.
            for( AutoCAD.IAcSmComponent component = sheetSetComponentEnumerator.Next(); component != null; component = sheetSetComponentEnumerator.Next() )
            {
                // Components are told apart by their interop type name; any component that is
                // neither a subset nor a sheet is ignored.
                if( component.GetTypeName() == "AcSmSubset" )
                {
                    AutoCAD.AcSmSubset subSet = (AutoCAD.AcSmSubset) component;
                    ProcessSubsetComponents( sheetSetData.SubSetDataList, subSet, filePath );
                }
                else if( component.GetTypeName() == "AcSmSheet" )
                {
                    AutoCAD.AcSmSheet sheet = (AutoCAD.AcSmSheet) component;
                    // Top-level sheets get an empty component name, which AddSheetComponent's
                    // switch turns into Unknown with reference id 99.
                    AddSheetComponent( sheetSetData.SheetDataList, sheet, filePath, "" );
                }
            }
        }
        
        /// <summary>
        /// Processes the subset components.
        /// </summary>
        /// <param name="subSetDataList">The sub set data list.</param>
        /// <param name="subSet">The sub set.</param>
        /// <param name="filePath">The file path.</param>
        private static void ProcessSubsetComponents( List<ECSO_SubSetData> subSetDataList, AutoCAD.AcSmSubset subSet, string filePath )
        {
            // Built fresh on every call, then either replaced by a matching entry already in the
            // list or filled and appended.
            ECSO_SubSetData currentSubSetData = new ECSO_SubSetData();
            currentSubSetData.SubSetName = subSet.GetName();
            currentSubSetData.SubSetDescription = subSet.GetDesc();


            // Contains relies on ECSO_SubSetData's own equality test; when it reports a match, the
            // first entry with the same name is reused, so the sheets of both subsets are merged
            // under that one entry.
            if( subSetDataList.Contains( currentSubSetData ))
            {
                foreach( ECSO_SubSetData ssd in subSetDataList )
                {
                    if( ssd.SubSetName == currentSubSetData.SubSetName )
                    {
                        // In this branch the existing entry keeps its properties, and the
                        // properties of the incoming subset are not read at all.
                        currentSubSetData = ssd;
                        break;
                    }
                }
            }
            else
            {
                // Add the other custom properties
                AutoCAD.IAcSmEnumProperty subSetCustomPropertyEnumerator = subSet.GetCustomPropertyBag().GetPropertyEnumerator();
                string subSetCustomPropertyName;
                AutoCAD.AcSmCustomPropertyValue subSetCustomPropertyValue;

                // Same null-terminated enumeration as at the sheet set level.
                subSetCustomPropertyEnumerator.Next( out subSetCustomPropertyName, out subSetCustomPropertyValue );

                while( subSetCustomPropertyValue != null )
                {
                    // Subset properties are kept only when flagged CUSTOM_SHEET_PROP, the same
                    // flag used for sheet properties.
                    if( subSetCustomPropertyValue.GetFlags() == AutoCAD.PropertyFlags.CUSTOM_SHEET_PROP )
                    {
                        ECSO_CustomPropertyBagData customPropertyData = new ECSO_CustomPropertyBagData();
                        customPropertyData.Name  = subSetCustomPropertyName;
                        // A null value becomes an empty string.
                        customPropertyData.Value = subSetCustomPropertyValue.GetValue() != null ? subSetCustomPropertyValue.GetValue().ToString() : "";
                        currentSubSetData.CustomSheetSetProperties.Add( customPropertyData );
                    }
                    subSetCustomPropertyEnumerator.Next( out subSetCustomPropertyName, out subSetCustomPropertyValue );
                }

                // Add to the list of subsets
                subSetDataList.Add( currentSubSetData );
            }

            // Walks the subset's direct children; each nested subset recurses into this subset's
            // own SubSetDataList, which mirrors the tree depth.
            AutoCAD.IAcSmEnumComponent sheetSetComponentEnumerator = subSet.GetSheetEnumerator();
            AutoCAD.IAcSmComponent component = sheetSetComponentEnumerator.Next();
            while( component != null )
            {       
                if( component.GetTypeName() == "AcSmSubset" )
                {
                    AutoCAD.AcSmSubset subSetComponent = (AutoCAD.AcSmSubset)component;                    
                    // The nested subset's sheets get its name as their component name, not the
                    // name of this outer subset.
                    ProcessSubsetComponents( currentSubSetData.SubSetDataList, subSetComponent, filePath );
                }

                if( component.GetTypeName() == "AcSmSheet" )
                {
                    AutoCAD.AcSmSheet sheetComponent = (AutoCAD.AcSmSheet) component;
                    // The subset's name becomes the sheet's component name; for example a sheet
                    // under a subset named Roadway Plans ends up with reference id 1.
                    AddSheetComponent( currentSubSetData.SheetDataList, sheetComponent, filePath, subSet.GetName() );
                }
                component = sheetSetComponentEnumerator.Next();
            }
        }

        /// <summary>
        /// Adds the sheet component.
        /// </summary>
        /// <param name="sheetDataList">The sheet data list.</param>
        /// <param name="sheet">The sheet.</param>
        /// <param name="filePath">The file path.</param>
        /// <param name="componentName">Name of the component.</param>
        private static void AddSheetComponent( List<ECSO_SheetData> sheetDataList, AutoCAD.AcSmSheet sheet, string filePath, string componentName )
        {
            // Builds one sheet record from the sheet, its layout, the .dst file and the sheet's
            // custom properties, then appends it to the given list.
            ECSO_SheetData currentSheetData = new ECSO_SheetData();
            currentSheetData.SheetNumber = sheet.GetNumber();
            currentSheetData.SheetTitle = sheet.GetTitle();
            currentSheetData.SheetName = sheet.GetName();
            currentSheetData.SheetLayoutName = sheet.GetLayout().GetName();
            currentSheetData.SheetDescription = sheet.GetDesc();
            currentSheetData.ComponentName = componentName;
            currentSheetData.SheetTypeName = sheet.GetTypeName();
            // The .dst path and its file-system dates are repeated on every sheet, so each sheet
            // record stands on its own.
            currentSheetData.DstFilePath = filePath;
            // special extraction for file information since we have the full path already
            currentSheetData.DstCreateDate = System.IO.File.GetCreationTime( filePath );
            currentSheetData.DstModifiedDate = System.IO.File.GetLastWriteTime( filePath );
            // The drawing path is read from the sheet's layout and parsed below, so it needs at
            // least one backslash and a dot in its file name; otherwise LastIndexOf returns -1 and
            // Substring or Remove throws.
            currentSheetData.DwgFilePath = sheet.GetLayout().GetFileName();

            // the following will be used to be able to tell if the number, title, component or sheet names has been changed
            currentSheetData.OriginalComponentName = componentName;
            // These copies keep the values as read, so later edits to number, title, component or
            // name can be detected by comparing the two sets.
            currentSheetData.OriginalSheetNumber = sheet.GetNumber();
            currentSheetData.OriginalSheetTitle = sheet.GetTitle();
            currentSheetData.OriginalSheetName = sheet.GetName();

            // extract DWG name with suffix for new DST file naming convention
            string tmpFilePath = currentSheetData.DwgFilePath;
            // For C:\P\ROAD\PLANRD01.dwg this gives the folder C:\P\ROAD, and the next two lines
            // give PLANRD01.
            string tmpFileDir = tmpFilePath.Substring( 0, tmpFilePath.LastIndexOf( "\\" ));
            string tmpFileName = tmpFilePath.Substring( tmpFilePath.LastIndexOf( "\\" ) + 1 );
            tmpFileName = tmpFileName.Remove( tmpFileName.LastIndexOf( "." ));
            string dwgEngFolder = tmpFileDir + "\\ENG_DATA\\";

            // Maps the component name to a numeric reference id by exact, case-sensitive match;
            // any name not listed, including the empty name given to top-level sheets, is
            // rewritten to Unknown with id 99.
            switch( componentName )
            {
                case "Primary Component":
                    currentSheetData.ComponentRefId = "0";
                    break;

                case "Roadway Plans":
                    currentSheetData.ComponentRefId = "1";
                    break;

                case "Signing and Pavement Marking Plans":
                    currentSheetData.ComponentRefId = "2";
                    break;

                case "Signalization Plans":
                    currentSheetData.ComponentRefId = "3";
                    break;

                case "Intelligent Transportation System (ITS) Plans":
                    currentSheetData.ComponentRefId = "4";
                    break;

                case "Lighting Plans":
                    currentSheetData.ComponentRefId = "5";
                    break;

                case "Landscape Plans":
                    currentSheetData.ComponentRefId = "6";
                    break;

                case "Architectural Plans":
                    currentSheetData.ComponentRefId = "7";
                    break;

                case "Structures Plans":
                    currentSheetData.ComponentRefId = "8";
                    break;

                case "Utility Joint Participation Agreement Plans":
                    currentSheetData.ComponentRefId = "9";
                    break;

                case "Right of Way Maps":
                    currentSheetData.ComponentRefId = "10";
                    break;
                // An explicit Unknown keeps its name and gets the same id 99 as the default case.
                case "Unknown":
                    currentSheetData.ComponentRefId = "99";
                    break;
                default:
                    currentSheetData.ComponentName = "Unknown";
                    currentSheetData.ComponentRefId = "99";
                    break;
            }

            string refId = currentSheetData.ComponentRefId.PadLeft( 2, '0' );
            string dwgNameWithSuffix = refId + "_" + currentSheetData.SheetNumber + "_" + tmpFileName;

            // The order is taken from the sheet number as read from the sheet.
            currentSheetData.SheetOrder = sheet.GetNumber();

            // Eight revision slots are created for every sheet and always appended, so a sheet
            // without revision properties still gets eight empty entries.
            ECSO_RevisionData revision1Data = new ECSO_RevisionData();
            ECSO_RevisionData revision2Data = new ECSO_RevisionData();
            ECSO_RevisionData revision3Data = new ECSO_RevisionData();
            ECSO_RevisionData revision4Data = new ECSO_RevisionData();
            ECSO_RevisionData revision5Data = new ECSO_RevisionData();
            ECSO_RevisionData revision6Data = new ECSO_RevisionData();
            ECSO_RevisionData revision7Data = new ECSO_RevisionData();
            ECSO_RevisionData revision8Data = new ECSO_RevisionData();

            // Iterate through the sheet property bag and extract the data
            AutoCAD.IAcSmEnumProperty sheetCustomPropertyEnumerator = sheet.GetCustomPropertyBag().GetPropertyEnumerator();
            // These values are overwritten by the first Next call and by the value checks below
            // before any of them is used.
            string sheetCustomPropertyName = " ";
            string sheetCustomPropertyValue = " ";
            AutoCAD.AcSmCustomPropertyValue sheetCustomPropertyValueRef;
            // The first property is fetched before the loop because the loop ends when the
            // returned value is null.
            sheetCustomPropertyEnumerator.Next( out sheetCustomPropertyName, out sheetCustomPropertyValueRef );

            while( sheetCustomPropertyValueRef != null )
            {
                // Only properties with exactly this flag are mapped; all others are skipped.
                if( sheetCustomPropertyValueRef.GetFlags() == AutoCAD.PropertyFlags.CUSTOM_SHEET_PROP ) //ie. the property is definable and will show up in the property Inspector
                {
                    if( sheetCustomPropertyValueRef.GetValue() != null )
                    {
                        sheetCustomPropertyValue = sheetCustomPropertyValueRef.GetValue().ToString();
                    }
                    else
                    {
                        // A null value is stored as a single space rather than an empty string, so
                        // it fails the numeric parse later in the same way a blank would.
                        sheetCustomPropertyValue = " ";
                    }

                    // Exact, case-sensitive name match: known names fill fixed fields, and
                    // anything else, including a differently cased known name, goes to the custom
                    // property list.
                    switch( sheetCustomPropertyName )
                    {
                        case "County1":
                            currentSheetData.County1 = sheetCustomPropertyValue;
                            break;

                        case "County2":
                            currentSheetData.County2 = sheetCustomPropertyValue;
                            break;

                        case "County3":
                            currentSheetData.County3 = sheetCustomPropertyValue;
                            break;                        

                        case "DesignCheckedBy":
                            currentSheetData.DesignCheckedBy = sheetCustomPropertyValue;
                            break;

                        case "DesignedBy":
                            currentSheetData.DesignedBy = sheetCustomPropertyValue;
                            break;

                        case "DrawingCheckedBy":
                            currentSheetData.DrawingCheckedBy = sheetCustomPropertyValue;
                            break;

                        case "DrawnBy":
                            currentSheetData.DrawnBy = sheetCustomPropertyValue;
                            break;

                        case "FPID1":
                            currentSheetData.FPID1 = sheetCustomPropertyValue;
                            break;

                        case "FPID2":
                            currentSheetData.FPID2 = sheetCustomPropertyValue;
                            break;

                        case "FPID3":
                            currentSheetData.FPID3 = sheetCustomPropertyValue;
                            break;

                        case "ProjectDescription":
                            currentSheetData.ProjectDescription = sheetCustomPropertyValue;
                            break;

                        // Each numbered group Revision, RevisionBy, RevisionDate and RevisionDesc
                        // with the same digit fills the slot of that number; digits above 8 fall
                        // through to the default branch.
                        case "Revision1":
                            revision1Data.RevisionNumber = sheetCustomPropertyValue;
                            break;
                        case "RevisionBy1":
                            revision1Data.RevisionBy = sheetCustomPropertyValue;
                            break;
                        case "RevisionDate1":
                            revision1Data.RevisionDate = sheetCustomPropertyValue;
                            break;
                        case "RevisionDesc1":
                            revision1Data.RevisionDesc = sheetCustomPropertyValue;
                            break;

                        case "Revision2":
                            revision2Data.RevisionNumber = sheetCustomPropertyValue;
                            break;
                        case "RevisionBy2":
                            revision2Data.RevisionBy = sheetCustomPropertyValue;
                            break;
                        case "RevisionDate2":
                            revision2Data.RevisionDate = sheetCustomPropertyValue;
                            break;
                        case "RevisionDesc2":
                            revision2Data.RevisionDesc = sheetCustomPropertyValue;
                            break;

                        case "Revision3":
                            revision3Data.RevisionNumber = sheetCustomPropertyValue;
                            break;
                        case "RevisionBy3":
                            revision3Data.RevisionBy = sheetCustomPropertyValue;
                            break;
                        case "RevisionDate3":
                            revision3Data.RevisionDate = sheetCustomPropertyValue;
                            break;
                        case "RevisionDesc3":
                            revision3Data.RevisionDesc = sheetCustomPropertyValue;
                            break;

                        case "Revision4":
                            revision4Data.RevisionNumber = sheetCustomPropertyValue;
                            break;
                        case "RevisionBy4":
                            revision4Data.RevisionBy = sheetCustomPropertyValue;
                            break;
                        case "RevisionDate4":
                            revision4Data.RevisionDate = sheetCustomPropertyValue;
                            break;
                        case "RevisionDesc4":
                            revision4Data.RevisionDesc = sheetCustomPropertyValue;
                            break;

                        case "Revision5":
                            revision5Data.RevisionNumber = sheetCustomPropertyValue;
                            break;
                        case "RevisionBy5":
                            revision5Data.RevisionBy = sheetCustomPropertyValue;
                            break;
                        case "RevisionDate5":
                            revision5Data.RevisionDate = sheetCustomPropertyValue;
                            break;
                        case "RevisionDesc5":
                            revision5Data.RevisionDesc = sheetCustomPropertyValue;
                            break;

                        case "Revision6":
                            revision6Data.RevisionNumber = sheetCustomPropertyValue;
                            break;
                        case "RevisionBy6":
                            revision6Data.RevisionBy = sheetCustomPropertyValue;
                            break;
                        case "RevisionDate6":
                            revision6Data.RevisionDate = sheetCustomPropertyValue;
                            break;
                        case "RevisionDesc6":
                            revision6Data.RevisionDesc = sheetCustomPropertyValue;
                            break;

                        case "Revision7":
                            revision7Data.RevisionNumber = sheetCustomPropertyValue;
                            break;
                        case "RevisionBy7":
                            revision7Data.RevisionBy = sheetCustomPropertyValue;
                            break;
                        case "RevisionDate7":
                            revision7Data.RevisionDate = sheetCustomPropertyValue;
                            break;
                        case "RevisionDesc7":
                            revision7Data.RevisionDesc = sheetCustomPropertyValue;
                            break;

                        case "Revision8":
                            revision8Data.RevisionNumber = sheetCustomPropertyValue;
                            break;
                        case "RevisionBy8":
                            revision8Data.RevisionBy = sheetCustomPropertyValue;
                            break;
                        case "RevisionDate8":
                            revision8Data.RevisionDate = sheetCustomPropertyValue;
                            break;
                        case "RevisionDesc8":
                            revision8Data.RevisionDesc = sheetCustomPropertyValue;
                            break;

                        case "RoadNumber":
                            currentSheetData.RoadNumber = sheetCustomPropertyValue;
                            break;

                        case "Struct. Project Name":
                            currentSheetData.StructProjectName = sheetCustomPropertyValue;
                            break;
                                                                       
                        // Unrecognized properties are kept by name and value, so they are carried
                        // along rather than lost.
                        default:
                            ECSO_CustomPropertyBagData sheetCustomPropertyData = new ECSO_CustomPropertyBagData();
                            sheetCustomPropertyData.Name = sheetCustomPropertyName;
                            sheetCustomPropertyData.Value = sheetCustomPropertyValue;
                            currentSheetData.CustomPropertyBagDataList.Add( sheetCustomPropertyData );
                            break;
                    }
                }
                sheetCustomPropertyEnumerator.Next( out sheetCustomPropertyName, out sheetCustomPropertyValueRef );
            }

            // Appended in slot order 1 to 8, so the position in the list matches the digit in the
            // property names.
            currentSheetData.RevisionDataList.Add( revision1Data );
            currentSheetData.RevisionDataList.Add( revision2Data );
            currentSheetData.RevisionDataList.Add( revision3Data );
            currentSheetData.RevisionDataList.Add( revision4Data );
            currentSheetData.RevisionDataList.Add( revision5Data );
            currentSheetData.RevisionDataList.Add( revision6Data );
            currentSheetData.RevisionDataList.Add( revision7Data );
            currentSheetData.RevisionDataList.Add( revision8Data );

            // Raises the shared maximum; values that are blank, a single space or non-numeric fail
            // the parse and are skipped, and parsing follows the current culture.
            foreach( ECSO_RevisionData revision in currentSheetData.RevisionDataList )
            {
                string revisionNumberString = revision.RevisionNumber;
                double revisionNumber;

                // Check if the RevisionNumber is not null or blank
                if (double.TryParse(revisionNumberString, out revisionNumber))
                {
                    // revision number is a valid double
                    if (revisionNumber > highestRevisionNumber)
                    {
                        // The comparison uses the full double, but the stored value is truncated:
                        // 2.5 beats 2 and stores 2, while 3 then stores 3.
                        highestRevisionNumber = (int)revisionNumber;
                    }
                }
            }
            
            // Appended only after all properties are read, so the list never holds a half-filled
            // sheet.
            sheetDataList.Add( currentSheetData );
        }

        /// <summary>
        /// True when the sheet set holds at least one sheet at any depth; for example 0 top-level
        /// sheets plus one subset with 3 sheets whose nested subset has 2 gives 5, so the set is
        /// kept.
        /// </summary>
        private static bool DSTContainsSheets( ECSO_SheetSetData sheetSetData )
        {
            int numSheets = sheetSetData.SheetDataList.Count;

            // Adds the sheets of every subset, at all nesting levels, onto the top-level count.
            GetNumberOfSheets( sheetSetData.SubSetDataList, ref numSheets );

            if( numSheets > 0 )
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Adds each subset's sheet count to numSheets and recurses into its children, so every
        /// level is counted exactly once.
        /// </summary>
        private static void GetNumberOfSheets ( List<ECSO_SubSetData> subSetDataList, ref int numSheets)
        {
            foreach (ECSO_SubSetData ssd in subSetDataList)
            {
                // The check only skips a call that would add nothing; an empty child list
                // contributes 0 either way.
                if( ssd.SubSetDataList.Count > 0)
                {
                    GetNumberOfSheets( ssd.SubSetDataList, ref numSheets );
                }
                // Counts only this subset's own sheets; sheets in nested subsets were added by the
                // recursive call above.
                numSheets += ssd.SheetDataList.Count;
            }
        }
    }
}
