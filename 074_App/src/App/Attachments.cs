/*
 * Attaches survey design files to the active model and copies their feature elements into it, once
 * per drawing. AttachAndProcessReferences returns at once if any attachment's logical name starts
 * with "EXFEAT_". Otherwise GetAttachments prompts for files and attaches each one under that
 * prefix. CopyAttachments then copies elements whose level names appear in the features XML file.
 * Finally the chosen view is turned on and fitted. Attached levels are hidden in every view except
 * the first one whose name contains "DTM_ex".
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Bentley.Interop.MicroStationDGN;

using System.Reflection;
using BELTALOR.Helpers;

namespace App
{
    /// <summary>
    /// Attaches Survey files 
    /// </summary>
    class Attachments
    {
        /// <summary>
        /// attaches and processes all of the reference file
        /// </summary>
        public void AttachAndProcessReferences()
        {

            // The "EXFEAT_" prefix given in GetAttachments is what marks the work as done, so a
            // second run attaches and copies nothing.
            if (!AttachmentsCopied())
            {
                Attachment[] attachments = GetAttachments();
                CopyAttachments(attachments);

                // A null or blank setting falls back to view "2".
                string ViewNumber = Application.Settings.GetViewNumber();
                if (ViewNumber == null) ViewNumber = "2";
                else if (ViewNumber.Trim().Length < 1) ViewNumber = "2";
                AddInMain.ComApp.MessageCenter.AddMessage("viewnumber = " + ViewNumber);
                AddInMain.ComApp.CadInputQueue.SendKeyin("view on "+ ViewNumber);
                AddInMain.ComApp.CadInputQueue.SendKeyin("Fit All;selview "+ ViewNumber);

            }

        }
        /// <summary>
        /// gets the current attachment is the file to be used is specified, otherwise gets the attachment from the dialog
        /// </summary>
        /// <returns></returns>
        public Attachment[] GetAttachments()
        {
            Bentley.Interop.MicroStationDGN.Application app = AddInMain.ComApp;
            List<Attachment> Attachments = new List<Attachment>();

            // Files are only asked for when the active model has no attachments at all; otherwise
            // an empty array comes back and nothing is copied.
            if (app.ActiveModelReference.Attachments == null || app.ActiveModelReference.Attachments.Count <= 0)
            {
                String[] fileNames = GetNewAttachments();

                // A cancel in either dialog gives null, which becomes an empty array here.
                if (fileNames == null) return Attachments.ToArray();
                foreach (String fileName in fileNames)
                {
                    // Paths that no longer exist are skipped without a message.
                    if (!File.Exists(fileName))
                    {
                        continue;
                    }
                    FileInfo oInfo = new System.IO.FileInfo(fileName);
                    // For "site.dgn" the logical name becomes "EXFEAT_site.dgn", which
                    // AttachmentsCopied later recognises.
                    Attachment att = AddAttachment(fileName, "EXFEAT_" + oInfo.Name, "");
                    Attachments.Add(att);

                }
            }
            return Attachments.ToArray();


        }
        /// <summary>
        /// copies the boundary lines from the survey file to this one
        /// </summary>
        /// <param name="attachments"></param>
        public void CopyAttachments(Attachment[] attachments)
        {
            Bentley.Interop.MicroStationDGN.Application app = AddInMain.ComApp;


            // CopyElements rereads the level filter file for each attachment.
            for (int i = 0; i < attachments.Length; i++)
            {
                Attachment sAttach = attachments[i];
                CopyElements(sAttach);
            }
        }
        /// <summary>
        /// if there is an attachment printred with the EXFEAT_ then they have already been copiued
        /// </summary>
        /// <returns></returns>
        private bool AttachmentsCopied()
        {
            Bentley.Interop.MicroStationDGN.Application app = AddInMain.ComApp;
            Bentley.Interop.MicroStationDGN.Attachments attachments = app.ActiveModelReference.Attachments;
            if (attachments == null || attachments.Count <= 0) return false;
            else
            {
                // The attachments collection is indexed from 1, so the loop runs from 1 up to and
                // including Count.
                for (int i = 1; i <= attachments.Count ; i++)
                {
                    Attachment att = attachments[i];
                    // ToUpper makes the prefix test ignore case, so "exfeat_a.dgn" also counts.
                    if (att.LogicalName.ToUpper().StartsWith("EXFEAT_")) return true;
                }
                return false;
            }
        }
        /// <summary>
        /// presents user with file dialog to select the attachment.
        /// </summary>
        /// <returns></returns>
        private string[] GetNewAttachments()
        {
            DialogResult result = MessageBox.Show("A survey reference file is required. Attach Survey DGN File(s)?", "Attach Survey File(s)", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1);
            if (result == System.Windows.Forms.DialogResult.Cancel) return null;
            string FilePath = AddInMain.ComApp.ActiveDesignFile.Path;


            // The dialog starts in a "survey" subfolder of the directory Path.GetDirectoryName
            // returns, when that folder exists, else in the active file's Path.
            string activeDesignFileName = Path.GetDirectoryName(FilePath);
            if (Directory.Exists(activeDesignFileName + "\\survey")) FilePath = activeDesignFileName + "\\survey";

            OpenFileDialog myDlg = new OpenFileDialog();

            myDlg.InitialDirectory = FilePath;

            myDlg.Filter = "Drawing Files (.dgn)|*.dgn|All Files (*.*)|*.*";
            myDlg.FilterIndex = 1;
            myDlg.Multiselect = true;
            myDlg.Title = "Attach Survey File(s)";
            DialogResult resultx = myDlg.ShowDialog();
            // Either OK or Yes accepts the selection; any other result returns null.
            if (resultx == DialogResult.OK || resultx == DialogResult.Yes)
            {
                return myDlg.FileNames;
            }
            else return null;
        }
        /// <summary>
        /// convenience method to add an attachment
        /// </summary>
        /// <param name="filePath"></param>
        /// <param name="logicalName"></param>
        /// <param name="description"></param>
        /// <returns></returns>
        private Attachment AddAttachment(string filePath, string logicalName, string description)
        {
            Bentley.Interop.MicroStationDGN.Application app = AddInMain.ComApp;
            // The same zero point is passed for both point arguments, and the model name is
            // "Default".
            Point3d zeroPoint = app.Point3dZero();
            Attachment att = app.ActiveModelReference.Attachments.Add(filePath, "Default", logicalName, description, ref zeroPoint, ref zeroPoint, false, false);
            att.ElementsVisible = true;
            att.DisplayFlag = true;
            // Hiding every level must come first; reversing these calls would hide the level that
            // TurnOnBoundaryLevel just showed.
            TurnAttachmentLevelsOff(att);
            TurnOnBoundaryLevel(att);

            return att;
        }
        /// <summary>
        /// sets the levels off
        /// </summary>
        /// <param name="att"></param>
        internal void TurnAttachmentLevelsOff(Attachment att)
        {
            // Each view of the active design file is handled in turn and redrawn after its levels
            // change.
            foreach (Bentley.Interop.MicroStationDGN.View view in AddInMain.ComApp.ActiveDesignFile.Views)
            {
                foreach(Level level in att.Levels)
                    level.set_IsDisplayedInView(view, false);
                view.Redraw();
            }
        }
        /// <summary>
        /// turns on the boundaries
        /// </summary>
        /// <param name="att"></param>
        internal void TurnOnBoundaryLevel(Attachment att)
        {
            foreach (Bentley.Interop.MicroStationDGN.View view in AddInMain.ComApp.ActiveDesignFile.Views)
            {
                // The substring test is case-sensitive, and the break means only the first
                // matching level is shown in each view.
                foreach (Level level in att.Levels)
                    if (level.Name.Contains("DTM_ex"))
                    {
                        level.set_IsDisplayedInView(view, true);
                        break;
                    }
                view.Redraw();
            }
        }
        /// <summary>
        /// Builds a lookup of lowercased level names read from the name attribute of every Level
        /// node under /AppSettings/Features/Feature. Duplicate names are added once, and every
        /// value is true, so only the keys matter. A missing or malformed file throws from
        /// Doc.Load, and this method does not catch it.
        /// </summary>
        private Dictionary<string, bool> GetLevelFilter()
        {
            string settings = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // TrimEnd keeps one backslash between the assembly folder and the file name.
            settings = settings.TrimEnd(new char[] { '\\' }) + "\\Peltelin.Features.xml";
            XmlDocument Doc = new XmlDocument();
            Doc.Load(settings);
            Dictionary<string, bool> dict = new Dictionary<string, bool>();
            XmlNodeList featureNodes = Doc.SelectNodes("/AppSettings/Features/Feature/Level");
            foreach (XmlNode node in featureNodes)
            {
                string feature = XmlHelper.GetAttributeValue(node, "name").ToLower();
                if (!dict.ContainsKey(feature))
                    dict.Add(feature, true);
            }

            return dict;

        }
        /// <summary>
        /// copies all of the features in this attachment
        /// </summary>
        /// <param name="attachment"></param>
        private void CopyElements(Attachment attachment)
        {
            Dictionary<string, bool> levelFilter = GetLevelFilter();
            // The scan runs over the attached file's default model, so levels are matched by the
            // names in that source file.
            ModelReference curModel = attachment.DesignFile.DefaultModelReference;
            ElementEnumerator elements = curModel.Scan();
            while (elements.MoveNext())
            {
                // Non-graphical elements and elements without a level cannot match a level name,
                // so they are passed over.
                if (!elements.Current.IsGraphical || elements.Current.Level == null) continue;
                // Both sides are lowercased, so "Fence" on the element matches "FENCE" in the XML.
                if (!levelFilter.ContainsKey(elements.Current.Level.Name.ToLower()))
                {
                    continue;

                }
                ModelReference modelReference = AddInMain.ComApp.ActiveModelReference;
                Element added = modelReference.CopyElement(elements.Current, null);

            }
        }



    }
}
