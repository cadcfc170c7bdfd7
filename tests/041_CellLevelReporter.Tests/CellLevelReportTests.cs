/*
 * Tests the CellLevelReporter add-in inside the Ustation host. The static Install class copies the
 * add-in's build output once into a temporary root and writes a standards lookup there. Each
 * test's constructor resets the host, builds two cell libraries and an active design with host
 * key-ins, points MS_CELLLIST at the cells folder and loads the add-in. The tests then type the
 * CreateReport key-in and read the CSV files written beside the active design. Dispose resets the
 * host and deletes the per-test folder, while the install root is removed only when the process
 * exits.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CellLevelReporter.Tests
{
    /// <summary>
    /// The add-in installed as the tools are: its DLLs in <root>\apps\celllevelreporter, the standards lookup (levels
    /// ROAD and CURB) in <root>\standardsdata, where the standards library looks for it. Installed once, as a loaded
    /// assembly stays where it was loaded from.
    /// </summary>
    internal static class Install
    {
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "celllevelreporter-" + Guid.NewGuid().ToString("N"));
        public static readonly string AddIn;

        static Install()
        {
            // Five levels up from the test output folder, then down into the add-in project's
            // Debug net48 output.
            string build = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "041_CellLevelReporter", "src", "bin", "Debug", "net48"));
            string apps = Path.Combine(Root, "apps", "celllevelreporter");
            string standards = Path.Combine(Root, "standardsdata");
            Directory.CreateDirectory(apps);
            Directory.CreateDirectory(standards);
            // Every DLL except Bentley.Host.dll is copied, so the add-in folder holds no second
            // copy of that assembly.
            foreach (string dll in Directory.GetFiles(build, "*.dll").Where(f => Path.GetFileName(f) != "Bentley.Host.dll"))
                File.Copy(dll, Path.Combine(apps, Path.GetFileName(dll)));
            AddIn = Path.Combine(apps, "CellLevelReporter.dll");
            // ROAD is marked not inactive and CURB is marked inactive; SIGN is absent from the
            // lookup.
            File.WriteAllText(Path.Combine(standards, "CADDStandardsLookup.xml"),
                "<CADDStandardsLookup><Levels><Level LevelName=\"ROAD\"><Inactive>false</Inactive></Level>" +
                "<Level LevelName=\"CURB\"><Inactive>true</Inactive></Level></Levels></CADDStandardsLookup>");
            // The root is deleted at process exit rather than per test, because the loaded add-in
            // assembly stays in it.
            AppDomain.CurrentDomain.ProcessExit += (s, e) => Directory.Delete(Root, true);
        }
    }

    /// <summary>The CreateReport key-in typed into ustation.exe's dispatch, over cell libraries made for each test.</summary>
    public class CellLevelReportTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "celllevel-" + Guid.NewGuid().ToString("N"));

        public CellLevelReportTests()
        {
            // Marks.cel goes in the "more" subfolder, below the folder that the MS_CELLLIST
            // pattern names.
            Directory.CreateDirectory(Path.Combine(dir, "cells", "more"));
            // The host is reset before the libraries are built, so no design or definition from an
            // earlier test remains.
            Ustation.Ustation.Reset();
            // Cell library Signs: cell STOP (lines on ROAD and on the non-standard SIGN level), cell YIELD (text on CURB).
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "cells", "Signs.cel") + "\"",
                "level create ROAD", "level create SIGN", "level create CURB",
                "model create STOP", "active level ROAD", "place line 0,0 1,0", "place line 0,1 1,1", "active level SIGN", "place line 0,2 1,2",
                "model create YIELD", "active level CURB", "place text 0,0 \"Y\"", "file save",
                "file new \"" + Path.Combine(dir, "cells", "more", "Marks.cel") + "\"", "level create ROAD", "active level ROAD",
                "model create M1", "place arc 0,0 1 0 90", "file save",
                "file new \"" + Path.Combine(dir, "active.dgn") + "\"",
                "define MS_CELLLIST " + Path.Combine(dir, "cells") + "/*.cel",
                "mdl load \"" + Install.AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        [Fact]
        public void CreateReport_WritesALevelReportPerCellLibrary()
        {
            string output = Ustation.Ustation.Run("CellLevelReporter CreateReport");
            Assert.DoesNotContain("Key-in failed", output);

            // Blank lines are dropped. STOP's two ROAD lines give one row, so there is one row per
            // level per cell. SIGN is missing from the lookup and is NOT VALID, while CURB is
            // VALID even though it is marked inactive.
            Assert.Equal(new[]
            {
                "Cell Library , Cell Name , Level Name , Is Valid",
                "Signs , STOP , ROAD , VALID",
                "Signs , STOP , SIGN , NOT VALID",
                "Signs , YIELD , CURB , VALID",
            }, File.ReadAllLines(Path.Combine(dir, "SignsLevelReport.csv")).Where(l => l.Length > 0));
            // Marks.cel lies in cells/more, yet it still gets its own report, named after the
            // library with LevelReport.csv added.
            Assert.Equal(new[]
            {
                "Cell Library , Cell Name , Level Name , Is Valid",
                "Marks , M1 , ROAD , VALID",
            }, File.ReadAllLines(Path.Combine(dir, "MarksLevelReport.csv")).Where(l => l.Length > 0));
        }

        [Fact]
        public void CreateReport_WithoutCellList_WritesNothing()
        {
            // Defining the name with no value leaves no cell list; the key-in must still succeed
            // and write no CSV.
            Ustation.Ustation.Run("define MS_CELLLIST");
            string output = Ustation.Ustation.Run("CellLevelReporter CreateReport");
            Assert.DoesNotContain("Key-in failed", output);
            Assert.Empty(Directory.GetFiles(dir, "*.csv"));
        }
    }
}
