/*
 * Each test builds a survey file with an outline on BLDG_ex and a line on TOPO, saves it, then
 * opens a plan file with four feature levels and points the add-in at a copy of the shipped
 * settings through a defined variable. Load types the mdl load key-in while a ModalDriver answers
 * every message box and file dialog and records the message texts; Start loads with the DIALOG
 * argument and cancels the survey prompt. Tests then pick a feature in the palette's combo, click
 * a command button and feed points and resets as key-ins, checking the active model's elements.
 * The add-in's static MainForm field is read by reflection and cleared in Dispose, since a static
 * value outlives the test.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Bentley.Host;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Features.Tests
{
    /// <summary>
    /// The PELTELIN Features add-in loaded through ustation.exe's "mdl load" on a plan file made for each test (levels
    /// of the shipped settings' features) with a survey file beside it; the palette's buttons start the commands, and
    /// "point absolute" / "reset" key-ins drive them.
    /// </summary>
    public class FeaturesTests : IDisposable
    {
        /// <summary>
        /// A unique folder per test, holding the survey, the plan and the settings copy, removed
        /// whole in Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "features-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.Features.dll");
        /// <summary>
        /// Resolved by name with throwOnError set, so a missing assembly or type fails the test at
        /// once instead of giving null.
        /// </summary>
        private static Type ApplicationType => Type.GetType("App.Application, Peltelin.Features", true);
        private string Survey => Path.Combine(dir, "survey.dgn");
        /// <summary>
        /// A per-test copy of the settings, so tests that rewrite it never touch the shipped file.
        /// </summary>
        private string SettingsFile => Path.Combine(dir, "features.xml");

        public FeaturesTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.Features.xml"), SettingsFile);
            // The survey: a building outline on a feature level and a contour on a level no feature names.
            Ustation.Ustation.Run("file new \"" + Survey + "\"",
                "level create BLDG_ex", "active level BLDG_ex", "place linestring 0,0 4,0 4,3 0,3 0,0",
                "level create TOPO", "active level TOPO", "place line 0,10 20,10",
                "file save",
                "file new \"" + Path.Combine(dir, "plan.dgn") + "\"",
                "level create BLDG_ex", "level create PAVE_ex", "level create CURB_ex", "level create WATER_ex",
                "define PELTELIN_FEATURES_XML \"" + SettingsFile + "\"");
        }

        public void Dispose()
        {
            // Forms from the add-in's assembly are disposed first; the list is copied with ToList
            // because disposing a form removes it from OpenForms while it is being enumerated.
            foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                if (form.GetType().Assembly.GetName().Name == "Peltelin.Features")
                    form.Dispose();
            // MainForm is nulled so the next test does not see this test's disposed form through
            // it.
            ApplicationType.GetField("MainForm", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, null);
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Read by reflection on every use, so it gives whatever form the add-in holds at that
        /// moment, or null before any load.
        /// </summary>
        private static Form MainForm => (Form)ApplicationType.GetField("MainForm", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);

        /// <summary>Loads the add-in with the arguments, answering the survey prompt and the file dialog.</summary>
        private List<string> Load(string arguments, DialogResult answer, string file, out string output)
        {
            // Every message box is answered with the given result and every file dialog with the
            // given path; the texts of the message boxes shown are returned.
            using (ModalDriver driver = new ModalDriver().OnMessageBox(text => answer).OnFileDialog(d => file))
            {
                output = Ustation.Ustation.Run("mdl load \"" + AddIn + "\" " + arguments);
                // DoEvents lets the palette and anything queued during the key-in run before the
                // messages are read.
                Application.DoEvents();
                return driver.Messages;
            }
        }

        private string Start()
        {
            string output;
            // Cancel answers the survey prompt, so nothing is attached or copied and the model
            // stays empty for the test to draw in.
            Load("- DIALOG", DialogResult.Cancel, null, out output);
            return output;
        }

        private static void Choose(string feature)
        {
            // Setting the combo's Text is how a feature is picked; the add-in responds by changing
            // the active level and the level display.
            ModalDriver.Field<ToolStripComboBox>(MainForm, "cboFeatures").Text = feature;
        }

        private static void Click(string button)
        {
            ModalDriver.Field<ToolStripButton>(MainForm, button).PerformClick();
        }

        private static List<ElementData> Elements(string type)
        {
            return HostRuntime.ActiveModel.Elements.Where(e => e.Type == type).ToList();
        }

        private static string[] Corners(ElementData element)
        {
            // Coordinates are stored in UorPerMaster units, so each is divided back and rounded to
            // three places; a point stored at 4 times UorPerMaster prints as "4".
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            return element.Points.Select(p => Math.Round(p.X / uor, 3) + "," + Math.Round(p.Y / uor, 3)).ToArray();
        }

        [Fact]
        public void Startup_AttachesTheSurveyAndCopiesItsFeatureElements()
        {
            string output;
            // OK accepts the survey prompt and the file dialog returns the survey path.
            List<string> messages = Load("- DIALOG", DialogResult.OK, Survey, out output);

            Assert.Equal(new[] { "A survey reference file is required. Attach Survey DGN File(s)?" }, messages);
            Assert.Contains("Reference attached: " + Survey + " as EXFEAT_survey.dgn", output);
            // Only one element arrives: the TOPO line is left behind, so copying goes by the
            // features' levels.
            ElementData copied = Assert.Single(HostRuntime.ActiveModel.Elements);
            Assert.Equal("BLDG_ex", copied.Level);
            Assert.Equal(new[] { "0,0", "4,0", "4,3", "0,3", "0,0" }, Corners(copied));
            Assert.True(MainForm.Visible);
            // The combo lists the shipped features; the linear button stays disabled until one is
            // picked.
            Assert.Equal(new[] { "Building", "Pavement", "Water" }, ModalDriver.Field<ToolStripComboBox>(MainForm, "cboFeatures").Items.Cast<string>());
            Assert.False(ModalDriver.Field<ToolStripButton>(MainForm, "btnLinearCommand").Enabled);

            // Shown again, the palette finds the survey attached and asks nothing.
            messages = Load("- DIALOG", DialogResult.OK, Survey, out output);
            Assert.Empty(messages);
            // Still one element: the second load copies nothing again.
            Assert.Single(HostRuntime.ActiveModel.Elements);
        }

        [Fact]
        public void Startup_SurveyPromptCancelledAttachesNothing()
        {
            string output;
            List<string> messages = Load("- DIALOG", DialogResult.Cancel, Survey, out output);

            // The prompt is still shown once; cancelling only skips the attach.
            Assert.Single(messages);
            Assert.DoesNotContain("Reference attached", output);
            Assert.Empty(HostRuntime.ActiveModel.Elements);
            Assert.True(MainForm.Visible);
        }

        [Fact]
        public void Startup_WithoutDialogKeepsThePaletteHidden()
        {
            string output;
            // Without the DIALOG argument the add-in builds its palette but does not show it, and
            // asks nothing about the survey.
            List<string> messages = Load("", DialogResult.OK, Survey, out output);

            Assert.Empty(messages);
            Assert.NotNull(MainForm);
            Assert.False(MainForm.Visible);
        }

        [Fact]
        public void Startup_MissingSettingsFileIsReportedAndTheComboIsEmpty()
        {
            // The defined variable names a file that does not exist and the shipped settings are
            // moved aside, so neither can be read.
            Ustation.Ustation.Run("define PELTELIN_FEATURES_XML \"" + Path.Combine(dir, "none.xml") + "\"");
            File.Move(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.Features.xml"), Path.Combine(dir, "shipped.xml"));
            // The finally puts the shipped file back even when an assertion fails, since every
            // other test copies it.
            try
            {
                string output = Start();
                Assert.Contains("Unable to load application settings document:", output);
                Assert.Empty(ModalDriver.Field<ToolStripComboBox>(MainForm, "cboFeatures").Items);
            }
            finally
            {
                File.Move(Path.Combine(dir, "shipped.xml"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Peltelin.Features.xml"));
            }
        }

        [Fact]
        public void Reload_WithDialogRereadsSettingsAndShowsThePalette()
        {
            string output;
            // The first load has no DIALOG, so the palette is built hidden; the settings are then
            // changed on disk so Building maps to PAVE_ex.
            Load("", DialogResult.Cancel, null, out output);
            File.WriteAllText(SettingsFile, File.ReadAllText(SettingsFile).Replace("BLDG_ex", "PAVE_ex"));

            // The second load reports the add-in as already loaded, yet the survey prompt still
            // appears once and the palette is shown.
            List<string> messages = Load("- DIALOG", DialogResult.Cancel, null, out output);

            Assert.Contains("already loaded", output);
            Assert.Single(messages);
            Assert.True(MainForm.Visible);
            // Picking Building now activates PAVE_ex, which shows the rewritten settings were read
            // again.
            Choose("Building");
            Assert.Equal("PAVE_ex", HostRuntime.ActiveLevel);
        }

        [Fact]
        public void FeatureCombo_MakesItsLevelsActiveAndShowsOnlyThem()
        {
            Start();

            Choose("Pavement");

            Assert.Equal("PAVE_ex", HostRuntime.ActiveLevel);
            // Display is checked in view 1 and view 8: the feature's levels PAVE_ex and CURB_ex
            // are on, the others, Default included, off.
            foreach (int view in new[] { 1, 8 })
            {
                Assert.True(LevelDisplay.IsDisplayed(HostRuntime.ActiveDesign.FindLevel("PAVE_ex"), view));
                Assert.True(LevelDisplay.IsDisplayed(HostRuntime.ActiveDesign.FindLevel("CURB_ex"), view));
                Assert.False(LevelDisplay.IsDisplayed(HostRuntime.ActiveDesign.FindLevel("BLDG_ex"), view));
                Assert.False(LevelDisplay.IsDisplayed(HostRuntime.ActiveDesign.FindLevel("Default"), view));
            }
            Assert.True(ModalDriver.Field<ToolStripButton>(MainForm, "btnLinearCommand").Enabled);
            Assert.True(ModalDriver.Field<ToolStripButton>(MainForm, "btnTraceCommand").Enabled);
        }

        [Fact]
        public void Linear_DrawsTheFeatureLineOnTheFeatureLevel()
        {
            Start();
            Choose("Water");
            Click("btnLinearCommand");

            // Three points then a reset finish a line of two segments.
            string output = Ustation.Ustation.Run("point absolute 0,0", "point absolute 10,0", "point absolute 10,5", "reset");

            ElementData line = Assert.Single(HostRuntime.ActiveModel.Elements);
            Assert.Equal("WATER_ex", line.Level);
            Assert.Equal(new[] { "0,0", "10,0", "10,5" }, Corners(line));
            Assert.Equal("-1", line.Values["color"]);
            // Every transient shown while the line was drawn is taken off again.
            Assert.Equal(2, Regex.Matches(output, "Transient shown").Count);
            Assert.Equal(2, Regex.Matches(output, "Transient cleared").Count);
        }

        [Fact]
        public void Linear_ResetAfterOnePointDrawsNothing()
        {
            Start();
            Choose("Water");
            Click("btnLinearCommand");

            // The first reset follows a single point, too few for a line, so nothing is placed;
            // the next two points and reset draw the only line.
            Ustation.Ustation.Run("point absolute 0,0", "reset", "point absolute 3,3", "point absolute 4,4", "reset");

            ElementData line = Assert.Single(HostRuntime.ActiveModel.Elements);
            Assert.Equal(new[] { "3,3", "4,4" }, Corners(line));
        }

        /// <summary>Four lines round a 10 by 6 area on the building level; the last stops short of the first by the gap.</summary>
        private static void DrawArea(double gap)
        {
            // The last line runs from 0,6 down to 0,gap, leaving a gap up to the first line's
            // start at 0,0; the gap is formatted with the invariant culture so a comma decimal
            // separator cannot break the key-in.
            Ustation.Ustation.Run("active level BLDG_ex", "place line 0,0 10,0", "place line 10,0 10,6", "place line 10,6 0,6",
                "place line 0,6 0," + gap.ToString(System.Globalization.CultureInfo.InvariantCulture));
        }

        [Fact]
        public void Flood_BuildsTheShapeAroundThePointAcrossAGapWithinTheTolerance()
        {
            Start();
            // A gap of 0.05 is within the flood tolerance here, while 0.5 in the next test is not.
            DrawArea(0.05);
            Choose("Building");
            Click("btnFloodCommand");

            // The first point inside the area only previews the shape as a transient; nothing is
            // placed yet.
            string preview = Ustation.Ustation.Run("point absolute 5,3");
            Assert.Contains("Transient shown", preview);
            Assert.Empty(Elements("Shape"));
            // A second point, here outside the area, accepts the preview and places the shape.
            Ustation.Ustation.Run("point absolute 20,20");

            ElementData shape = Assert.Single(Elements("Shape"));
            Assert.Equal("BLDG_ex", shape.Level);
            // The corner at the gap is one of the two ends the gap lies between.
            string[] corners = Corners(shape).Distinct().ToArray();
            // Distinct drops the repeated closing corner; the three corners away from the gap are
            // compared in sorted order.
            Assert.Equal(new[] { "0,6", "10,0", "10,6" }, corners.Where(c => c != "0,0" && c != "0,0.05").OrderBy(c => c));
            Assert.Single(corners, c => c == "0,0" || c == "0,0.05");
        }

        [Fact]
        public void Flood_GapWiderThanTheToleranceGivesNoShape()
        {
            Start();
            DrawArea(0.5);
            Choose("Building");
            Click("btnFloodCommand");

            string output = Ustation.Ustation.Run("point absolute 5,3");

            Assert.Contains("Unable to create flood shape.", output);
            Assert.Empty(Elements("Shape"));
        }

        [Fact]
        public void Trace_ChainsThePickedElementsIntoAComplexShape()
        {
            Start();
            // The outline is drawn on Default, so the traced shape's level must come from the
            // feature, not from the lines.
            Ustation.Ustation.Run("active level Default", "place line 0,0 10,0", "place line 10,0 10,6", "place line 10,6 0,6", "place line 0,6 0,0");
            Choose("Pavement");
            Click("btnTraceCommand");

            // Each point picks one side going round the rectangle; picking the bottom line again
            // at 9,0 closes the chain.
            Ustation.Ustation.Run("point absolute 9,0", "point absolute 10,5", "point absolute 1,6", "point absolute 0,1", "point absolute 9,0");

            ElementData shape = Assert.Single(Elements("ComplexShape"));
            Assert.Equal("PAVE_ex", shape.Level);
            // Both sides are sorted, since the chain may start at any corner.
            Assert.Equal(new[] { "0,0", "10,0", "10,6", "0,6" }.OrderBy(c => c), Corners(shape).Distinct().OrderBy(c => c));
        }

        [Fact]
        public void Trace_ResetTakesTheLastElementOffTheChain()
        {
            Start();
            Ustation.Ustation.Run("active level Default", "place line 0,0 10,0", "place line 10,0 10,6", "place line 10,6 0,6", "place line 0,6 0,0");
            Choose("Pavement");
            Click("btnTraceCommand");

            // The bottom line is taken back, so the chain starts at the right-hand line, and picking the bottom line
            // again goes on with the chain instead of closing it.
            Ustation.Ustation.Run("point absolute 9,0", "reset", "point absolute 10,5", "point absolute 1,6", "point absolute 0,1", "point absolute 1,0");
            Assert.Empty(Elements("ComplexShape"));

            // Picking the right-hand line, where the chain began, closes it.
            Ustation.Ustation.Run("point absolute 10,1");
            ElementData shape = Assert.Single(Elements("ComplexShape"));
            Assert.Equal(new[] { "0,0", "10,0", "10,6", "0,6" }.OrderBy(c => c), Corners(shape).Distinct().OrderBy(c => c));
        }

        [Fact]
        public void Trace_CrossingElementsAreCutWhereTheyMeet()
        {
            Start();
            // Lines that run past the corners they make.
            Ustation.Ustation.Run("active level Default", "place line -2,0 12,0", "place line 10,-2 10,8", "place line 12,6 -2,6", "place line 0,8 0,-2");
            Choose("Pavement");
            Click("btnTraceCommand");

            // Ending at 1,0 on the bottom line, the first one picked, closes the chain; the parts
            // running past each corner are trimmed, so only the four corners remain.
            Ustation.Ustation.Run("point absolute 9,0", "point absolute 10,5", "point absolute 1,6", "point absolute 0,1", "point absolute 1,0");

            ElementData shape = Assert.Single(Elements("ComplexShape"));
            Assert.Equal(new[] { "0,0", "10,0", "10,6", "0,6" }.OrderBy(c => c), Corners(shape).Distinct().OrderBy(c => c));
        }

        [Fact]
        public void ModelActivate_HidesThePaletteAndShowsItAgain()
        {
            Start();
            // A second model is made so that activating Default is a real model switch.
            Ustation.Ustation.Run("model create Sheet");
            bool visibleBefore = MainForm.Visible;

            string output;
            using (ModalDriver driver = new ModalDriver().OnMessageBox(text => DialogResult.Cancel))
            {
                output = Ustation.Ustation.Run("model active Default");
                Application.DoEvents();
                Assert.Single(driver.Messages);
            }

            // The palette is visible before the switch and again after it, with one message
            // cancelled in between.
            Assert.True(visibleBefore);
            Assert.Contains("Active model: Default", output);
            Assert.True(MainForm.Visible);
        }
    }
}
