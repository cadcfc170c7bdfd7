/*
 * Checks a list of sheet records before project operations and collects each problem found as a
 * ValidationErrorReportData row. Each public Validate method stores the caller's list in
 * sheetDataList, clears the shared error list, runs a fixed set of private CheckFor passes that
 * append to it, and returns that list. The variants differ only in which passes they run:
 * ValidateProject runs all of them, while the plotting, file-creation and saving variants each
 * leave some out. The renumbering check works differently: it predicts each sheet's new name and
 * tests it against existing names in the same sheet set and component. The duplicate-file and
 * duplicate-name passes compare each record only with the one before it, so their results depend
 * on the list's order.
 */
using System;
using System.Collections.Generic;

using PELTELIN.CADD.Civil3D.Core;
using System.IO;
using System.ComponentModel;
using PELTELIN.CADD.Reports.Core;
using System.Linq;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// An instance keeps the last input and the last result in fields, so each call overwrites what
    /// the previous call left behind.
    /// </summary>
    public class ProjectValidator
    {

        #region "Variables"

        /// <summary>
        /// The list the CheckFor passes read. Each public Validate method sets it before any pass
        /// runs, and it stays null until the first call.
        /// </summary>
        private List<ECSO_SheetData> sheetDataList;
        /// <summary>
        /// Created once and reused. Every Validate call clears it and returns this same object, so
        /// a list returned earlier on the same instance is emptied and refilled by the next call.
        /// </summary>
        private List<ValidationErrorReportData> validationErrorList = new List<ValidationErrorReportData>();

        #endregion

        #region "Validate.."

        /// <summary>
        /// Runs all five passes. Errors come out grouped by pass, in call order, and an empty list
        /// means no problem was found.
        /// </summary>
        public List<ValidationErrorReportData> ValidateProject(List<ECSO_SheetData> sheetDataListIn)
        {

            sheetDataList = sheetDataListIn;

            validationErrorList.Clear();
            this.CheckForMissingSheetSetFiles();
            this.CheckForMissingDrawingFiles();
            this.CheckForMissingPlotFiles();
            this.CheckForBlankValues();
            this.CheckForNonUniqueSheetNames();
            return validationErrorList;

        }

        /// <summary>
        /// Same passes as ValidateProject, except the plot file pass.
        /// </summary>
        public List<ValidationErrorReportData> ValidateBeforePlotting(List<ECSO_SheetData> sheetDataListIn)
        {

            sheetDataList = sheetDataListIn;

            validationErrorList.Clear();
            this.CheckForMissingSheetSetFiles();
            this.CheckForMissingDrawingFiles();
            this.CheckForBlankValues();
            this.CheckForNonUniqueSheetNames();
            return validationErrorList;

        }

        /// <summary>
        /// Skips both file-existence passes for sheet sets and drawings, and checks only plot
        /// files, blank fields and repeated names.
        /// </summary>
        public List<ValidationErrorReportData> ValidateBeforeFileCreation(List<ECSO_SheetData> sheetDataListIn)
        {

            sheetDataList = sheetDataListIn;

            validationErrorList.Clear();
            this.CheckForMissingPlotFiles();
            this.CheckForBlankValues();
            this.CheckForNonUniqueSheetNames();
            return validationErrorList;

        }

        /// <summary>
        /// Runs the same passes, in the same order, as ValidateBeforePlotting.
        /// </summary>
        public List<ValidationErrorReportData> ValidateBeforeSaving(List<ECSO_SheetData> sheetDataListIn)
        {

            sheetDataList = sheetDataListIn;

            validationErrorList.Clear();
            this.CheckForMissingSheetSetFiles();
            this.CheckForMissingDrawingFiles();
            this.CheckForBlankValues();
            this.CheckForNonUniqueSheetNames();
            return validationErrorList;

        }

        /// <summary>
        /// Uses mainForm.MasterSheetDataList as the project sheets that are searched for names
        /// already in use.
        /// </summary>
        public List<ValidationErrorReportData> ValidateBeforeRenumbering(List<ECSO_SheetData> sheetDataListIn, string dstFilePath, string componentName, string prefix, decimal startingNumber, decimal increment) =>
            ValidateBeforeRenumbering(mainForm.MasterSheetDataList, sheetDataListIn, dstFilePath, componentName, prefix, startingNumber, increment);

        /// <summary>
        /// As above, against the given project sheets (the older organizer program (214) hands in its own window's).
        /// </summary>
        public List<ValidationErrorReportData> ValidateBeforeRenumbering(List<ECSO_SheetData> projectSheetDataList, List<ECSO_SheetData> sheetDataListIn, string dstFilePath, string componentName, string prefix, decimal startingNumber, decimal increment)
        {

            // Upper-cased original names of every project sheet in the target sheet set and
            // component; a proposed new name must not match any of these.
            List<string> originalNames = new List<string>();

            foreach (ECSO_SheetData sDataRef in projectSheetDataList)
            {
                // Sheet set paths are compared without regard to case, but the component name in
                // the next test must match exactly.
                if (sDataRef.DstFilePath.ToUpper() == dstFilePath.ToUpper())
                {
                    if (sDataRef.ComponentName == componentName)
                    {
                        // If the sheets being renumbered are in the project list, their own
                        // original names are included here too.
                        originalNames.Add(sDataRef.OriginalSheetName.ToUpper());
                    }
                }


            }

            // Stored even though no CheckFor pass runs here, so the field always holds the latest
            // input.
            sheetDataList = sheetDataListIn;

            // Position of the current sheet in sheetDataListIn. It is kept as a decimal so it can
            // multiply the increment directly.
            decimal increaseMultiplier = 0;

            // Renumbering errors replace any errors left from an earlier call.
            validationErrorList.Clear();

            foreach (ECSO_SheetData sRef in sheetDataListIn)
            {
                // Sheets are numbered in list order. With startingNumber 10 and increment 5, the
                // first three sheets get 10, 15 and 20. decimal.ToString keeps the value's scale,
                // so a startingNumber of 1.50 produces "1.50".
                string newSheetNumber = (startingNumber + (increment * increaseMultiplier)).ToString();

                // A prefix made only of spaces is ignored. Any other prefix is joined untrimmed,
                // so "C-" with 20 gives "C-20".
                if (prefix.Trim() != "")
                {
                    newSheetNumber = prefix + newSheetNumber;
                }

                // A name is the number, one space, then the title, for example "C-20 Site Plan".
                // This is the form compared with the original names.
                string newSheetName = newSheetNumber + " " + sRef.SheetTitle;

                // Both sides are upper-cased, so the match ignores case.
                if (originalNames.Contains(newSheetName.ToUpper()))
                {

                    // The error row holds the sheet's current values; the proposed name appears
                    // only in the message.
                    ValidationErrorReportData ver = new ValidationErrorReportData();

                    ver.DstFilePath = sRef.DstFilePath;
                    ver.DwgFilePath = sRef.DwgFilePath;
                    ver.ComponentName = sRef.ComponentName;
                    ver.SheetNumber = sRef.SheetNumber;
                    ver.SheetTitle = sRef.SheetTitle;
                    ver.SheetName = sRef.SheetName;
                    ver.SheetDescription = sRef.SheetDescription;
                    ver.DesignCheckedBy = sRef.DesignCheckedBy;
                    ver.DesignedBy = sRef.DesignedBy;
                    ver.DrawingCheckedBy = sRef.DrawingCheckedBy;
                    ver.DrawnBy = sRef.DrawnBy;
                    ver.OriginalComponentName = sRef.OriginalComponentName;
                    ver.OriginalSheetNumber = sRef.OriginalSheetNumber;
                    ver.OriginalSheetTitle = sRef.OriginalSheetTitle;
                    ver.OriginalSheetName = sRef.OriginalSheetName;

                    ver.ErrorType = "Unable to Re-Number Sheet!";
                    ver.ErrorMessage = "The name, " + newSheetName + ", is already in use. You will have to enter a different name.";

                    validationErrorList.Add(ver);

                }

                // Advances for every sheet, whether or not it raised an error, so the numbers stay
                // evenly spaced.
                increaseMultiplier += 1;

            }

            return validationErrorList;

        }

        #endregion

        #region "CheckFor..."

        /// <summary>
        /// Reports one error for each run of consecutive sheets that share a sheet set path. If the
        /// same missing file appears again after a different path, it is reported again. The
        /// comparison is case-sensitive, and because the previous path starts empty, a first sheet
        /// with an empty path is not checked.
        /// </summary>
        private void CheckForMissingSheetSetFiles()
        {

            string prevDstFilePath;
            prevDstFilePath = "";

            foreach (ECSO_SheetData sRef in sheetDataList)
            {

                string currDstFilePath;
                currDstFilePath = sRef.DstFilePath;

                if (currDstFilePath != prevDstFilePath)
                {
                    if (this.FileFound(currDstFilePath) == false)
                    {

                        // The error row is built from the first sheet of the run.
                        ValidationErrorReportData ver = new ValidationErrorReportData();

                        ver.DstFilePath = sRef.DstFilePath;
                        ver.DwgFilePath = sRef.DwgFilePath;
                        ver.ComponentName = sRef.ComponentName;
                        ver.SheetNumber = sRef.SheetNumber;
                        ver.SheetTitle = sRef.SheetTitle;
                        ver.SheetName = sRef.SheetName;
                        ver.SheetDescription = sRef.SheetDescription;
                        ver.DesignCheckedBy = sRef.DesignCheckedBy;
                        ver.DesignedBy = sRef.DesignedBy;
                        ver.DrawingCheckedBy = sRef.DrawingCheckedBy;
                        ver.DrawnBy = sRef.DrawnBy;
                        ver.OriginalComponentName = sRef.OriginalComponentName;
                        ver.OriginalSheetNumber = sRef.OriginalSheetNumber;
                        ver.OriginalSheetTitle = sRef.OriginalSheetTitle;
                        ver.OriginalSheetName = sRef.OriginalSheetName;

                        ver.ErrorType = "File Not Found!";
                        ver.ErrorMessage = "Missing SheetSet(.DST) File!";

                        validationErrorList.Add(ver);

                    }
                }

                prevDstFilePath = currDstFilePath;

            }

        }

        /// <summary>
        /// Uses the same run-based approach as CheckForMissingSheetSetFiles, applied to each
        /// sheet's drawing path.
        /// </summary>
        private void CheckForMissingDrawingFiles()
        {

            string prevDwgFilePath;
            prevDwgFilePath = "";

            foreach (ECSO_SheetData sRef in sheetDataList)
            {

                string currDwgFilePath;
                currDwgFilePath = sRef.DwgFilePath;

                if (currDwgFilePath != prevDwgFilePath)
                {
                    if (this.FileFound(currDwgFilePath) == false)
                    {

                        ValidationErrorReportData ver = new ValidationErrorReportData();

                        ver.DstFilePath = sRef.DstFilePath;
                        ver.DwgFilePath = sRef.DwgFilePath;
                        ver.ComponentName = sRef.ComponentName;
                        ver.SheetNumber = sRef.SheetNumber;
                        ver.SheetTitle = sRef.SheetTitle;
                        ver.SheetName = sRef.SheetName;
                        ver.SheetDescription = sRef.SheetDescription;
                        ver.DesignCheckedBy = sRef.DesignCheckedBy;
                        ver.DesignedBy = sRef.DesignedBy;
                        ver.DrawingCheckedBy = sRef.DrawingCheckedBy;
                        ver.DrawnBy = sRef.DrawnBy;
                        ver.OriginalComponentName = sRef.OriginalComponentName;
                        ver.OriginalSheetNumber = sRef.OriginalSheetNumber;
                        ver.OriginalSheetTitle = sRef.OriginalSheetTitle;
                        ver.OriginalSheetName = sRef.OriginalSheetName;

                        ver.ErrorType = "File Not Found!";
                        ver.ErrorMessage = "Missing Drawing(.DWG) File!";

                        validationErrorList.Add(ver);

                    }
                }

                prevDwgFilePath = currDwgFilePath;


            }


        }

        private void CheckForMissingPlotFiles()
        {

        }

        /// <summary>
        /// Flags a sheet when its sheet set path, component and sheet name all equal those of the
        /// sheet directly before it, compared case-sensitively. Duplicates that are not neighbours
        /// are not found, so the list must be sorted by these three fields. For three equal
        /// neighbours, the second and third are each reported once.
        /// </summary>
        private void CheckForNonUniqueSheetNames()
        {

            // A new record serves as the previous sheet for the first comparison.
            ECSO_SheetData sPrev = new ECSO_SheetData();

            foreach (ECSO_SheetData sData in sheetDataList)
            {
                if (sData.DstFilePath == sPrev.DstFilePath)
                {
                    if (sData.ComponentName == sPrev.ComponentName)
                    {
                        if (sData.SheetName == sPrev.SheetName)
                        {

                            ValidationErrorReportData ver = new ValidationErrorReportData();

                            ver.DstFilePath = sData.DstFilePath;
                            ver.DwgFilePath = sData.DwgFilePath;
                            ver.ComponentName = sData.ComponentName;
                            ver.SheetNumber = sData.SheetNumber;
                            ver.SheetTitle = sData.SheetTitle;
                            ver.SheetName = sData.SheetName;
                            ver.SheetDescription = sData.SheetDescription;
                            ver.DesignCheckedBy = sData.DesignCheckedBy;
                            ver.DesignedBy = sData.DesignedBy;
                            ver.DrawingCheckedBy = sData.DrawingCheckedBy;
                            ver.DrawnBy = sData.DrawnBy;
                            ver.OriginalComponentName = sData.OriginalComponentName;
                            ver.OriginalSheetNumber = sData.OriginalSheetNumber;
                            ver.OriginalSheetTitle = sData.OriginalSheetTitle;
                            ver.OriginalSheetName = sData.OriginalSheetName;

                            ver.ErrorType = "Non-Unique Sheet Name Found!";
                            ver.ErrorMessage = "Sheets within the same SheetSet and Subset(Component) Must have Unique Sheet Names (Sheet Number + Sheet Title).";

                            validationErrorList.Add(ver);

                        }
                    }
                }

                // Updated for every sheet, so only neighbours are ever compared.
                sPrev = sData;

            }

        }

        /// <summary>
        /// Checks four required fields independently, so one sheet can produce up to four errors,
        /// in the order number, name, title, component. Because of Trim, a value made only of
        /// whitespace counts as blank, while a null field throws when Trim is called on it.
        /// </summary>
        private void CheckForBlankValues()
        {

            foreach (ECSO_SheetData sData in sheetDataList)
            {

                if (sData.SheetNumber.Trim() == "")
                {

                    ValidationErrorReportData ver = new ValidationErrorReportData();

                    ver.DstFilePath = sData.DstFilePath;
                    ver.DwgFilePath = sData.DwgFilePath;
                    ver.ComponentName = sData.ComponentName;
                    ver.SheetNumber = sData.SheetNumber;
                    ver.SheetTitle = sData.SheetTitle;
                    ver.SheetName = sData.SheetName;
                    ver.SheetDescription = sData.SheetDescription;
                    ver.DesignCheckedBy = sData.DesignCheckedBy;
                    ver.DesignedBy = sData.DesignedBy;
                    ver.DrawingCheckedBy = sData.DrawingCheckedBy;
                    ver.DrawnBy = sData.DrawnBy;
                    ver.OriginalComponentName = sData.OriginalComponentName;
                    ver.OriginalSheetNumber = sData.OriginalSheetNumber;
                    ver.OriginalSheetTitle = sData.OriginalSheetTitle;
                    ver.OriginalSheetName = sData.OriginalSheetName;

                    ver.ErrorType = "Required Field Missing Value!";
                    ver.ErrorMessage = "Sheet Number cannot be left blank!";

                    validationErrorList.Add(ver);

                }

                if (sData.SheetName.Trim() == "")
                {

                    ValidationErrorReportData ver = new ValidationErrorReportData();

                    ver.DstFilePath = sData.DstFilePath;
                    ver.DwgFilePath = sData.DwgFilePath;
                    ver.ComponentName = sData.ComponentName;
                    ver.SheetNumber = sData.SheetNumber;
                    ver.SheetTitle = sData.SheetTitle;
                    ver.SheetName = sData.SheetName;
                    ver.SheetDescription = sData.SheetDescription;
                    ver.DesignCheckedBy = sData.DesignCheckedBy;
                    ver.DesignedBy = sData.DesignedBy;
                    ver.DrawingCheckedBy = sData.DrawingCheckedBy;
                    ver.DrawnBy = sData.DrawnBy;
                    ver.OriginalComponentName = sData.OriginalComponentName;
                    ver.OriginalSheetNumber = sData.OriginalSheetNumber;
                    ver.OriginalSheetTitle = sData.OriginalSheetTitle;
                    ver.OriginalSheetName = sData.OriginalSheetName;

                    ver.ErrorType = "Required Field Missing Value!";
                    ver.ErrorMessage = "Sheet Name cannot be left blank!";

                    validationErrorList.Add(ver);

                }

                if (sData.SheetTitle.Trim() == "")
                {

                    ValidationErrorReportData ver = new ValidationErrorReportData();

                    ver.DstFilePath = sData.DstFilePath;
                    ver.DwgFilePath = sData.DwgFilePath;
                    ver.ComponentName = sData.ComponentName;
                    ver.SheetNumber = sData.SheetNumber;
                    ver.SheetTitle = sData.SheetTitle;
                    ver.SheetName = sData.SheetName;
                    ver.SheetDescription = sData.SheetDescription;
                    ver.DesignCheckedBy = sData.DesignCheckedBy;
                    ver.DesignedBy = sData.DesignedBy;
                    ver.DrawingCheckedBy = sData.DrawingCheckedBy;
                    ver.DrawnBy = sData.DrawnBy;
                    ver.OriginalComponentName = sData.OriginalComponentName;
                    ver.OriginalSheetNumber = sData.OriginalSheetNumber;
                    ver.OriginalSheetTitle = sData.OriginalSheetTitle;
                    ver.OriginalSheetName = sData.OriginalSheetName;

                    ver.ErrorType = "Required Field Missing Value!";
                    ver.ErrorMessage = "Sheet Title cannot be left blank!";

                    validationErrorList.Add(ver);

                }

                if (sData.ComponentName.Trim() == "")
                {

                    ValidationErrorReportData ver = new ValidationErrorReportData();

                    ver.DstFilePath = sData.DstFilePath;
                    ver.DwgFilePath = sData.DwgFilePath;
                    ver.ComponentName = sData.ComponentName;
                    ver.SheetNumber = sData.SheetNumber;
                    ver.SheetTitle = sData.SheetTitle;
                    ver.SheetName = sData.SheetName;
                    ver.SheetDescription = sData.SheetDescription;
                    ver.DesignCheckedBy = sData.DesignCheckedBy;
                    ver.DesignedBy = sData.DesignedBy;
                    ver.DrawingCheckedBy = sData.DrawingCheckedBy;
                    ver.DrawnBy = sData.DrawnBy;
                    ver.OriginalComponentName = sData.OriginalComponentName;
                    ver.OriginalSheetNumber = sData.OriginalSheetNumber;
                    ver.OriginalSheetTitle = sData.OriginalSheetTitle;
                    ver.OriginalSheetName = sData.OriginalSheetName;

                    ver.ErrorType = "Required Field Missing Value!";
                    ver.ErrorMessage = "Component Name cannot be left blank!";

                    validationErrorList.Add(ver);

                }

            }

        }

        /// <summary>
        /// File.Exists returns false instead of throwing for a null, empty or malformed path, or
        /// for a file the caller cannot read, so all such paths are reported as missing.
        /// </summary>
        private bool FileFound(string filePath)
        {

            if (File.Exists(filePath))
            {
                return true;
            }
            else
                return false;

        }

        #endregion

    }

}
