using System;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using Excel = Microsoft.Office.Interop.Excel;
using Word = Microsoft.Office.Interop.Word;
using Gml = Bentley.GeometryNET;

using Bentley.Windowing;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;

using BELTALOR.Helpers;

namespace App
{
    internal class Application
    {
        internal static App.Forms.MainForm MainForm = null;
        internal static ApplicationSettings Settings = null;
        internal static ApplicationData Data = null;
        internal static ApplicationDgn Dgn = null;

        internal static string AssemblyLocation = "";
        internal static string AssemblyFolderPath = "";

        internal static string ProjectRoot = "";

        // This function is called by MicroStation to start the AddIn and open the MainForm
        internal static void Startup(System.String args)
        {
            try
            {
                AssemblyHelper ah = new AssemblyHelper();
                Application.AssemblyLocation = ah.GetAssembly().Location;
                FileInfo fi = new FileInfo(Application.AssemblyLocation);
                Application.AssemblyFolderPath = fi.DirectoryName;

                Application.Settings = new ApplicationSettings();
                Application.Data = new ApplicationData();
                Application.Dgn = new ApplicationDgn();

                // When the add-in is loaded with the DgnDisplay application type, only the helper
                // objects are created. No project root is set, no window is made and no links are
                // loaded.
                if (AddInMain.MyAddIn.ApplicationType != MdlApplicationType.DgnDisplay)
                {
                    // Set the global "ProjectRoot" i.e. the PELTELIN Workspace root
                    Application.SetProjectRoot();

                    // Create the main window but do not display it
                    Application.CreateMainForm();

                    // Get all the external links from the active model
                    // bool silentMode = true, therefore no error messages
                    Application.Dgn.LoadLinksFromActiveModel(true);

                    // If we are starting this AddIn from the MicroStation dialog box we need to display the Main form
                    // if we are starting the AddIn from the key-in command window, the main form will not be displayed
                    if (args.ToUpper() == "DIALOG")
                    {
                        Application.ShowMainForm(false);
                    }
                }
            }
            catch (System.Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        // This function returns the value of a workspace configuration variable
        internal static String ConfigurationVariableValue(String name, Boolean expand)
        {
            String configVarValue = "";

            try
            {
                // Any failure while reading the variable, such as a missing workspace, gives an
                // empty string instead of an exception.
                configVarValue = AddInMain.ComApp.ActiveWorkspace.ConfigurationVariableValue(name, expand);
            }
            catch
            {
                // Do nothing
            }

            return configVarValue;
        }

        // This function is called by the Reload command in the AddIn
        internal static void Reload(System.String args)
        {
            try 
            {
                switch (args.ToUpper())
                {
                    case "DIALOG":
                        // Make sure the MainForm is created
                        Application.CreateMainForm();

                        // Get all the external links from the active model
                        // bool silentMode = false, therefore error messages are shown
                        Application.Dgn.LoadLinksFromActiveModel(false);

                        // Show the MainForm
                        Application.ShowMainForm(true);
                        break;
                }
            }
            catch (System.Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        internal static void CreateMainForm()
        {
            // Repeated calls are harmless. The form is built only once and starts hidden until
            // ShowMainForm is called.
            if (Application.MainForm == null)
            {
                Application.MainForm = new App.Forms.MainForm();
                Application.MainForm.m_windowContent.Hide();
            }
        }

        internal static void ShowMainForm(bool reloadSettings)
        {
            if (Application.MainForm == null) {return;}

            if (reloadSettings == true) 
            {
                // Settings and the plot scale are reloaded before UpdateMainForm, so the display
                // is refreshed from current values.
                Application.Settings.Reload();
                Application.Dgn.LoadPlotScaleFromActiveModel();
            }

            Application.UpdateMainForm(false);
            Application.MainForm.m_windowContent.Show();
            // ShowTransient is called only when the form reports itself visible, so the order
            // after Show() matters.
            Application.ShowMainFormTransient(50);
        }

        internal static void ShowMainFormTransient(Int32 milliseconds)
        {
            if (Application.MainForm == null) { return; }

            if (Application.MainForm.Visible == true)
            {
                Application.MainForm.ShowTransient(milliseconds);
            }
        }

        internal static void HideMainForm()
        {
            if (Application.MainForm == null) { return; }

            if (Application.MainForm.Visible == true)
            {
                // The display is frozen before hiding, so no redraws happen while the window is
                // hidden.
                Application.MainForm.FreezeDisplay();
                Application.MainForm.m_windowContent.Hide();
            }
        }

        internal static void FreezeMainForm()
        {
            if (Application.MainForm == null) { return; }
            Application.MainForm.FreezeDisplay();
        }

        internal static void UpdateMainForm(Boolean selectLastRow)
        {
            if (Application.MainForm == null) { return; }
            Application.MainForm.UpdateDisplay(selectLastRow);
        }

        internal static void CloseForm()
        {
            if (Application.MainForm == null) {return;}

            Application.MainForm.m_windowContent.Close();
            // Clearing the field lets the next CreateMainForm build a fresh form, and it makes
            // every other MainForm helper a no-op until then.
            Application.MainForm = null;
        }

        internal static void KillExcel(ref Excel.Application excelApp)
        {
            if (excelApp == null) { return; }

            try
            {
                // Get the parent Hwnd of the running Excel executable
                IntPtr hWnd = new System.IntPtr(excelApp.Parent.Hwnd);

                // Close the workbook, and the Excel Application
                excelApp.Workbooks.Close();
                excelApp.Quit();

                // Look for any "hanging" Excel processes
                // Get Excel's ProcessID from the parent Hwnd
                UInt32 processId = 0;
                // GetWindowThreadProcessId leaves processId at 0 when the handle no longer belongs
                // to a window, and in that case there is no process left to end.
                UInt32 threadId = GetWindowThreadProcessId(hWnd, out processId);
                if (processId == 0) {return;}

                Process excelProcess = Process.GetProcessById((int)processId);
                if (excelProcess == null) { return; }

                // Kill any hanging Excel processes
                excelProcess.CloseMainWindow();
                excelProcess.Refresh();
                // CloseMainWindow only asks the process to exit. Refresh reloads HasExited, and
                // Kill runs only when Excel is still alive after that request.
                if (excelProcess.HasExited != true)
                {
                    excelProcess.Kill();
                }
            }
            catch
            {
                // Do nothing
            }

            // This runs even when the steps above throw, so the caller's reference is always
            // cleared through the ref parameter.
            excelApp = null;
        }

        [DllImport("user32.dll", SetLastError = true)]
        private static extern UInt32 GetWindowThreadProcessId(IntPtr hWnd, out UInt32 lpdwProcessId);

        internal static String GetProjectRoot(String filePath)
        {
            String projectRoot = "";

            // Find the first parent folder with a subfolder named _meta_info
            // Each LTP project folder has a subfolder named _meta_info
            try
            {
                FileInfo fi = new FileInfo(filePath);

                DirectoryInfo di = fi.Directory;
                // The search starts in the file's own folder and walks up to the drive root, so
                // the nearest folder that has _meta_info wins.
                do
                {
                    String fullName = di.FullName + "\\" + "_meta_info";
                    if (Directory.Exists(fullName))
                    {
                        projectRoot = di.FullName.Trim();
                        break;
                    }

                    di = di.Parent;

                } while (di != null);
            }
            catch
            {
                // A malformed or empty path throws while the FileInfo is built. That is treated
                // the same as finding no root.
                projectRoot = "";
            }

            // If we could not find the LDM project root folder, we will return
            // the given file path itself
            if (projectRoot == "") {projectRoot = filePath;}

            return projectRoot;
        }

        internal static String GetAbsolutePath(String relativePath)
        {
            String absolutePath = relativePath;

            try
            {
                String sProjectRoot = Application.ProjectRoot;
                sProjectRoot = sProjectRoot.Trim();
                sProjectRoot = sProjectRoot.Replace("/", @"\");
                sProjectRoot = sProjectRoot.TrimEnd('\\');

                // With no project root, every path is returned exactly as given, including
                // relative ones.
                if (sProjectRoot == "") { return absolutePath; }

                relativePath = relativePath.Trim();
                relativePath = relativePath.Replace("/", @"\");

                // If the file path is relative then resolve it to an absolute path
                // where the relative symbol is . (dot)
                if (relativePath.StartsWith("."))
                {
                    // Remove the initial dot
                    relativePath = relativePath.TrimStart('.');

                    // If the path does not start with a backslash - add one
                    if (relativePath[0] != '\\') { relativePath = @"\" + relativePath; }

                    absolutePath = sProjectRoot + relativePath;
                    return absolutePath;
                }
            }
            catch
            {
                // Do nothing
            }

            // Paths that do not start with a dot come back as they were passed in, without being
            // trimmed or having their slashes changed.
            return absolutePath;
        }

        internal static String GetRelativePath(String absolutePath)
        {
            String sProjectRoot = Application.ProjectRoot;
            String relativePath = absolutePath;

            sProjectRoot = sProjectRoot.Trim();
            if (sProjectRoot == "") { return relativePath; }

            String resolvedPath = "";

            // Standardize the slashes for comparison
            sProjectRoot = sProjectRoot.Replace(@"\", "/");
            absolutePath = absolutePath.Replace(@"\", "/");

            // Because string comparisons are case sensitive, we must compare the lower-case string versions
            sProjectRoot = sProjectRoot.ToLower();
            absolutePath = absolutePath.ToLower();

            if (!sProjectRoot.EndsWith("/")) {sProjectRoot = sProjectRoot + "/";}

            // Check to see if the absolute path is within the PELTELIN Project
            if (absolutePath.IndexOf(sProjectRoot) >= 0)
            {
                // The cut uses the original, unnormalized path, so the result keeps the caller's
                // casing and slashes. The offset is the root length minus one, which keeps the
                // separator after the root, so "C:\P\sub\a.xls" with root "C:\P" becomes
                // ".\sub\a.xls".
                resolvedPath = relativePath.Substring(sProjectRoot.Length - 1);   // inclusive substring
                resolvedPath = "." + resolvedPath;
            }
            else
            {
                // This path is not part of this project, so can't resolve it to relative
                resolvedPath = relativePath;
            }

            return resolvedPath;
        }

        internal static void SetProjectRoot()
        {
            String filePath = GetPWCorrectedFilename();
            Application.ProjectRoot = GetProjectRoot(filePath);     // folder path only (slashes are \)

            // If we could not find the LDM project folder, assume we are in DGN development mode
            if (Application.ProjectRoot == filePath) {Application.ProjectRoot = "";}
        }

        // Replaces the regular DGN file name with the PELTELIN project workspace file name
        public static String GetPWCorrectedFilename()
        {
            // _DgnFile is the fallback value. It is kept whenever reading _PELTELINFile throws.
            String fileName = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_DgnFile", false);

            try
            {
                fileName = Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_PELTELINFile", false);
            }
            catch
            {
                // Do nothing
            }

            return fileName;
        }

        internal static void FileCopy(String sourceFileName, String destFileName, Boolean overwrite)
        {
            // Copy the file
            File.Copy(sourceFileName, destFileName, overwrite);

            // Reset its READ-ONLY attribute value
            FileInfo fi = new FileInfo(destFileName);
            // The copy keeps the source's attributes. Clearing read-only lets the copy be written
            // later even when the source was protected.
            fi.IsReadOnly = false;
            fi.Refresh();
        }

        // This function returns the path to the user's local specific temp folder, e.g.:
        // C:\Users\<user>\AppData\Local\<username>\LDM
        internal static String GetTempFolderPath()
        {
            String sPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).Trim() + "\\";

            // When MicroStation supplies a user name it becomes an extra folder level, for example
            // "<LocalAppData>\jdoe\LDM\". Otherwise the path is "<LocalAppData>\LDM\". The folder
            // is created when missing.
            String unPrefix = Application.ConfigurationVariableValue("_USTN_USERNAME", true).Trim();

            String tempPath = sPath;
            if (unPrefix != "") {tempPath = tempPath + unPrefix + "\\";}
            tempPath += "LDM" + "\\";

            if (!Directory.Exists(tempPath)) {Directory.CreateDirectory(tempPath);}

            return tempPath;
        }

        // This function returns the extension of a supported file type:
        // Should be one of:  XLS, CSV, or TXT, DOC  (the file SaveTo/SaveAs types)
        internal static String GetFileType(String filePath)
        {
            String fileType = "TXT";

            // If the file doesn't actually exist, return a null string:
            if (File.Exists(filePath) == false) return "";

            String ext = Path.GetExtension(filePath).ToUpper();
            switch (ext)
            {
                case ".XLS":
                    fileType = "XLS";
                    break;
                case ".XLSX":
                    fileType = "XLS";
                    break;
                case ".CSV":
                    fileType = "CSV";
                    break;
                case ".TXT":
                    fileType = "TXT";
                    break;
                case ".DOC":
                    fileType = "DOC";
                    break;
                case ".DOCX":
                    fileType = "DOC";
                    break;
            }

            return fileType;
        }

        // This function returns a filter string given a file type extension:
        // Supported types are XLS, CSV, TXT, and DOC)
        internal static String GetFileTypeFilter(String fileType)
        {
            // Unknown or empty types, including the "" returned for a missing file, get the
            // all-files filter.
            String fileFilter = "All Files (*.*)|*.*";

            switch (fileType) 
            {
                case "TXT":
                    fileFilter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*";
                    break;
                case "CSV":
                    fileFilter
                        = "CSV Files (Comma delimited) (*.csv)|*.csv|All Files (*.*)|*.*";
                    break;
                case "XLS":
                    fileFilter
                        = "Excel Files (*.xls, *.xlsx)|*.xls;*.xlsx|All Files (*.*)|*.*";
                    break;
                case "DOC":
                    fileFilter
                        = "Word Files (*.doc, *.docx)|*.doc;*.docx|All Files (*.*)|*.*";
                    break;
            }

            return fileFilter;
        }

        // This function returns the extension of a supported file type,  given the type:
        // Should be one of XLS, CSV, or TXT, DOC
        internal static String GetFileTypeExtension(String fileType)
        {
            // An unknown type leaves DefaultExt empty, so the dialog adds no extension.
            String fileExtension = "";

            switch (fileType)
            {
                // Old and new formats share one type code, but saving always proposes the current
                // extension ("xlsx" or "docx").
                case "XLS":
                    fileExtension = "xlsx";
                    break;   // xlsx is Excel 2007 or later version
                case "CSV":
                    fileExtension = "csv";
                    break;
                case "TXT":
                    fileExtension = "txt";
                    break;
                case "DOC":
                    fileExtension = "docx";
                    break;   // docx is Word 2007 or later version
            }
            return fileExtension;
        }

        internal static String GetFileSaveAs(IWin32Window parent, String existingFilePath)
        {
            // Save As - but for normal files of the existing type (CSV, TXT, XLSX)
            // For Excel save as only the xlsx but filter should include xlsx and xls:
            string fileType = GetFileType(existingFilePath);
            string fileFilter = GetFileTypeFilter(fileType);
            string fileExtension = GetFileTypeExtension(fileType).ToLower();

            string title = "Save " + fileType + " File";
            string initialDirectory = "";
            if (existingFilePath != "") { initialDirectory = Path.GetDirectoryName(existingFilePath); }
            string initialFile = "";
            if (existingFilePath != "") { initialFile = Path.GetFileName(existingFilePath); }

            var dialog = new SaveFileDialog();
            dialog.CheckFileExists = false;
            dialog.CheckPathExists = true;
            dialog.DefaultExt = fileExtension;
            dialog.FileName = initialFile;
            dialog.Filter = fileFilter;
            // FilterIndex is one-based, and 0 behaves like 1 here, which selects the typed filter
            // before "All Files".
            dialog.FilterIndex = 0;
            dialog.InitialDirectory = initialDirectory;
            dialog.Title = title;

            DialogResult dialogResult = dialog.ShowDialog(parent);

            String selectedPath = "";
            if (dialogResult == DialogResult.OK)
            {
                selectedPath = dialog.FileName;
            }

            return selectedPath;
        }

        internal static String GetFileSaveAs(IWin32Window parent, String existingFilePath, String fileExtension)
        {
            // Save As - for files of the given extension

            String initialDirectory = "";
            if (existingFilePath != "") { initialDirectory = Path.GetDirectoryName(existingFilePath); }

            String initialFile = "";
            // The base name is computed but the dialog is given an empty FileName, so only the
            // starting folder comes from the existing path.
            if (existingFilePath != "") { initialFile = Path.GetFileNameWithoutExtension(existingFilePath); }

            String fileFilter = "XXX Files (*.xxx)|*.xxx|All Files (*.*)|*.*";
            // The extension is upper-cased for the label and lower-cased for the pattern. For
            // example "csv" gives "CSV Files (*.csv)|*.csv".
            fileFilter = fileFilter.Replace("XXX", fileExtension.ToUpper());
            fileFilter = fileFilter.Replace("xxx", fileExtension.ToLower());

            String title = "Select XXX File";
            title = title.Replace("XXX", fileExtension.ToUpper());

            var dialog = new SaveFileDialog();
            dialog.CheckFileExists = false;
            dialog.CheckPathExists = true;
            dialog.DefaultExt = fileExtension.ToLower();
            dialog.FileName = "";
            dialog.Filter = fileFilter;
            dialog.FilterIndex = 0;
            dialog.InitialDirectory = initialDirectory;
            dialog.Title = title;

            DialogResult dialogResult = dialog.ShowDialog(parent);

            String selectedPath = "";
            if (dialogResult == DialogResult.OK)
            {
                selectedPath = dialog.FileName;
            }

            return selectedPath;
        }

        internal static String GetFileOpen(IWin32Window parent, String existingFilePath, String fileExtension)
        {
            // Open - for files of the given extension

            String initialDirectory = "";
            if (existingFilePath != "") { initialDirectory = Path.GetDirectoryName(existingFilePath); }

            String initialFile = "";
            if (existingFilePath != "") { initialFile = Path.GetFileName(existingFilePath); }

            String fileFilter = "XXX Files (*.xxx)|*.xxx|All Files (*.*)|*.*";
            fileFilter = fileFilter.Replace("XXX", fileExtension.ToUpper());
            fileFilter = fileFilter.Replace("xxx", fileExtension.ToLower());

            String title = "Select XXX File";
            title = title.Replace("XXX", fileExtension.ToUpper());

            var dialog = new OpenFileDialog();
            dialog.CheckFileExists = true;
            dialog.CheckPathExists = true;
            dialog.DefaultExt = fileExtension.ToLower();
            dialog.FileName = initialFile;
            dialog.Filter = fileFilter;
            dialog.FilterIndex = 0;
            dialog.InitialDirectory = initialDirectory;
            dialog.Multiselect = false;
            dialog.ReadOnlyChecked = false;
            dialog.ShowReadOnly = false;
            dialog.Title = title;

            DialogResult dialogResult = dialog.ShowDialog(parent);

            String selectedPath = "";
            if (dialogResult == DialogResult.OK)
            {
                selectedPath = dialog.FileName;
            }

            return selectedPath;
        }

        // This function does not prompt for new file type, only used to get an existing template file
        internal static String GetFileOpen(IWin32Window parent, String existingPath, Boolean restrictFilter)
        {
            String initialDirectory = "";
            if (existingPath != "") { initialDirectory = Path.GetDirectoryName(existingPath); }

            String initialFile = "";
            if (existingPath != "") { initialFile = Path.GetFileName(existingPath); }

            String existingType = GetFileType(existingPath);

            String fileFilter = "";
            int filterIndex = 1;

            // A path ending in a separator is a folder, not a file, so it gets the full list of
            // types, just as an unrestricted call does. The index picks the entry that matches the
            // current file's type.
            if ((existingPath.EndsWith(Path.DirectorySeparatorChar.ToString())) || (restrictFilter == false))
            {
                fileFilter = "Excel Files (*.xls, *.xlsx)|*.xls;*.xlsx";
                fileFilter += "|CSV Files (Comma delimited) (*.csv)|*.csv";
                fileFilter += "|Text Files (*.txt)|*.txt";
                fileFilter += "|Word Files (*.doc, *.docx)|*.doc;*.docx";
                fileFilter += "|All Files (*.*)|*.*";

                switch (existingType)
                {
                    case "XLS":
                        filterIndex = 1;
                        break;
                    case "CSV":
                        filterIndex = 2;
                        break;
                    case "TXT":
                        filterIndex = 3;
                        break;
                    case "DOC":
                        filterIndex = 4;
                        break;
                }
            }
            else
            {
                // In restricted mode only the current type is offered. Only TXT also gets "All
                // Files", because other extensions fall into the TXT type.
                switch (existingType)
                {
                    case "XLS":
                        fileFilter = "Excel Files (*.xls, *.xlsx)|*.xls;*.xlsx";
                        break;
                    case "CSV":
                        fileFilter = "CSV Files (Comma delimited) (*.csv)|*.csv";
                        break;
                    case "TXT":
                        fileFilter = "Text Files (*.txt)|*.txt";
                        fileFilter += "|All Files (*.*)|*.*";

                        // If NOT a .txt extension - set the filter index so it can
                        // find the file when the filter is opened:
                        String ext = Path.GetExtension(existingPath).ToLower();
                        // For files that GetFileType classified as TXT even though they have
                        // another extension, the "All Files" entry (index 2) is preselected so
                        // that the current file is listed.
                        if (!ext.EndsWith("txt")) { filterIndex = 2; }
                        break;
                    case "DOC":
                        fileFilter = "Word Files (*.doc, *.docx)|*.doc;*.docx";
                        break;
                }
            }

            String title = "Select File";

            var dialog = new OpenFileDialog();
            dialog.CheckFileExists = true;
            dialog.CheckPathExists = true;
            dialog.DefaultExt = "";
            dialog.FileName = initialFile;
            dialog.Filter = fileFilter;
            dialog.FilterIndex = filterIndex;
            dialog.InitialDirectory = initialDirectory;
            dialog.Multiselect = false;
            dialog.ReadOnlyChecked = false;
            dialog.ShowReadOnly = false;
            dialog.Title = title;

            DialogResult dialogResult = dialog.ShowDialog(parent);

            String selectedPath = "";
            if (dialogResult == DialogResult.OK)
            {
                selectedPath = dialog.FileName;
            }

            return selectedPath;
        }

        // These functions convert older Office files into the newer XML based formats
        internal static String ConvertExcelFile(String filePath)
        {
            // Convert the XLS file to an XLSX file:
            // --- Saved as different newer Excel workbooks type:
            // 51 - xlOpenXMLWorkbook.  Open XML spreadsheet format.
            // 52 - xlOpenXMLWorkbookMacroEnabled.  Open XML macro-enabled workbook format.
            // 53 - xlOpenXMLTemplateMacroEnabled.  Open XML macro-enabled template format.
            // 54 - xlOpenXMLSheetMacroEnabled.  Open XML macro-enabled chart format. Initial Open XML format files (*.xlsm).
            // XLSX requires Excel 2007 or later.

            string filePathConvertedName = filePath + "x";
            // The converted name is the source path with an "x" appended, so "plan.xls" becomes
            // "plan.xlsx". If that file already exists it is returned as is and Excel is never
            // started, so an older conversion is reused rather than refreshed.
            if (File.Exists(filePathConvertedName) == false)
            {
                // Create a new Excel application
                Excel.Application xlApp = (Excel.Application)Activator.CreateInstance(System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(new Guid("00024500-0000-0000-C000-000000000046")));

                // Open the file to convert:
                Excel.Workbook xlSource = xlApp.Workbooks.Open(filePath, Type.Missing, true, Type.Missing, Type.Missing,
                    Type.Missing, true, Type.Missing, Type.Missing, false, false, Type.Missing, Type.Missing,
                    Type.Missing, Type.Missing);

                // xlOpenXMLWorkbook is the plain .xlsx format, which matches the "x" appended to
                // the name.
                xlSource.SaveAs(filePathConvertedName, Excel.XlFileFormat.xlOpenXMLWorkbook, Type.Missing, Type.Missing,
                    Type.Missing, Type.Missing, Excel.XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                xlSource.Close(Type.Missing, Type.Missing, Type.Missing);

                xlSource = null;

                // KillExcel closes the workbooks, quits Excel and ends the process if it lingers.
                // It also sets xlApp to null.
                KillExcel(ref xlApp);
            }

            return filePathConvertedName;
        }

        internal static String ConvertWordFile(String filePath)
        {
            // Convert the DOC file to a new DOCX file

            String filePathConvertedName = filePath + "x";
            if (File.Exists(filePathConvertedName) == false)
            {
                // Create a new Word application
                Word.Application wrdApp = (Word.Application)Activator.CreateInstance(System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(new Guid("000209FF-0000-0000-C000-000000000046")));

                // Word stays hidden during the conversion so no window appears to the user.
                wrdApp.Visible = false;

                Word.Documents wrdDocs = wrdApp.Documents;

                // Open the file to convert:
                Object objFalse = false;
                Object objTrue = true;
                object objSourceFile = filePath;
                object objMissing = System.Type.Missing;

                // The second argument turns off the conversion prompt and the third opens the
                // source read-only.
                Word.Document wrdSource = wrdDocs.Open(ref objSourceFile, ref objFalse, ref objTrue,
                    ref objMissing, ref objMissing, ref objMissing, ref objMissing, ref objMissing,
                    ref objMissing, ref objMissing, ref objMissing, ref objMissing, ref objMissing,
                    ref objMissing, ref objMissing, ref objMissing);

                object objTargetFile = filePathConvertedName;
                object objFormat = Word.WdSaveFormat.wdFormatXMLDocument;

                // Save the document as a new file type:
                wrdSource.SaveAs(ref objTargetFile, ref objFormat, ref objMissing,
                    ref objMissing, ref objMissing, ref objMissing, ref objMissing, ref objMissing,
                    ref objMissing, ref objMissing, ref objMissing, ref objMissing, ref objMissing,
                    ref objMissing, ref objMissing, ref objMissing);

                object ojbSaveOption = Word.WdSaveOptions.wdDoNotSaveChanges;

                // Close this document since it was only used to convert the file type:
                wrdSource.Close(ref ojbSaveOption, ref objMissing, ref objMissing);
                wrdSource = null;

                // Quit Word since it was only used to convert the file type:
                ((Word._Application)wrdApp).Quit(ref objMissing, ref objMissing, ref objMissing);
                wrdApp = null;
            }

            return filePathConvertedName;
        }

        internal static void ShowMessage(string msg)
        { 
            // The MicroStation window is the owner, so the box stays on top of MicroStation.
            MessageBox.Show(new MicroStationWin32(), msg, "Linked Data Manager");
        }

        internal static void ShowException(System.Exception ex)
        { 
            // Only the message text is shown; the stack trace and the exception type are dropped.
            MessageBox.Show(new MicroStationWin32(), ex.Message, "Linked Data Manager");
        }

        internal static DialogResult ShowUserPrompt(System.String msg, MessageBoxButtons buttons, MessageBoxDefaultButton defaultButton)
        {
            return System.Windows.Forms.MessageBox.Show(new MicroStationWin32(), msg, "Linked Data Manager", buttons, MessageBoxIcon.Asterisk, defaultButton);
        }
    }
}
