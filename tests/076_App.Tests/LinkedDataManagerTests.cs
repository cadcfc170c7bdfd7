using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Bentley.Host;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LinkedDataManager.Tests
{
    /// <summary>
    /// The Linked Data Manager loaded through ustation.exe's "mdl load" on a plan file in a project folder (one with
    /// _meta_info) made for each test; the main form's toolbar and grid menu start the jobs, the link dialog is answered
    /// through its own controls and "point absolute" places the graphics.
    /// </summary>
    public class LinkedDataManagerTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "ldm-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.LDM.dll");
        private static Type ApplicationType => Type.GetType("App.Application, Peltelin.LDM", true);
        private string Plan => Path.Combine(dir, "plan.dgn");
        private string Notes => Path.Combine(dir, "docs", "notes.txt");

        public LinkedDataManagerTests()
        {
            Directory.CreateDirectory(Path.Combine(dir, "_meta_info"));
            Directory.CreateDirectory(Path.Combine(dir, "docs"));
            File.WriteAllLines(Notes, new[] { "GENERAL NOTES", "1. Line one", "2. Line two" });
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Plan + "\"", "define _PELTELINFile \"" + Plan + "\"");
        }

        public void Dispose()
        {
            foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                if (form.GetType().Assembly.GetName().Name == "Peltelin.LDM")
                    form.Dispose();
            ApplicationType.GetField("MainForm", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, null);
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static Form MainForm => (Form)ApplicationType.GetField("MainForm", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);

        private static DataGridView Grid => ModalDriver.Field<DataGridView>(MainForm, "dataGridView1");

        private static string Start(string arguments = "- DIALOG")
        {
            string output = Ustation.Ustation.Run("mdl load \"" + AddIn + "\" " + arguments);
            System.Windows.Forms.Application.DoEvents();
            return output;
        }

        private static void Click(string button)
        {
            ModalDriver.Field<ToolStripButton>(MainForm, button).PerformClick();
        }

        private static List<ElementData> Elements(string type)
        {
            return HostRuntime.ActiveModel.Elements.Where(e => e.Type == type).ToList();
        }

        /// <summary>Fills the link dialog (source file, description) and presses OK.</summary>
        private static Action<Form> Link(string source, string description)
        {
            return form =>
            {
                ModalDriver.Field<ComboBox>(form, "cboSourcePath").Text = source;
                ModalDriver.Field<TextBox>(form, "txtDescription").Text = description;
                ModalDriver.Field<Button>(form, "btnOK").PerformClick();
            };
        }

        /// <summary>New Link through the toolbar with the dialog answered, then a data point placing the graphics.</summary>
        private List<string> NewLink(string source, string description, string point = "10,20")
        {
            using (ModalDriver driver = new ModalDriver().On<Form>(f => { if (f.Name == "LinkInfoForm") Link(source, description)(f); }))
            {
                Click("btnNewLink");
                Ustation.Ustation.Run("point absolute " + point);
                System.Windows.Forms.Application.DoEvents();
                return driver.Messages;
            }
        }

        private static void Select(int row)
        {
            Grid.ClearSelection();
            Grid.CurrentCell = Grid.Rows[row].Cells["Description"];
            Grid.Rows[row].Selected = true;
        }

        [Fact]
        public void Start_WithDialogShowsTheManagerWithTheLinksOfTheModel()
        {
            Start();
            Assert.True(MainForm.Visible);
            Assert.Empty(MainForm.Controls.Find("dataGridView1", true).Cast<DataGridView>().Single().Rows.Cast<DataGridViewRow>());
        }
    
        [Fact]
        public void NewLink_TextFilePlacesItsLinesAsALinkedCellAndListsTheLink()
        {
            Start();

            List<string> messages = NewLink(@".\docs\notes.txt", "Notes");

            Assert.Empty(messages);
            ElementData cell = Assert.Single(Elements("Cell"));
            Assert.Equal("PELTELIN.LDM.Text", cell.Values["name"]);
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.Equal(10, cell.Points[0].X / uor, 6);
            Assert.Equal(20, cell.Points[0].Y / uor, 6);
            Assert.Contains(@".\docs\notes.txt", cell.Values["xdata:PELTELIN.LDM"]);
            DataGridViewRow row = Assert.Single(Grid.Rows.Cast<DataGridViewRow>());
            Assert.Equal("Notes", row.Cells["Description"].Value);
            Assert.Equal("TXT", row.Cells["Type"].Value);
            Assert.Equal(cell.Id, (long)row.Cells["ID"].Value);
        }
}
}
