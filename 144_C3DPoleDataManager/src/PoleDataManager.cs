using Autodesk.Aec.PropertyData.DatabaseServices;
using Autodesk.Aec.PropertyData;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil;
using System;
using System.IO;
using System.Collections.Generic;
using System.Windows.Forms;
using C3DLightPoleData;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace C3DPoleDataManager
{
    /// <summary>
    /// AutoCAD creates this class when the assembly loads, calling Initialize on load and Terminate
    /// on shutdown; the commands below are reached through their CommandMethod attributes, not
    /// through these hooks.
    /// </summary>
    public class PoleDataManager : IExtensionApplication
    {
        #region "AutoCAD Initialize/Terminate"
        /// <summary>
        /// Nothing is prepared at load time, so each command fetches the active document and its
        /// state fresh when it runs.
        /// </summary>
        public void Initialize()
        {
        }
        public void Terminate()
        {
        }
        #endregion

        #region "External Command Methods"
        /// <summary>
        /// With CommandFlags.Transparent the command can be started while another command is in
        /// progress.
        /// </summary>
        [CommandMethod("AttachPSET", CommandFlags.Transparent)]
        public void AttachPSET()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;

            // The property set definition dictionary is opened on the active drawing's database,
            // so the lookup below only sees definitions stored in that drawing.
            DictionaryPropertySetDefinitions psDefDictionary = new DictionaryPropertySetDefinitions(doc.Database);

            string definitionName = "Light Pole Data";
            ObjectId item;
            try
            {
                // GetAt finds the definition by its exact name; when the lookup throws, the empty
                // catch ends the command without a message.
                item = psDefDictionary.GetAt(definitionName);
            }
            catch
            {

            }
        }

        /// <summary>
        /// Before loading any data, this command checks that the drawing uses a Florida coordinate
        /// system. It then reads light poles and load centers from the model and hands both lists
        /// to the dialog.
        /// </summary>
        [CommandMethod("PoleDataManager", CommandFlags.Transparent)]
        public void PoleDataManagerDialog() // This method can have any name
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;
            CivilDocument civilDoc = CivilApplication.ActiveDocument;

            // The coordinate system code comes from the Civil 3D drawing's unit and zone settings,
            // so a drawing with no zone set goes to the message box branch.
            string crs = civilDoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode;
            // Each prefix is compared after case folding. For example, "FL83-EF" lowercases to
            // "fl83-ef" and matches the first test, while "nsrs11.fl-e" uppercases to
            // "NSRS11.FL-E" and matches the second.
            if (crs.ToLower().StartsWith("fl83-") || crs.ToUpper().StartsWith("NSRS11.FL"))
            {
                // You are inside the Florida GCSs.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                ed.WriteMessage("Processing Pole Data\r\n");
                // Both lists are read from the current model through PoleDataConnector and are
                // passed unchanged to the form.
                List<LightPoleDataObject> lightPoleDatas = PoleDataConnector.LoadLightPoleDataFromModel();
                List<LoadCenterDataObject> loadCenterDatas = PoleDataConnector.LoadLoadCenterDataFromModel();
                ed.WriteMessage("Light Poles Found: " + lightPoleDatas.Count.ToString() + "Load Centers Found: " + loadCenterDatas.Count.ToString() + "\r\n");

                ShowPoleDataForm(lightPoleDatas, loadCenterDatas);
                // ShowModelessDialog returns as soon as the form opens, so the cursor is reset
                // once the dialog is on screen, not when the user closes it.
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("No Florida geographical coordinate system (gcs) found for this file.\r\nPlease set gcs and relaunch application");
            }
        }

        /// <summary>
        /// This method binds each list to its grid on a new FormPoleData and shades chosen columns
        /// light gray. It then opens the form modelessly.
        /// </summary>
        private static void ShowPoleDataForm (List<LightPoleDataObject> lightPoleDatas, List<LoadCenterDataObject> loadCenterDatas)
        {
            // When the drawing's name is not an existing file on disk, strPath stays empty;
            // otherwise it holds the drawing's folder.
            var strPath = "";
            // Get the current document
            string filePath = Application.DocumentManager.MdiActiveDocument.Name;

            // Check if the file exists
            if (File.Exists(filePath))
            {
                // Extract the directory
                FileInfo fileInfo = new FileInfo(filePath);
                strPath = fileInfo.DirectoryName;
            }
            FormPoleData form = new FormPoleData();

            // When a list is null or empty, its grid stays unbound and no column styles are
            // applied.
            if (lightPoleDatas != null && lightPoleDatas.Count > 0)
            {
                form.dataGridViewLightPoleData.DataSource = lightPoleDatas;
                // Columns are looked up by Name, so each string must match a column defined on the
                // form's grid. An unknown name returns null, and setting its style then throws.
                form.dataGridViewLightPoleData.Columns["alignmentDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                    System.Drawing.Color.LightGray;
                form.dataGridViewLightPoleData.Columns["payItemNumberDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLightPoleData.Columns["stationDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLightPoleData.Columns["offsetDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLightPoleData.Columns["northingDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLightPoleData.Columns["eastingDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLightPoleData.Columns["latitudeDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLightPoleData.Columns["longitudeDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLightPoleData.Columns["objectidDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;

            }

            if (loadCenterDatas != null && loadCenterDatas.Count > 0)
            {
                form.dataGridViewLoadCenter.DataSource = loadCenterDatas;
                // The load center grid's column names end in "1", which separates them from the
                // light pole grid's names; "strDBObjectId" stands in place of "objectid".
                form.dataGridViewLoadCenter.Columns["alignmentDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor =
                    System.Drawing.Color.LightGray;
                form.dataGridViewLoadCenter.Columns["offsetDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLoadCenter.Columns["northingDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLoadCenter.Columns["eastingDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLoadCenter.Columns["latitudeDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLoadCenter.Columns["longitudeDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLoadCenter.Columns["strDBObjectIdDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLoadCenter.Columns["stationDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
                form.dataGridViewLoadCenter.Columns["payItemNumberDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor =
                   System.Drawing.Color.LightGray;
            }
            // A modeless dialog leaves the user free to keep working in the drawing while the form
            // stays open.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(form);
        }
        #endregion
    }
}
