/*
 * Types BridgeReportLauncher's Launch and Version key-ins into the scripted host after the
 * constructor has made bridge.dgn with two lines and loaded the add-in dll from the test output
 * folder. The Launch tests define the workset root, or leave it undefined, then check the key-in
 * output and any exported csv. They also check that MS_REPORT_OUTPUT is back at $(_DGNDIR)
 * afterwards, on success and on each path where nothing is exported.
 */
using System;
using System.IO;
using Bentley.DgnPlatformNET;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BridgeReportLauncher.Tests
{
    /// <summary>The add-in's key-ins typed into ustation.exe's dispatch on a design file made for each test.</summary>
    public class LaunchTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "bridgereport-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The constructor loads this dll, and Version reads its assembly version from the same
        /// file.
        /// </summary>
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BridgeReportLauncher.dll");

        public LaunchTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "bridge.dgn") + "\"", "place line 0,0 10,0", "place line 0,5 10,5",
                "mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        [Fact]
        public void Launch_ExportsTheReportIntoTheWorksetStructuresFolderThenResetsTheOutput()
        {
            // The trailing separator matters because the expected message at the second test joins
            // root and "Calculations" with no separator between them.
            string root = Path.Combine(dir, "workset") + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(root + "Calculations");

            // The define and the launch go in one Run, so the returned output covers both.
            string output = Ustation.Ustation.Run("define _USTN_WORKSETROOT \"" + root + "\"", "BridgeReportLauncher Launch Deck Quantities");

            // Only Calculations exists beforehand, so the Structures folder has to be made by the
            // add-in, and the file is named after the whole report name "Deck Quantities".
            string report = Path.Combine(root, "Calculations", "Structures", "Deck Quantities.csv");
            Assert.Contains("> reports export \"Deck Quantities\"", output);
            Assert.True(File.Exists(report), output);
            Assert.Equal(3, File.ReadAllLines(report).Length);
            // Every Launch test ends on this check, so the output variable is reset whether or not
            // the export happened.
            Assert.Equal("$(_DGNDIR)", ConfigurationManager.GetVariable("MS_REPORT_OUTPUT"));
        }

        [Fact]
        public void Launch_WithoutCalculationsFolder_CreatesNoStructuresFolderAndExportsNowhere()
        {
            string root = Path.Combine(dir, "workset") + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(root);

            string output = Ustation.Ustation.Run("define _USTN_WORKSETROOT \"" + root + "\"", "BridgeReportLauncher Launch Deck");

            // The add-in reports the missing folder instead of creating it.
            Assert.False(Directory.Exists(root + "Calculations"));
            Assert.Contains("Report Deck not exported: output folder '" + root + "Calculations' not found", output);
            Assert.Equal("$(_DGNDIR)", ConfigurationManager.GetVariable("MS_REPORT_OUTPUT"));
        }

        [Fact]
        public void Launch_WithoutWorksetRoot_ExportsWithAnEmptyOutputFolder()
        {
            string output = Ustation.Ustation.Run("BridgeReportLauncher Launch Deck");

            // With no workset root defined, the output folder expands to an empty string, shown as
            // ''.
            Assert.Contains("Report Deck not exported: output folder '' not found", output);
            Assert.Equal("$(_DGNDIR)", ConfigurationManager.GetVariable("MS_REPORT_OUTPUT"));
        }

        [Fact]
        public void Version_ShowsTheAddInAssemblyVersion()
        {
            // The driver captures the message box text, so nothing waits on a click.
            using (ModalDriver driver = new ModalDriver())
            {
                Ustation.Ustation.Run("BridgeReportLauncher Version");
                // GetAssemblyName reads the version from the dll's metadata, so the expectation
                // follows whatever version the build stamps.
                string version = System.Reflection.AssemblyName.GetAssemblyName(AddIn).Version.ToString();
                Assert.Equal(new[] { "Version: " + version }, driver.Messages);
            }
        }
    }
}
