/*
 * Drives the main form's sheet editing, saving, project closing, menu and list/tree/grid event
 * handling for a sheet set held in memory. Edits come in through edit dialogs, grid cell changes,
 * reorder commands and cut/insert commands. Each of these writes into ECSO_SheetData objects,
 * recalculates order codes, re-sorts both masterSheetDataList and the grid's bound list, and
 * enables the save controls. SaveChanges validates masterSheetDataList and then writes it back
 * through SheetSetDataUpdater. CloseProject and SaveChangesBeforePlotting consult
 * ContainsUnsavedChanges, which reads each sheet's NeedsSaving flag. The list view and tree view
 * record user selections as a "SELECTED" tag plus a highlight color, then rebuild the grid.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using PELTELIN.CADD.Common.Core;
using PELTELIN.CADD.Reports.Core;
using PELTELIN.CADD.Civil3D.Core;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace SheetSetOrganizerCore
{
  public partial class MainMenu : Form
  {
    //_______________________________________________
    // Methods
    //===============================================
    //
    //-----------------------------------------------
    // Open Edit Form - Single or Multi-Edit
    //_______________________________________________
    //
    private void OpenSheetEditForm()
    {
      // Builds the list of chosen sheets and shows a modal dialog. Exactly one selected row opens
      // SingleEditForm and more than one opens MultiEditForm. With no selection, result stays
      // DialogResult.None, so the UpdatePlotFileChanges call below does nothing.
      List<ECSO_SheetData> sheetDataList = new List<ECSO_SheetData>();
      DialogResult result = DialogResult.None;

      if (dataGridViewSheets.SelectedRows.Count == 1)
      {
        //open single edit form
        //
        var sheetData = (ECSO_SheetData)dataGridViewSheets.SelectedRows[0].DataBoundItem;
        var singleEditForm = new SingleEditForm(sheetData);
        sheetDataList.Add(sheetData);
        result = singleEditForm.ShowDialog();
      }
      else if (dataGridViewSheets.SelectedRows.Count > 1)
      {
        //open Multi-edit form
        //
        foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
        {
          sheetDataList.Add((ECSO_SheetData)row.DataBoundItem);
        }
        var multiEditForm = new MultiEditForm(sheetDataList);
        result = multiEditForm.ShowDialog();
      }

      // The dialog's result alone decides whether anything is applied; only OK leads to
      // recalculation, refresh and enabling of save controls.
      UpdatePlotFileChanges(result);
    }

    public void UpdatePlotFileChanges(DialogResult result)
    {
      // Cancel, None or any other result leaves the lists, grid and save controls untouched. On
      // OK, order codes are recalculated over the whole master list before any row is touched.
      // Then each row still selected in the grid gets its plot file info refreshed, and the grid
      // is rebuilt.
      if (result == DialogResult.OK)
      {
        //calculate new sort order before making changes
        //
        ReCalculateSheetOrderCodes(masterSheetDataList);

        //iterate thru selected rows
        //
        foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
        {
          ECSO_SheetData sheetData = (ECSO_SheetData)row.DataBoundItem;
          UpdatePlottedFileInfo(sheetData);
        }

        //update recently changed rows
        PopulateSheetsDataGridView();

        //enable save button
        //
        mainForm.btnSaveChanges.Enabled = true;
        // The save controls are reached through mainForm here, while the other handlers in this
        // file set btnSaveChanges and saveChangesToolStripMenuItem directly.
        mainForm.saveChangesToolStripMenuItem.Enabled = true;
      }
    }

    //---------------------------------------------
    // Update Plot File
    //_____________________________________________
    //  - This method will run at the sheet level.  
    //  - It refreshes the sheet's component
    //  - reference id and builds the Plot-File
    //  - name from the component reference id,
    //  - the sheet number and the drawing name.
    //-----------------------------------------------

    public void UpdatePlottedFileInfo(ECSO_SheetData sheetData)
    {
      //refresh component ref id
      //
      UpdateComponentReferenceId(sheetData);

      //get plot file naming components,
      //
      var plotFileName = sheetData.DwgFilePath.Substring(sheetData.DwgFilePath.LastIndexOf(@"\") + 1);
      // The drawing path is cut after its last backslash, then everything from the last '.' on is
      // removed. For example, "C:\Proj\C-101.dwg" becomes "C-101.dwg" and then "C-101". With no
      // backslash, LastIndexOf returns -1, so the whole string is kept. The file name must contain
      // a '.', since Remove throws when given -1.
      plotFileName = plotFileName.Remove(plotFileName.LastIndexOf("."));

      // The reference id is left-padded to two digits: "3" becomes "03", while "12" and "123" are
      // unchanged. With ComponentRefId "3", SheetNumber "C-101" and drawing "C-101", the result is
      // "03_C-101_C-101".
      var newPlotFileName = sheetData.ComponentRefId.PadLeft(2, '0') + "_" + sheetData.SheetNumber + "_" + plotFileName;
    }

    //------------------------------------------
    // Edit Selected Cells
    //__________________________________________
    //
    private void EditSelectedCells(string ColumnHeaderText)
    {
      // With no selected cells, no dialog is shown.
      if (dataGridViewSheets.SelectedCells.Count < 1)
      {
        return;
      }

      // ColumnHeaderText is the text of the item clicked in the edit-cells drop-down, which
      // PopulateEditCellsDropDown fills when the context menu opens.
      var editCellForm = new CellEditForm(ColumnHeaderText + ":");
      DialogResult result = editCellForm.ShowDialog();
    }

    //--------------------------------------------
    // Sheet row formatting
    //--------------------------------------------
    // Obsolete sheet rows color formatting
    //--------------------------------------------
    private void FormatObsoleteSheetRows()
    {
    }

    //==================================================
    // Save Changes to model and CSO_Process_File
    //__________________________________________________
    // - Update working project file:
    //  - call method to update DataGridView changes to
    //  - projectPlanSheetList
    //  - call method to update source sheet subset
    private bool SaveChanges()
    {
      // Returns false only when validation finds errors or the write back throws. Answering No or
      // a successful save both return true. Yes is the default button.
      var yesOrNoResult = MessageBox.Show(
            "Save changes back to AutoCAD Civil 3D?",
            "Save Changes",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Warning,
            MessageBoxDefaultButton.Button1);

      if (yesOrNoResult == DialogResult.Yes)
      {
        //update form so spinning cursor will show...
        Refresh();

        //validate that data in current datagridview is OK to save back
        //
        var projectValidator = new ProjectValidator();
        // Validation runs over masterSheetDataList, the full sheet set, not just the rows
        // currently shown in the grid. Any error stops the save before anything is written.
        List<ValidationErrorReportData> ValidationErrorsList = projectValidator.ValidateBeforeSaving(masterSheetDataList);

        if (ValidationErrorsList.Count == 0)
        {
          //Save Datagridview changes back to AutoCAD
          try
          {
            //Save changes made to sub set
            //
            SheetSetDataUpdater.SaveSheetSubsetChanges(masterProjectData);

            //update Original Component Name property
            //
            foreach (var sheetData in masterSheetDataList)
            {
              // This loop sits between the two writes. The subset save above runs while
              // OriginalComponentName still holds its earlier value, and only after that save
              // succeeds is it overwritten with the current ComponentName, before sheet data is
              // saved.
              sheetData.OriginalComponentName = sheetData.ComponentName;
            }

            //save changes made to plan sheets
            //
            SheetSetDataUpdater.SaveSheetDataChanges(masterProjectData);

          }
          catch (System.Exception ex)
          {
            //problem saving back
            MessageBox.Show(
              "Unable to Save changes back to AutoCAD Civil 3D\n\n" +
              "Error: " + ex.Message + "\n\n" +
              "Please check Log File for further details.",
              "Save Changes",
              MessageBoxButtons.OK, MessageBoxIcon.Error
              );
            // Returning here skips the revision update, composite key refresh and button
            // disabling, so the save controls stay enabled for another attempt.
            return false;
          }

          //update revision number if needed
          //
          if (isActiveRevision)
          {
            // A pending revision is committed only after a successful write. For example, a
            // HighestRevisionNumber of 2 becomes 3, and nextAvailableRevisionNumber becomes 4.
            masterProjectData.HighestRevisionNumber++;
            nextAvailableRevisionNumber = masterProjectData.HighestRevisionNumber + 1;

            //update applicable flags
            //
            isRevisedProject = true;
            // Clearing isActiveRevision means the next save will not bump the revision number
            // again unless a revision is started anew.
            isActiveRevision = false;

            //update forms controls
            //
            if (masterProjectData.HighestRevisionNumber > 0)
            {
              // The label is shown only for revision numbers above zero; otherwise it is hidden,
              // disabled and reset to its bare caption.
              lblCurrentRevision.Text = "Current Revision #: " + masterProjectData.HighestRevisionNumber;
              lblCurrentRevision.Show();
              lblCurrentRevision.Enabled = true;
            }
            else
            {
              lblCurrentRevision.Text = "Current Revision #:";
              lblCurrentRevision.Hide();
              lblCurrentRevision.Enabled = false;
            }
          }

          //Update composite keys
          //
          UpdateProjectCompositeKeys();

          //refresh sheet(s) datagridview
          //
          PopulateSheetsDataGridView();

          //disable save changes button and menu item
          btnSaveChanges.Enabled = false;
          // The save controls are disabled only on the success path, after keys and the grid have
          // been refreshed.
          saveChangesToolStripMenuItem.Enabled = false;

          MessageBox.Show(
              "Changes Successfully Saved back to AutoCAD Civil 3D!",
              "Save Changes",
              MessageBoxButtons.OK, MessageBoxIcon.Information
              );
        }
        else
        {
          // On validation errors nothing is written. The menu handler that called this then shows
          // its generic "Unable to Save" message.
          return false;
        }
      }
      return true;
    }

    //--------------------------------------------
    // Prompt to Save Changes if found
    //--------------------------------------------
    private bool SaveChangesBeforePlotting()
    {
      // Prompts only when at least one sheet has NeedsSaving set. With nothing unsaved it returns
      // false without asking.
      if (ContainsUnsavedChanges())
      {
        var yesOrNoResult = MessageBox.Show(
            "Warning: Unsaved Changes Found!\n\nThis Project contains Sheet changes that have not been saved back to AutoCAD Civil 3D.\n\n" +
            "Please click \"Yes\" to Save changes or \"No\" to Plot files without saving.\n\nSave Changes?",
            "Save Changes",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Warning,
            MessageBoxDefaultButton.Button1);

        if (yesOrNoResult == DialogResult.Yes)
        {
          SaveChanges();
          // True means the user chose to save; false means either nothing was unsaved or the user
          // chose to plot without saving.
          return true;
        }
      }
      return false;
    }

    //-------------------------------------------
    // evaluate changes made to datagridview
    // before closing project 
    //-------------------------------------------
    private bool ContainsUnsavedChanges()
    {
      //iterate thru each row
      //assumes all records have been converted back to DataSource.
      //
      foreach (var sheet in masterSheetDataList)
      {
        // Stops at the first sheet flagged for saving. An empty master list returns false.
        if (sheet.NeedsSaving)
        {
          return true;
        }
      }
      return false;
    }


    //==========================================
    // Menu and Project Functions
    //__________________________________________

    //------------------------------------------
    // create mru projects list
    //__________________________________________
    //
    private void CreateMRUProjectsList()
    {
      // The submenu is rebuilt from scratch each time, so entries never pile up across menu
      // openings.
      recentProjectsToolStripMenuItem.DropDownItems.Clear();

      var mruProjectsList = mruManager.GetMRUProjectsList();
      if (mruProjectsList.Count == 0)
      {
        // An empty MRU list leaves the submenu disabled and skips UpdateMRUList.
        recentProjectsToolStripMenuItem.Enabled = false;
      }
      else
      {
        recentProjectsToolStripMenuItem.Enabled = true;
        foreach (var mruItem in mruProjectsList)
        {
          recentProjectsToolStripMenuItem.DropDownItems.Add(mruItem);
        }
        // The menu items are added before the current project is added to or removed from the MRU
        // store, so that change appears the next time the menu is built.
        UpdateMRUList();
      }
    }

    //---------------------------------------
    // update MRU list
    //---------------------------------------
    //
    private void UpdateMRUList()
    {
      // The current project is kept in the MRU store only while its folder still exists on disk; a
      // missing folder is removed from the store.
      if (Directory.Exists(projectRoot))
      {
        mruManager.AddEntry(projectRoot);
      }
      else
      {
        mruManager.RemoveEntry(projectRoot);
      }
    }

    //------------------------------------
    // close project
    //____________________________________
    //
    private bool CloseProject()
    {
      // Returns false only when the user chose to save and SaveChanges failed, leaving the project
      // open. Answering No discards unsaved edits, and the project closes.
      if (ContainsUnsavedChanges())
      {
        var yesOrNoResult = MessageBox.Show(
          "Warning: Unsaved Changes Found!\n\n" +
          "This Project contains changes that have not been saved back to AutoCAD Civil 3D.\n\n" +
          "Please click \"Yes\" to save before closing or \"No\" to close the Project without saving.\n\nSave Changes?",
          "Close Project",
          MessageBoxButtons.YesNo,
          MessageBoxIcon.Warning,
          MessageBoxDefaultButton.Button1);

        if (yesOrNoResult == DialogResult.Yes)
        {
          var saveChanges = SaveChanges();
          if (!saveChanges)
          {
            return false; //exit this method using indicator that changes were NOT saved
          }
        }
      }

      //disable and clear current DataGridView and clear collections
      //
      listViewDSTFiles.Items.Clear();
      treeViewComponents.Nodes.Clear();

      // Rebinding to an empty list clears the displayed rows without nulling the data source; it
      // is skipped when the grid already has no rows.
      if (dataGridViewSheets.Rows.Count > 0)
      {
        dataGridViewSheets.DataSource = new List<ECSO_SheetData>();
        dataGridViewSheets.Refresh();
      }

      //clear collections
      //
      masterSheetDataList.Clear();
      // Sheets held by a pending cut are dropped here, so a later insert after closing finds
      // nothing to insert.
      cutSheetsDataList.Clear();
      masterProjectData.SheetSetDataList.Clear();
      ssoManifestXMLData.ForeignSheets.ForeignSheetsList.Clear();
      // projectRoot is reset after the MRU menu logic last used it, so UpdateMRUList sees the
      // cleared value on the next menu opening.
      projectRoot = "";

      lblSheetDisplayedTotal.Text = "Sheets Displayed: ";
      lblSheetsSelectedTotal.Text = "Sheets Selected: ";
      toolStripStatusLabel1.Text = "";
      lblCurrentRevision.Text = "Current Revision #:";
      lblCurrentRevision.Hide();
      lblCurrentRevision.Enabled = false;


      //disable some controls and update others
      //
      DisableSheetDisplayControls();
      // All controls are disabled first, and then only the defaults are re-enabled, so no control
      // from the closed project stays active.
      DisableAllFormControls();
      EnableDefaultFormControls();
      return true;
    }

    private void fileToolStripMenuItem_DropDownOpening(object sender, EventArgs e)
    {
      // Rebuilding on every opening keeps the Recent Projects list in step with entries added or
      // removed by UpdateMRUList.
      CreateMRUProjectsList();
    }

    //------------------------------------------
    // menu item-click handlers
    //__________________________________________
    //
    private void projectToolStripMenuItem_Click(object sender, EventArgs e)
    {
      OpenProject();
    }

    private void closeToolStripMenuItem_Click(object sender, EventArgs e)
    {
      // The returned flag is ignored here; when a save fails, the project simply remains open.
      CloseProject();
    }

    private void saveChangesToolStripMenuItem_Click(object sender, EventArgs e)
    {
      try
      {
        // Covers two failure paths: a false return from SaveChanges, such as a validation failure,
        // and any exception that escapes it.
        if (!SaveChanges())
        {
          MessageBox.Show(
          "Unable to Save Changes back to AutoCAD Civil 3D!\n\n" +
          "Please check Log File for further details.",
          "Save Changes",
          MessageBoxButtons.OK, MessageBoxIcon.Error
          );
        }
      }
      catch (System.Exception ex)
      {
        MessageBox.Show(
            "Unable to Save Changes back to AutoCAD Civil 3D!\n\n" +
            "Error Message: " + ex.Message,
            "Save Changes",
            MessageBoxButtons.OK, MessageBoxIcon.Error
            );
      }
    }

    private void recentProjectsToolStripMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
    {
      // Both drop-downs are closed and the form repainted before the project loads, so the open
      // menus do not linger on screen during a slow load.
      recentProjectsToolStripMenuItem.DropDown.Close();
      fileToolStripMenuItem.DropDown.Close();
      Refresh();

      // ToolStripItem.ToString returns the item's Text, so the clicked entry's caption is what
      // gets passed to OpenRecentProject.
      OpenRecentProject(e.ClickedItem.ToString());
    }

    private void exitToolStripMenuItem_Click(object sender, EventArgs e)
    {
      Close();
    }


    //---------------------------------------------
    // ListView & TreeView Methods
    //=============================================
    //
    //---------------------------------------------
    //  List View Methods
    //_____________________________________________
    //
    //-------------------------------------
    // List view item checked Changed
    //-------------------------------------
    //
    private void listViewDSTFiles_ItemChecked(object sender, ItemCheckedEventArgs e)
    {
      // The item's Tag string "SELECTED" is the selection marker, and the green background mirrors
      // it. Unchecking resets both.
      var lvItem = e.Item;
      if (lvItem.Checked == true)
      {
        lvItem.Tag = "SELECTED";
        lvItem.BackColor = Color.LightGreen;
      }
      else
      {
        lvItem.Tag = "";
        lvItem.BackColor = Color.Empty;
      }
      // Component images are refreshed before the grid is rebuilt, each time any list item's check
      // state changes.
      UpdateComponentsTreeViewImages();
      PopulateSheetsDataGridView();
    }

    //--------------------------------------------------
    // Treeview methods
    //--------------------------------------------------
    //
    // prevent after selection Tree-node selection
    //-----------------------------------
    //
    private void treeViewComponents_AfterSelect(object sender, TreeViewEventArgs e)
    {
      var treeNode = e.Node;

      //selection prevention...
      //
      if (treeNode.IsSelected)
      {
        // The TreeView's own selection is cleared immediately, so no node keeps the built-in
        // highlight. Node selection is tracked through Tag and BackColor in the mouse-click
        // handler instead.
        var tree1 = (TreeView)sender;
        tree1.SelectedNode = null;
      }
    }

    //--------------------------------
    // Tree-view node click
    //--------------------------------
    //
    private void treeViewComponments_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
    {
      var clickedNode = e.Node;
      // Level 0 nodes are components. Clicking one toggles its own Tag and forces every child to
      // the same state, even children that were toggled individually before.
      if (clickedNode.Level == 0)
      {
        //component node - Buttons or Fixed Wall or...
        // toggle entire component, all styles
        //
        if (clickedNode.Tag == null || clickedNode.Tag.ToString() == "")
        {
          // An empty or null Tag counts as unselected, so both are treated alike.
          clickedNode.Tag = "SELECTED";

          foreach (TreeNode childNode in clickedNode.Nodes)
          {
            childNode.Tag = "SELECTED";
            childNode.BackColor = Color.LightGreen;
          }
        }
        else
        {
          //checked - so uncheck node and style and corridor nodes only
          //
          clickedNode.Tag = "";

          // Children are reset to SystemColors.Window rather than Color.Empty.
          foreach (TreeNode childNode in clickedNode.Nodes)
          {
            childNode.Tag = "";
            childNode.BackColor = SystemColors.Window;
          }
        }
      }
      else
      {
        //end component or end component style
        //
        if (clickedNode.Tag == null || clickedNode.Tag.ToString() == "")
        {
          // Child nodes toggle on their own; the parent's Tag is not changed here.
          clickedNode.Tag = "SELECTED";
          clickedNode.BackColor = Color.LightGreen;
        }
        else
        {
          clickedNode.Tag = "";
          clickedNode.BackColor = SystemColors.Window;
        }
      }
      // The grid is rebuilt after every click, whichever branch ran.
      PopulateSheetsDataGridView();
    }


    //---------------------------------------------
    // DataGridView - related Methods
    //  - Context Menu Events & Methods
    //  - Sheets DataGridView Menu Item Handlers etc...
    //_____________________________________________
    //
    //----------------------------------------------
    // Datagridview right-click before menu opens
    //______________________________________________
    //
    private void contextMenuStrip1_Opening(object sender, CancelEventArgs e)
    {
      // The renumber item and the menu are enabled only when the loop body runs, that is, when at
      // least one row is selected.
      foreach (DataGridViewRow selectedRow in dataGridViewSheets.SelectedRows)
      {
        reNumberSheetsToolStripMenuItem.Enabled = true;
        contextMenuStrip1.Enabled = true;

        ECSO_SheetData sheetData = (ECSO_SheetData)selectedRow.DataBoundItem;
      }

      // The edit-cells submenu is refilled on each opening; the text of the item clicked there
      // becomes ColumnHeaderText in EditSelectedCells.
      PopulateEditCellsDropDown();
    }

    //-------------------------------------------
    // Edit selected sheet menu click handler
    //-------------------------------------------
    //
    private void editSelectedSheetsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      if (SheetSetOrganizerUtilities.SheetsSelected(dataGridViewSheets))
      {
        OpenSheetEditForm();
      }
    }

    //-------------------------------------------
    // Edit selected Cells click handler
    //-------------------------------------------
    //
    private void editSelectedCellsToolStripMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
    {
      if (SheetSetOrganizerUtilities.SheetsSelected(dataGridViewSheets))
      {
        EditSelectedCells(e.ClickedItem.ToString());
      }
    }

    //--------------------------------------------
    // Renumber selected sheets
    //--------------------------------------------
    //
    private void reNumberSheetsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      try
      {
        // Any exception from renumbering is shown as a message box and does not propagate to the
        // caller.
        RenumberSelectedSheets();
      }
      catch (System.Exception ex)
      {
        MessageBox.Show("Error: Unable to Re-Number Selected Sheets!\n\nMessage: " + ex.Message,
          "Re-Number Selected Sheets", MessageBoxButtons.OK);
      }
    }

    //--------------------------------------------
    // Move Sheets Up in Order
    //--------------------------------------------
    //
    private void moveUpToolStripMenuItem_Click(object sender, EventArgs e)
    {
      if (SheetSetOrganizerUtilities.SingleSheetSelected(dataGridViewSheets))
      {
        // Works only with exactly one selected row. The sheet's position is then found in the
        // master list, not in the grid's list, by Equals.
        var row = dataGridViewSheets.SelectedRows[0];
        var sheetData = (ECSO_SheetData)row.DataBoundItem;

        // The counter starts at -1 so its first increment gives index 0. If no match is found,
        // currentItemIndex stays -1 and the move is skipped.
        int MasterSheetDataListIndex = -1;
        int currentItemIndex = -1;
        foreach (var sheetData1 in masterSheetDataList)
        {
          MasterSheetDataListIndex++;
          if (sheetData1.Equals(sheetData))
          {
            currentItemIndex = MasterSheetDataListIndex;
            break;
          }
        }
        // Index 0 cannot move up. For example, a sheet at index 3 is removed and reinserted at
        // index 2, swapping it with its predecessor.
        if (currentItemIndex > 0 && currentItemIndex < masterSheetDataList.Count)
        {
          var nextSheetData = masterSheetDataList.ElementAt(currentItemIndex - 1);
          // A sheet may only swap with a neighbour in the same component, so sheets never cross
          // component boundaries by moving.
          if (sheetData.ComponentName != nextSheetData.ComponentName)
          {
            //indicate cannot move Sheets outside of their current Component
            //
            var answer = MessageBox.Show("Warning: Previous Sheet's Component does Not match selected Sheet's Component!"
                          + "\n\nSheets can Not be moved outside of their current Component.\n\n" +
                          "If this is your desired intent, please change the Sheet's Component first and try again.",
                          "Re-Order Sheets (Move Up)", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return;
          }
          masterSheetDataList.RemoveAt(currentItemIndex);
          masterSheetDataList.Insert(currentItemIndex - 1, sheetData);
          // manualSortOrder is set so later code knows the order was set by hand. Order codes are
          // recalculated from the new list order before both lists are sorted.
          manualSortOrder = true;
          ReCalculateSheetOrderCodes(masterSheetDataList);
          masterSheetDataList.Sort();

          // The grid's bound list can differ from the master list, so it is sorted separately.
          // Refresh then redraws it, because a plain List raises no change notifications.
          var dataSource = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
          dataSource.Sort();

          //deselct rows
          //
          dataGridViewSheets.ClearSelection();
          dataGridViewSheets.Refresh();

          //set focus on selected sheet
          //
          var selectedRowIndex = dataSource.IndexOf(sheetData);
          // The moved sheet is reselected at its new position in the grid's list.
          dataGridViewSheets.Rows[selectedRowIndex].Selected = true;
        }
      }
    }

    //------------------------------------------
    // move sheets down in the order
    //------------------------------------------
    //
    private void moveDownToolStripMenuItem_Click(object sender, EventArgs e)
    {

      // This mirrors the move-up handler, with the bound reversed.
      if (SheetSetOrganizerUtilities.SingleSheetSelected(dataGridViewSheets))
      {
        var row = dataGridViewSheets.SelectedRows[0];
        var sheetData = (ECSO_SheetData)row.DataBoundItem;

        int masterSheetDataListIndex = -1;
        int currentItemIndex = -1;
        foreach (var sheetData1 in masterSheetDataList)
        {
          masterSheetDataListIndex++;
          if (sheetData1.Equals(sheetData))
          {
            currentItemIndex = masterSheetDataListIndex;
            break;
          }
        }
        // The last sheet cannot move down. For example, in a 5-item list only indices 0 to 3
        // qualify, and a sheet at index 3 swaps with index 4.
        if (currentItemIndex >= 0 && currentItemIndex < masterSheetDataList.Count - 1)
        {
          var nextSheetData = masterSheetDataList.ElementAt(currentItemIndex + 1);
          // A sheet may only move down past a sheet in the same component.
          if (sheetData.ComponentName != nextSheetData.ComponentName)
          {
            //indicate cannot move Sheets outside of their current Component
            //
            var answer = MessageBox.Show("Warning: Next Sheet's Component does Not match selected Sheet's Component!"
                          + "\n\nSheets can Not be moved outside of thier current Component.\n\n" +
                          "If this is your desired intent, please change the Sheet's Component first and try again.",
                          "Re-Order Sheets (Move Down)", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return;
          }
          masterSheetDataList.RemoveAt(currentItemIndex);
          masterSheetDataList.Insert(currentItemIndex + 1, sheetData);
          manualSortOrder = true;
          ReCalculateSheetOrderCodes(masterSheetDataList);
          masterSheetDataList.Sort();

          var dataSource = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
          dataSource.Sort();

          //deselct rows
          //
          dataGridViewSheets.ClearSelection();
          dataGridViewSheets.Refresh();

          //set focus on selected sheet
          //
          var selectedRowIndex = dataSource.IndexOf(sheetData);
          dataGridViewSheets.Rows[selectedRowIndex].Selected = true;
        }
      }
    }

    //-------------------------------------------
    // cut sheets step 1 - cut and remove them from grid
    //-------------------------------------------
    //
    private void cutSheetsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      // Cutting replaces any earlier cut, so only the latest cut is held.
      if (SheetSetOrganizerUtilities.SheetsSelected(dataGridViewSheets))
      {
        cutSheetsDataList.Clear();
        foreach (DataGridViewRow row in dataGridViewSheets.SelectedRows)
        {
          cutSheetsDataList.Add((ECSO_SheetData)row.DataBoundItem);
        }

        // remove layout changes from Current Component Sheets Data - this will copy/not delete from original data GridView
        //
        var updatedPreCutDataSource = new List<ECSO_SheetData>();
        // A new list without the cut sheets is bound to the grid. masterSheetDataList and the old
        // bound list keep those sheets.
        foreach (var sheet in (List<ECSO_SheetData>)dataGridViewSheets.DataSource)
        {
          if (!cutSheetsDataList.Contains(sheet))
          {
            updatedPreCutDataSource.Add(sheet);
          }
        }
        // The selection is cleared after rebinding, so the count label below reports zero selected
        // rows.
        dataGridViewSheets.DataSource = updatedPreCutDataSource;

        dataGridViewSheets.ClearSelection();
        dataGridViewSheets.Refresh();

        //update form...
        lblSheetDisplayedTotal.Text = "Sheets Displayed: " + dataGridViewSheets.Rows.Count.ToString();
        lblSheetsSelectedTotal.Text = "Sheets Selected: " + dataGridViewSheets.SelectedRows.Count.ToString();
      }
    }

    //------------------------------------------
    // insert cut sheets step 2
    // - insert sheets into list then update datagridview --
    //__________________________________________
    //
    private void insertCutSheetsToolStripMenuItem_Click(object sender, EventArgs e)
    {
      //insert cut sheets step 2 - insert sheets into list then update datagridview
      //
      if (cutSheetsDataList.Count > 0)
      {
        // Cut sheets are sorted before insertion, so they land as a block in sorted order,
        // whatever order the rows were selected in.
        cutSheetsDataList.Sort();

        // Insertion runs when the grid is empty or has a selection; a populated grid with nothing
        // selected does nothing, and the cut is kept.
        if (dataGridViewSheets.Rows.Count <= 0 || SheetSetOrganizerUtilities.SheetsSelected(dataGridViewSheets))
        {
          var postCutSheetsList = new List<ECSO_SheetData>();

          if (dataGridViewSheets.SelectedRows.Count > 0)
          {
            var preCutSheetsList = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
            foreach (var sheet in preCutSheetsList)
            {
              // The cut block is placed just before the sheet bound to SelectedRows[0]. For
              // example, with rows [A, B, C], B selected and cut [X, Y], the result is [A, X, Y,
              // B, C].
              if (sheet.Equals((ECSO_SheetData)dataGridViewSheets.SelectedRows[0].DataBoundItem))
              {
                foreach (var cutSheet in cutSheetsDataList)
                {
                  postCutSheetsList.Add(cutSheet);
                }
              }
              postCutSheetsList.Add(sheet);
            }
          }
          else
          {
            // With an empty grid, the cut sheets become the whole list.
            foreach (var sheet in cutSheetsDataList)
            {
              postCutSheetsList.Add(sheet);
            }
          }

          // update collections and datagridview
          // set manual sort order flag to prevent re-sorting later...
          manualSortOrder = true;
          // Order codes are recalculated from the combined list's order before sorting, so the
          // inserted block keeps its position.
          ReCalculateSheetOrderCodes(postCutSheetsList);
          postCutSheetsList.Sort();
          // Only the grid's list receives the inserted sheets. The cut list is then emptied, so
          // the same sheets cannot be inserted twice.
          dataGridViewSheets.DataSource = postCutSheetsList;
          cutSheetsDataList.Clear();

          dataGridViewSheets.ClearSelection();
          dataGridViewSheets.Refresh();

          //update form...
          lblSheetDisplayedTotal.Text = "Sheets Displayed: " + dataGridViewSheets.Rows.Count.ToString();
          lblSheetsSelectedTotal.Text = "Sheets Selected: " + dataGridViewSheets.SelectedRows.Count.ToString();
        }
        else
        {
          return;
        }
      }
    }


    //----------------------------------------------
    // DataGridView Cell related Events & Methods
    //______________________________________________
    //
    //-------------------------------------------
    // DataGrid Cell-related Events
    //-------------------------------------------
    //
    //-----------------------------------------------
    // cell end edit - remove error icon from the 
    // row header in case we triggered it via
    // our cell validation procedure
    //_______________________________________________
    //
    private void dataGridViewSheets_CellEndEdit(object sender, DataGridViewCellEventArgs e)
    {
      // The row's error text is cleared when editing ends, removing any error icon left in the row
      // header.
      dataGridViewSheets.Rows[e.RowIndex].ErrorText = String.Empty;
    }

    //-------------------------------------------
    // Cell Validating
    //-------------------------------------------
    private void dataGridViewSheets_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
    {
    }

    //------------------------------------------
    // Cell Value Changed
    //__________________________________________
    //
    private void dataGridViewSheets_CellValueChanged(object sender, DataGridViewCellEventArgs e)
    {
      // Negative indices come from header cells and are ignored.
      if ((e.ColumnIndex >= 0) && (e.RowIndex >= 0))
      {
        var eventSendingDataGridView = (DataGridView)sender;
        var sheetData = (ECSO_SheetData)eventSendingDataGridView.Rows[e.RowIndex].DataBoundItem;
        var columnName = eventSendingDataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].OwningColumn.Name;

        // Columns are matched by column Name, not header text.
        if (columnName == "SheetNumber")
        {
          // SheetName is rebuilt as number, space and title. For example, "C-101" and "Plan" give
          // "C-101 Plan".
          sheetData.SheetName = sheetData.SheetNumber + " " + sheetData.SheetTitle;
          ReCalculateSheetOrderCodes(masterSheetDataList);

          //update reference plot file name
          //
          UpdatePlottedFileInfo(sheetData);

          // A number change can change the order, so codes are recalculated before both the master
          // list and the bound list are re-sorted.
          masterSheetDataList.Sort();
          var dataSource = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
          dataSource.Sort();

        }
        else if (columnName == "SheetTitle")
        {
          sheetData.SheetName = sheetData.SheetNumber + " " + sheetData.SheetTitle;
        }
        else if (columnName == "ComponentName")
        {
          // A component change reorders sheets and changes component images, so codes, plot info,
          // both sorts and the tree images are all updated.
          ReCalculateSheetOrderCodes(masterSheetDataList);

          //update reference plot file name
          //
          UpdatePlottedFileInfo(sheetData);

          masterSheetDataList.Sort();
          var dataSource = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
          dataSource.Sort();

          //update component images
          //
          UpdateComponentsTreeViewImages();
        }

        // Every handled edit turns the cell text green and flags the sheet with NeedsSaving.
        // ContainsUnsavedChanges reads that flag when closing or plotting.
        eventSendingDataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].Style.ForeColor = System.Drawing.Color.Green;
        sheetData.NeedsSaving = true;
        dataGridViewSheets.ClearSelection();
        dataGridViewSheets.Refresh();
        btnSaveChanges.Enabled = true;
        saveChangesToolStripMenuItem.Enabled = true;
      }
    }

    //---------------------------------------------
    // Sheets Datagridview Column Header Click
    //---------------------------------------------
    //
    private void dataGridViewSheets_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
    {
      // Sorting applies only when rows exist. The bound list is sorted in place by column Name,
      // and Refresh then redraws the grid.
      if (dataGridViewSheets.Rows.Count > 0)
      {
        var columnSelected = dataGridViewSheets.Columns[e.ColumnIndex].Name;
        var sourceList = (List<ECSO_SheetData>)dataGridViewSheets.DataSource;
        SortSheetsByColumnName(columnSelected, sourceList);
        dataGridViewSheets.Refresh();
      }
    }

    //----------------------------------
    // Current Cell dirty state
    //__________________________________
    private void dataGridViewSheets_CurrentCellDirtyStateChanged(object sender, EventArgs e)
    {
      var dgv = (DataGridView)sender;
    }

    //----------------------------------
    // data error
    //__________________________________
    //
    private void dataGridViewSheets_DataError(object sender, DataGridViewDataErrorEventArgs e)
    {

      var dataGridView = (DataGridView)sender;

      var ecsoRow = dataGridView.Rows[e.RowIndex];
      var dataGridViewCell = dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex];

      var dataGridViewColumn = dataGridViewCell.OwningColumn;
      var columnName = dataGridViewColumn.Name;

      // Invalid values in the three County columns are replaced by a single space, and in
      // ComponentName by "Unknown". Errors in other columns are left alone.
      if (columnName == "County1" || columnName == "County2" || columnName == "County3")
      {
        dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = " ";
      }
      else if (columnName == "ComponentName")
      {
        dataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = "Unknown";
      }
    }

    //-----------------------------------------------
    // editing control showing. use to validate
    // cell entry as characters are entered
    //_______________________________________________
    //
    private void dataGridViewSheets_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
    {
      //remove an existing event-handler first
      //
      dataGridViewSheets.EditingControl.KeyPress
          -= new KeyPressEventHandler
                  (editingControl_KeyPress);

      // DataGridView reuses its editing controls, so the handler is removed before it is added
      // again. Without that, each edit would attach another copy and repeat the invalid-character
      // message.
      dataGridViewSheets.EditingControl.KeyPress
          += new KeyPressEventHandler
                  (editingControl_KeyPress);
    }

    private void dataGridViewSheets_SelectionChanged(object sender, EventArgs e)
    {
      // The count label is updated on every selection change, including the selection clears made
      // by the other handlers.
      lblSheetsSelectedTotal.Text = "Sheets Selected: " + dataGridViewSheets.SelectedRows.Count.ToString();
    }

    //non Ecso Event(s)
    //
    //------------------------------
    // editing control (cell) Key press
    // text boxes - validate characters entered
    //------------------------------
    //
    private void editingControl_KeyPress(object sender, KeyPressEventArgs e)
    {
      // Only the SheetTitle column is filtered; keys in other columns pass through unchanged.
      var colName = dataGridViewSheets.CurrentCell.OwningColumn.Name;
      if (colName == "SheetTitle")
      {
        if (e.KeyChar == '\\' || e.KeyChar == ','
              || e.KeyChar == '<' || e.KeyChar == '>'
              || e.KeyChar == '/' || e.KeyChar == '?'
              || e.KeyChar == '"' || e.KeyChar == '\''
              || e.KeyChar == ':' || e.KeyChar == ';'
              || e.KeyChar == '*' || e.KeyChar == '=' || e.KeyChar == '|')
        {
          //cancel character presses - they are not valid characters
          //allow for ENTER, Tab, esc, and backspace however...
          MessageBox.Show(@" Invalid character ' " + e.KeyChar.ToString() + @" ' for this field.",
              @"SheetSetOrganizer Character Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
          // Setting Handled drops the character. Enter, Tab, Escape and Backspace are not in the
          // list, so they still work.
          e.Handled = true;
        }
      }
    }

  }


}
