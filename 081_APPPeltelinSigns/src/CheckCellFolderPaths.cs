using System;
using System.Collections.Generic;
using System.Linq;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices.Core;

using System.IO;
using System.Xml;
using System.Xml.Linq;

using Properties = Dralelin.Properties;
using Exception = System.Exception;

namespace SignsCommon
{
    /// <summary>
    /// Checks whether the user's block library and panel paths still match the defaults under the
    /// workspace, and reads the post block names from the post drawing.
    /// </summary>
    class CheckCellFolderPaths
    {
        SignsCommon.ApplicationFolders af;

        string workspacepath { get; set; }
        public string SettingsDefaultLocation { get { return af.AppExecutable + "\\SettingsDefault.xml"; } }
        public string ExpectedBrowsePath { get { return workspacepath + "\\Apps\\PeltelinSigns\\"; } }
        public string ExpectedPanelPath { get { return workspacepath + "\\Data\\Blocks\\"; } }
        public string ExpectedPostPath { get { return workspacepath + "\\Data\\Blocks\\PavementMarkings.dwg"; } }
        public string ExpectedGuideSignsPath { get { return workspacepath + "\\Data\\Blocks\\mutcd.dwg"; } }

        /// <summary>
        /// Check whether the pathcheck tool is ingnored or
        /// not, by default this value is true which denotes that
        /// do not ignore checking the paths
        /// by default The Settings Default modifies this setting
        /// </summary>
        public bool GetUpdateCellPathsValue
        {
            get
            {
                // A missing settings file, a missing root, a missing element or a load failure all
                // return true, so path checking stays on unless the file says otherwise.
                if (!File.Exists(SettingsDefaultLocation)) return true;

                try
                {
                    XDocument doc = XDocument.Load(SettingsDefaultLocation);
                    if (doc == null) return true;

                    XElement root = doc.Root;
                    if (root == null) return true;

                    if (root.Element("updateCellPaths") != null)
                        return root.Element("updateCellPaths").Value.ToLower() == "true";

                }
                catch (Exception ex)
                {
                    SignsApp.LogEx(ex);
                }

                return true;
            }
        }

        public void SaveUpdateCellPathsValue()
        {
            if (!File.Exists(SettingsDefaultLocation)) return;

            try
            {
                XDocument doc = XDocument.Load(SettingsDefaultLocation);
                if (doc == null) return;

                XElement root = doc.Root;
                if (root == null) return;

                // Only an existing element is updated; if the element is absent the file is left
                // unchanged rather than having the element added.
                if (root.Element("updateCellPaths") != null)
                {
                    root.SetElementValue("updateCellPaths", Properties.Settings.Default.updateCellPaths.ToString());
                    doc.Save(SettingsDefaultLocation);
                }
            }
            catch (Exception ex)
            {
                SignsApp.LogEx(ex);
            }
        }

        /// <summary>
        /// Returns whether the default guide paths are in use or not
        /// </summary>
        public bool IsCustomGuidePathDefault
        {
            get
            {
                string guideblockpath = Properties.Settings.Default.userCustomGuide;

                // The match ignores case and surrounding spaces, and it compares whole strings, so
                // a different separator or a relative form of the same path counts as not default.
                if (guideblockpath.Trim().ToLower().Equals(ExpectedGuideSignsPath.Trim().ToLower()))
                    return true;

                return false;
            }
        }


        /// <summary>
        /// Returns whether the default post block path in use
        /// </summary>
        public bool IsPostBlockPathDefault
        {
            get
            {
                string postblockpath = Properties.Settings.Default.userPostBlockLib;

                if (postblockpath.Trim().ToLower().Equals(ExpectedPostPath.Trim().ToLower()))
                    return true;

                return false;
            }
        }


        /// <summary>
        /// Returns whether the default panel block path is in use
        /// </summary>
        public bool IsPanelBlockPathDefault
        {
            get
            {
                string panelblockpath = Properties.Settings.Default.userPanelBlockFolder;

                if (panelblockpath.Trim().ToLower().Equals(ExpectedPanelPath.Trim().ToLower()))
                    return true;

                return false;
            }

        }

        public CheckCellFolderPaths() 
        {
            af = new SignsCommon.ApplicationFolders ();
            af.AssemblyLocation = System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Assembly.Location;
            // The workspace is two levels above the application executable folder, so an
            // executable in a folder like W\Apps\X gives W as the workspace.
            workspacepath = global::System.IO.Directory.GetParent(global::System.IO.Directory.GetParent(af.AppExecutable).FullName).FullName;
        }

        /// <summary>
        /// Returns all the cell names in the post block path
        /// </summary>
        /// <returns></returns>
        private List<string> GetAllCellNames()
        {
            List<string> list = new List<string>();

            // A blank path returns an empty list before any drawing is read.
            if (string.IsNullOrWhiteSpace(Properties.Settings.Default.userPostBlockLib))
                return list;

            //open a database in memory rather than as a foreground object used by the user
            //this prevents the drawing from opening in the graphics window (foreground) and prevents
            //a user from interacting with the drawing while we are reading it

            Autodesk.AutoCAD.DatabaseServices.Database tempDB = new Autodesk.AutoCAD.DatabaseServices.Database(false, false);

            // The active document, when there is one, is locked while the file is read into the
            // side database.
            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

            //we need to lock the document for this edit
            //this is because we are streaming to the database which is a protected operation threading-wise
            using (Autodesk.AutoCAD.ApplicationServices.DocumentLock dlock = doc != null ? doc.LockDocument() : null)
            {
                TransactionManager transMgr = tempDB.TransactionManager;

                //read the DWG into a side database
                tempDB.ReadDwgFile(Properties.Settings.Default.userPostBlockLib,
                    FileOpenMode.OpenForReadAndReadShare, true, null);

                //open the new database and get the block table
                using (Transaction trans = transMgr.StartOpenCloseTransaction())
                {
                    BlockTable blockTable = (BlockTable)trans.GetObject(tempDB.BlockTableId, OpenMode.ForRead);
                    // Every block table record is listed, including layout and anonymous blocks,
                    // not just post blocks.
                    foreach (ObjectId itemid in blockTable)
                    {
                        BlockTableRecord block = (BlockTableRecord)trans.GetObject(itemid, OpenMode.ForRead);
                        list.Add(block.Name);
                    }
                    trans.Commit();
                }
            }

            return list;
        }

        /// <summary>The post cell names of the settings file (PostCellNames), as the toolboxes ask for them.</summary>
        public static List<string> GetPostCellNamesFromXml() => new CheckCellFolderPaths().PostCellNames;

        /// <summary>
        /// Returns all the available pole cell names
        /// </summary>
        public List<string> PostCellNames
        {
            get
            {
                List<string> list = new List<string>();

                if (!File.Exists(SettingsDefaultLocation))
                    return list;

                // Load is outside any try block, so a malformed settings file throws to the caller
                // here instead of being logged.
                XmlDocument doc = new XmlDocument();
                doc.Load(SettingsDefaultLocation);
                XmlNodeList nodes = doc.SelectNodes("Settings/postCells/name");

                if (nodes.Count == 0)
                    return list;

                // The drawing is read only when the settings list at least one name, which avoids
                // opening the file when there is nothing to match.
                List<string> cellslist = GetAllCellNames();

                foreach (XmlNode node in nodes)
                {
                    string cellname = node.InnerText;
                    // Names keep the settings order and are kept only if the drawing holds a block
                    // with exactly that name; the match is case-sensitive.
                    if (cellslist.Contains(cellname))
                        list.Add(cellname);
                }

                return list;
            }
        }

    }
}
