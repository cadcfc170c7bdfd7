/*
 * Collects landscape item quantities from a batch run over the design files in the component
 * folder, then writes them into an Excel workbook built from an embedded template. RunBatch drives
 * the sequence. It swaps the host session onto a temporary design file, launches a separate
 * MicroStation process with a generated batch settings file and waits for it to exit, then reopens
 * the saved design file and loads QuantityTabulation.xml from the host temp folder. The loaded
 * document is flattened into three DataTables, and one of two layout routines spreads them over as
 * many worksheets as the counts require. The shared App object carries the paths, the tabulation
 * XmlDocument and the event-suspend flag between these steps.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Xml;
using System.Data;
using System.IO;
using BRIVABEX.Helpers;
using Excel = Microsoft.Office.Interop.Excel;

namespace APP.Landscape.Methods
{
  /// <summary>
  /// Every method reads and writes through App, so CreateDocument or a loaded document must set
  /// App.QuantityTabulationDocument before UpdateDocument adds to it; NewExcelFile is set in
  /// RunBatch and read later in ProcessingFinished.
  /// </summary>
  internal class QuantityTabulationMethods
  {
    /// <summary>
    /// Host application object shared with the rest of the program; it supplies messaging to the
    /// running host, folder paths, the design-file open calls and the tabulation document slot.
    /// </summary>
    private Application App;
    private string SavedDgnFilePath = "";
    private Timer OpenTempDgnTimer;
    private Timer OpenTempDgnWaitTimer;
    private Timer OpenSavedDgnTimer;
    private int FailCount;
    private bool NewExcelFile;

    internal QuantityTabulationMethods(Application app)
    {
      App = app;
    }

    /// <summary>
    /// Replaces any existing tabulation document with an empty SheetLandscapeItems root and writes
    /// it straight away to QuantityTabulation.xml, overwriting whatever file was there.
    /// </summary>
    internal void CreateDocument()
    {
      App.QuantityTabulationDocument = new XmlDocument();
      App.QuantityTabulationDocument.LoadXml("<SheetLandscapeItems/>");
      SaveDocument();
    }

    /// <summary>
    /// Asks the host for sheet information across all models, passes that XML back in a
    /// GetSheetLandscapeItems request, and copies the DgnMetadata content of the reply into the
    /// tabulation document before saving it. Each stage fails quietly: if the first request throws,
    /// the second is sent with an empty payload, and if the reply is not XML or lacks
    /// /KeySheetFiles/DgnMetadata, the document is saved without the copied metadata.
    /// </summary>
    internal void UpdateDocument()
    {
      String sheet_files_data = "";
      try
      {
        sheet_files_data = App.Messaging.XMessenger.SendMessage("LoadSheetInfoAllModels");

        // Removes the xml declaration if exists
        int idx = sheet_files_data.IndexOf("?>");
        // Cuts everything up to and including the first "?>", so "<?xml version="1.0"?><Sheets/>"
        // becomes "<Sheets/>"; a reply without a declaration passes on unchanged.
        if (idx >= 0)
        { sheet_files_data = sheet_files_data.Substring(idx + 2); }
      }
      catch {}

      // Get landscape items document
      XmlDocument xmldoc;
      sheet_files_data = App.SendMessage("GetSheetLandscapeItems:" + sheet_files_data);
      try
      {
        xmldoc = new XmlDocument();
        xmldoc.LoadXml(sheet_files_data);
        XmlNode childnode = XmlHelper.CreateChildNode(
            App.QuantityTabulationDocument, "DgnMetadata");

        // If SelectSingleNode finds no match it returns null and the InnerXml access throws, which
        // the empty catch swallows; the DgnMetadata child is then left as CreateChildNode made it.
        childnode.InnerXml = xmldoc.SelectSingleNode("/KeySheetFiles/DgnMetadata").InnerXml;
      }
      catch { }

      // Runs whether or not either request or the copy succeeded.
      SaveDocument();
    }

    /// <summary>
    /// Writes the tabulation document to QuantityTabulation.xml in the host temp folder, the same
    /// path ProcessingFinished later reads. It does nothing when no document exists, and any write
    /// error is discarded, so callers cannot tell whether the save happened.
    /// </summary>
    internal void SaveDocument()
    {
      try
      {
        if (App.QuantityTabulationDocument != null)
        {
          String xml_path = App.HostTempFolderPath + "QuantityTabulation.xml";
          App.QuantityTabulationDocument.Save(xml_path);
        }
      }
      catch { }
    }


    /// <summary>
    /// Runs the full tabulation: switch the host to a temporary design file, run the batch process
    /// to completion, return to the saved design file, then build the workbook. The three stages
    /// sit in separate try blocks. A failed launch therefore still reopens the original file and
    /// still reaches ProcessingFinished, which clears SuspendNewDesignFileEvents. new_excel_file
    /// picks the newer template and layout.
    /// </summary>
    internal void RunBatch(Boolean new_excel_file)
    {
      // Cleared first so that if OpenTemporaryDesignFile fails before fetching the current path,
      // RestoreOriginalDesignFile sees an empty path and skips reopening instead of using a value
      // left from an earlier run.
      App.SavedDgnFullPath = "";
      try
      {
        NewExcelFile = new_excel_file;
        OpenTemporaryDesignFile();
        LaunchMicroStation();
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
      }

      try
      {
        RestoreOriginalDesignFile();
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
      }

      try
      {
        ProcessingFinished();
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
      }
    }

    /// <summary>
    /// Records the full path of the design file currently open in the host, then creates and opens
    /// a temporary design file in its place and minimizes the host window. Throws with the
    /// temporary path in the message if the file cannot be created or opened.
    /// </summary>
    private void OpenTemporaryDesignFile()
    {
      App.InitializeTempFolder();
      App.SavedDgnFullPath = App.SendMessage("GetDesignFileFullPath");
      if (!App.CreateTemporaryDesignFile())
      {
        throw new Exception("Unable to create temporary design file.\n\n" +
            App.TempDgnFilePath);
      }

      // Set before opening so the host's new-design-file handling stays quiet while the temporary
      // file loads; it stays set through the batch run and is cleared on the open failure below or
      // in ProcessingFinished.
      App.SuspendNewDesignFileEvents = true;

      if (!App.OpenDesignFile(App.TempDgnFilePath, true))
      {
        App.SuspendNewDesignFileEvents = false;
        throw new Exception("Unable to open temporary design file: \n\n" +
            App.TempDgnFilePath);

      }

      // Minimized only after the temporary file is open; RestoreOriginalDesignFile brings the
      // window back.
      App.SendMessage("MinimizeMicroStation");
    }

    /// <summary>
    /// Builds the command line and the batch settings file for a separate MicroStation process,
    /// starts it and blocks until that process exits. The settings file is saved before the process
    /// starts because its path is passed in CMBATCH_CMD. Throws if the component folder is missing,
    /// if _USTN_USERNAME expands to an empty string, or if the embedded settings cannot be loaded
    /// or saved.
    /// </summary>
    private void LaunchMicroStation()
    {
      // Get the full name of the MicroStation executable
      String microstation_path = App.GetMicroStationExePath();

      // Get the MicroStation "Assembly" paths
      String batch_ma_path = App.AssemblyFolderPath + @"CM.Batch.ma";
      String landscape_ma_path = App.AssemblyFolderPath + @"Peltelin.Landscape.ma";
      String sheet_info_ma_path = App.AssemblyFolderPath + @"SheetInfo.ma";
      String config_ma_path = App.AssemblyFolderPath + @"PeltelinConfig.ma";

      // Batch settings file path
      String batch_settings_path = App.TempFolderPath +
          @"QuantityTabulation_BatchSettings.xml";

      // Check that the component folder exists
      if (!Directory.Exists(App.ComponentFolderPath))
      {
        throw new Exception("Component folder not found: " + App.ComponentFolderPath);
      }

      // Determine the MicroStation username
      var username = App.SendMessage(@"ExpandConfigValue:_USTN_USERNAME");
      // An empty expansion stops the run here, before any settings file is written or any process
      // started.
      if (username.Length <= 0)
      {
        throw new Exception(@"_USTN_USERNAME not defined.");
      }

      // Get the preference file if defined
      string userconfigfile_def = App.SendMessage("ExpandConfigValue:_USTN_USER");
      // Optional: when _USTN_USER expands to nothing, no -ws_USTN_USER argument is added.
      if (userconfigfile_def.Length > 0)
      {
        userconfigfile_def = userconfigfile_def.Trim().ToUpper();
      }

      // Set the MicroStation launch parameters
      String microstation_ops = "";
      try
      {
        microstation_ops = "-r "; // reset MicroStation configuration
        if (userconfigfile_def.Length > 0)
        {
          userconfigfile_def = userconfigfile_def.Replace('\\', '/');
          microstation_ops = microstation_ops +
              @"""-ws_USTN_USER=" + userconfigfile_def + @""" "; // user preference file
        }
        // Each argument is wrapped in double quotes and followed by a space, e.g. "-wuNAME" then
        // "-wa<assembly folder>CM.Batch.ma", so paths containing spaces stay one argument.
        microstation_ops = microstation_ops +
            @"""-wu" + username + @""" "; // microstation username
        microstation_ops = microstation_ops +
            @"""-wa" + batch_ma_path + @""" "; // full path to mdl application to run
        // This is the same batch_settings_path the document below is saved to, so the argument and
        // the written file always agree.
        microstation_ops = microstation_ops +
            @"""-wsCMBATCH_CMD=|Batch=" + batch_settings_path + @""" "; // commands to be run
        microstation_ops = microstation_ops +
            @"""-wsCMBATCH_DGN=" + App.TempDgnFilePath + @""" "; // Temp dgn file to open
        microstation_ops = microstation_ops +
            @"""-wsPELTELIN_LANDSCAPE_TEMP_DIR=" + App.TempFolderPath + @""" "; // output folder
        microstation_ops += @"""-wsPELTELIN_OVERVU=0"" "; // overriding option spec
        microstation_ops += @"""-wsPELTELIN_LEVELFILTER=0"" "; // overriding option spec
      }
      catch (Exception ex)
      {
        throw new Exception("Unable to create batch settings parameters.\n\n" +
            ex.Message);
      }

      // Load the batch settings xml document
      XmlDocument batch_doc = new XmlDocument();
      // The XPath fills below assume the embedded template already contains the
      // BatchSettingsDocument elements they address.
      String batch_settings =
          AssemblyHelper.GetEmbeddedResource(
          "Peltelin.Landscape.Embedded.Xml.QuantityTabulationBatchSettings.xml");

      // Write startup commands
      String startup_cmds = "";
      String xpath = "";
      String innertext = "";
      try
      {
        batch_doc.LoadXml(batch_settings);

        // Path to microstation
        xpath = "/BatchSettingsDocument/MicroStation/FilePath";
        XmlHelper.SetInnerText(batch_doc, xpath, microstation_path);

        // Microstation parameters
        xpath = "/BatchSettingsDocument/MicroStation/Parameters";
        XmlHelper.SetInnerText(batch_doc, xpath, microstation_ops);

        // Design files folder
        xpath = "/BatchSettingsDocument/DesignFiles/Folder";
        XmlHelper.SetInnerText(batch_doc, xpath, App.ComponentFolderPath);

        // Startup Commands
        startup_cmds = "MDL UNLOAD OLECNTR";
        // With both paths filled, the startup string reads MDL UNLOAD OLECNTR;MDL LOAD "<config>"
        // "<saved dgn>";MDL LOAD "<sheet info>" ?CMBATCH-LANDSCAPE, with semicolons separating
        // commands. The saved design file path is quoted even when empty, giving "".
        startup_cmds += ";MDL LOAD \"" + config_ma_path + "\" " + "\"" +
            App.SavedDgnFullPath +
            "\"";
        startup_cmds += ";MDL LOAD \"" + sheet_info_ma_path + "\"" +
            @" ?CMBATCH-LANDSCAPE";
        xpath = "/BatchSettingsDocument/Operations/StartupCommand";
        XmlHelper.SetInnerText(batch_doc, xpath, startup_cmds);

        // Process commands
        innertext = "MDL LOAD \"" + landscape_ma_path + @""" QUANTITY_TABULATION";
        xpath = "/BatchSettingsDocument/Operations/ProcessCommand";
        XmlHelper.SetInnerText(batch_doc, xpath, innertext);

        // Save the completed batch settings document
        batch_doc.Save(batch_settings_path);
      }
      catch (Exception ex)
      {
        throw new Exception("System error.  Unable to load batch settings document.\n\n" +
            ex.Message);
      }

      // run microstation
      Process ms_process = new Process();
      // The argument string written into the settings file is also passed on the command line.
      ms_process.EnableRaisingEvents = false;
      ms_process.StartInfo.FileName = microstation_path;
      ms_process.StartInfo.Arguments = microstation_ops;

      ms_process.Start();
      // No timeout is set, so a batch session that never exits leaves RunBatch waiting here.
      ms_process.WaitForExit();
    }

    /// <summary>
    /// Brings the host window back and focuses it, then reopens the design file recorded before the
    /// run. When no path was recorded nothing is reopened; when the reopen fails it throws with
    /// that path.
    /// </summary>
    private void RestoreOriginalDesignFile()
    {
      // Restore MicroStation and set focus to the MicroStation application
      App.SendMessage("RestoreMicroStation");
      App.SendMessage("SetMicroStationFocus");

      // Open the original design file if it was open
      if ((App.SavedDgnFullPath != "") &&
          (!App.OpenDesignFile(App.SavedDgnFullPath, false)))
      {
        throw new Exception("Unable to open original design file: \n\n" +
            App.SavedDgnFullPath);
      }
    }

    /// <summary>
    /// Final step of RunBatch: it re-enables new-design-file events and pulls the main form to the
    /// front. If QuantityTabulation.xml exists, it builds the workbook from it. The file is loaded
    /// into App.QuantityTabulationDocument, replacing the in-memory document.
    /// </summary>
    private void ProcessingFinished()
    {
      App.SuspendNewDesignFileEvents = false;

      // Setting TopMost true then false raises the form above other windows once without keeping
      // it pinned on top.
      App.MainForm.TopMost = true;
      App.MainForm.TopMost = false;

      // Check if document is waiting
      string xml_path = App.HostTempFolderPath + "QuantityTabulation.xml";
      // The tabulation XML is produced by the batch session. If the file is missing no spreadsheet
      // is made, and any error in loading or building is shown in a message box.
      if (File.Exists(xml_path))
      {
        try
        {
          // Load document
          App.QuantityTabulationDocument = new XmlDocument();
          App.QuantityTabulationDocument.Load(xml_path);

          // Make a new Excel file
          if (NewExcelFile)
          {
            // NewExcelFile was set by RunBatch; true selects the QuantityTabulationNew template
            // with four sheet columns per worksheet, false the older one with five.
            MakeExcelFileNew(App.QuantityTabulationDocument);
          }
          else
          {
            MakeExcelFile(App.QuantityTabulationDocument);
          }
        }
        catch (Exception ex)
        {
          MessageBox.Show(ex.Message);
        }
      }
    }

    /// <summary>
    /// Builds the older-layout workbook. It first flattens every SheetMetadata node into three
    /// tables: Sheets has one row per distinct display number, ProjectItems one row per ref_id with
    /// its total over all sheets, and SheetItems one row per display number and ref_id pair. It
    /// then copies the embedded template into the component folder, opens it in a visible Excel
    /// instance and fills 44 item rows by 5 sheet columns per worksheet. The workbook is left open;
    /// no save is called here.
    /// </summary>
    private void MakeExcelFile(XmlDocument xmldoc)
    {
      if (xmldoc == null)
      {
        MessageBox.Show("Process document not loaded.");
        return;
      }

      // The DataSet only groups the tables; lookups below scan the DataViews linearly, so cost
      // grows with items times rows already collected.
      DataSet myDataSet = new DataSet("LandscapeItems");

      DataTable SheetsTable = new DataTable("Sheets");
      myDataSet.Tables.Add(SheetsTable);
      SheetsTable.AddNewDataColumn("SheetDisplay", "System.String");
      SheetsTable.AddNewDataColumn("SheetNumber", "System.Int32");

      DataTable SheetItemsTable = new DataTable("SheetItems");
      myDataSet.Tables.Add(SheetItemsTable);
      SheetItemsTable.AddNewDataColumn("ref_id", "System.String");
      SheetItemsTable.AddNewDataColumn("SheetDisplay", "System.String");
      SheetItemsTable.AddNewDataColumn("SheetNumber", "System.Int32");
      SheetItemsTable.AddNewDataColumn("Sum", "System.Double");

      DataTable ProjectItemsTable = new DataTable("ProjectItems");
      myDataSet.Tables.Add(ProjectItemsTable);
      ProjectItemsTable.AddNewDataColumn("ref_id", "System.String");
      ProjectItemsTable.AddNewDataColumn("Symbol", "System.String");
      ProjectItemsTable.AddNewDataColumn("CommonName", "System.String");
      ProjectItemsTable.AddNewDataColumn("InstalledSize", "System.String");
      ProjectItemsTable.AddNewDataColumn("Sum", "System.Double");

      DataView mySheetsView = new DataView(SheetsTable);
      DataView mySheetItemsView = new DataView(SheetItemsTable);
      DataView myProjectItemsView = new DataView(ProjectItemsTable);

      // Read all the tabulation data from the xml document
      XmlNodeList sheet_nodes = xmldoc.SelectNodes("//SheetMetadata");
      // Sheets are matched by display text, not by number: two nodes showing "L-1" merge, while
      // "L-1" and "L-01" stay separate even if they share a number.
      foreach (XmlNode sheet_node in sheet_nodes)
      {
        // Get sheet number
        String display_number = XmlHelper.GetInnerText(sheet_node,
            "./SheetNumber");
        String raw_number = XmlHelper.GetAttributeValue(sheet_node, "./SheetNumber",
            "number");

        // A missing or non-integer number attribute leaves 0, which sorts such sheets ahead of any
        // sheet numbered 1 or more.
        int sheet_number = 0;
        try { sheet_number = int.Parse(raw_number); }
        catch { }

        Boolean found_sheet = false;
        for (int cnt = 0; cnt < mySheetsView.Count; cnt++)
        {
          DataRowView sheetRow = mySheetsView[cnt];
          String sheet_display = sheetRow["SheetDisplay"].ToString();

          if (display_number != sheet_display) continue;
          else { found_sheet = true; break; }
        }
        if (!found_sheet)
        {
          DataRowView newRow = mySheetsView.AddNew();
          newRow["SheetDisplay"] = display_number;
          newRow["SheetNumber"] = sheet_number;
          newRow.EndEdit();
        }

        // Each item's quantity is added twice: once into its project-wide row and once into its
        // row for this sheet.
        XmlNodeList item_nodes = sheet_node.SelectNodes("./LandscapeItems/Item");
        foreach (XmlNode item_node in item_nodes)
        {
          String ref_id = XmlHelper.GetAttributeValue(item_node, "ref_id");
          String symbol = XmlHelper.GetAttributeValue(item_node,
              "./Fields/Field[@name='Symb']", "value");
          String common = XmlHelper.GetAttributeValue(item_node,
              "./Fields/Field[@name='Common Name']", "value");
          String installed = XmlHelper.GetAttributeValue(item_node,
              "./Fields/Field[@name='Installed Size']", "value");
          String sum_qty = XmlHelper.GetAttributeValue(item_node,
              "./Fields/Field[@name='Sum Qty']", "value");

          // When Symb is empty, Item, Type and Manufacturer stand in for symbol, common name and
          // installed size. When Item is also empty, Name and Description fill the last two and
          // the symbol stays empty.
          if (symbol.Length < 1)
          {
            symbol = XmlHelper.GetAttributeValue(item_node, "./Fields/Field[@name='Item']",
                "value");
            common = XmlHelper.GetAttributeValue(item_node, "./Fields/Field[@name='Type']",
                "value");
            installed = XmlHelper.GetAttributeValue(item_node,
                "./Fields/Field[@name='Manufacturer']", "value");
            if (symbol.Length < 1)
            {
              common = XmlHelper.GetAttributeValue(item_node, "./Fields/Field[@name='Name']",
                  "value");
              installed = XmlHelper.GetAttributeValue(item_node,
                  "./Fields/Field[@name='Description']", "value");

            }
          }

          // A ref_id's text fields come from its first occurrence; later items with that ref_id
          // only add to Sum. Quantities 3 and 2 on two sheets give one project row with Sum 5.
          found_sheet = false;
          for (int cnt = 0; cnt < myProjectItemsView.Count; cnt++)
          {
            DataRowView projItemRow = myProjectItemsView[cnt];
            String ref_id2 = projItemRow["ref_id"].ToString();
            if (ref_id != ref_id2) continue;
            else
            {
              Double sum = (double)projItemRow["Sum"];
              sum += Convert.ToDouble(sum_qty);
              projItemRow["Sum"] = sum;
              found_sheet = true;
              break;
            }
          }
          if (!found_sheet)
          {
            DataRowView newrow = myProjectItemsView.AddNew();
            newrow["ref_id"] = ref_id;
            newrow["Symbol"] = symbol;
            newrow["CommonName"] = common;
            newrow["InstalledSize"] = installed;
            newrow["Sum"] = Convert.ToDouble(sum_qty);
            newrow.EndEdit();
          }

          // Per-sheet rows are keyed on display number plus ref_id, so one item on two sheets
          // yields two SheetItems rows, while repeats within one sheet add into one row.
          found_sheet = false;
          for (int cnt = 0; cnt < mySheetItemsView.Count; cnt++)
          {
            DataRowView sheetItemRow = mySheetItemsView[cnt];
            String sheet_display = sheetItemRow["SheetDisplay"].ToString();
            String ref_id2 = sheetItemRow["ref_id"].ToString();

            if (display_number != sheet_display) continue;
            if (ref_id != ref_id2) continue;
            else
            {
              Double sum = (double)sheetItemRow["Sum"];
              sum += Convert.ToDouble(sum_qty);
              sheetItemRow["Sum"] = sum;
              found_sheet = true;
              break;
            }
          }
          if (!found_sheet)
          {
            DataRowView newRow = mySheetItemsView.AddNew();
            newRow["ref_id"] = ref_id;
            newRow["SheetDisplay"] = display_number;
            newRow["SheetNumber"] = sheet_number;
            newRow["Sum"] = Convert.ToDouble(sum_qty);
            newRow.EndEdit();
          }
        }
      }

      // Only the sheets view is sorted, by parsed number. Project items keep first-seen order, and
      // sheet item rows are found by key, so their order does not matter.
      mySheetsView.Sort = "SheetNumber";

      // Read the template
      String resource_path =
          "Peltelin.Landscape.Embedded.Excel.QuantityTabulation.xls";

      // Written over any existing QuantityTabulation.xls in the component folder; both layout
      // routines use this same output name.
      String output_path = App.ComponentFolderPath + "\\QuantityTabulation.xls";

      // This runs outside the try below, so a failure to write the template reaches
      // ProcessingFinished's message box rather than this method's.
      AssemblyHelper.SaveEmbeddedResource(resource_path, output_path);

      // Make a Excel object
      try
      {
        // These match the template grid: item rows 15 to 58 and, in this layout, sheet columns 9,
        // 11, 13, 15 and 17, with display numbers in row 7.
        const int PROJITEMS_PER_SHEET = 44;
        const int SHEETS_PER_SHEET = 5;

        Excel._Application xlApp = new Excel.ApplicationClass();
        xlApp.Visible = true;
        Excel._Workbook xlWorkBook = xlApp.Workbooks.Open(output_path,
                  Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                  Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                  Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                  Type.Missing, Type.Missing);

        int total_sheets = mySheetsView.Count;
        int total_projitems = myProjectItemsView.Count;

        // Worksheet count is sheet groups times item blocks. For 12 sheets and 50 items, csheet =
        // ceil(12/5) = 3 and cprojitem = ceil(50/44) = 2, giving 6 worksheets. With no sheets or
        // no items one factor is 0, so nothing is copied or filled and the first worksheet stays
        // as delivered.
        int csheet = (int)Math.Ceiling((double)total_sheets /
            (double)SHEETS_PER_SHEET);
        int cprojitem = (int)Math.Ceiling((double)total_projitems /
            (double)PROJITEMS_PER_SHEET);

        int total_xlsheets = csheet * cprojitem;

        // Make copies of the first sheet
        for (int sh = 1; sh < total_xlsheets; sh++)
        {
          int excel_sheet_number = sh + 1;
          String sheet_name = "Sheet" + excel_sheet_number.ToString();

          Excel._Worksheet xlWorkSheet;
          // All copies are taken from worksheet 1 before anything is written, so each starts as a
          // blank template. Copying after worksheet sh puts the new one at position sh+1, named
          // Sheet{sh+1}; the formulas below depend on names matching positions.
          xlWorkSheet = (Excel._Worksheet)xlWorkBook.Sheets[1];
          xlWorkSheet.Copy(Type.Missing, xlWorkBook.Sheets[sh]);
          xlWorkSheet = (Excel._Worksheet)xlWorkBook.Sheets[excel_sheet_number];
          xlWorkSheet.Name = sheet_name;
        }

        // Worksheets are interleaved: item block p in sheet group g lands on worksheet 1 + p +
        // g*cprojitem. In the 3-by-2 example, items 0-43 go on worksheets 1, 3 and 5 and items
        // 44-49 on 2, 4 and 6.
        int next_xlsheet = 1;
        int first_xlsheet = 1;
        for (int projectsheet = 0; projectsheet < cprojitem; projectsheet++)
        {
          // Make the reference formula
          String reference_formula = "=";
          // Adds the same cell from every worksheet holding this item block, e.g.
          // =Sheet1!S#+Sheet3!S#+Sheet5!S#, with # later replaced by the row; the result goes into
          // column 21 of each of those worksheets.
          for (int s = next_xlsheet; s <= total_xlsheets; s += cprojitem)
          {
            if (s > next_xlsheet) { reference_formula += "+"; }
            reference_formula += "Sheet" + s.ToString().Trim() + "!S#";
          }

          // Plot the project sheet numbers
          for (int xsh = 0; xsh < csheet; xsh++)
          {
            Excel._Worksheet xlWorkSheet;
            // Activating makes each worksheet the visible one in Excel as it is filled.
            xlWorkSheet = (Excel._Worksheet)xlWorkBook.Sheets[next_xlsheet];
            xlWorkSheet.Activate();

            int num_first_projsheet = xsh * SHEETS_PER_SHEET;
            int first_projitem = projectsheet * PROJITEMS_PER_SHEET;

            // Plot the project item data
            for (int row = 0; row < PROJITEMS_PER_SHEET; row++)
            {
              // Row 15 is the first item row; a short final block stops at the last item and
              // leaves the remaining rows blank.
              int excel_row = 15 + row;
              int projitem_index = first_projitem + row;
              if (projitem_index >= myProjectItemsView.Count) break;

              xlWorkSheet.Cells[excel_row, 3] =
                  (String)myProjectItemsView[projitem_index]["Symbol"];
              xlWorkSheet.Cells[excel_row, 5] =
                  (String)myProjectItemsView[projitem_index]["CommonName"];
              xlWorkSheet.Cells[excel_row, 7] =
                    (String)myProjectItemsView[projitem_index]["InstalledSize"];
              // For row 20 this writes =Sheet1!S20+Sheet3!S20+Sheet5!S20.
              xlWorkSheet.Cells[excel_row, 21] = reference_formula.Replace(
                    "#", excel_row.ToString().Trim());
            }

            // Plot the sheet number data
            for (int shct = 0; shct < SHEETS_PER_SHEET; shct++)
            {
              // Slot shct maps to every other column from 9, so slots 0-4 use columns 9, 11, 13,
              // 15 and 17; a last group with fewer sheets leaves the remaining columns empty.
              int excel_column = 9 + ( shct * 2 );
              int sheet_index = num_first_projsheet + shct;
              if (sheet_index >= mySheetsView.Count) break;

              String displaynumber = (String)mySheetsView[sheet_index]["SheetDisplay"];

              // Plot the sheet sheet number (display number)
              xlWorkSheet.Cells[7, excel_column] = displaynumber;
              
              // Plot all the project items for this sheet number
              for (int row = 0; row < PROJITEMS_PER_SHEET; row++)
              {
                int row_excel = 15 + row;
                int projitem_index = first_projitem + row;
                if (projitem_index >= myProjectItemsView.Count) break;

                String ref_id1 = myProjectItemsView[projitem_index]["ref_id"].ToString();

                // A SheetItems row is unique per display number and ref_id, so the first match is
                // the only one; an item absent from this sheet leaves its cell empty.
                for (int p = 0; p < mySheetItemsView.Count; p++)
                {
                  DataRowView row_mysheetitem = mySheetItemsView[p];
                  String sheetdisplay = row_mysheetitem["SheetDisplay"].ToString();
                  String ref_id2 = row_mysheetitem["ref_id"].ToString();

                  if (displaynumber != sheetdisplay) continue;
                  if (ref_id1 != ref_id2) continue;
                  else
                  {
                    xlWorkSheet.Cells[row_excel, excel_column] =
                        row_mysheetitem["Sum"].ToString();
                    break;
                  }
                }
              }
            }

            // Steps to the same item block in the next sheet group.
            next_xlsheet += cprojitem;
          }

          // Moves to the next item block, which starts one worksheet further on because blocks are
          // interleaved.
          first_xlsheet++;
          next_xlsheet = first_xlsheet;
        }
      }
      catch (System.Exception ex)
      {
        MessageBox.Show(ex.Message);
      }
    }

    /// <summary>
    /// Follows the same two-phase process as MakeExcelFile, differing only in the template resource
    /// and the grid. It uses four sheet columns per worksheet from column 13 and puts item text in
    /// columns 4, 6 and 7. Its cross-worksheet formula reads column U and is written into column
    /// 23. Output overwrites the same QuantityTabulation.xls.
    /// </summary>
    internal void MakeExcelFileNew(XmlDocument xmldoc)
    {
      if (xmldoc == null)
      {
        MessageBox.Show("Process document not loaded.");
        return;
      }

      DataSet myDataSet = new DataSet("LandscapeItems");

      DataTable SheetsTable = new DataTable("Sheets");
      myDataSet.Tables.Add(SheetsTable);
      SheetsTable.AddNewDataColumn("SheetDisplay", "System.String");
      SheetsTable.AddNewDataColumn("SheetNumber", "System.Int32");

      DataTable SheetItemsTable = new DataTable("SheetItems");
      myDataSet.Tables.Add(SheetItemsTable);
      SheetItemsTable.AddNewDataColumn("ref_id", "System.String");
      SheetItemsTable.AddNewDataColumn("SheetDisplay", "System.String");
      SheetItemsTable.AddNewDataColumn("SheetNumber", "System.Int32");
      SheetItemsTable.AddNewDataColumn("Sum", "System.Double");

      DataTable ProjectItemsTable = new DataTable("ProjectItems");
      myDataSet.Tables.Add(ProjectItemsTable);
      ProjectItemsTable.AddNewDataColumn("ref_id", "System.String");
      ProjectItemsTable.AddNewDataColumn("Symbol", "System.String");
      ProjectItemsTable.AddNewDataColumn("CommonName", "System.String");
      ProjectItemsTable.AddNewDataColumn("InstalledSize", "System.String");
      ProjectItemsTable.AddNewDataColumn("Sum", "System.Double");

      DataView mySheetsView = new DataView(SheetsTable);
      DataView mySheetItemsView = new DataView(SheetItemsTable);
      DataView myProjectItemsView = new DataView(ProjectItemsTable);

      // Read all the tabulation data from the xml document
      XmlNodeList sheet_nodes = xmldoc.SelectNodes("//SheetMetadata");
      foreach (XmlNode sheet_node in sheet_nodes)
      {
        // Get sheet number
        String display_number = XmlHelper.GetInnerText(sheet_node,
            "./SheetNumber");
        String raw_number = XmlHelper.GetAttributeValue(sheet_node, "./SheetNumber",
            "number");

        int sheet_number = 0;
        try { sheet_number = int.Parse(raw_number); }
        catch { }

        Boolean found_sheet = false;
        for (int cnt = 0; cnt < mySheetsView.Count; cnt++)
        {
          DataRowView sheetRow = mySheetsView[cnt];
          String sheet_display = sheetRow["SheetDisplay"].ToString();

          if (display_number != sheet_display) continue;
          else { found_sheet = true; break; }
        }
        if (!found_sheet)
        {
          DataRowView newRow = mySheetsView.AddNew();
          newRow["SheetDisplay"] = display_number;
          newRow["SheetNumber"] = sheet_number;
          newRow.EndEdit();
        }

        XmlNodeList item_nodes = sheet_node.SelectNodes("./LandscapeItems/Item");
        foreach (XmlNode item_node in item_nodes)
        {
          String ref_id = XmlHelper.GetAttributeValue(item_node, "ref_id");
          String symbol = XmlHelper.GetAttributeValue(item_node,
              "./Fields/Field[@name='Symb']", "value");
          String common = XmlHelper.GetAttributeValue(item_node,
              "./Fields/Field[@name='Common Name']", "value");
          String installed = XmlHelper.GetAttributeValue(item_node,
              "./Fields/Field[@name='Installed Size']", "value");
          String sum_qty = XmlHelper.GetAttributeValue(item_node,
              "./Fields/Field[@name='Sum Qty']", "value");

          if (symbol.Length < 1)
          {
            symbol = XmlHelper.GetAttributeValue(item_node, "./Fields/Field[@name='Item']",
                "value");
            common = XmlHelper.GetAttributeValue(item_node, "./Fields/Field[@name='Type']",
                "value");
            installed = XmlHelper.GetAttributeValue(item_node,
                "./Fields/Field[@name='Manufacturer']", "value");
            if (symbol.Length < 1)
            {
              common = XmlHelper.GetAttributeValue(item_node, "./Fields/Field[@name='Name']",
                  "value");
              installed = XmlHelper.GetAttributeValue(item_node,
                  "./Fields/Field[@name='Description']", "value");

            }
          }

          found_sheet = false;
          for (int cnt = 0; cnt < myProjectItemsView.Count; cnt++)
          {
            DataRowView projItemRow = myProjectItemsView[cnt];
            String ref_id2 = projItemRow["ref_id"].ToString();
            if (ref_id != ref_id2) continue;
            else
            {
              Double sum = (double)projItemRow["Sum"];
              sum += Convert.ToDouble(sum_qty);
              projItemRow["Sum"] = sum;
              found_sheet = true;
              break;
            }
          }
          if (!found_sheet)
          {
            DataRowView newrow = myProjectItemsView.AddNew();
            newrow["ref_id"] = ref_id;
            newrow["Symbol"] = symbol;
            newrow["CommonName"] = common;
            newrow["InstalledSize"] = installed;
            newrow["Sum"] = Convert.ToDouble(sum_qty);
            newrow.EndEdit();
          }

          found_sheet = false;
          for (int cnt = 0; cnt < mySheetItemsView.Count; cnt++)
          {
            DataRowView sheetItemRow = mySheetItemsView[cnt];
            String sheet_display = sheetItemRow["SheetDisplay"].ToString();
            String ref_id2 = sheetItemRow["ref_id"].ToString();

            if (display_number != sheet_display) continue;
            if (ref_id != ref_id2) continue;
            else
            {
              Double sum = (double)sheetItemRow["Sum"];
              sum += Convert.ToDouble(sum_qty);
              sheetItemRow["Sum"] = sum;
              found_sheet = true;
              break;
            }
          }
          if (!found_sheet)
          {
            DataRowView newRow = mySheetItemsView.AddNew();
            newRow["ref_id"] = ref_id;
            newRow["SheetDisplay"] = display_number;
            newRow["SheetNumber"] = sheet_number;
            newRow["Sum"] = Convert.ToDouble(sum_qty);
            newRow.EndEdit();
          }
        }
      }

      mySheetsView.Sort = "SheetNumber";

      // Read the template
      String resource_path =
          "Peltelin.Landscape.Embedded.Excel.QuantityTabulationNew.xls";

      String output_path = App.ComponentFolderPath + "\\QuantityTabulation.xls";

      AssemblyHelper.SaveEmbeddedResource(resource_path, output_path);

      // Make a Excel object
      try
      {
        const int PROJITEMS_PER_SHEET = 44;
        // With four sheets per worksheet, 12 sheets and 50 items give ceil(12/4) = 3 groups times
        // 2 blocks, still 6 worksheets; 13 sheets would give 4 groups and 8 worksheets.
        const int SHEETS_PER_SHEET = 4;

        Excel._Application xlApp = new Excel.ApplicationClass();
        xlApp.Visible = true;
        Excel._Workbook xlWorkBook = xlApp.Workbooks.Open(output_path,
                  Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                  Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                  Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                  Type.Missing, Type.Missing);

        int total_sheets = mySheetsView.Count;
        int total_projitems = myProjectItemsView.Count;

        int csheet = (int)Math.Ceiling((double)total_sheets /
            (double)SHEETS_PER_SHEET);
        int cprojitem = (int)Math.Ceiling((double)total_projitems /
            (double)PROJITEMS_PER_SHEET);

        int total_xlsheets = csheet * cprojitem;

        // Make copies of the first sheet
        for (int sh = 1; sh < total_xlsheets; sh++)
        {
          int excel_sheet_number = sh + 1;
          String sheet_name = "Sheet" + excel_sheet_number.ToString();

          Excel._Worksheet xlWorkSheet;
          xlWorkSheet = (Excel._Worksheet)xlWorkBook.Sheets[1];
          xlWorkSheet.Copy(Type.Missing, xlWorkBook.Sheets[sh]);
          xlWorkSheet = (Excel._Worksheet)xlWorkBook.Sheets[excel_sheet_number];
          xlWorkSheet.Name = sheet_name;
        }

        int next_xlsheet = 1;
        int first_xlsheet = 1;
        for (int projectsheet = 0; projectsheet < cprojitem; projectsheet++)
        {
          // Make the reference formula
          String reference_formula = "=";
          for (int s = next_xlsheet; s <= total_xlsheets; s += cprojitem)
          {
            if (s > next_xlsheet) { reference_formula += "+"; }
            // For the first block of the 6-worksheet case this builds
            // =Sheet1!U#+Sheet3!U#+Sheet5!U#.
            reference_formula += "Sheet" + s.ToString().Trim() + "!U#";
          }

          // Plot the project sheet numbers
          for (int xsh = 0; xsh < csheet; xsh++)
          {
            Excel._Worksheet xlWorkSheet;
            xlWorkSheet = (Excel._Worksheet)xlWorkBook.Sheets[next_xlsheet];
            xlWorkSheet.Activate();

            int num_first_projsheet = xsh * SHEETS_PER_SHEET;
            int first_projitem = projectsheet * PROJITEMS_PER_SHEET;

            // Plot the project item data
            for (int row = 0; row < PROJITEMS_PER_SHEET; row++)
            {
              int excel_row = 15 + row;
              int projitem_index = first_projitem + row;
              if (projitem_index >= myProjectItemsView.Count) break;

              xlWorkSheet.Cells[excel_row, 4] =
                  (String)myProjectItemsView[projitem_index]["Symbol"];
              xlWorkSheet.Cells[excel_row, 6] =
                  (String)myProjectItemsView[projitem_index]["CommonName"];
              xlWorkSheet.Cells[excel_row, 7] =
                    (String)myProjectItemsView[projitem_index]["InstalledSize"];
              xlWorkSheet.Cells[excel_row, 23] = reference_formula.Replace(
                    "#", excel_row.ToString().Trim());
            }

            // Plot the sheet number data
            for (int shct = 0; shct < SHEETS_PER_SHEET; shct++)
            {
              // Slots 0-3 map to columns 13, 15, 17 and 19, with display numbers still in row 7.
              int excel_column = 13 + ( shct * 2 );
              int sheet_index = num_first_projsheet + shct;
              if (sheet_index >= mySheetsView.Count) break;

              String displaynumber = (String)mySheetsView[sheet_index]["SheetDisplay"];

              // Plot the sheet sheet number (display number)
              xlWorkSheet.Cells[7, excel_column] = displaynumber;
              
              // Plot all the project items for this sheet number
              for (int row = 0; row < PROJITEMS_PER_SHEET; row++)
              {
                int row_excel = 15 + row;
                int projitem_index = first_projitem + row;
                if (projitem_index >= myProjectItemsView.Count) break;

                String ref_id1 = myProjectItemsView[projitem_index]["ref_id"].ToString();

                for (int p = 0; p < mySheetItemsView.Count; p++)
                {
                  DataRowView row_mysheetitem = mySheetItemsView[p];
                  String sheetdisplay = row_mysheetitem["SheetDisplay"].ToString();
                  String ref_id2 = row_mysheetitem["ref_id"].ToString();

                  if (displaynumber != sheetdisplay) continue;
                  if (ref_id1 != ref_id2) continue;
                  else
                  {
                    xlWorkSheet.Cells[row_excel, excel_column] =
                        row_mysheetitem["Sum"].ToString();
                    break;
                  }
                }
              }
            }

            next_xlsheet += cprojitem;
          }

          first_xlsheet++;
          next_xlsheet = first_xlsheet;
        }
      }
      catch (System.Exception ex)
      {
        MessageBox.Show(ex.Message);
      }
    }
  }
}
