/*
 * Creates and edits AutoCAD sheet set (.dst) files through the Sheet Set Manager COM library. The
 * methods that start from a path follow one sequence: a manager object creates or opens a sheet
 * set database, AutoCADDatabaseUtilities locks it, the sheet set, a subset or a custom property is
 * changed, and the database is unlocked and then closed through the same manager. The
 * CreateSheetSet command builds a fixed template: it names the set, blanks a list of sheet-level
 * custom properties, points new sheets at the set's folder and adds ten subsets. The sheet and
 * property helpers that take an open sheet set or subset do no opening or locking of their own.
 */
using PELTELIN.CADD.Civil3D.Core;
using System;
using System.Runtime.InteropServices;
using System.EnterpriseServices;
using System.IO;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

using ACSMCOMPONENTS24Lib;

namespace PELTELIN.CADD.Civil3D
{
    /// <summary>
    /// Exposed to COM under a fixed GUID and ProgId; with ClassInterfaceType.None no class
    /// interface is generated, so COM clients reach the class through ISheetSetDataWriter. Deriving
    /// from ServicedComponent makes it a COM+ (Enterprise Services) component.
    /// </summary>
    [Guid("8DC1E110-EA95-4A91-9B2D-61B67F5DDB6D"),
    ProgId("PELTELIN.CADD.Civil3D.SheetSetDataWriter"),
    ClassInterface(ClassInterfaceType.None)]
    public class SheetSetDataWriter : ServicedComponent, Civil3D.ISheetSetDataWriter
    {
        #region CreateSheetSet
        /// <summary>
        /// Registers the AutoCAD command CreateSheetSet, which runs with no arguments, so every
        /// setting comes from the fixed values below.
        /// </summary>
        [CommandMethod("CreateSheetSet")]
        public void CreateSheetSet()
        {
            string sheetSetDirectoryPath = @"C:\e\Projects\222333444455";
            string sheetSetFileName = "PELTELIN MASTER SHEET SET TEMPLATE.DST";
            string sheetSetName = "PELTELIN2012 Master SheetSet Template";
            string sheetSetDesc = "PELTELIN2012 Master SheetSet Template Created through AutoCAD API.";

            // Passed as the layout name only when the template path names an existing file.
            string layoutName = "";

            // Joins the folder and file name with one backslash, giving the .dst path inside the
            // target folder.
            string sheetSetFilePath = sheetSetDirectoryPath + "\\" + sheetSetFileName;
            string dataLinkLocation = "";

            // Nothing is created, and nothing is reported, when the target folder does not exist.
            if (Directory.Exists(sheetSetDirectoryPath))
            {
                AcSmSheetSetMgr sheetSetManager = new AcSmSheetSetMgr();
                AcSmDatabase sheetSetDatabase = new AcSmDatabase();
                AcSmSheetSet sheetSet = new AcSmSheetSet();

                try
                {
                    // The final true argument is passed through to CreateDatabase unchanged; the
                    // returned database replaces the instance created above, and its sheet set is
                    // read right after.
                    sheetSetDatabase = sheetSetManager.CreateDatabase(sheetSetFilePath, dataLinkLocation, true);

                    sheetSet = sheetSetDatabase.GetSheetSet();

                    // All edits below happen between this lock and the unlock before Close, and
                    // the catch block repeats the unlock and close.
                    AutoCADDatabaseUtilities.LockDatabase(sheetSetDatabase);

                    #region Configure Basic Properties
                    // Both the database and the sheet set it holds get the same name and
                    // description.
                    sheetSetDatabase.SetName(sheetSetName);
                    sheetSetDatabase.SetDesc(sheetSetDesc);

                    sheetSet.SetName(sheetSetName);
                    sheetSet.SetDesc(sheetSetDesc);
                    #endregion Configure Basic Properties

                    #region Configure Custom Properties
                    // Walks the existing custom property bag: Next fills the name and value by out
                    // parameters, and a null value ends the loop.
                    IAcSmEnumProperty propertyEnum = sheetSet.GetCustomPropertyBag().GetPropertyEnumerator();
                    string name = "";
                    AcSmCustomPropertyValue propertyValues;
                    propertyEnum.Next(out name, out propertyValues);
                    while (propertyValues != null)
                    {
                        // Only sheet-level properties are touched; entries flagged as sheet-set
                        // properties pass through unchanged.
                        if (propertyValues.GetFlags() == PropertyFlags.CUSTOM_SHEET_PROP)
                        {
                            switch (name)
                            {
                                // County1 is left with its current value, as is any name not
                                // listed here.
                                case "County1":
                                    break;

                                case "County2":
                                    propertyValues.SetValue("");
                                    break;

                                case "County3":
                                    propertyValues.SetValue("");
                                    break;

                                case "DesignCheckedBy":
                                    propertyValues.SetValue("");
                                    break;

                                case "DesignedBy":
                                    propertyValues.SetValue("");
                                    break;

                                case "DrawingCheckedBy":
                                    propertyValues.SetValue("");
                                    break;

                                case "DrawnBy":
                                    propertyValues.SetValue("");
                                    break;

                                case "eSignature":
                                    propertyValues.SetValue("");
                                    break;

                                case "FPID2":
                                    propertyValues.SetValue("");
                                    break;

                                case "FPID3":
                                    propertyValues.SetValue("");
                                    break;

                                case "RoadNumber":
                                    propertyValues.SetValue("");
                                    break;

                                case "SheetDescription":
                                    propertyValues.SetValue("");
                                    break;

                                case "Struct. Project Name":
                                    propertyValues.SetValue("");
                                    break;

                                default:
                                    break;
                            }
                        }
                        // Advancing at the bottom of the loop is what moves the loop toward the
                        // null value that ends it.
                        propertyEnum.Next(out name, out propertyValues);
                    }
                    #endregion Configure Custom Properties

                    #region Configure DWT Layout Properties
                    // The location reference is read, changed and written back, so new sheets
                    // default to the sheet set's own folder.
                    IAcSmFileReference newSheetLocation = sheetSet.GetNewSheetLocation();
                    newSheetLocation.SetFileName(sheetSetDirectoryPath);
                    sheetSet.SetNewSheetLocation(newSheetLocation);

                    // The default template layout is replaced only when the template path names an
                    // existing file; otherwise it stays as CreateDatabase set it.
                    if (File.Exists(dataLinkLocation))
                    {
                        AcSmAcDbLayoutReference Layout = sheetSet.GetDefDwtLayout(); ;
                        Layout.SetFileName(dataLinkLocation);
                        Layout.SetName(layoutName);
                        sheetSet.SetDefDwtLayout(Layout);
                    }
                    // At sheet set level the user is prompted for a template when a sheet is made,
                    // while each subset added below turns that prompt off.
                    sheetSet.SetPromptForDwt(true);
                    #endregion Configure DWT Layout Properties
                    #region Configure SubSets
                    // Each call creates one subset under the still-locked database; the ten
                    // subsets are added in this order.
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Roadway Plans", "Roadway Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Signing and Pavement Marking Plans", "Signing and Pavement Marking Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Signalization Plans", "Signalization Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Intelligent Transportatiopn System(ITS) Plans", "Intelligent Transportatiopn System(ITS) Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Lighting Plans", "Lighting Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Landscape Plans", "Landscape Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Architectural Plans", "Architectural Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Structures Plans", "Structures Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Utility Joint Participation Agreement Plans", "Utility Joint Participation Agreement Plans SubSet");
                    AddSubSetToSheetSet_CM(sheetSet, sheetSetFilePath, "Right of Way Maps", "Right of Way Maps SubSet");
                    #endregion Configure SubSets

                    // Unlocking comes before Close on the success path, matching the order used in
                    // the catch block.
                    AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                    sheetSetManager.Close(sheetSetDatabase);
                }
                catch (System.Exception ex)
                {
                    // The message is read and the exception is not rethrown, so the command ends
                    // quietly after unlocking and closing.
                    string test = ex.Message;

                    AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                    sheetSetManager.Close(sheetSetDatabase);
                }
            }
        }

        /// <summary>
        /// Creates one subset and sets its new-sheet location to the folder of the path passed in.
        /// Callers here pass the sheet set file path. The caller must already hold the database lock.
        /// </summary>
        private void AddSubSetToSheetSet_CM(
            AcSmSheetSet sheetSet,
            string sheetSetFilePath, string subSetName, string subSetDesc)
        {
            AcSmSubset subSet = (AcSmSubset)sheetSet.CreateSubset(subSetName, subSetDesc);
            IAcSmFileReference newSheetLocation = subSet.GetNewSheetLocation();
            // Path.GetDirectoryName strips the file name, so a path such as "D:\Sets\A.dst" gives
            // "D:\Sets", the folder holding the .dst.
            newSheetLocation.SetFileName(Path.GetDirectoryName(sheetSetFilePath));
            subSet.SetNewSheetLocation(newSheetLocation);

            // New sheets created in this subset do not prompt for a drawing template.
            subSet.SetPromptForDwt(false);

            AcSmAcDbLayoutReference subSetLayout = subSet.GetDefDwtLayout();
        }

        /// <summary>
        /// Builds a new property value bound to the sheet set by InitNew, flags it as a sheet-set
        /// (not sheet) property and stores it under the given name. It neither opens nor locks a
        /// database, so it relies on the caller having an open, locked sheet set.
        /// </summary>
        private void AddCustomPropertyToSheetSet_CM(AcSmSheetSet sheetSet, string propertyName, string propertyValue)
        {
            AcSmCustomPropertyBag propertyBag = sheetSet.GetCustomPropertyBag();
            AcSmCustomPropertyValue propertyValue2 = new AcSmCustomPropertyValue();
            propertyValue2.InitNew(sheetSet);
            propertyValue2.SetFlags(PropertyFlags.CUSTOM_SHEETSET_PROP);
            propertyValue2.SetValue(propertyValue);
            propertyBag.SetProperty(propertyName, propertyValue2);
        }
        #endregion CreateSheetSet

        #region Properties
        /// <summary>
        /// Creates and saves a new sheet set file and returns its sheet set object, which was read
        /// before the database was closed. If an exception occurs before GetSheetSet, the method
        /// still returns, with null.
        /// </summary>
        public AcSmSheetSet CreateNewSheetSet(string sheetSetDirectoryPath, string sheetSetFileName,
                    string sheetSetName, string sheetSetDesc,
                    string layoutFileName, string layoutName)
        {
            string layoutDirectoryPath = "";
            // With "D:\Sets" and "A.dst" this gives "D:\Sets\A.dst"; a folder ending in a
            // backslash would yield a doubled separator.
            string sheetSetFilePath = sheetSetDirectoryPath + "\\" + sheetSetFileName;
            string layoutFilePath = layoutDirectoryPath + "\\" + layoutFileName;
            // The path passed to CreateDatabase and checked by File.Exists is the value assigned
            // here, not the joined layout path above.
            layoutFilePath = "";

            AcSmSheetSetMgr sheetSetManager = null;
            AcSmDatabase sheetSetDatabase = null;
            AcSmSheetSet sheetSet = null;
            try
            {
                sheetSetManager = new AcSmSheetSetMgr();
                sheetSetDatabase = sheetSetManager.CreateDatabase(sheetSetFilePath, layoutFilePath, true);
                sheetSet = sheetSetDatabase.GetSheetSet();

                AutoCADDatabaseUtilities.LockDatabase(sheetSetDatabase);

                sheetSetDatabase.SetName(sheetSetName);
                sheetSetDatabase.SetDesc(sheetSetDesc);

                sheetSet.SetName(sheetSetName);
                sheetSet.SetDesc(sheetSetDesc);

                // The new-sheet location is changed only when the target folder exists; the sheet
                // set file itself is created either way.
                if (Directory.Exists(sheetSetDirectoryPath))
                {
                    IAcSmFileReference newSheetLocation = sheetSetDatabase.GetSheetSet().GetNewSheetLocation();
                    newSheetLocation.SetFileName(sheetSetDirectoryPath);
                    sheetSetDatabase.GetSheetSet().SetNewSheetLocation(newSheetLocation);
                }

                if (File.Exists(layoutFilePath))
                {
                    AcSmAcDbLayoutReference Layout = sheetSetDatabase.GetSheetSet().GetDefDwtLayout();
                    Layout.SetFileName(layoutFilePath);
                    Layout.SetName(layoutName);
                    sheetSetDatabase.GetSheetSet().SetDefDwtLayout(Layout);
                }

                // Sheets created in this set do not prompt for a template.
                sheetSetDatabase.GetSheetSet().SetPromptForDwt(false);
                AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                sheetSetManager.Close(sheetSetDatabase);
            }
            catch (System.Exception ex)
            {
                // The exception is swallowed after cleanup, and the method continues to the return
                // below.
                string test = ex.Message;

                AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                sheetSetManager.Close(sheetSetDatabase);
            }

            return sheetSet;
        }
        #endregion Properties

        #region Sheet
        /// <summary>
        /// Adds a sheet to a sheet set that the caller has already opened and locked, then
        /// positions it with InsertComponent and returns it.
        /// </summary>
        private static AcSmSheet AddNewSheetToSheetSet(AcSmSheetSet sheetSet,
                            string sheetTitle, string sheetDesc, string sheetNum)
        {
            AcSmSheet sheet = new AcSmSheet();
            sheet.SetTitle(sheetTitle);
            sheet.SetNumber(sheetNum);

            // The kept sheet is the one AddNewSheet returns; the title and number set just above
            // apply to the instance it replaces, so the number is set again on the kept sheet.
            sheet = sheetSet.AddNewSheet(sheetTitle, sheetDesc);
            sheet.SetNumber(sheetNum);
            // The sheet is placed relative to the first component the sheet enumerator yields.
            sheetSet.InsertComponent(sheet, sheetSet.GetSheetEnumerator().Next());

            return sheet;
        }

        /// <summary>
        /// Opens an existing sheet set file, adds one subset whose new sheets go to the file's
        /// folder, and saves by closing. Returns true on success and false for an AutoCAD runtime
        /// exception; COM exceptions are rethrown after cleanup, and other exception types pass
        /// through without unlocking.
        /// </summary>
        private bool AddNewSubSetToSheetSet(string sheetSetFilePath, string subsetName,
                            string subsetDesc, string dwtLayoutFilePath, string layoutName)
        {
            AcSmSheetSetMgr sheetSetManager = null;
            AcSmDatabase sheetSetDatabase = null;

            try
            {
                sheetSetManager = new AcSmSheetSetMgr();
                // The database is opened from the file rather than created, so the file must
                // already exist.
                sheetSetDatabase = sheetSetManager.OpenDatabase(sheetSetFilePath, true);

                AcSmSheetSet sheetSet = sheetSetDatabase.GetSheetSet();

                AutoCADDatabaseUtilities.LockDatabase(sheetSetDatabase);

                AcSmSubset subSet = (AcSmSubset)sheetSet.CreateSubset(subsetName, subsetDesc);
                IAcSmFileReference newSheetLocation = subSet.GetNewSheetLocation();
                // As in AddSubSetToSheetSet_CM, the subset's new-sheet location is the sheet set
                // file's directory.
                newSheetLocation.SetFileName(Path.GetDirectoryName(sheetSetFilePath));
                subSet.SetNewSheetLocation(newSheetLocation);

                AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                sheetSetManager.Close(sheetSetDatabase);
            }
            catch (COMException)
            {
                // OpenDatabase may be the call that threw, leaving the database null; unlock and
                // close run only when it was opened.
                if (sheetSetDatabase != null)
                {
                    AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                    sheetSetManager.Close(sheetSetDatabase);
                }
                // The COM exception reaches the caller unchanged after the database is released.
                throw;
            }
            catch (Autodesk.AutoCAD.Runtime.Exception)
            {
                AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                sheetSetManager.Close(sheetSetDatabase);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Same steps as AddNewSheetToSheetSet, applied to a subset the caller has already opened
        /// and locked.
        /// </summary>
        private static AcSmSheet AddNewSheetToSubset(AcSmSubset subSet,
                            string sheetTitle, string sheetDesc, string sheetNum)
        {
            AcSmSheet sheet = new AcSmSheet();
            sheet.SetTitle(sheetTitle);
            sheet.SetNumber(sheetNum);

            // The kept sheet is the one AddNewSheet returns; the earlier title and number do not
            // carry over to it, so the number is set again on it.
            sheet = subSet.AddNewSheet(sheetTitle, sheetDesc);
            sheet.SetNumber(sheetNum);
            // Positions the sheet relative to the first component the subset's sheet enumerator
            // yields.
            subSet.InsertComponent(sheet, subSet.GetSheetEnumerator().Next());

            return sheet;
        }

        /// <summary>
        /// Opens an existing sheet set file, stores one sheet-set-level custom property under the
        /// given name, and closes the file. Returns true on success and false for an AutoCAD
        /// runtime exception; other exception types, COM ones included, leave this method without
        /// the unlock and close.
        /// </summary>
        private bool AddNewCustomPropertyToSheetSet(string sheetSetFilePath, string propertyName, string propertyValue)
        {
            AcSmSheetSetMgr sheetSetManager = null;
            AcSmDatabase sheetSetDatabase = null;
            AcSmSheetSet sheetSet = null;

            try
            {
                sheetSetManager = new AcSmSheetSetMgr();
                sheetSetDatabase = sheetSetManager.OpenDatabase(sheetSetFilePath, true);

                sheetSet = sheetSetDatabase.GetSheetSet();
                AutoCADDatabaseUtilities.LockDatabase(sheetSetDatabase);

                AcSmCustomPropertyBag propertyBag = sheetSet.GetCustomPropertyBag();
                AcSmCustomPropertyValue propertyValueToAdd = new AcSmCustomPropertyValue();
                // InitNew ties the new value to this sheet set before its flag and value are set
                // and it is added to the bag.
                propertyValueToAdd.InitNew(sheetSet);
                propertyValueToAdd.SetFlags(PropertyFlags.CUSTOM_SHEETSET_PROP);
                propertyValueToAdd.SetValue(propertyValue);
                propertyBag.SetProperty(propertyName, propertyValueToAdd);

                AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                sheetSetManager.Close(sheetSetDatabase);
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                string test = ex.Message;
                AutoCADDatabaseUtilities.UnlockDatabase(sheetSetDatabase);
                sheetSetManager.Close(sheetSetDatabase);
                return false;
            }

            return true;
        }
        #endregion Sheet
    }
}
