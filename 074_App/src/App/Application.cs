/*
 * Holds the add-in's shared static state and services. Startup records the assembly folder, loads
 * the XML settings and creates the DGN helper. Unless the add-in loads as a package, it also finds
 * the project root and builds the hidden main form, showing it when the argument is DIALOG. The
 * project root is the nearest ancestor folder of the active file that holds _meta_info, and paths
 * are converted between absolute form and dot-prefixed form relative to it. ApplicationSettings
 * reads feature and level names from the XML document, and ApplicationDgn uses them to set level
 * display, delete elements, and draw and clear highlight transients.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using Bentley.MicroStation;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.Interop.MicroStationDGN;

using Microsoft.Win32;

using View = Bentley.Interop.MicroStationDGN.View;

namespace App
{
    internal class Application
    {
        /// <summary>
        /// Null until CreateMainForm runs, and null again after CloseForm; every form helper checks
        /// it first.
        /// </summary>
        internal static MainForm MainForm = null;
        internal static ApplicationSettings Settings = null;
        internal static ApplicationDgn Dgn = null;
        static internal string AssemblyLocation = "";
        static internal string AssemblyFolderPath = "";
        /// <summary>
        /// Empty when no ancestor folder of the active design file holds _meta_info; path
        /// conversion then returns paths unchanged.
        /// </summary>
        static internal string ProjectRoot = "";

        [System.Runtime.InteropServices.DllImport("user32.dll", SetLastError = true)]
        private static extern uint GetWindowThreadProcessId(IntPtr hWnd, out uint lpdwProcessId);

        internal static void Startup(string args)
        {
            try
            {
                // AssemblyFolderPath must be set before ApplicationSettings is built, because its
                // settings file path is resolved against that folder.
                BELTALOR.Helpers.AssemblyHelper ah = new BELTALOR.Helpers.AssemblyHelper();
                AssemblyLocation = ah.GetAssembly().Location;
                FileInfo fi = new FileInfo(AssemblyLocation);
                AssemblyFolderPath = fi.DirectoryName;

                Settings = new ApplicationSettings();
                Dgn = new ApplicationDgn();
                // A package load stops here with Settings and Dgn in place, but with no project
                // root and no form.
                if (AddInMain.MyAddIn.ApplicationType == MdlApplicationType.Package)
                { return; }

                SetProjectRoot();
                CreateMainForm();
                // Compared case-insensitively, so dialog also opens the form; any other argument
                // leaves the form created but hidden.
                if (args.ToUpper() == "DIALOG") { ShowMainForm(false); }
            }
            catch (System.Exception ex)
            { Application.ShowException(ex); }
        }

        /// <summary>
        /// Any failure of the COM call, such as having no active workspace, yields an empty string
        /// instead of an exception.
        /// </summary>
        internal static string ConfigurationVariableValue(string name, bool expand)
        {
            string val = "";
            try
            { val = AddInMain.ComApp.ActiveWorkspace.ConfigurationVariableValue(name, expand); }
            catch { }
            return val;
        }

        internal static void Reload(string args)
        {
            try
            {
                // Only DIALOG has an effect: it creates the form if it is missing and shows it
                // with the settings reloaded from disk.
                switch (args.ToUpper())
                {
                    case "DIALOG":
                        CreateMainForm();
                        ShowMainForm(true);
                        break;
                }
            }
            catch (System.Exception ex)
            { ShowException(ex); }
        }

        internal static void CreateMainForm()
        {
            if (MainForm == null)
            {
                MainForm = new MainForm();
                // A new form starts with its window content hidden; ShowMainForm makes it visible.
                MainForm.m_windowContent.Hide();
            }
        }

        internal static void ShowMainForm(bool reloadSettings)
        {
            // Does nothing if CreateMainForm has not run or CloseForm has cleared the form.
            if (MainForm == null)
            { return; }
            if (reloadSettings)
            { Settings.Reload(); }
            // References are attached and processed on every show, before the display is
            // refreshed.
            Attachments attachments = new Attachments();
            attachments.AttachAndProcessReferences();
            UpdateMainForm();
            MainForm.m_windowContent.Show();
        }

        internal static void HideMainForm()
        {
            if (MainForm != null && MainForm.Visible)
            {
                // Freezes the display before hiding, so the form stops refreshing while it is
                // invisible.
                MainForm.FreezeDisplay();
                MainForm.m_windowContent.Hide();
            }
        }

        internal static void FreezeMainForm()
        {
            if (MainForm != null)
            { MainForm.FreezeDisplay(); }
        }

        internal static void UpdateMainForm()
        {
            if (MainForm != null)
            { MainForm.UpdateDisplay(); }
        }

        internal static void CloseForm()
        {
            if (MainForm == null)
            { return; }
            MainForm.m_windowContent.Close();
            // Clearing the field lets the next CreateMainForm build a fresh form.
            MainForm = null;
        }

        internal static string GetProjectRoot(string filePath)
        {
            string val = "";
            try
            {
                FileInfo fi = new FileInfo(filePath);
                DirectoryInfo di = fi.Directory;
                // Walks up from the file's folder. For C:\p\a\b.dgn with C:\p\_meta_info present,
                // it checks C:\p\a first and then returns C:\p.
                do
                {
                    string d = di.FullName + "\\_meta_info";
                    if (Directory.Exists(d))
                    { val = di.FullName.Trim(); break; }
                    di = di.Parent;
                } while (di != null);
            }
            catch
            { val = ""; }
            // When no root is found, or the walk throws, the input path itself is returned;
            // SetProjectRoot relies on this to detect that there is no root.
            if (val == "") { val = filePath; }
            return val;
        }

        internal static string GetAbsolutePath(string relativePath)
        {
            string absolutePath = relativePath;
            try
            {
                string projRoot = ProjectRoot;
                projRoot = projRoot.Trim();
                projRoot = projRoot.Replace("/", "\\");
                projRoot = projRoot.TrimEnd(new char[] { '\\' });
                // Without a project root, the input is returned untouched.
                if (projRoot == "") { return absolutePath; }
                relativePath = relativePath.Trim();
                relativePath = relativePath.Replace("/", "\\");
                // Only dot-prefixed paths are resolved. With root C:\p\ and ./x/y.dgn, the path
                // becomes .\x\y.dgn, then \x\y.dgn, then C:\p\x\y.dgn. Other paths are returned
                // exactly as passed, untrimmed.
                if (relativePath.StartsWith("."))
                {
                    relativePath = relativePath.TrimStart(new char[] { '.' });
                    // A bare dot leaves an empty string here, so the index throws and the catch
                    // returns the input unchanged.
                    if (relativePath[0] != '\\') { relativePath = "\\" + relativePath; }
                    absolutePath = projRoot + relativePath;
                    return absolutePath;
                }
            }
            catch { }
            return absolutePath;
        }

        internal static string GetRelativePath(string absolutePath)
        {
            string projRoot = ProjectRoot;
            string filePath = absolutePath;
            projRoot = projRoot.Trim();
            if (projRoot == "") { return filePath; }
            string relativePath = "";
            projRoot = projRoot.Replace("\\", "/");
            absolutePath = absolutePath.Replace("\\", "/");
            // The comparison uses lowercased, forward-slash copies, but the result is cut from the
            // original string, so its case and separators are kept.
            projRoot = projRoot.ToLower();
            absolutePath = absolutePath.ToLower();
            if (!projRoot.EndsWith("/")) { projRoot = projRoot + "/"; }
            // Matches the root anywhere in the path, not only at its start.
            if (absolutePath.IndexOf(projRoot) >= 0)
            {
                // Subtracting one keeps the separator. Root C:\p becomes c:/p/ of length 5, so
                // C:\p\x\y.dgn yields \x\y.dgn and then .\x\y.dgn, the form that GetAbsolutePath
                // reverses.
                relativePath = filePath.Substring(projRoot.Length - 1);
                relativePath = "." + relativePath;
            }
            else
            { relativePath = filePath; }
            return relativePath;
        }

        internal static void SetProjectRoot()
        {
            string fileFullPath = AddInMain.ComApp.ActiveDesignFile.FullName;
            ProjectRoot = GetProjectRoot(fileFullPath);
            // GetProjectRoot returns its input when no _meta_info folder is found, and that case
            // becomes an empty root here.
            if (ProjectRoot == fileFullPath)
            { ProjectRoot = ""; }
         }

        internal static void FileCopy(string sourceFileName, string destFileName, bool overwrite)
        {
            System.IO.File.Copy(sourceFileName, destFileName, overwrite);
            FileInfo fi = new FileInfo(destFileName);
            // Clears the read-only attribute on the copy so it can be modified or overwritten
            // later.
            fi.IsReadOnly = false;
            fi.Refresh();
        }

        internal static string GetTempFolderPath()
        {
            string tempFolderPath =
                System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData).Trim() +
                "\\";
            string user = ConfigurationVariableValue("_USTN_USERNAME", true).Trim();
            string folderPath = tempFolderPath;
            // Builds LocalApplicationData\<user>\Features\, leaving out the user segment when
            // _USTN_USERNAME is empty, and creates the folder if needed.
            if (user != "") { folderPath = folderPath + user + "\\"; }
            folderPath = folderPath + "Features\\";
            if (!Directory.Exists(folderPath)) { Directory.CreateDirectory(folderPath); }

            return folderPath;
        }

        internal static void ShowMessage(string msg)
        {
            AddInMain.ComApp.MessageCenter.AddMessage(msg, "",
                MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
        }

        internal static void ShowException(System.Exception ex)
        {
            System.Text.StringBuilder err = new System.Text.StringBuilder();
            int i = 0;
            // Walks the InnerException chain, labelling the outermost exception as base and the
            // rest by depth, and posts the whole text as one info message.
            while (ex != null)
            {
                err.AppendLine(
                    (i > 0 ? "\nInner Exception # " + i.ToString() + " | " : "\nBase Exception: ") +
                    ex.Message + "\n");
                if (!String.IsNullOrEmpty(ex.StackTrace))
                {
                    err.AppendLine(
                    "Stack Trace: " + ex.StackTrace + "\n");
                }
                ex = ex.InnerException;
                i++;
            }
            AddInMain.ComApp.MessageCenter.AddMessage(err.ToString(), "",
                MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
        }

        internal static DialogResult ShowUserPrompt(string msg, MessageBoxButtons buttons, MessageBoxDefaultButton defaultButton)
        {
            // Passes a MicroStationWin32 instance as the owner window of the message box and
            // returns the button the user chose.
            DialogResult dr = System.Windows.Forms.MessageBox.Show(
                new MicroStationWin32(),
                msg, "PELTELIN Features",
                buttons,
                MessageBoxIcon.Information,
                defaultButton);
            return dr;
        }
    }

    /// <summary>
    /// Holds the XML settings document; Doc stays null if the first load fails, and the getters
    /// read it directly.
    /// </summary>
    internal class ApplicationSettings
    {
        internal XDocument Doc = null;
        internal string DocPath = "";

        internal ApplicationSettings()
        {
            LoadAppSettings();
        }

        internal void Reload()
        {
            LoadAppSettings();
        }

        private void LoadAppSettings()
        {
            try
            {
                // A missing file only reports a message, and Doc and DocPath keep any values from
                // an earlier load.
                if (!File.Exists(FilePath))
                {
                    Application.ShowMessage("Unable to load application settings document:\n\n" + FilePath);
                    return;
                }
                Doc = XDocument.Load(FilePath);
                DocPath = FilePath;
            }
            catch (System.Exception ex)
            {
                Application.ShowMessage("Unable to load application settings document:\n" + FilePath + "\n\n" + ex.Message);
                // A read or parse failure clears both fields, so later getters see no document.
                Doc = null;
                DocPath = "";
            }
        }
        /// <summary>
        /// Resolution order: a rooted PELTELIN_FEATURES_XML that exists; otherwise that variable
        /// taken relative to the assembly folder (a rooted path that is missing falls back to the
        /// default name); otherwise the default file in the assembly folder. The result may not
        /// exist, and LoadAppSettings reports that.
        /// </summary>
        private string FilePath
        {
            get
            {
                string val = Application.ConfigurationVariableValue("PELTELIN_FEATURES_XML", true).Trim();
                string d = Application.AssemblyFolderPath + "\\";
                string f = "Peltelin.Features.xml";
                string p = "";
                if (val != "")
                {
                    if (Path.IsPathRooted(val))
                    {
                        if (File.Exists(val)) { return val; }
                        else { val = f; }
                    }
                    p = d + val;
                    if (File.Exists(p)) return p;
                }
                p = d + f;
                return p;
            }
        }

        internal string GetViewNumber()
        {
            // Has no catch, so a missing document or ViewNumber element reaches the caller as an
            // exception, while the list getters below return empty lists instead.
            return Doc.Root.Element("ViewNumber").Value;
        }
        internal List<string> GetFeatures()
        {
            try
            {
                // Returns the name attribute of each Feature, sorted; if any Feature lacks that
                // attribute, the catch yields an empty list.
                List<string> features = Doc.Root.Element("Features").Elements("Feature").
                    Select(feature => feature.Attribute("name").Value).ToList();
                features.Sort();
                return features;
            }
            catch { return new List<string>(); }
        }

        internal List<string> GetFeatureLevels(string featureName)
        {
            try
            {
                // Collects, in document order, the Level names of every Feature with the given
                // name. Several matching Features contribute all their levels, and no match gives
                // an empty list.
                var levels = Doc.Root.Element("Features").Elements("Feature").
                    Where(feature => feature.Attribute("name").Value == featureName).
                    SelectMany(feature => feature.Elements("Level"),
                        (feature, level) => level.Attribute("name").Value).ToList();
                return levels;
            }
            catch { return new List<string>(); }
        }
    }

    /// <summary>
    /// Wraps operations on the active design file, made through the COM application and native
    /// MicroStation calls. It keeps the transient highlight containers it creates so they can be
    /// cleared together.
    /// </summary>
    internal class ApplicationDgn
    {
        //declarations of DLL Imports
        //declaration taken from MSDL_AppsAndServices_Help file on Help menu of MicroStation
        [System.Runtime.InteropServices.DllImport("stdmdlbltin.dll")]
        public static extern void mdlAutoLocate_enable(System.Boolean onOff,
            System.Boolean autoAccept, System.Boolean resetFindsNext);
        //declaration taken from MicroStation Help, mdlLocate_noElemAllowLocked
        [System.Runtime.InteropServices.DllImport("stdmdlbltin.dll")]
        public static extern void mdlLocate_noElemAllowLocked();
        [System.Runtime.InteropServices.DllImport("stdmdlbltin.dll")]
        public static extern void mdlLocate_setCursor();
        [System.Runtime.InteropServices.DllImport("stdmdlbltin.dll")]
        public static extern void mdlLocate_setElemSearchMask(System.Int32 numElems,
            System.Int32[] elementNum);
        [System.Runtime.InteropServices.DllImport("stdmdlbltin.dll")]
        public static extern void mdlLocate_init();
        [System.Runtime.InteropServices.DllImport("stdmdlbltin.dll")]
        public static extern void mdlLocate_normal();
        [System.Runtime.InteropServices.DllImport("stdmdlbltin.dll")]
        public static extern System.Int32 mdlCell_extract( ref Point3d origin, ref Point3d shape,
            ref Bentley.Interop.MicroStationDGN.Matrix3d rMatrix, ref Point3d scale, System.Int32 cellName, System.Int32 bufferSize, System.Int32 cell);
        [System.Runtime.InteropServices.DllImport("stdmdlbltin.dll")]
        public static extern void mdlAccuDraw_setEnabledState(System.Boolean enable);
        [System.Runtime.InteropServices.DllImport("stdmdlaccessor.dll")]
        public static extern int ElmdscrAccessor_getMSElement(int ElementDescr);

        internal Double PlotScale = 1;
        /// <summary>
        /// Default level name that TurnOnDTMLevelInSurveyFile shows in survey attachments.
        /// </summary>
        internal string terrainboundarylevel = "DTM_ex";

        public enum MSElementTypes
        {
            //MS constant values taken fromExpdefs.H
            CELL_LIB_ELM = 1,
            CELL_HEADER_ELM = 2,
            LINE_ELM = 3,
            LINE_STRING_ELM = 4,
            GROUP_DATA_ELM = 5,
            SHAPE_ELM = 6,
            TEXT_NODE_ELM = 7,
            DIG_SETDATA_ELM = 8,
            DGNFIL_HEADER_ELM = 9,
            LEV_SYM_ELM = 10,
            CURVE_ELM = 11,
            CMPLX_STRING_ELM = 12,
            CONIC_ELM = 13,
            CMPLX_SHAPE_ELM = 14,
            ELLIPSE_ELM = 15,
            ARC_ELM = 16,
            TEXT_ELM = 17,
            SURFACE_ELM = 18,
            SOLID_ELM = 19,
            //0x14 Used for bezier poles 
            BSPLINE_POLE_ELM = 0x15,
            POINT_STRING_ELM = 0x16,
            CONE_ELM = 0x17,
            BSPLINE_SURFACE_ELM = 0x18,
            BSURF_BOUNDARY_ELM = 0x19,
            BSPLINE_KNOT_ELM = 0x1a,
            BSPLINE_CURVE_ELM = 0x1b,
            BSPLINE_WEIGHT_ELM = 0x1c,
            //0x1d Not implemented 
            //0x1e Not implemented 
            //0x1f Not implemented 
            //0x20 Not implemented 
            DIMENSION_ELM = 0x21,
            SHAREDCELL_DEF_ELM = 0x22,
            SHARED_CELL_ELM = 0x23,
            MULTILINE_ELM = 0x24,
            ATTRIBUTE_ELM = 0x25,
            DGNSTORE_COMP = 0x26,
            DGNSTORE_HDR = 0x27,
            //0x28-0x2b Not implemented 
            TYPE44_ELM = 0x2c,
            //0x2d-0x3f Not implemented 
            MICROSTATION_ELM = 0x42,
            //0x43-0x56 Not implemented 
            RASTER_HDR = 0x57,
            RASTER_COMP = 0x58,
            //0x59 Not implemented 
            RASTER_REFERENCE_ELM = 0x5a,
            RASTER_REFERENCE_COMP = 0x5b,
            RASTER_HIERARCHY_ELM = 0x5c,
            RASTER_HIERARCHY_COMP = 0x5d,
            RASTER_FRAME_ELM = 0x5e,
            TABLE_ENTRY_ELM = 0x5f,
            TABLE_ELM = 0x60,
            VIEW_GROUP_ELM = 0x61,
            VIEW_ELM = 0x62,
            LEVEL_MASK_ELM = 0x63,
            REFERENCE_ATTACH_ELM = 0x64,
            MATRIX_HEADER_ELM = 0x65,
            MATRIX_INT_DATA_ELM = 0x66,
            MATRIX_DOUBLE_DATA_ELM = 0x67,
            //0x68 Not implemented 
            MESH_HEADER_ELM = 0x69,
            EXTENDED_ELM = 0x6a,
            EXTENDED_NONGRAPHIC_ELM = 0x6b,
            REFERENCE_OVERRIDE_ELM = 0x6c,
            NAMED_GROUP_HDR_ELM = 0x6e,
            NAMED_GROUP_COMPONENT_ELM = 0x6f,
        }

        internal ApplicationDgn()
        {
        }

        /// <summary>
        /// Set by BeforeActivate and read by AfterActivate, so the form reopens only if it was
        /// visible when the previous model was left.
        /// </summary>
        bool showMainformOnActivate = false;
        internal void BeforeActivate(ModelReference modelRef)
        {
            try
            {
                if (Application.MainForm == null)
                {
                    showMainformOnActivate = false;
                }
                else
                {
                    showMainformOnActivate = Application.MainForm.Visible;
                }
                Application.HideMainForm();
            }
            catch (System.Exception ex)
            { Application.ShowException(ex); }
        }

        internal void AfterActivate(ModelReference modelRef)
        {
            try
            {
                // The root is recomputed for the newly active file, and the form is shown again
                // without reloading settings.
                Application.SetProjectRoot();
                if (showMainformOnActivate)
                {
                    Application.ShowMainForm(false);
                }
            }
            catch (System.Exception ex)
            { Application.ShowException(ex); }
        }

        internal void SetActiveLevel(String levelName)
        {
            Levels levels = AddInMain.ComApp.ActiveDesignFile.Levels;
            // An unknown name leaves the active level unchanged.
            if (levels.Find((object)levelName) == null)
            { return; }
            AddInMain.ComApp.ActiveSettings.Level = levels.Find((object)levelName);
        }

        internal void TurnLevelsOff()
        {
            Levels masterLevels = AddInMain.ComApp.ActiveDesignFile.Levels;
            // Hides every master level in every view of the active design file, then every level
            // of each attachment, redrawing each view after its pass.
            foreach (View masterView in AddInMain.ComApp.ActiveDesignFile.Views)
            {
                foreach (Level masterLevel in masterLevels)
                {
                    masterLevel.set_IsDisplayedInView(masterView, false);
                }
                masterView.Redraw();
            }
            foreach (Attachment attachment in AddInMain.ComApp.ActiveModelReference.Attachments)
            {
                foreach (View attachView in AddInMain.ComApp.ActiveDesignFile.Views)
                {
                    foreach (Level attachLevel in attachment.Levels)
                    {
                        attachLevel.set_IsDisplayedInView(attachView, false);
                    }
                    attachView.Redraw();
                }
            }
        }

        internal void TurnLevelsOn(List<String> levelNames)
        {
            foreach (String levelName in levelNames)
            {
                foreach (View masterView in AddInMain.ComApp.ActiveDesignFile.Views)
                {
                    Levels masterLevels = AddInMain.ComApp.ActiveDesignFile.Levels;
                    // Names not found in the master file are skipped for each view.
                    if (masterLevels.Find((object)levelName) == null)
                    { continue; }
                    masterLevels.Find((object)levelName).set_IsDisplayedInView(masterView, true);
                    masterView.Redraw();
                }
            }
            foreach (String levelName in levelNames)
            {
                foreach (Attachment attachment in AddInMain.ComApp.ActiveModelReference.Attachments)
                {
                    // Attachments whose file name contains SURVRD are left off here; only their
                    // terrain level is turned on, by TurnOnDTMLevelInSurveyFile.
                    if (attachment.DesignFile.Name.Contains("SURVRD")) continue;
                    foreach (View attachView in AddInMain.ComApp.ActiveDesignFile.Views)
                    {
                        if (attachment.Levels.Find((object)levelName) == null)
                        { continue; }
                        attachment.Levels.Find((object)levelName).set_IsDisplayedInView(attachView, true);
                        attachView.Redraw();
                    }
                }
            }
        }
        /// <summary>
        /// Turns on terrainboundarylevel in every view, but only in attachments whose design file
        /// name contains SURVRD; attachments without that level are skipped.
        /// </summary>
        internal void TurnOnDTMLevelInSurveyFile()
        {
            foreach (Attachment attachment in AddInMain.ComApp.ActiveModelReference.Attachments)
            {
                if (!attachment.DesignFile.Name.Contains("SURVRD")) continue;
                foreach (View attachView in AddInMain.ComApp.ActiveDesignFile.Views)
                {
                    if (attachment.Levels.Find((object)terrainboundarylevel) == null)
                    { continue; }
                    attachment.Levels.Find((object)terrainboundarylevel).set_IsDisplayedInView(attachView, true);
                    attachView.Redraw();
                }
            }

        }
        internal void SetLevelDisplay(List<String> levelNames)
        {
            // The first name becomes the active level, so the list must have at least one entry.
            // Everything is turned off before the requested levels and the terrain level are
            // turned back on.
            SetActiveLevel(levelNames[0]);
            TurnLevelsOff();
            TurnLevelsOn(levelNames);
            TurnOnDTMLevelInSurveyFile();
        }

        internal void DeleteElement(Element element)
        {
            if (element == null) return;
            // Clears the lock flag before removing the element from the active model; a null
            // element is ignored.
            element.IsLocked = false;
            AddInMain.ComApp.ActiveModelReference.RemoveElement(element);
        }

        internal void DeleteGraphics(Int64 elementID, string secondaryIDs)
        {
            //delete element
            Element element = AddInMain.ComApp.ActiveModelReference.GetElementByID(elementID);
            DeleteElement(element);
            //delete secondary elements
            if (secondaryIDs == "") return;
            // secondaryIDs is comma-separated, and each entry is parsed and deleted on its own. A
            // failing entry is skipped, so 12,x,15 deletes 12 and 15.
            string[] ids = secondaryIDs.Split(new char[] { ',' });
            foreach (var id in ids)
            {
                try
                {
                    Int64 secondaryID = Int64.Parse(id);
                    element = AddInMain.ComApp.ActiveModelReference.GetElementByID(secondaryID);
                    DeleteElement(element);
                }
                catch { }
            }

        }

        internal void ShowTransientBoundingRectangle(Int64 elementID, string secondaryIDs)
        {
            AddTransient(elementID);
            // An empty list splits into one empty entry, which TryParse rejects, so only the
            // primary element is highlighted.
            string[] ids = secondaryIDs.Split(new char[] { ',' });
            foreach (var id in ids)
            {
                Int64 secondaryID;
                if (Int64.TryParse(id, out secondaryID))
                {
                    AddTransient(secondaryID);
                }
            }

        }

        internal void AddTransient(Int64 elementID)
        {
            try
            {
                // Zero or negative IDs and IDs not found in the active model are ignored; the
                // catch swallows any other failure.
                if (!(elementID > 0)) { return; }
                Element argElement = AddInMain.ComApp.ActiveModelReference.GetElementByID(elementID);
                if (argElement == null) { return; }
                // The native element pointer taken from the descriptor is passed to
                // mdlCell_extract, which fills the origin, shape, matrix and scale arguments by
                // reference.
                int MSarg = ElmdscrAccessor_getMSElement((int)argElement.MdlElementDescrP(false));
                Point3d origin = new Point3d();
                Point3d[] shape = new Point3d[8];
                Bentley.Interop.MicroStationDGN.Matrix3d rMatrix = new Bentley.Interop.MicroStationDGN.Matrix3d();
                Bentley.Interop.MicroStationDGN.Point3d scale = new Bentley.Interop.MicroStationDGN.Point3d();
                mdlCell_extract(ref origin, ref shape[0], ref rMatrix, ref scale, 0, 0, MSarg);
                //this does not take rotatio into account
                Bentley.Interop.MicroStationDGN.Point3d[] points = new Bentley.Interop.MicroStationDGN.Point3d[4];
                // Only the first four extracted points form the drawn shape, in the vertex order
                // noted below.
                points[0] = shape[0];
                points[1] = shape[1];
                points[2] = shape[2];
                points[3] = shape[3];
                //rectangle vertices are: 0 Lower Left, 1 Lower Right, 2 Upper Right, 3 Upper Left
                ShapeElement shpElement =  AddInMain.ComApp.CreateShapeElement1(null, ref points, MsdFillMode.msdFillModeNotFilled);
                AddTransient(shpElement);
            }
            catch { }
        }
        internal void AddTransient(Element elem)
        {
            MsdTransientFlags transientOptions = (MsdTransientFlags)32;
            // Draws the element in hilite mode in every view, with all view-mask bits set, and
            // keeps the container so ClearAllTransients can remove it.
            TransientElementContainer transient =
                   AddInMain.ComApp.CreateTransientElementContainer1(
                       elem
                       , transientOptions
                       , unchecked((MsdViewMask)UInt32.MaxValue)        //show in all views
                       , MsdDrawingMode.msdDrawingModeHilite
                       );

            // The list is created on the first transient.
            if (transientContainers == null)
            { transientContainers = new List<TransientElementContainer>(); }
            transientContainers.Add(transient);
        }

        List<TransientElementContainer> transientContainers;
        internal void ClearAllTransients()
        {
            //CAUTION: Only call mtstn API from the main UI thread such as during idle processing.
            if (transientContainers == null) { return; }
            for (int i = 0; i < transientContainers.Count; i++)
            {
                // Resets each container to remove its display, then drops the references and
                // empties the list, so a later call finds nothing to reset.
                transientContainers[i].Reset();
                transientContainers[i] = null;
            }
            transientContainers.Clear();
        }
    }
}
