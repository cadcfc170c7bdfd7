/*
 * Drives the rebar add-in through the host stub: the constructor builds a seed design holding the
 * sheet seed model, and OpenForm creates the job design with its text style and levels, points
 * MS_SEEDFILES at the seed folder, loads the add-in and types the dialog key-in. Workbook writes
 * the input sheet, with each row's kind in column 35. Each test sets the form's input box, calls a
 * button handler through ModalDriver and then inspects the models of the active design. Dispose
 * closes any open forms before Reset and then deletes the temp folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using ClosedXML.Excel;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CONNECTRebar.Tests
{
    /// <summary>
    /// The "CONNECTRebar Dialog" key-in typed into ustation.exe's dispatch, then the form's buttons, on a design file with
    /// the schedule's text style and levels, a seed file with the sheet seed model, and a rebar workbook made for each test.
    /// </summary>
    public class InputToDgnTests : IDisposable
    {
        /// <summary>
        /// A fresh GUID per test instance keeps each test's design, seed and workbook files apart;
        /// Dispose removes the folder recursively.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "connectrebar-" + Guid.NewGuid().ToString("N"));
        private string Job => Path.Combine(dir, "job.dgn");

        public InputToDgnTests()
        {
            // The seed/Sheets folder must exist before "file new" writes the seed design into it;
            // OpenForm later points MS_SEEDFILES at its parent with a trailing slash.
            Directory.CreateDirectory(Path.Combine(dir, "seed", "Sheets"));
            // Mono's file dialogs open in the desktop folder and refuse any answer while it is missing.
            Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Desktop"));
            Ustation.Ustation.Reset();
            // The seed design gets the model "ANSI B Cut - Bridge" with one line placed and is
            // saved, all before any test runs OpenForm.
            Ustation.Ustation.Run(
                "file new \"" + Path.Combine(dir, "seed", "Sheets", "PELTELIN Sheet Seed.dgn") + "\"",
                "model create \"ANSI B Cut - Bridge\"", "place line 0,0 1.1,0", "file save");
        }

        public void Dispose()
        {
            // The open forms are copied with ToList first, because closing a form removes it from
            // Application.OpenForms while it is being enumerated.
            foreach (SelectFileToConvertForm form in Application.OpenForms.OfType<SelectFileToConvertForm>().ToList())
                form.Close();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// The key-ins run in order, so the design, text style and levels exist before the add-in
        /// is loaded and the dialog is opened; with withTextStyle false the "Rebar Schedule" style
        /// is left out to reach the stop path, and Assert.Single fails on zero or several forms.
        /// </summary>
        private SelectFileToConvertForm OpenForm(bool withTextStyle = true)
        {
            List<string> keyins = new List<string> { "file new \"" + Job + "\"" };
            if (withTextStyle) keyins.Add("textstyle create \"Rebar Schedule\" 0.0063 0.0063");
            keyins.Add("level create Rebar Schedule Linework");
            keyins.Add("level create Rebar Schedule Text");
            keyins.Add("define MS_SEEDFILES " + Path.Combine(dir, "seed") + "/");
            keyins.Add("mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CONNECTRebar.dll") + "\"");
            keyins.Add("CONNECTRebar Dialog");
            Ustation.Ustation.Run(keyins.ToArray());
            return Assert.Single(Application.OpenForms.OfType<SelectFileToConvertForm>());
        }

        /// <summary>A workbook as 163_Rebar's Report › XLSX writes it: 34 columns, the row's kind in column 35.</summary>
        private string Workbook(int bars)
        {
            // Every call writes the same path, so a later workbook replaces an earlier one.
            string file = Path.Combine(dir, "RebarOutput.xlsx");
            using (XLWorkbook book = new XLWorkbook())
            {
                IXLWorksheet sheet = book.Worksheets.Add("RebarData");
                // r is only advanced on each row's last write, so every cell of one row shares one
                // r: the four header rows are 1 to 4, and bars 1 to n fill rows 5 to 4+n.
                int r = 1;
                sheet.Cell(r, 1).Value = "CULVERT"; sheet.Cell(r++, 35).Value = "unit";
                sheet.Cell(r++, 1).Value = "MARK";
                // The run of spaces is kept verbatim, since the first test looks for this exact
                // text on the sheet.
                sheet.Cell(r, 1).Value = "LOCATION BARREL            NO. REQUIRED = 2"; sheet.Cell(r++, 35).Value = "subunit";
                sheet.Cell(r, 1).Value = "PLACE BARS EACH FACE"; sheet.Cell(r++, 35).Value = "subunit";
                for (int i = 1; i <= bars; i++)
                {
                    // Each bar fills columns 1 to 6, then 9 and 10, leaving 7 and 8 empty; its
                    // mark is "A" plus i, so Workbook(3) gives A1, A2 and A3.
                    string[] values = { "5", "A" + i, "12", "6", "10", "1" };
                    for (int c = 0; c < values.Length; c++) sheet.Cell(r, c + 1).SetValue(values[c]);
                    sheet.Cell(r, 9).SetValue("12"); sheet.Cell(r, 10).SetValue("6");
                    sheet.Cell(r++, 35).Value = "row";
                }
                // The varying bar V1 spans two rows, kinds "Vary1|2" then "Vary2", and always
                // comes after every plain bar.
                sheet.Cell(r, 1).SetValue("6"); sheet.Cell(r, 2).SetValue("V1"); sheet.Cell(r, 3).Value = "Vary"; sheet.Cell(r, 5).SetValue("4"); sheet.Cell(r, 9).SetValue("3");
                sheet.Cell(r++, 35).Value = "Vary1|2";
                sheet.Cell(r, 3).SetValue("5"); sheet.Cell(r, 4).SetValue("0"); sheet.Cell(r, 9).SetValue("7");
                sheet.Cell(r++, 35).Value = "Vary2";
                book.SaveAs(file);
            }
            return file;
        }

        /// <summary>
        /// Reads each Text element's content from its values under TextData.Key, in the model's
        /// element order.
        /// </summary>
        private static string[] Texts(ModelData model) => model.Elements.Where(e => e.Type == "Text").Select(e => e.Values[TextData.Key]).ToArray();

        [Fact]
        public void InputToDgn_DrawsTheScheduleOnANewSheetFromTheSeedModel()
        {
            SelectFileToConvertForm form = OpenForm();
            ModalDriver.Field<TextBox>(form, "txtbox_InputFile").Text = Workbook(3);
            ModalDriver.Call(form, "btn_Input_Click", form, EventArgs.Empty);

            // FindModel returns null for a missing model, so the null check for "Rebar Sheet 2"
            // shows that three bars fit on one sheet.
            ModelData sheet = HostRuntime.ActiveDesign.FindModel("Rebar Sheet 1");
            Assert.NotNull(sheet);
            Assert.Same(sheet, HostRuntime.ActiveModel);
            Assert.Null(HostRuntime.ActiveDesign.FindModel("Rebar Sheet 2"));
            string[] texts = Texts(sheet);
            Assert.Contains("CULVERT", texts);
            Assert.Contains("LOCATION BARREL            NO. REQUIRED = 2", texts);
            Assert.Contains("PLACE BARS EACH FACE", texts);
            Assert.Contains("A3", texts);
            Assert.Contains("V1", texts);
            Assert.All(sheet.Elements.Where(e => e.Type == "Text"), e => Assert.Equal("Rebar Schedule Text", e.Level));
            Assert.Contains(sheet.Elements, e => e.Type == "Line" && e.Level == "Rebar Schedule Linework");
            // The sheet holds linework on the schedule level and also a line on "Default".
            Assert.Contains(sheet.Elements, e => e.Type == "Line" && e.Level == "Default");
        }

        [Fact]
        public void InputToDgn_StartsANewSheetPastSixtyThreeRows()
        {
            SelectFileToConvertForm form = OpenForm();
            // With 70 bars the assertions fix the split: A58 is the last bar on sheet 1, and A59
            // onward, including V1, go onto sheet 2.
            ModalDriver.Field<TextBox>(form, "txtbox_InputFile").Text = Workbook(70);
            ModalDriver.Call(form, "btn_Input_Click", form, EventArgs.Empty);

            ModelData first = HostRuntime.ActiveDesign.FindModel("Rebar Sheet 1");
            ModelData second = HostRuntime.ActiveDesign.FindModel("Rebar Sheet 2");
            Assert.NotNull(second);
            Assert.Contains("A58", Texts(first));
            Assert.DoesNotContain("A59", Texts(first));
            Assert.Contains("A59", Texts(second));
            Assert.Contains("V1", Texts(second));
        }

        [Fact]
        public void InputToDgn_StopsWhenTheTextStyleOrTheWorkbookIsMissing()
        {
            SelectFileToConvertForm form = OpenForm(withTextStyle: false);
            ModalDriver.Field<TextBox>(form, "txtbox_InputFile").Text = Workbook(1);
            // The driver records the texts of message boxes shown while it is in scope, and those
            // texts are read after it is disposed.
            ModalDriver driver = new ModalDriver();
            using (driver)
                ModalDriver.Call(form, "btn_Input_Click", form, EventArgs.Empty);
            Assert.Equal(new[] { "Rebar Schedule not found.  Processing stopped." }, driver.Messages);
            // Sheet 1 is created even when the missing text style stops processing, but no text is
            // placed on it.
            Assert.DoesNotContain(HostRuntime.ActiveDesign.FindModel("Rebar Sheet 1").Elements, e => e.Type == "Text");

            // The second click has the text style but a missing workbook; it still makes "Rebar
            // Sheet 2" before the file check stops it.
            Ustation.Ustation.Run("textstyle create \"Rebar Schedule\" 0.0063 0.0063");
            ModalDriver.Field<TextBox>(form, "txtbox_InputFile").Text = Path.Combine(dir, "none.xlsx");
            driver = new ModalDriver();
            using (driver)
                ModalDriver.Call(form, "btn_Input_Click", form, EventArgs.Empty);
            Assert.Equal(new[] { "That file doesn't exist." }, driver.Messages);
            Assert.NotNull(HostRuntime.ActiveDesign.FindModel("Rebar Sheet 2"));
        }

        [Fact]
        public void BrowseFillsTheFileAndCancelCloses()
        {
            SelectFileToConvertForm form = OpenForm();
            string file = Workbook(1);
            // The Browse dialog is answered with the workbook path, and that relies on the Desktop
            // folder the constructor made.
            using (new ModalDriver().OnFileDialog(d => file))
                ModalDriver.Call(form, "btn_Browse_Click", form, EventArgs.Empty);
            Assert.Equal(file, ModalDriver.Field<TextBox>(form, "txtbox_InputFile").Text);

            ModalDriver.Call(form, "btn_Cancel_Click", form, EventArgs.Empty);
            // Cancel disposes the form.
            Assert.True(form.IsDisposed);
        }
    }
}
