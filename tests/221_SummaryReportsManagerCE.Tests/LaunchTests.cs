/*
 * Checks the in-process launcher. Each test loads the add-in into a freshly reset session, types
 * the launch key-in and records what the modal manager window shows before closing it. The
 * window's workset root and definitions file come from the two variables a test defines, or are
 * empty when none are defined.
 */
using System;
using System.IO;
using System.Linq;
using SummaryReportsManager;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SummaryReportsManagerCE.Tests
{
    /// <summary>The in-process launcher key-in typed into ustation.exe's dispatch; the manager window it opens is closed by the test.</summary>
    public class LaunchTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "srmce-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SummaryReportsManagerCE.dll");

        public LaunchTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            // Loaded in the constructor so every test starts with the add-in present and no
            // variables defined.
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Types the key-in and returns what the modal window showed (workset root, definitions file, report names).</summary>
        private static string[] Launch()
        {
            // Stays null if the handler never runs.
            string[] shown = null;
            using (ModalDriver driver = new ModalDriver().On<SummaryReportsManagerForm>(f =>
            {
                shown = new[] { f.WorksetRoot, f.DefinitionsFile }
                    .Concat(f.listViewReports.Items.Cast<System.Windows.Forms.ListViewItem>().Select(i => i.Text)).ToArray();
                // Closing the window ends its modal loop so the key-in can finish.
                f.Close();
            }))
            {
                string output = Ustation.Ustation.Run("SummaryReportsManagerCE Launch");
                Assert.DoesNotContain("Key-in failed", output);
                // Exactly one manager window must have opened. The recorded form is disposed here
                // because a closed modal form is not disposed.
                Assert.Single(driver.Forms);
                driver.Forms[0].Dispose();
            }
            return shown;
        }

        [Fact]
        public void LaunchKeyin_OpensTheManagerOnTheAssetManagerDefinitionsAndWorksetRoot()
        {
            string assets = Path.Combine(dir, "AssetManager");
            Directory.CreateDirectory(assets);
            File.WriteAllText(Path.Combine(assets, "SummaryReportDefinitions.xml"),
                "<SummaryReports><SummaryReport reportName=\"Drainage\" sortOrder=\"1\"><PayItems groupId=\"DR\"/>" +
                "<ReportColumns startRow=\"4\" endRow=\"60\"/></SummaryReport></SummaryReports>");
            // The expected array shows that the definitions path is the first variable's folder
            // plus the fixed file name.
            Ustation.Ustation.Run("define PELTELIN_ASSETMANAGER " + assets, "define _USTN_WORKSETROOT " + dir);

            Assert.Equal(new[] { dir, Path.Combine(assets, "SummaryReportDefinitions.xml"), "Drainage" }, Launch());
        }

        [Fact]
        public void LaunchKeyin_WithoutTheVariablesOpensTheManagerOnEmptyPaths()
        {
            // With neither variable defined both paths are empty, and there is no third entry, so
            // no reports are listed.
            Assert.Equal(new[] { "", "" }, Launch());
        }
    }
}
