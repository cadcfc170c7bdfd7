using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.SyncXS;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Bentley.SyncXS.Tests
{
    /// <summary>The cross-section sync key-in typed into ustation.exe's dispatch, on a design file with a source model of
    /// section graphics beside the active (target) model.</summary>
    public class SyncXSTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "syncxs-" + Guid.NewGuid().ToString("N"));

        public SyncXSTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "xs.dgn") + "\"", "level create XS_Proposed", "level create XS_Text",
                "model create Existing", "active level XS_Proposed", "place line 0,0 50,2", "active level XS_Text", "place text 10,10 \"10+00\"",
                "model active Default",
                "mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SyncXS.dll") + "\"");
        }

        public void Dispose()
        {
            foreach (Form form in Application.OpenForms.OfType<SyncXSForm>().ToList())
                form.Dispose();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static T Field<T>(Form form, string name)
        {
            return ModalDriver.Field<T>(form, name);
        }

        /// <summary>Start shows the form on the active model as target, the other model as source and the source's levels
        /// in use; Process needs a checked level, then asks the sections engine (native, not here: both discoveries
        /// report their error), copies nothing and writes its log beside the design file.</summary>
        [Fact]
        public void StartShowsModelsAndLevelsAndProcessReportsTheDiscovery()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                Ustation.Ustation.Run("SyncXS Start");
                SyncXSForm form = Application.OpenForms.OfType<SyncXSForm>().Single();
                Assert.Equal("Default", Field<Label>(form, "lblTargetModel").Text);
                Assert.Equal("Existing", Field<ComboBox>(form, "cboSourceModel").Text);
                CheckedListBox levels = Field<CheckedListBox>(form, "chlLevels");
                Assert.Equal(new[] { "XS_Proposed", "XS_Text" }, levels.Items.Cast<string>().OrderBy(n => n));

                for (int i = 0; i < levels.Items.Count; i++)
                    levels.SetItemChecked(i, false);
                ModalDriver.Call(form, "btnProcess_Click", null, EventArgs.Empty);
                Assert.Equal("Please check on at least one level to copy from the Source Model", driver.Messages.Last());

                levels.SetItemChecked(0, true);
                ModalDriver.Call(form, "btnProcess_Click", null, EventArgs.Empty);
                Assert.Contains("Error discovering cross sections in model Existing", driver.Messages);
                Assert.Contains("Error discovering cross sections in model Default", driver.Messages);
                Assert.StartsWith("0 Elements copied from 0 Sections", driver.Messages.Last());
            }
            string log = Directory.GetFiles(dir, "SyncXS_*.log").Single();
            Assert.Contains("Syncing Cross Sections from Existing to Default", File.ReadAllText(log));
        }
    }
}
