/*
 * Sets up a cell library with a LightPole model and a design file holding one placed LightPole
 * cell. A PCGIT item type pcgitLightPoles with four string properties is added, Number and
 * CircuitNo are filled in, and the PoleDataManager add-in is loaded. Each test opens the dialog by
 * key-in, takes the single FormPoleData from the open forms and calls its handlers through
 * ModalDriver. ModalDriver answers file dialogs, message boxes and child forms with the replies
 * each test supplies. PoleNumber reads Number from the element itself, which separates edits held
 * only in the grid's list from edits written back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.MstnPlatformNET;
using C3DLightPoleData;
using ClosedXML.Excel;
using PoleDataManager;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PoleDataManager.Tests
{
    /// <summary>The pole manager key-in typed into ustation.exe's dispatch, on a design file holding a light pole cell with
    /// the pcgit light pole item type.</summary>
    public class PoleDataTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "poledata-" + Guid.NewGuid().ToString("N"));

        public PoleDataTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            // Placing the cell at the absolute point 100,200 and then resetting leaves one cell,
            // whose easting the first test expects to be 100.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "poles.cel") + "\"", "model create LightPole", "place line -1,0 1,0", "file save",
                "file new \"" + Path.Combine(dir, "site.dgn") + "\"", "attach library \"" + Path.Combine(dir, "poles.cel") + "\"",
                "active cell LightPole", "place cell", "point absolute 100,200", "reset");
            ItemTypeLibrary library = ItemTypeLibrary.Create("PCGIT", Session.Instance.GetActiveDgnFile());
            ItemType itemType = library.AddItemType("pcgitLightPoles");
            foreach (string property in new[] { "Number", "CircuitNo", "LuminAngle", "Alignment" })
                itemType.AddProperty(property).Type = CustomProperty.TypeKind.String;
            library.Write();
            // Single works here because the cell is the only element in the model at this point.
            Element pole = Session.Instance.GetActiveDgnModel().GetElements().Single();
            IDgnECInstance instance = new CustomItemHost(pole, false).ApplyCustomItem(itemType);
            instance.GetPropertyValue("Number").StringValue = "LP-1";
            instance.GetPropertyValue("CircuitNo").StringValue = "C2";
            // Writes the values to the element so that the dialog lists LP-1 and C2.
            instance.WriteChanges();
            Ustation.Ustation.Run("mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PoleDataManager.dll") + "\"");
        }

        public void Dispose()
        {
            // ToList takes a copy first, because disposing a form changes OpenForms during the
            // loop.
            foreach (Form form in Application.OpenForms.OfType<FormPoleData>().ToList())
                form.Dispose();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static string PoleNumber()
        {
            // Takes the first element in the model, which is the pole, and reads it through the
            // COM property handler; it returns null when Number cannot be selected.
            long id = (long)Session.Instance.GetActiveDgnModel().GetElements().First().ElementId;
            var app = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            var handler = app.CreatePropertyHandler(app.ActiveModelReference.GetElementByID(ref id));
            return handler.SelectByAccessString("Number") ? (string)handler.GetValue() : null;
        }

        /// <summary>The key-in lists the model's poles; an edited pole number is pushed back to its element (Process Light
        /// Poles); the light pole report is written to the chosen workbook.</summary>
        [Fact]
        public void DialogListsPolesPushesEditsAndWritesTheReport()
        {
            Ustation.Ustation.Run("PoleDataManager Dialog");
            FormPoleData form = Application.OpenForms.OfType<FormPoleData>().Single();
            // The grid's DataSource list is the one the handlers work on, so changes to its
            // objects are what Process Light Poles writes back.
            List<LightPoleDataObject> poles = (List<LightPoleDataObject>)form.dataGridViewLightPoleData.DataSource;
            LightPoleDataObject pole = Assert.Single(poles);
            Assert.Equal("LP-1", pole.poleNumber);
            Assert.Equal("C2", pole.circuitNumber);
            Assert.Equal(100, pole.easting, 6);

            pole.poleNumber = "LP-9";
            // Calls the private click handler by name, with no UI click.
            ModalDriver.Call(form, "buttonProcessLightPoles_Click", null, EventArgs.Empty);
            Assert.Equal("LP-9", PoleNumber());

            string report = Path.Combine(dir, "poles.xlsx");
            // The file dialog is answered with the report path and any message box with No;
            // exactly one message, starting "Report Created", is expected.
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => report).OnMessageBox(m => DialogResult.No))
            {
                ModalDriver.Call(form, "buttonCreateLightPoleReport_Click", null, EventArgs.Empty);
                Assert.StartsWith("Report Created", Assert.Single(driver.Messages));
            }
            using (XLWorkbook workbook = new XLWorkbook(report))
                Assert.Contains(workbook.Worksheets.SelectMany(s => s.CellsUsed()), c => c.GetString() == "LP-9");
            form.Close();
        }

        /// <summary>A pole whose element is gone when Process Light Poles writes it back is reported, not passed over.</summary>
        [Fact]
        public void ProcessLightPoles_ReportsAPoleItCannotWrite()
        {
            Ustation.Ustation.Run("PoleDataManager Dialog");
            FormPoleData form = Application.OpenForms.OfType<FormPoleData>().Single();
            // The element is deleted after the grid has loaded, so the listed pole no longer has
            // an element to write to.
            Session.Instance.GetActiveDgnModel().GetElements().Single().DeleteFromModel();
            using (ModalDriver driver = new ModalDriver().OnMessageBox(m => DialogResult.OK))
            {
                ModalDriver.Call(form, "buttonProcessLightPoles_Click", null, EventArgs.Empty);
                Assert.Single(driver.Messages);
            }
            form.Dispose();
        }

        /// <summary>Renumber (its dialog answered) numbers the selected poles from the start with the prefix; Label Light
        /// Poles places a text of the number at the pole; closing with unsaved changes asks, and Yes writes them back.</summary>
        [Fact]
        public void RenumberLabelAndSaveWhenClosing()
        {
            Ustation.Ustation.Run("PoleDataManager Dialog");
            FormPoleData form = Application.OpenForms.OfType<FormPoleData>().Single();
            List<LightPoleDataObject> poles = (List<LightPoleDataObject>)form.dataGridViewLightPoleData.DataSource;
            form.dataGridViewLightPoleData.Rows[0].Selected = true;
            // BeginInvoke defers the field edits until the renumber form's modal loop is running.
            // With start 5, increment 2 and prefix P-, the one selected pole becomes P-5.
            using (ModalDriver driver = new ModalDriver().On<FormPoleRenumber>(f => f.BeginInvoke(new Action(() =>
            {
                f.textBoxStartNumber.Text = "5";
                f.textBoxIncrement.Text = "2";
                f.textBoxPoleNumberPrefix.Text = "P-";
                ModalDriver.Field<Button>(f, "buttonOK").PerformClick();
            }))).OnMessageBox(m => DialogResult.Yes))
            {
                ModalDriver.Call(form, "renumberLightPolesToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.Equal("P-5", poles[0].poleNumber);
                // Renumbering changes only the list; the element keeps LP-1 until the changes are
                // saved.
                Assert.Equal("LP-1", PoleNumber());

                ModalDriver.Call(form, "buttonLabelLightPoles_Click", null, EventArgs.Empty);
                var texts = Session.Instance.GetActiveDgnModel().GetElements().OfType<TextElement>().ToList();
                Assert.Single(texts);

                form.Close();
                // Closing with unsaved changes raises one prompt, and the Yes answer writes them
                // back, which the check below confirms as P-5.
                Assert.StartsWith("You have unsaved light pole", Assert.Single(driver.Messages));
            }
            Assert.Equal("P-5", PoleNumber());
        }

        /// <summary>Bulk edit: Select All then Select None clears the boxes; the ticked fields alone are committed to the
        /// selected poles.</summary>
        [Fact]
        public void BulkEditCommitsTheTickedFields()
        {
            Ustation.Ustation.Run("PoleDataManager Dialog");
            FormPoleData form = Application.OpenForms.OfType<FormPoleData>().Single();
            LightPoleDataObject pole = ((List<LightPoleDataObject>)form.dataGridViewLightPoleData.DataSource).Single();
            form.dataGridViewLightPoleData.Rows[0].Selected = true;
            using (new ModalDriver().On<FormBulkLightPole>(f => f.BeginInvoke(new Action(() =>
            {
                ModalDriver.Field<Button>(f, "buttonSelectAll").PerformClick();
                ModalDriver.Field<Button>(f, "buttonSelectNone").PerformClick();
                // Only the luminaire angle box ends up ticked after Select None, so the C9 typed
                // for the circuit number is not committed and the pole keeps C2.
                ModalDriver.Field<CheckBox>(f, "checkBoxLuminaireAngle").Checked = true;
                ModalDriver.Field<TextBox>(f, "textBoxLuminaireAngle").Text = "45";
                ModalDriver.Field<TextBox>(f, "textBoxCircuitNumber").Text = "C9";
                ModalDriver.Field<Button>(f, "buttonCommit").PerformClick();
            }))))
                ModalDriver.Call(form, "updatePropertiesToolStripMenuItem_Click", null, EventArgs.Empty);
            Assert.Equal("45", pole.luminaireAngle);
            Assert.Equal("C2", pole.circuitNumber);
            form.Dispose();
        }
    }
}
