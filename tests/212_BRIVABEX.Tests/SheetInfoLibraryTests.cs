/*
 * Runs the SheetInfo library's static calls against design files written to a per-test temporary
 * folder, then reads back what they wrote. The calls covered are loading sheets, committing and
 * renumbering them, Excel index and sheet-list workbooks, merged PDFs, print sets and the
 * single-sheet edit form. The constructor resets the host and activates an empty design before
 * each test, Design writes files with sheet models, and the checks reload results with
 * DesignFileFormat, ClosedXML, iTextSharp or XElement. File dialogs and message boxes are answered
 * through the driver, whose Messages list holds the texts the assertions read; Dispose closes
 * leftover library forms and deletes the folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Bentley.Host;
using ClosedXML.Excel;
using Xunit;
using SI = global::SheetInfo.SheetInfo;

// 212's SheetInfo library (SheetInfo.Connect): a static API that an add-in of the host calls (nothing in the tree does),
// run here on the host stand-in in-process: design files with sheet models whose title-block cell carries the sheet
// item types' values, its dialogs and message boxes answered by ustation's ModalDriver.
public class SheetInfoLibraryTests : IDisposable
{
    /// <summary>
    /// Shared by every test here: handlers registered on it answer file dialogs and message boxes,
    /// and its Messages list collects the texts shown; it is disposed before the host reset in
    /// Dispose.
    /// </summary>
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();
    /// <summary>
    /// A fresh folder per test instance (32 hex digits from the "N" format), so files from one test
    /// never reach another's folder scan.
    /// </summary>
    private readonly string folder = Path.Combine(Path.GetTempPath(), "sheetinfo-" + Guid.NewGuid().ToString("N"));

    /// <summary>
    /// The reset comes first so no host state from an earlier test survives; the active design is
    /// an empty file in the test folder, so the library always has an active design that none of
    /// the loaded sheets belong to.
    /// </summary>
    public SheetInfoLibraryTests()
    {
        Ustation.Ustation.Reset();
        Directory.CreateDirectory(folder);
        DesignData active = DesignData.CreateNew(Path.Combine(folder, "active.work"));
        HostRuntime.Activate(active);
    }

    public void Dispose()
    {
        // ToList copies OpenForms first, because disposing a form removes it from the collection
        // being walked; only forms from the library's assembly are disposed.
        foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
            if (form.GetType().Assembly == typeof(SI).Assembly) form.Dispose();
        driver.Dispose();
        Ustation.Ustation.Reset();
        // Recursive delete of everything the test wrote; a file still marked read-only would stop
        // it, which is why the commit test clears that attribute.
        Directory.Delete(folder, true);
    }

    // A design file with a normal model and one sheet model a (name, sheet number, sequence, fpid): 36 x 24 sheets whose
    // title-block cell holds ProjectInfo/ProfessionalInfo values.
    private string Design(string name, params (string model, string number, uint sequence, string fpid)[] sheets)
    {
        string path = Path.Combine(folder, name);
        // Names such as "sub/b.dgn" need their subfolder made before the file is written.
        Directory.CreateDirectory(Path.GetDirectoryName(path));
        DesignData design = DesignData.CreateNew(path);
        foreach (var sheet in sheets)
        {
            ModelData model = design.AddModel(sheet.model);
            model.Type = "Sheet";
            model.Description = sheet.model + " title";
            model.SheetName = sheet.number;
            model.SheetNumber = sheet.sequence;
            model.SheetFormName = "24X36";
            // Width is 3 master units and height 2; the print-set test reads SizeX 36 from a sheet
            // built here.
            model.SheetWidth = 3 * model.UorPerMaster;
            model.SheetHeight = 2 * model.UorPerMaster;
            ElementData cell = new ElementData { Type = "Cell" };
            cell.Values["ProjectInfo.Financial_Project_Id"] = sheet.fpid;
            cell.Values["ProjectInfo.County_Top"] = "Citrus";
            cell.Values["ProfessionalInfo.Professional_Name"] = "A. Engineer";
            model.Add(cell);
        }
        // Saved to disk because every library call under test opens files by path, not this
        // in-memory design.
        DesignFileFormat.Save(design, path);
        return path;
    }

    [Fact]
    public void Loads_the_sheet_models_of_a_folder_with_their_sheet_definitions_and_title_block_values()
    {
        Design("a.dgn", ("S1", "1", 1, "111"), ("S2", "2", 2, "111"));
        Design("sub/b.dgn", ("B1", "B-1", 3, "222"));
        // The .bak copy must not be loaded: the expected list below holds only S1, S2 and B1.
        Design("c.dgn.bak", ("X", "9", 9, "999"));

        // Sorted by sheet sequence (1, 2, 3) so the assertions do not depend on the order the
        // folder and its subfolder are scanned.
        List<SI> sheets = SI.LoadFolderSheetInformation(folder).OrderBy(s => s.sheetSequence).ToList();

        Assert.Equal(new[] { "S1", "S2", "B1" }, sheets.Select(s => s.modelName));
        SI b1 = sheets[2];
        Assert.Equal("B-1", b1.sheetNumber);
        Assert.Equal("B1 title", b1.modelDescription);
        // The short name is relative to the scanned folder and may begin with a slash, so it is
        // trimmed before comparing with "sub/b.dgn".
        Assert.Equal(Path.Combine("sub", "b.dgn"), b1.shortFilename.TrimStart('/'));
        Assert.Equal("222", b1.fpidNumber);
        Assert.Equal("Citrus", b1.topCounty);
        Assert.Equal("A. Engineer", b1.peName);
        Assert.Equal("24X36", SI.GetSheetSize(b1));
        // A sheet with no size data falls back to 11X17.
        Assert.Equal("11X17", SI.GetSheetSize(new SI()));
    }

    [Fact]
    public void Commit_sheet_changes_writes_the_sheets_back_and_lists_the_files_it_could_not_change()
    {
        string path = Design("a.dgn", ("S1", "1", 1, "111"));
        SI sheet = SI.LoadFolderSheetInformation(folder).Single();
        sheet.sheetNumber = "C-3";
        sheet.sheetSequence = 7;
        sheet.modelDescription = "ROADWAY PLAN";
        sheet.fpidNumber = "435000-1";
        sheet.topCounty = "N/A";
        // Written after the folder load above, so Single() sees only a.dgn; it is made read-only
        // to force the second error.
        string readOnly = Design("ro.dgn", ("R1", "1", 1, "1"));
        File.SetAttributes(readOnly, FileAttributes.ReadOnly);

        List<global::SheetInfo.ProcessError> errors = SI.CommitSheetChanges(new List<SI>
        {
            sheet,
            new SI { fileName = Path.Combine(folder, "gone.dgn"), modelName = "S1" },
            new SI { fileName = readOnly, modelName = "R1" },
        });

        // Errors come back in list order, one per sheet that could not be written; the valid sheet
        // yields none.
        Assert.Equal(new[] { "File does not exist", "File is read only" }, errors.Select(e => e.errorMessage));
        Assert.Contains("Sheet Processing Complete", driver.Messages);
        ModelData model = DesignFileFormat.Load(path).FindModel("S1");
        Assert.Equal("C-3", model.SheetName);
        Assert.Equal(7u, model.SheetNumber);
        Assert.Equal("ROADWAY PLAN", model.Description);
        ElementData cell = model.Elements.Single();
        Assert.Equal("435000-1", cell.Values["ProjectInfo.Financial_Project_Id"]);
        // A county of "N/A" is written to the cell as a single space.
        Assert.Equal(" ", cell.Values["ProjectInfo.County_Top"]);
        // Cleared so Dispose can delete the file with the folder.
        File.SetAttributes(readOnly, FileAttributes.Normal);
    }

    [Fact]
    public void Renumber_sheet_writes_the_sheet_name_number_and_description_of_a_file_that_is_not_active()
    {
        string path = Design("a.dgn", ("S1", "1", 1, "111"), ("S2", "2", 2, "111"));

        // The design opened here is not the active one (active.work is), so the library must edit
        // the file on disk.
        SI.RenumberSheet(new SI { fileName = path, modelName = "S2", sheetNumber = "D-5", sheetSequence = 12, modelDescription = "DRAINAGE" });

        DesignData saved = DesignFileFormat.Load(path);
        Assert.Equal(("D-5", 12u, "DRAINAGE"), (saved.FindModel("S2").SheetName, saved.FindModel("S2").SheetNumber, saved.FindModel("S2").Description));
        // Only the named model changes; S1 keeps its original name and number.
        Assert.Equal(("1", 1u), (saved.FindModel("S1").SheetName, saved.FindModel("S1").SheetNumber));
    }

    [Fact]
    public void Sheet_index_groups_adjacent_sheets_of_one_title_into_a_range()
    {
        string index = Path.Combine(folder, "SheetIndex.xlsx");
        // The file dialog gets the index path and the "open the report?" question is answered No,
        // so nothing is launched.
        driver.OnFileDialog(dialog => index).OnMessageBox(text => DialogResult.No);
        // Sheets 2 and 3 differ only in letter case, spacing and a bracketed suffix, and still
        // form one range; sheet 5 repeats sheet 1's description but is not adjacent, so it gets
        // its own row.
        var sheets = new List<SI>
        {
            new SI { sheetNumber = "1", modelDescription = "KEY SHEET" },
            new SI { sheetNumber = "2", SheetTitle_Top = "ROADWAY", modelDescription = "PLAN  [1]" },
            new SI { sheetNumber = "3", SheetTitle_Top = "Roadway", modelDescription = "plan [2]" },
            new SI { sheetNumber = "4", modelDescription = "DRAINAGE" },
            new SI { sheetNumber = "5", modelDescription = "KEY SHEET" },
        };

        SI.CreateSheetIndex(sheets);

        Assert.Contains("Index Created, would you like to open the report?", driver.Messages);
        using (var workbook = new XLWorkbook(index))
        {
            IXLWorksheet sheet = workbook.Worksheet("Index of Sheets");
            // Reads rows 2 to 5, columns 1 and 2, as "number|title" for each index line.
            var rows = Enumerable.Range(2, 4).Select(r => sheet.Cell(r, 1).GetString() + "|" + sheet.Cell(r, 2).GetString()).ToList();
            Assert.Equal(new[] { "1|KEY SHEET", "2 - 3|ROADWAY PLAN", "4|DRAINAGE", "5|KEY SHEET" }, rows);
        }
    }

    [Fact]
    public void Sheet_list_is_saved_to_a_workbook_and_loaded_back_keeping_the_sheets_that_still_exist()
    {
        Design("a.dgn", ("S1", "1", 1, "111"), ("S2", "2", 2, "111"));
        Directory.CreateDirectory(Path.Combine(folder, "_meta_info"));
        List<SI> sheets = SI.LoadFolderSheetInformation(folder).OrderBy(s => s.sheetSequence).ToList();
        // Two entries that cannot be found on load: a missing file, then an existing file with a
        // missing model; each becomes one error and is left out of the loaded list.
        sheets.Add(new SI { shortFilename = "/gone.dgn", modelName = "S1" });
        sheets.Add(new SI { shortFilename = sheets[0].shortFilename, modelName = "NoSuchModel" });
        string list = Path.Combine(folder, "_meta_info", "SheetInfo.xlsx");
        string initial = null;
        // The dialog's initial directory is captured to check where the save dialog opens.
        driver.OnFileDialog(dialog => { initial = dialog.InitialDirectory; return list; });

        SI.SaveSheetList(sheets, folder);
        List<SI> loaded = SI.LoadSheetList(list, out List<global::SheetInfo.ProcessError> errors);

        // Backslashes are replaced so the comparison holds for either path separator.
        Assert.Equal(Path.Combine(folder, "_meta_info"), initial.Replace('\\', '/'));
        Assert.Contains(list + " Saved", driver.Messages);
        Assert.Equal(new[] { ("S1", "1", 1, "111"), ("S2", "2", 2, "111") }, loaded.Select(s => (s.modelName, s.sheetNumber, s.sheetSequence, s.fpidNumber)));
        Assert.Equal(new[] { "File does not exist", "Model does not exist" }, errors.Select(e => e.errorMessage));
    }

    [Fact]
    public void Sheet_list_loaded_after_the_project_folder_moved_points_the_sheets_at_the_moved_files()
    {
        Design("proj/a.dgn", ("S1", "1", 1, "111"));
        string project = Path.Combine(folder, "proj"), moved = Path.Combine(folder, "moved");
        Directory.CreateDirectory(Path.Combine(project, "_meta_info"));
        driver.OnFileDialog(dialog => Path.Combine(project, "_meta_info", "SheetInfo.xlsx"));
        SI.SaveSheetList(SI.LoadFolderSheetInformation(project), project);
        // The project is moved after saving, so every path stored in the list is now stale.
        Directory.Move(project, moved);

        List<SI> loaded = SI.LoadSheetList(Path.Combine(moved, "_meta_info", "SheetInfo.xlsx"), out List<global::SheetInfo.ProcessError> errors);

        Assert.Empty(errors);
        // The sheet resolves inside the moved folder with no errors, so the location of the loaded
        // list decides where its sheets are looked up.
        Assert.Equal(Path.Combine(moved, "a.dgn"), loaded.Single().fileName);
    }

    [Fact]
    public void Update_text_in_sheets_of_another_file_reopens_the_file_and_model_active_at_the_start()
    {
        string active = Design("a.dgn", ("S1", "1", 1, "111"), ("S2", "2", 2, "111"));
        string other = Design("sub/b.dgn", ("B1", "B-1", 3, "222"));
        // Makes a.dgn active with S2 as active model; the update works on b.dgn and must restore
        // both.
        HostRuntime.Activate(DesignFileFormat.Load(active));
        HostRuntime.ActiveModel = HostRuntime.ActiveDesign.FindModel("S2");

        SI.UpdateTextInSheets(new List<SI> { new SI { fileName = other, modelName = "B1" } });

        // Full paths are compared so relative or differently written forms of the same path still
        // match.
        Assert.Equal(Path.GetFullPath(active), Path.GetFullPath(HostRuntime.ActiveDesign.Path));
        Assert.Equal("S2", HostRuntime.ActiveModel.Name);
    }

    /// <summary>
    /// Writes a PDF with the given page count, each page one paragraph naming the file and page;
    /// NewPage is called only between pages because Open already starts the first one. Returns the
    /// path for use inline.
    /// </summary>
    private static string Pdf(string path, int pages)
    {
        using (var stream = new FileStream(path, FileMode.Create))
        {
            var document = new iTextSharp.text.Document();
            iTextSharp.text.pdf.PdfWriter.GetInstance(document, stream);
            document.Open();
            for (int i = 0; i < pages; i++)
            {
                if (i > 0) document.NewPage();
                document.Add(new iTextSharp.text.Paragraph(Path.GetFileName(path) + " page " + (i + 1)));
            }
            document.Close();
        }
        return path;
    }

    [Fact]
    public void Merge_appends_the_sheet_plots_in_list_order_and_deletes_them()
    {
        var sheets = new List<SI>
        {
            new SI { plotFilename = Pdf(Path.Combine(folder, "a-S1.pdf"), 2) },
            new SI { plotFilename = Pdf(Path.Combine(folder, "a-S2.pdf"), 1) },
        };
        string merged = Path.Combine(folder, "Workset.pdf");

        // The merged file is then opened in the desktop's PDF viewer, which is not to be had here.
        Record.Exception(() => SI.MergePDFFiles(sheets, merged));

        Assert.Contains("Plotting Complete", driver.Messages);
        var reader = new iTextSharp.text.pdf.PdfReader(merged);
        // Two pages plus one page gives the three pages expected in the merged file.
        Assert.Equal(3, reader.NumberOfPages);
        reader.Close();
        // Neither input plot is left behind after merging.
        Assert.False(File.Exists(sheets[0].plotFilename) || File.Exists(sheets[1].plotFilename));
    }

    [Fact]
    public void Print_set_holds_one_definition_a_listed_sheet_in_list_order_on_its_paper_form()
    {
        string a = Design("a.dgn", ("S1", "1", 1, "111"), ("S2", "2", 2, "111"));
        // The trailing slash matters: the expected Printer attribute is this string joined
        // directly to the driver file name.
        string drivers = Path.Combine(folder, "plot") + "/";
        Directory.CreateDirectory(drivers);
        File.WriteAllText(drivers + "FDOTPDF.pltcfg", "");
        // Two search entries separated by ';': the first folder does not exist and the second
        // holds the driver file, so the driver is found only by searching past the first entry.
        HostRuntime.Variables["MS_PLTCFG_PATH"] = Path.Combine(folder, "none") + "/;" + drivers;
        string pset = Path.Combine(folder, "Workset.pset");
        driver.OnFileDialog(dialog => pset);
        // Descending sequence, so the print set must follow list order (S2 then S1) rather than
        // sheet order.
        List<SI> sheets = SI.LoadFolderSheetInformation(folder).OrderByDescending(s => s.sheetSequence).ToList();

        SI.CreatePrintSet(sheets, folder, true);
        Assert.Equal(new[] { "Color plot driver: " + @"C:\PELTELINConnect10.10\Organization-Civil\PELTELIN\Plotting\Color_FDOTPDF.pltcfg" + "not found" }, driver.Messages);
        // With colour requested and no colour driver found, only the message is shown and no print
        // set is written.
        Assert.False(File.Exists(pset));

        SI.CreatePrintSet(sheets, folder, false);

        Assert.Contains("PSet Created", driver.Messages);
        XElement set = XElement.Load(pset);
        Assert.Equal(drivers + "FDOTPDF.pltcfg", (string)set.Attribute("Printer"));
        // One Definition per listed sheet in list order, each with the 24X36 form and a width of
        // 36.
        Assert.Equal(new[] { "S2|24X36|36", "S1|24X36|36" }, set.Elements("Definition").Select(d => (string)d.Attribute("Model") + "|" + (string)d.Attribute("Form") + "|" + (string)d.Attribute("SizeX")));
        Assert.All(set.Elements("Definition"), d => Assert.Equal(a, (string)d.Attribute("Source")));
    }

    [Fact]
    public void Edit_sheet_shows_the_active_sheet_and_writes_the_edits_and_a_chosen_professional_back()
    {
        string path = Design("a.dgn", ("S1", "1", 1, "111"));
        DesignData design = DesignFileFormat.Load(path);
        HostRuntime.Activate(design);
        // Writes an item type library with ProjectInfo and ProfessionalInfo types into the active
        // file, one property each, so the edit form has the properties it reads and writes.
        var library = Bentley.DgnPlatformNET.DgnEC.ItemTypeLibrary.Create("FDOTSheetInfo", Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile());
        library.AddItemType("ProjectInfo").AddProperty("Financial_Project_Id");
        library.AddItemType("ProfessionalInfo").AddProperty("Professional_Name");
        library.Write();
        using (var professionals = new XLWorkbook())
        {
            // A Professionals sheet with a header row and one professional; the plan-set-manager
            // variable below points at the folder holding this workbook.
            IXLWorksheet sheet = professionals.Worksheets.Add("Professionals");
            sheet.Cell(1, 1).Value = "Name";
            sheet.Cell(1, 2).Value = "License Number";
            sheet.Cell(1, 3).Value = "Professional Type";
            sheet.Cell(2, 1).Value = "B. Architect";
            sheet.Cell(2, 2).Value = "AR-42";
            sheet.Cell(2, 3).Value = "Registered Architect";
            professionals.SaveAs(Path.Combine(folder, "Professionals.xlsx"));
        }
        HostRuntime.Variables["PELTELIN_PlanSetManager"] = folder;

        // The first model is the normal, non-sheet model, so EditSheet only reports and shows no
        // form.
        HostRuntime.ActiveModel = design.Models[0];
        SI.EditSheet();
        Assert.Equal(new[] { "Current model is not a sheet model" }, driver.Messages);

        var shown = new List<string>();
        driver.On<global::SheetInfo.FormSingleSheet>(form =>
        {
            TextBox number = Ustation.ModalDriver.Field<TextBox>(form, "textBoxSheetNumber");
            shown.Add(number.Text + "|" + Ustation.ModalDriver.Field<TextBox>(form, "textBoxFinancialProjectId").Text);
            number.Text = "R-9";
            Ustation.ModalDriver.Field<TextBox>(form, "textBoxFinancialProjectId").Text = "435000-2";
            // Index 1 picks B. Architect, as the license, FAC note and saved name asserted later
            // show.
            Ustation.ModalDriver.Field<ComboBox>(form, "comboBoxProfessional").SelectedIndex = 1;
            shown.Add(Ustation.ModalDriver.Field<TextBox>(form, "textBoxLicenseNumber").Text + "|" + Ustation.ModalDriver.Field<TextBox>(form, "textBoxFACNote").Text);
            Ustation.ModalDriver.Field<Button>(form, "buttonOK").PerformClick();
        });
        HostRuntime.ActiveModel = design.FindModel("S1");
        SI.EditSheet();

        // The first entry is what the form showed before editing; the second is what choosing the
        // professional filled in: license AR-42 and the FAC note for a Registered Architect.
        Assert.Equal(new[] { "1|111", "AR-42|" + SI.GetFACNoteForProfessional("Registered Architect") }, shown);
        ModelData model = design.FindModel("S1");
        Assert.Equal("R-9", model.SheetName);
        Assert.Equal("435000-2", model.Elements.Single().Values["ProjectInfo.Financial_Project_Id"]);
        Assert.Equal("B. Architect", model.Elements.Single().Values["ProfessionalInfo.Professional_Name"]);
    }
}
