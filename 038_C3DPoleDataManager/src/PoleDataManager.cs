/*
 * Adds the PoleDataManager command to Civil 3D. The command runs only when the drawing's
 * coordinate system code starts with "fl83-" or "NSRS11.FL", ignoring case; otherwise it shows a
 * message box and stops. When the check passes, it loads light pole rows and then load center rows
 * through PoleDataConnector, prints the counts to the command line, and hands both lists to a
 * modeless form whose grids bind to them, with the computed columns shaded grey.
 */
using System.Collections.Generic;

using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using C3DLightPoleData;
using Autodesk.Aec.PropertyData.DatabaseServices;
using System.Windows.Forms;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using System.IO;
using System.Drawing;
using System;

namespace C3DPoleDataManager
{
  /// <summary>
  /// Loaded as an extension application; Initialize and Terminate do nothing, so the command method
  /// is the only entry point.
  /// </summary>
  public class PoleDataManager : IExtensionApplication
  {
    public void Initialize()
    {

    }

    public void Terminate()
    {
    }

    /// <summary>
    /// Modal flag: the command runs in the application's command context, and the form it opens is
    /// modeless.
    /// </summary>
    [CommandMethod("PoleDataManager", CommandFlags.Modal)]
     public void PoleDataManagerDialog()
    {
      Document dbDoc = AcApp.DocumentManager.MdiActiveDocument;
      Editor iSpan1 = AcApp.DocumentManager.MdiActiveDocument.Editor;
      CivilDocument civDoc = CivilApplication.ActiveDocument;
      // Reads the coordinate system code from the Civil drawing settings; the geolocation
      // transforms in the loaders depend on the drawing having one set.
      string coordinateSystemCode = civDoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode;
      
      // The "fl83-" check lower-cases the code and the "NSRS11.FL" check upper-cases it, so both
      // prefixes match in any capitalisation.
      if(coordinateSystemCode.ToLower().StartsWith("fl83-") || coordinateSystemCode.ToUpper().StartsWith("NSRS11.FL"))
      {
          System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

          iSpan1.WriteMessage("Processing Pole Data\r\n");

          // Extract the LightPoleData
          List<LightPoleDataObject> lightPoleDatas = PoleDataConnector.LoadLightPoleDataFromModel();

          // Extract the loadcenterData
          List<LoadCenterDataObject> loadCenterDatas = PoleDataConnector.LoadLoadCenterDataFromModel();

          // Counts are printed before the form opens, so zero results are reported even though the
          // matching grid is left unbound.
          iSpan1.WriteMessage("Light Poles Found: " +lightPoleDatas.Count.ToString()+
                              "Load Centers Found: " + loadCenterDatas.Count.ToString() + "\r\n");

            // The same list instances become the grid data sources.
            ShowPoleDataForm(lightPoleDatas, loadCenterDatas);
          // ShowModelessDialog returns without waiting for the form to close, so the wait cursor
          // is reset as soon as the form appears.
          System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
          }
      else 
      { 
          // No data is loaded when the coordinate system check fails.
          System.Windows.Forms.MessageBox.Show("No Florida geographical coordinate system (gcs) found for this file.\r\nPlease set gcs and relaunch application"); 
          return;
      }
  }

    private static void ShowPoleDataForm(List<LightPoleDataObject> lightPoleDatas, List<LoadCenterDataObject> loadCenterDatas)
    {
      // Stays empty when the document name is not an existing file, as for a drawing that has
      // never been saved.
      string directoryPath = "";
      string workSpacePath = AcApp.DocumentManager.MdiActiveDocument.Name;
      if (File.Exists(workSpacePath))
      {
        System.IO.FileInfo fileInfo = new System.IO.FileInfo(workSpacePath);
        directoryPath = fileInfo.DirectoryName;
      }

      FormPoleData  pdForm = new FormPoleData();
      // A grid is bound and styled only when its list is non-null and non-empty; otherwise it is
      // left without a data source.
      if (lightPoleDatas!=null && lightPoleDatas.Count > 0)
      {
        // set the datagridview
        pdForm.dataGridViewLightPoleData.DataSource =lightPoleDatas;
        // Set the rest of them frozen values color to grey
        pdForm.dataGridViewLightPoleData.Columns["alignmentDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
        pdForm.dataGridViewLightPoleData.Columns["payItemNumberDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
        pdForm.dataGridViewLightPoleData.Columns["stationDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
        pdForm.dataGridViewLightPoleData.Columns["offsetDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
        pdForm.dataGridViewLightPoleData.Columns["northingDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
        pdForm.dataGridViewLightPoleData.Columns["eastingDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
        pdForm.dataGridViewLightPoleData.Columns["latitudeDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
        pdForm.dataGridViewLightPoleData.Columns["longitudeDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
        pdForm.dataGridViewLightPoleData.Columns["objectidDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
      }

      if (loadCenterDatas !=null && loadCenterDatas.Count > 0)
      {
          // set the datagridview
          pdForm.dataGridViewLoadCenter.DataSource = loadCenterDatas;
          // The load center grid's column names end in "1", so they are looked up by those names
          // rather than by the light pole grid's names.
          pdForm.dataGridViewLoadCenter.Columns["alignmentDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor = Color.LightGray;
          pdForm.dataGridViewLoadCenter.Columns["offsetDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor = Color.LightGray;
          pdForm.dataGridViewLoadCenter.Columns["northingDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor = Color.LightGray;
          pdForm.dataGridViewLoadCenter.Columns["eastingDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor = Color.LightGray;
          pdForm.dataGridViewLoadCenter.Columns["latitudeDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor = Color.LightGray;
          pdForm.dataGridViewLoadCenter.Columns["longitudeDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor = Color.LightGray;
          pdForm.dataGridViewLoadCenter.Columns["strDBObjectIdDataGridViewTextBoxColumn"].DefaultCellStyle.BackColor = Color.LightGray;
          pdForm.dataGridViewLoadCenter.Columns["stationDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor = Color.LightGray;
          pdForm.dataGridViewLoadCenter.Columns["payItemNumberDataGridViewTextBoxColumn1"].DefaultCellStyle.BackColor = Color.LightGray;
       }
      // Opened modelessly, so the user can keep working in the drawing while the form stays open.
      Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(pdForm);
    }
  }
}
