/*
 * Loads the pay item editor add-in into the MicroStation host and types its Launch key-in. A
 * ModalDriver catches the modal editor form, reads its fields once loading is finished, and closes
 * it. Each test writes a two-item catalog under AssetManager and a one-item project list under
 * _Meta_Info in a new temp folder. One test points host variables at these folders and the other
 * leaves them undefined; each then checks which catalog path, project file and units the editor
 * ended up with.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using PayItemEditor;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PayItemEditorCE.Tests
{
    /// <summary>The in-process launcher key-in typed into ustation.exe's dispatch; the editor it opens modally is closed by the test.</summary>
    public class LaunchTests : IDisposable
    {
        /// <summary>
        /// Ends in a slash so the fallback catalog path can be checked by plain concatenation.
        /// </summary>
        private static readonly string Organization = Path.Combine(Path.GetTempPath(), "piece-org-" + Guid.NewGuid().ToString("N")) + "/";
        /// <summary>
        /// Also ends in a slash, so dir + "AssetManager" and dir + "_Meta_Info..." form valid paths
        /// for the defines and the expected values.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "piece-" + Guid.NewGuid().ToString("N")) + "/";
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PayItemEditorCE.dll");

        /// <summary>
        /// Runs once before the first test; the editor builds its default catalog path from this
        /// machine-wide value.
        /// </summary>
        static LaunchTests()
        {
            // The organisation folder of the default catalog path, read once from the registry.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN_CONNECT_2026"))
                key.SetValue("PELTELIN_ORGANIZATION_2026", Organization);
        }

        public LaunchTests()
        {
            Directory.CreateDirectory(Path.Combine(dir, "AssetManager"));
            Directory.CreateDirectory(Path.Combine(dir, "_Meta_Info"));
            // Two items with units EA and LF; these fill the units list the first test expects.
            File.WriteAllText(Path.Combine(dir, "AssetManager", "AECMERGE.XML"), "<PayItemReference>" +
                PayItem("0425  1541", "INLETS", "EA", "Count") + PayItem("0430175118", "PIPE CULV", "LF", "Length") + "</PayItemReference>");
            // A single project item, which is the only id the grid should show.
            File.WriteAllText(Path.Combine(dir, "_Meta_Info", "ProjectSpecificPayItems.xml"), "<PayItemReference>" +
                PayItem("0999  1  1", "PROJECT SHELTER", "EA", "Count") + "</PayItemReference>");
            // Reset clears variables defined by an earlier test before the add-in is loaded again.
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Every other element is written empty, so only id, description, units and compute method
        /// carry data.
        /// </summary>
        private static string PayItem(string id, string description, string units, string method)
        {
            return "<PayItem><PayItemID><ID>" + id + "</ID><Type/></PayItemID><GroupId>0400</GroupId><SpecBookVersion/>" +
                   "<PayItemDescription>" + description + "</PayItemDescription><UnitOfMeasure units=\"" + units + "\"/>" +
                   "<ComputeMethod>" + method + "</ComputeMethod><ComputeMethod3D/><ComputeMethodDescription>" + method +
                   "</ComputeMethodDescription><Adhocs/></PayItem>";
        }

        private static string CatalogPath()
        {
            // The path is a private static field, so it holds the value from the most recent
            // Launch.
            return (string)typeof(PayItemEditorForm).GetField("AecMergeFilePath", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
        }

        /// <summary>Types the key-in; returns the editor's project file, grid ids and units, and the message boxes it showed.</summary>
        private static (string project, string[] ids, string[] units, List<string> messages) Launch()
        {
            string project = null;
            string[] ids = null, units = null;
            // The editor is read once its Load (and any message box it shows) is over.
            using (ModalDriver driver = new ModalDriver().On<PayItemEditorForm>(f => f.BeginInvoke(new Action(() =>
            {
                project = ModalDriver.Field<string>(f, "ProjectSpecificPayItemsFilePath");
                ids = ModalDriver.Field<DataGridView>(f, "dataGridViewPayItems").Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[0].Value).ToArray();
                units = ModalDriver.Field<ComboBox>(f, "comboBoxUnitOfMeasure").Items.Cast<string>().ToArray();
                // Closing the form ends its modal loop, which lets the key-in return.
                f.Close();
            }))))
            {
                string output = Ustation.Ustation.Run("PayItemEditorCE Launch");
                Assert.DoesNotContain("Key-in failed", output);
                // Exactly one editor must open; a modally shown form is not disposed by Close, so
                // it is disposed here.
                Assert.Single(driver.Forms);
                driver.Forms[0].Dispose();
                return (project, ids, units, driver.Messages);
            }
        }

        [Fact]
        public void LaunchKeyin_OpensTheEditorOnTheAssetManagerCatalogAndTheWorksetsProjectList()
        {
            // Both variables point into the temp folder, so the catalog and the project list come
            // from there.
            Ustation.Ustation.Run("define PELTELIN_ASSETMANAGER " + dir + "AssetManager", "define _USTN_WORKSETROOT " + dir);

            var shown = Launch();

            Assert.Equal(Path.Combine(dir + "AssetManager", "AECMERGE.XML"), CatalogPath());
            Assert.Equal(dir + "_Meta_Info\\ProjectSpecificPayItems.xml", shown.project);
            Assert.Equal(new[] { "0999  1  1" }, shown.ids);
            // Units come from the catalog in order, with no duplicates in this data.
            Assert.Equal(new[] { "EA", "LF" }, shown.units);
            Assert.Empty(shown.messages);
        }

        [Fact]
        public void LaunchKeyin_WithoutTheVariablesUsesTheOrganisationCatalogAndNoWorkset()
        {
            var shown = Launch();

            // With no variables defined, the catalog falls back to the organisation folder and the
            // project path stays relative, so no project ids load and the units fail with a single
            // message.
            Assert.Equal(Organization + "PELTELIN\\Asset Manager\\AECMERGE.xml", CatalogPath());
            Assert.Equal("_Meta_Info\\ProjectSpecificPayItems.xml", shown.project);
            Assert.Empty(shown.ids);
            Assert.StartsWith("Unable to load Units of Measure from " + Organization, Assert.Single(shown.messages));
        }
    }
}
