/*
 * Tests for the reprojection settings singleton: finding its schema by name, writing changed
 * defaults to the file a host variable names and reading them back, reading a missing file, and
 * editing values in the settings dialog. Each test swaps the host's output for a string writer and
 * restores it in Dispose, which also removes the settings variable and deletes the test's
 * temporary folder. Because xUnit makes a new instance for each test, every test gets its own
 * folder and its own swap and restore.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.GeoCoordinatesNET;
using Bentley.Host;
using Ustation;
using Xunit;

namespace Bentley.GeoCoordinatesNET.Tests
{
    // The settings singleton and the host's variables are shared: one test at a time.
    [Collection("reprojection settings")]
    public class ReprojectionSettingsTests : IDisposable
    {
        /// <summary>
        /// A fresh folder name per test instance, so files from one test never meet another's.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "027-" + Guid.NewGuid());
        /// <summary>
        /// Captured when the field is initialized, before the constructor replaces the host's
        /// output, so Dispose can put the real writer back.
        /// </summary>
        private readonly TextWriter saved = HostRuntime.Out;

        public ReprojectionSettingsTests()
        {
            Directory.CreateDirectory(folder);
            HostRuntime.Out = new StringWriter();
        }

        public void Dispose()
        {
            HostRuntime.Out = saved;
            // Removed so a later test cannot read or write through a path in the folder deleted on
            // the next line.
            HostRuntime.Variables.Remove("MS_GEOCOORDINATE_REPROJECTIONSETTINGS");
            Directory.Delete(folder, true);
        }

        private static ReprojectionSettingsECObjects Settings
        {
            get { return ReprojectionSettingsECObjects.Instance; }
        }

        [Fact]
        public void TheSettingsSchemaIsFoundByNameThroughTheRegisteredLocater()
        {
            // The settings register their locater when first used.
            IECSchema own = Settings.Schema;
            // The general lookup must hand back the very instance the settings hold, not an equal
            // copy, which is what the reference check below requires.
            IECSchema schema = Bentley.ECObjects.ECObjects.LocateSchema("GeoReprojectSettings", 1, 0, SchemaMatchType.Latest, null, null);

            Assert.Same(own, schema);
            // The settings' own locater answers only for its own schema name and gives null for
            // any other.
            Assert.Null(Settings.LocateSchema("OtherSchema", 1, 0, SchemaMatchType.Latest, null, null));
            IECClass settings = Settings.ECClass;
            // Counting the class's properties pins the schema at 12 of them.
            Assert.Equal(12, settings.Count());
            Assert.Equal("Stroke Tolerance", settings["StrokeTolerance"].DisplayLabel);
            Assert.Equal("boolean", settings["ReprojectElevation"].Type.Name);
        }

        [Fact]
        public void DefaultSettingsAreWrittenWhenChangedAndReadBackUpgraded()
        {
            string file = Path.Combine(folder, "reproject.settings");
            // The settings file is found through this variable; ReadSettings takes the variable's
            // name and the schema file's name.
            HostRuntime.Variables["MS_GEOCOORDINATE_REPROJECTIONSETTINGS"] = file;

            IECInstance changed = Settings.ECClass.CreateInstance();
            changed["StrokeTolerance"].DoubleValue = 0.25;
            changed["CellElements"].IntValue = 2;
            changed["ScaleText"].IntValue = 1;
            // The instance differs from the current default, so setting it writes the file the
            // variable names.
            Settings.SetDefaultReprojectionSettingsInstance(changed, true);

            Assert.True(File.Exists(file));
            // A fresh instance read from that file, not the one just set, so the checks below
            // prove a round trip.
            IECInstance read = Settings.ReadSettings("MS_GEOCOORDINATE_REPROJECTIONSETTINGS", "reprojectSettings.ecxml");
            Assert.Equal(0.25, read["StrokeTolerance"].DoubleValue);
            Assert.Equal(2, read["CellElements"].IntValue);
            Assert.Equal(1, read["ScaleText"].IntValue);
            // An older file without the elevation choice reads as "do not reproject elevation".
            Assert.False(read["ReprojectElevation"].IsNull);
            Assert.Equal(0, read["ReprojectElevation"].IntValue);

            // Settings equal to the default are no change: the file is not written again.
            File.Delete(file);
            IECInstance same = Settings.ECClass.CreateInstance();
            same["StrokeTolerance"].DoubleValue = 0.25;
            same["CellElements"].IntValue = 2;
            same["ScaleText"].IntValue = 1;
            // This instance holds the same three values as the stored default, so it counts as no
            // change.
            Settings.SetDefaultReprojectionSettingsInstance(same, true);
            Assert.False(File.Exists(file));
            // The earlier instance stays the default; the equal one is not stored in its place.
            Assert.Same(changed, Settings.GetDefaultReprojectionSettingsInstance());
        }

        [Fact]
        public void MissingSettingsFileReadsAsNone()
        {
            HostRuntime.Variables["MS_GEOCOORDINATE_REPROJECTIONSETTINGS"] = Path.Combine(folder, "none.settings");

            // A missing file yields null rather than an exception or a default instance.
            Assert.Null(Settings.ReadSettings("MS_GEOCOORDINATE_REPROJECTIONSETTINGS", "reprojectSettings.ecxml"));
        }

        [Fact]
        public void TheSettingsDialogShowsEachOptionAndTakesAnEdit()
        {
            IECInstance settings = Settings.ECClass.CreateInstance();
            settings["StrokeTolerance"].DoubleValue = 0.5;
            settings["StrokeArcs"].IntValue = 1;
            settings["RotateCells"].IntValue = 1;
            ECInstanceList list = new ECInstanceList { settings };
            ECInstanceListSet set = new ECInstanceListSet { list };
            string[][] rows = null;

            // ModalDriver reacts when the form is shown; BeginInvoke queues the edit so it runs
            // inside the dialog's modal loop, after the grid is filled.
            using (ReprojectionSettingsForm form = new ReprojectionSettingsForm(set, "ReprojectionSettings"))
            using (new ModalDriver().On<ReprojectionSettingsForm>(f => f.BeginInvoke(new Action(() =>
            {
                // The grid lives in the ECPropertyPane inside the panel held by the private field.
                DataGridView grid = ModalDriver.Field<ReprojectionSettingsPanel>(f, "m_reprojectionSettingsPanel").Controls.OfType<ECPropertyPane>().Single().Grid;
                // Rows are copied as label and display text before the edit, while the dialog is
                // still open.
                rows = grid.Rows.Cast<DataGridViewRow>().Select(r => new[] { (string)r.Cells[0].Value, (string)r.Cells[1].Value }).ToArray();
                DataGridViewRow arcs = grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "Stroke Arcs");
                arcs.Cells[1].Value = "If Large";
                // Calling the end-edit handler commits the new text into the instance, as leaving
                // the cell would.
                ModalDriver.Call(grid, "OnCellEndEdit", new DataGridViewCellEventArgs(1, arcs.Index));
                // The OK click ends the modal loop and gives ShowSettingsDialog its result.
                ModalDriver.Field<Button>(f, "m_okButton").PerformClick();
            }))))
            {
                Assert.Equal("Reprojection Settings", form.Text);
                Assert.Equal(DialogResult.OK, form.ShowSettingsDialog());
            }

            Assert.Equal(new[] { "Stroke Tolerance", "0.5" }, rows[0]);
            // The snapshot was taken before the edit, so a stored 1 shows as "Always".
            Assert.Contains(new[] { "Stroke Arcs", "Always" }, rows);
            Assert.Contains(new[] { "Rotate Cells", "Yes" }, rows);
            // After the edit, "If Large" is stored as 2.
            Assert.Equal(2, settings["StrokeArcs"].IntValue);
        }
    }
}
